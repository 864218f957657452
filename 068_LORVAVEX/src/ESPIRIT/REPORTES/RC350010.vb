' Builds and shows a Crystal Reports attendance listing, filtered by absence type, date range and
' a company/branch/department prefilter. On load it binds the absence catalog to a checked list,
' checks every item, and embeds a prefilter control whose field names point at the report's
' stored-procedure columns. The report button checks both selections, then builds a record
' selection formula from the checked absence keys, a fixed set of codes and the prefilter's
' filter. It passes the dates as parameters and shows the report modally in a viewer. The two date
' pickers keep the start date no later than the end date.
Imports CrystalDecisions.CrystalReports.Engine
Imports MinetraPresentador.MENSAJE
Imports System.Windows.Forms

Namespace ESPIRIT.REPORTES
Public Class RC350010

#Region "CLASS LEVEL VARIABLES"
    Private dtAUSENTISMOS As DataTable
    Private dtTIPO_NOMINA As DataTable
    Private dtFECHAS_CORTE_RELOJ As DataTable
    Private mPREFILTRO As CTRL_PREFILTRO
    Private lSeleccionado As Boolean = True
    ''' <summary>
    ''' Set to True only at the end of Load, so the payroll-type handler does nothing while the form
    ''' is still being filled.
    ''' </summary>
    Private cargado As Boolean = False
    Private _clave_trabajador As String
#End Region
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub


#End Region


#Region "Load Form"

    Private Sub RC350010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetCatalogosGenerales_()
        SetFechasCorteReloj()
        ' Must run after SetCatalogosGenerales_ binds the DataSource, otherwise Items is empty and
        ' nothing gets checked.
        Me.CheckCLB_(clbAusentismos)
        Me.cargado = True
        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' Crystal field references in {procedure;1.column} form, which the prefilter uses when it
        ' composes its Filtro string.
        mPREFILTRO.campoCia = "{sp_REL_ListaDeAsistenciaReloj_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_REL_ListaDeAsistenciaReloj_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_REL_ListaDeAsistenciaReloj_;1.CLAVE_DEPTO}"
        mPREFILTRO.IsFiltroDepartamento = True
    End Sub

    Private Sub RC350010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.cargado Then
            Me.SetFechasCorteReloj()
        End If
    End Sub

#End Region

#Region " Eventos de Controls "


    ''' <summary>
    ''' Moving one date past the other drags the other along: start set to the 10th while end is the
    ''' 5th makes end the 10th. The re-raised event then finds the range ordered, so it does not
    ''' loop.
    ''' </summary>
    Private Sub dtps_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged
        If sender Is dtpFechaInicial Then
            If Me.dtpFechaInicial.Value > Me.dtpFechaFinal.Value Then Me.dtpFechaFinal.Value = Me.dtpFechaInicial.Value
        Else
            If Me.dtpFechaFinal.Value < Me.dtpFechaInicial.Value Then Me.dtpFechaInicial.Value = Me.dtpFechaFinal.Value
        End If
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click
        Dim oReporte As ReportDocument = Nothing
        Dim objVisor As CR_VISOR = Nothing
        Dim strRuta As String
        Dim cad As String = ""

        Try
            If Me.mPREFILTRO.validaListas() Then
                If Me.ValidaAusentismos_() Then
                    ' The report file is read from a "reportes" folder beside the executable.
                    strRuta = Application.StartupPath & "\" & "reportes" & "\"

                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                    Me.Enabled = False
                    oReporte = New ReportDocument()
                    ' Cargamos el reporte a procesar
                    oReporte.Load(strRuta & "listado_asistencia.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

                    ' armaCadenaSQL returns text ending in "] And ". Mid cuts those 6 characters,
                    ' and the fixed codes are appended before the bracket is closed. For checked
                    ' keys F and V the result is "{...tipo} in ['F','V','A','NR','FR','--']", so
                    ' those four codes are always included.
                    cad = armaCadenaSQL(Me.clbAusentismos, "{sp_REL_ListaDeAsistenciaReloj_;1.tipo}")
                    cad = Mid(cad, 1, Len(cad) - 6)

                    cad &= ",'A','NR','FR','--']"
                    'Filtros
                    cad = cad & " and " + Me.mPREFILTRO.Filtro


                    ' The final formula joins the absence condition and the prefilter's Filtro
                    ' with " and ".
                    oReporte.RecordSelectionFormula = cad
                    oReporte.SetParameterValue("@fecha_i", Me.dtpFechaInicial.Value)
                    oReporte.SetParameterValue("@fecha_f", Me.dtpFechaFinal.Value)
                    oReporte.SetParameterValue("@CLAVE_JEFE", "")
                    'Se muestra el reporte
                    objVisor = New CR_VISOR()
                    objVisor.ReporteLogon(oReporte)
                    objVisor.crvVisor.ReportSource = oReporte

                    ' ShowDialog blocks until the viewer is closed, so the cleanup in Finally
                    ' waits for the user.
                    objVisor.ShowDialog()
                End If
            End If

        Catch strEx As Exception
            MessageBox.Show("btnReporte_Click : " + strEx.Message)
        Finally
            ' Runs on success, failed validation or exception alike. It disposes the viewer before
            ' closing the report it displayed, then restores the cursor and re-enables the form.
            If objVisor IsNot Nothing Then objVisor.Dispose()
            If oReporte IsNot Nothing Then
                oReporte.Close()
                oReporte.Dispose()
            End If
            Cursor.Current = Cursors.Default
            Me.Enabled = True
        End Try
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click
        ' The caption's first letter picks the mode. Starting with "S", or having nothing checked,
        ' checks everything and swaps "S" for "Des". Otherwise it unchecks everything and swaps
        ' back.
        Dim strAux As String = Mid(Me.btnSeleccionar.Text, 1, 1)

        If Me.clbAusentismos.CheckedItems.Count = 0 Or strAux = "S" Then
            Me.CheckCLB_(Me.clbAusentismos)
            Me.btnSeleccionar.Text = Me.btnSeleccionar.Text.Replace("S", "Des")
        Else
            Me.UnCheckCLB_(Me.clbAusentismos)
            Me.btnSeleccionar.Text = Me.btnSeleccionar.Text.Replace("Des", "S")
        End If
    End Sub
#End Region

#Region " Métodos Personalizados"

    ''' <summary>
    ''' DisplayMember shows descripcion, while ValueMember exposes CLAVE_AUSENTISMO, the key
    ''' armaCadenaSQL reads through SelectedValue.
    ''' </summary>
    Public Function SetCatalogosGenerales_()
        Me.dtAUSENTISMOS = CLS_CATALOGOS.GetCatalogoTipoAusentismos()
        Me.clbAusentismos.DataSource = Me.dtAUSENTISMOS
        Me.clbAusentismos.DisplayMember = "descripcion"
        Me.clbAusentismos.ValueMember = "CLAVE_AUSENTISMO"
    End Function

    Private Function SetFechasCorteReloj() As Object

    End Function

    ''' <summary>
    ''' Warns and moves focus to the select button when no absence type is checked, which stops the
    ''' report from being built.
    ''' </summary>
    Public Function ValidaAusentismos_() As Boolean
        If Me.clbAusentismos.CheckedItems.Count <= 0 Then
            Me.btnSeleccionar.Focus()
            MessageBox.Show("Seleccione el(los) Ausentismo(s) a consultar", "Presione el Botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Each checked item is made the selected item so SelectedValue yields its key. As a side
    ''' effect, the list's selection ends on the last checked item. Callers run ValidaAusentismos_
    ''' first, so at least one item is checked.
    ''' </summary>
    Public Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim cadena As String

        cadena = campo + " in ["

        With clb.CheckedItems
            For iAux As Integer = 0 To .Count - 1
                clb.SelectedItem = .Item(iAux)
                cadena &= "'" & clb.SelectedValue.ToString().Trim & "',"
            Next
            cadena = Mid$(cadena, 1, Len(cadena) - 1)
            cadena &= "] And "
        End With
        Return cadena
    End Function

#End Region

    ''' <summary>
    ''' Sets both the check state and the checked flag for every item in the list.
    ''' </summary>
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)
        Next
    End Sub

End Class
End Namespace
