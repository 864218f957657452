' Lists records for one company and lets the user open one of them for editing. On load,
' SetTableStyle_ defines the grid columns, then SetCatalogoFiniquitos_ binds the user's companies
' to cmbEmpresa and calls FiltraPorEmpresa to fill dgFiniquitos for the selected company.
' btnEditar_Click asks CLS_TRABAJADOR.GetFiniquitoenLinea whether the chosen record is marked as
' in use. If it is, it reports by whom. Otherwise it opens NC620010_01 modally, then reloads the
' lists and restores the company. The lcontinua flag keeps combo selection events from reloading
' the grid until the first load has finished.
Imports System.ComponentModel
Imports LORVAVEX.ESPIRIT
Namespace ESPIRIT.CALCULO.FINIQUITOS
Public Class NC640010
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Company catalog bound to cmbEmpresa; it is replaced each time SetCatalogoFiniquitos_ runs.
    ''' </summary>
    Private dtCOMPANIAS As DataTable
    Private FiltroEmpresa As String

    ''' <summary>
    ''' Stays False during the first load, so the SelectedIndexChanged events raised while binding
    ''' the combo do not call FiltraPorEmpresa. After that it stays True, so later rebinding also
    ''' reloads the grid through the handler.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Holds the usage row returned for the record; its first row fills the four fields below.
    ''' </summary>
    Private dtTRABFINI As DataTable
    Private _FINIcvetra As String
    Private _FINIusuario As String
    Private _FINIopcion As String
    Private _FINIenLinea As Boolean

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' The column styles are set before any data is bound, and lcontinua is set last so the
    ''' explicit FiltraPorEmpresa call inside SetCatalogoFiniquitos_ is the only load here.
    ''' </summary>
    Private Sub NC620010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        SetCatalogoFiniquitos_()
        lcontinua = True
    End Sub

#Region " Privadas | Funciones "

    ''' <summary>
    ''' Makes Enter move focus forward, as Tab does.
    ''' </summary>
    Private Sub NC640010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    Private Sub NC640010_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

    End Sub

    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim lEMPR_Clave As String = CType(cmbEmpresa.SelectedValue, String)
            Dim lCveCeduAno As Integer
            ' Grid columns are indexed in the order SetTableStyle_ adds them: 0 is the hidden ID
            ' and 1 is the worker key. The row index refers to the sorted view.
            lCveCeduAno = CType(dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 0), Integer)
            Dim lClave As String = CStr(dgFiniquitos.Item(dgFiniquitos.CurrentRowIndex, 1))
            dtTRABFINI = CLS_TRABAJADOR.GetFiniquitoenLinea(lCveCeduAno, lClave.Trim, gUSUARIO.Login.Trim, "CIERRE")
            ' If the query returns no rows, Rows(0) throws, and the Catch reports the error.
            _FINIcvetra = CType(dtTRABFINI.Rows(0).Item("CLAVE_TRABAJADOR"), String)
            _FINIusuario = CType(dtTRABFINI.Rows(0).Item("USUARIO"), String)
            _FINIopcion = CType(dtTRABFINI.Rows(0).Item("OPCION"), String)
            _FINIenLinea = CType(dtTRABFINI.Rows(0).Item("ENLINEA"), Boolean)
            ' A record marked as in use is only reported, and no dialog opens.
            If _FINIenLinea = True Then
                MessageBox.Show("El Registro del Finiquito " + lCveCeduAno.ToString.Trim + _
                      " del Trabajador " + _FINIcvetra.Trim + " se Encuentra Ocupado por el Usuario " + _FINIusuario.Trim + " en la Opcion " + _FINIopcion.Trim, _
                          "Presione el botón para continuar", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Else
                Dim lFrmFiniquito As New NC620010_01(lCveCeduAno)
                lFrmFiniquito.ModoOperacion = "CIERRE"
                lFrmFiniquito.ShowDialog()
                SetCatalogoFiniquitos_()

                cmbEmpresa.SelectedValue = lEMPR_Clave.Trim
            End If

        Catch ex As Exception
            MessageBox.Show("btnEditar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

#End Region

    ''' <summary>
    '''     Hace que el renglón seleccionado en la rejilla de datos permanezca seleccionado.
    ''' </summary>
    Private Sub dgFiniquitos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgFiniquitos.CurrentCellChanged
        ' DataGridCell is a structure, so the declared variable is usable with zeroed fields.
        Dim cell As DataGridCell

        cell.RowNumber = dgFiniquitos.CurrentRowIndex
        cell.ColumnNumber = 0

        ' Moving the current cell to column 0 and selecting the whole row keeps the row
        ' highlighted wherever the user clicks.
        dgFiniquitos.CurrentCell = cell
        dgFiniquitos.Select(cell.RowNumber)
    End Sub

    ''' <summary>
    '''     Carga el catálogo de empresas y los finiquitos de la empresa seleccionada.
    ''' </summary>
    Private Sub SetCatalogoFiniquitos_()
        Try

            ' Only companies returned for the logged-in user's login are offered.
            dtCOMPANIAS = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)

            'Si existen empresas, entonces habilitar los controles de edición.
            If dtCOMPANIAS IsNot Nothing AndAlso dtCOMPANIAS.Rows.Count > 0 Then
                With cmbEmpresa
                    .DataSource = dtCOMPANIAS
                    .DisplayMember = "nombre_compania"
                    .ValueMember = "CLAVE_COMPANIA"
                    .SelectedIndex = 0
                End With

                HabilitaDesa(True)

                FiltraPorEmpresa()
            Else
                ' With no companies, the combo and edit button are disabled and the grid is left
                ' unbound.
                HabilitaDesa(False)
            End If
        Catch ex As Exception
            MessageBox.Show("SetCatalogoFiniquitos_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    '''     Establece el estilo de la tabla.
    ''' </summary>
    Private Sub SetTableStyle_()
        Try
            ' The first table style must already exist. Its MappingName must match the TableName
            ' set in FiltraPorEmpresa, or the grid ignores these column styles.
            With dgFiniquitos.TableStyles.Item(0)
                .MappingName = "FINIQUITOS"

                Dim cId As New DataGridTextBoxColumn
                cId.MappingName = "ID"
                cId.HeaderText = "ID"
                ' A width of 0 hides the ID but keeps it as column 0, where btnEditar_Click reads
                ' it.
                cId.Width = 0
                .GridColumnStyles.Add(cId)

                Dim cClaveTrabajador As New DataGridTextBoxColumn
                cClaveTrabajador.MappingName = "CLAVE_TRABAJADOR"
                cClaveTrabajador.HeaderText = "Clave"
                cClaveTrabajador.Width = 50
                .GridColumnStyles.Add(cClaveTrabajador)

                Dim cNombre As New DataGridTextBoxColumn
                cNombre.MappingName = "nombre"
                cNombre.HeaderText = "Nombre completo"
                cNombre.Width = 295
                .GridColumnStyles.Add(cNombre)

                Dim cRFC As New DataGridTextBoxColumn
                cRFC.MappingName = "rfc"
                cRFC.HeaderText = "RFC"
                cRFC.Width = 110
                .GridColumnStyles.Add(cRFC)

                Dim cFechaBaja As New DataGridTextBoxColumn
                cFechaBaja.MappingName = "fecha_baja"
                cFechaBaja.HeaderText = "Fecha Baja"
                cFechaBaja.Format = "dd/MM/yyyy"
                cFechaBaja.Width = 80
                .GridColumnStyles.Add(cFechaBaja)

                Dim cFechaPago As New DataGridTextBoxColumn
                cFechaPago.MappingName = "fecha_pago"
                cFechaPago.HeaderText = "Pago"
                cFechaPago.Format = "dd/MM/yyyy"
                cFechaPago.Width = 68
                .GridColumnStyles.Add(cFechaPago)

                Dim cTOTAL_PAGO As New DataGridTextBoxColumn
                cTOTAL_PAGO.MappingName = "TOTAL_PAGO"
                cTOTAL_PAGO.HeaderText = "Total Pago"
                cTOTAL_PAGO.Format = "##,###0.00"
                cTOTAL_PAGO.Alignment = HorizontalAlignment.Right
                cTOTAL_PAGO.Width = 68
                .GridColumnStyles.Add(cTOTAL_PAGO)

                Dim cMODO As New DataGridTextBoxColumn
                cMODO.MappingName = "MODO"
                cMODO.HeaderText = "Modo de Calculo"
                cMODO.Width = 100
                .GridColumnStyles.Add(cMODO)


                'Ocultar columna de RowNumber
                .RowHeadersVisible = False

                'Solo lectura
                .ReadOnly = True
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub FiltraPorEmpresa()
        ' This is the CLAVE_COMPANIA value of the selected item, trimmed before it is passed to
        ' the query.
        FiltroEmpresa = CType(cmbEmpresa.SelectedValue, String)

        'Cargar los finiquitos definitivos de la empresa.
        Dim dtPOPULATE As DataTable = CLS_FINIQUITO.GetFiniquitosDefinitivosPorEmpresa(FiltroEmpresa.Trim, "")

        'Nombrar la tabla.
        dtPOPULATE.TableName = "FINIQUITOS"

        'Ordenar las filas.
        dtPOPULATE.DefaultView.Sort = "CLAVE_TRABAJADOR"

        'Se prohibe nuevos registros a la tabla.
        dtPOPULATE.DefaultView.AllowNew = False

        'Establecer origen de datos.
        dgFiniquitos.DataSource = dtPOPULATE

        'Habilita los botones de edición si existen datos.
        If dtPOPULATE.Rows.Count > 0 Then
            ' Selects the first row so a record is ready for editing; with no rows the edit button
            ' is disabled.
            dgFiniquitos.Select(0)
            btnEditar.Enabled = True
        Else
            btnEditar.Enabled = False
        End If


        ' Shows the row count with group separators: under a culture that groups with commas, 1234
        ' shows as "Finiquitos : 1,234".
        Label3.Text = "Finiquitos : " + Format(dtPOPULATE.Rows.Count, "#,##0")

    End Sub

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignores selection changes until the form has finished loading.
        If lcontinua = True Then
            FiltraPorEmpresa()
        End If
    End Sub

    ''' <summary>
    '''     Habilita o desabilita los controles de edición.
    ''' </summary>
    ''' <param name="Valor">True o False.</param>
    Private Sub HabilitaDesa(ByVal Valor As Boolean)
        ' Enables or disables the company combo and the edit button together.
        cmbEmpresa.Enabled = Valor
        btnEditar.Enabled = Valor
    End Sub

End Class
End Namespace
