''' <summary>
''' Builds and shows the attendance-list Crystal report for a date range, restricted to the absence
''' types checked in a list and to the company, branch and department choices of an embedded
''' prefilter control. On load, the absence catalog is bound to the checked list and every entry is
''' checked. Then the prefilter is created and given the report fields to filter, so the report
''' button relies on Load having run first. The report button checks both selections, joins the
''' checked absence keys with four fixed codes into an "in" clause, appends the prefilter's formula,
''' passes the two dates as parameters and shows the report in a modal viewer. The two date pickers
''' are kept in order so the start never passes the end.
''' </summary>
Public Class RC350010

    Private dtAUSENTISMOS As DataTable
    Private dtTIPO_NOMINA As DataTable
    Private dtFECHAS_CORTE_RELOJ As DataTable

    Private mPREFILTRO As CTRL_PREFILTRO

    Private lSeleccionado As Boolean = True
    ''' <summary>
    ''' Stays False until Load has bound and checked the catalog, so the selection-change handler
    ''' that tests it does nothing during initialization.
    ''' </summary>
    Private cargado As Boolean = False

    Private _clave_trabajador As String
    Public Property ClaveTrabajador() As String
        Get
            Return _clave_trabajador
        End Get
        Set(ByVal Value As String)
            _clave_trabajador = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
    End Sub

    Private Sub RC350010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetCatalogosGenerales_()
        SetFechasCorteReloj()
        ' Starts with every absence type checked; it must run after the catalog is bound, or there
        ' are no items to check.
        CheckCLB_(clbAusentismos)

        cargado = True

        '//****PREFILTRO******\\
        mPREFILTRO = New CTRL_PREFILTRO
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()
        ' These are Crystal field names from the report's stored procedure; the prefilter uses
        ' them to build the Filtro text that btnReporte_Click appends to the selection formula.
        mPREFILTRO.campoCia = "{sp_REL_ListaDeAsistenciaReloj_;1.CLAVE_COMPANIA}"
        mPREFILTRO.campoSuc = "{sp_REL_ListaDeAsistenciaReloj_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_REL_ListaDeAsistenciaReloj_;1.CLAVE_DEPTO}"
        mPREFILTRO.IsFiltroDepartamento = True

    End Sub

    Private Sub RC350010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If cargado = True Then
            SetFechasCorteReloj()
        End If
    End Sub

    Private Sub dtps_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged
        ' Whichever picker moved wins: moving the start past the end drags the end forward, and
        ' moving the end before the start drags the start back. The reassignment raises this
        ' handler again for the other picker, but its condition is then false, so it stops there.
        If sender Is dtpFechaInicial Then
            If dtpFechaInicial.Value > dtpFechaFinal.Value Then
                dtpFechaFinal.Value = dtpFechaInicial.Value
            End If
        Else
            If dtpFechaFinal.Value < dtpFechaInicial.Value Then
                dtpFechaInicial.Value = dtpFechaFinal.Value
            End If
        End If
    End Sub

    Private Sub btnReporte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReporte.Click

        Dim strFormulae As String = ""

        Try

            '//*****Checa que haya por lo menos un empleado seleccionado****\\
            If mPREFILTRO.validaListas = True Then
                '//*****Valida que se haya seleccionado por lo menos un ausentismo****\\
                If ValidaAusentismos_() = True Then

                    Dim crReportPath As String = Application.StartupPath & "\reportes\"

                    Cursor.Current = Cursors.WaitCursor
                    ' The Finally block re-enables the form and restores the cursor, whether the
                    ' report fails, completes or validation returns early.
                    Me.Enabled = False

                    Using rptReporteAsist As New CrystalDecisions.CrystalReports.Engine.ReportDocument

                    rptReporteAsist.Load(crReportPath & "listado_asistencia.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

                    '//***Formula para ausentismos*****\\
                    strFormulae = armaCadenaSQL(clbAusentismos, "{sp_REL_ListaDeAsistenciaReloj_;1.tipo}")
                    ' armaCadenaSQL ends with "] And ", six characters, so cutting them reopens
                    ' the list for the fixed codes. For example, checked keys F and V give {…tipo}
                    ' in ['F','V'] And , then {…tipo} in ['F','V' and finally {…tipo} in
                    ' ['F','V','A','NR','FR','--'].
                    strFormulae = Mid(strFormulae, 1, Len(strFormulae) - 6)
                    strFormulae = strFormulae & ",'A','NR','FR','--']"

                    '//***Formula para el prefiltro*****\\
                    strFormulae = strFormulae + " and " + mPREFILTRO.Filtro '//***Agrega el prefiltro a la formula de Crystal

                    rptReporteAsist.RecordSelectionFormula = strFormulae

                    rptReporteAsist.SetParameterValue("@fecha_i", dtpFechaInicial.Value)
                    rptReporteAsist.SetParameterValue("@fecha_f", dtpFechaFinal.Value)
                    rptReporteAsist.SetParameterValue("@CLAVE_JEFE", "")

                    Using oCRV As New CR_VISOR

                    oCRV.ReporteLogon(rptReporteAsist)

                    oCRV.crvVisor.ReportSource = rptReporteAsist

                    oCRV.ShowDialog()

                    End Using

                    End Using

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("btnReporte_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.Enabled = True
        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)
    End Sub

    Private Sub btnSeleccionar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar.Click

        ' The caption's first letter picks the action: "S" checks all and anything else unchecks
        ' all. With nothing checked, it always checks all.
        Dim Opcion As String = Mid(btnSeleccionar.Text, 1, 1)

        If clbAusentismos.CheckedItems.Count = 0 Or Opcion = "S" Then
            CheckCLB_(clbAusentismos)
            ' Replace swaps every "S" in the caption for "Des", and the other branch swaps "Des"
            ' back, so the caption's first letter flips with each click.
            btnSeleccionar.Text = btnSeleccionar.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clbAusentismos)
            btnSeleccionar.Text = btnSeleccionar.Text.Replace("Des", "S")
        End If

    End Sub

    Public Function SetCatalogosGenerales_() As Object

        dtAUSENTISMOS = CLS_CATALOGOS.GetCatalogoTipoAusentismos()
        ' ValueMember lets armaCadenaSQL read each row's CLAVE_AUSENTISMO through SelectedValue.
        clbAusentismos.DataSource = dtAUSENTISMOS
        clbAusentismos.DisplayMember = "descripcion"
        clbAusentismos.ValueMember = "CLAVE_AUSENTISMO"

    End Function

    Private Function SetFechasCorteReloj() As Object

    End Function

    Public Function ValidaAusentismos_() As Boolean

        ' Guards armaCadenaSQL, which needs at least one checked item; with none, its trim would
        ' cut the opening bracket instead of a comma.
        If clbAusentismos.CheckedItems.Count <= 0 Then
            btnSeleccionar.Focus()
            MessageBox.Show("Seleccione el(los) Ausentismo(s) a consultar", "Presione el Botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True

    End Function

    Public Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String

        Dim lc As CheckedListBox.CheckedItemCollection
        Dim ilc As Integer

        armaCadenaSQL = campo & " in ["
        lc = clb.CheckedItems

        For ilc = 0 To lc.Count - 1
            ' Selecting each checked item in turn is how its ValueMember key is read through
            ' SelectedValue, and it leaves the list's selection on the last checked item.
            clb.SelectedItem = lc.Item(ilc)
            armaCadenaSQL &= "'" & clb.SelectedValue.ToString.Trim() & "',"
        Next

        ' Drops the trailing comma. The caller in btnReporte_Click then strips the closing "] And
        ' " again to add its fixed codes.
        armaCadenaSQL = Mid(armaCadenaSQL, 1, Len(armaCadenaSQL) - 1)
        armaCadenaSQL &= "] And "

    End Function

    Private Sub CheckCLB_(ByVal clb As CheckedListBox)

        Dim i As Integer

        For i = 0 To clb.Items.Count - 1
            ' Sets both the check state and the checked flag for every index, so CheckedItems
            ' afterwards holds every row.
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
