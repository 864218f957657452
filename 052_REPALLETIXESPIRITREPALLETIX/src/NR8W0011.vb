''' <summary>
''' Windows form that builds filter text for workers whose licence expiry falls within a chosen date
''' range. On load it places a CTRL_PREFILTRO2 prefilter in a panel, maps its fields to dbENC77
''' columns and hides some of its options. On accept it takes the prefilter's filter text, adds a
''' SI/NO condition from cmbtrab, and builds a range clause on dbTRABEXTRA.expira_licencia. The two
''' date pickers are kept ordered so the start never exceeds the end.
''' </summary>
Public Class NR8W0011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created in the Load handler; the accept handler relies on it for list validation and the
    ''' base filter text.
    ''' </summary>
    Dim mPREFILTRO As CTRL_PREFILTRO2

#Region " Windows Form Designer generated code "
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim tmpInFiltro As String = ""
        Dim tmpTabla As String = ""

        Try
            ' If validation fails nothing is built, and the Finally block only restores the
            ' buttons and cursor.
            If mPREFILTRO.validaListas = True Then
                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                tmpInFiltro = mPREFILTRO.Filtro
                ' Index 0 appends cve343 = 'SI' and index 1 appends 'NO'; any other index leaves
                ' the prefilter text unchanged.
                If cmbtrab.SelectedIndex = 0 Then
                    tmpInFiltro = tmpInFiltro + " And {dbENC77.cve343} = 'SI'"
                ElseIf cmbtrab.SelectedIndex = 1 Then
                    tmpInFiltro = tmpInFiltro + " And {dbENC77.cve343} = 'NO'"
                End If
                ' Only year, month and day are concatenated, so the time of day is dropped and
                ' both ends of the range are inclusive.
                tmpTabla = "{dbTRABEXTRA.expira_licencia} >= Date (" & dtpFechaInicial.Value.Year & ", " & dtpFechaInicial.Value.Month & ", " & dtpFechaInicial.Value.Day & ") and {dbTRABEXTRA.expira_licencia} <= Date (" & dtpFechaFinal.Value.Year & ", " & dtpFechaFinal.Value.Month & ", " & dtpFechaFinal.Value.Day & ")"
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            ' Runs on success, on failed validation and after an error, so the form never stays
            ' locked.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    Private Sub NR8W0011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Inicializa control de prefiltro
        Dim fccmbOpcion As New System.Windows.Forms.ComboBox
        ' Makes the 'SI' branch the default before the user picks anything.
        cmbtrab.SelectedIndex = 0
        mPREFILTRO = New CTRL_PREFILTRO2
        Me.pnlPrefiltro.Controls.Add(mPREFILTRO)
        ' Asigna CheckAll automático para los items del prefiltro
        mPREFILTRO.CheckAllItems()
        mPREFILTRO.campoCia = "{dbENC77.cve340}"
        mPREFILTRO.campoSuc = "{dbENC77.cve111}"
        mPREFILTRO.campoDepto = "{dbENC77.cve109}"
        mPREFILTRO.campoCentroCosto = "{dbENC77.cve342}"
        mPREFILTRO.campoPuesto = "{dbENC77.cve110}"
        mPREFILTRO.campoTipoTrabajador = "{dbENC77.cve329}"
        fccmbOpcion.Items.Add("Departamento")
        fccmbOpcion.Items.Add("Centro Costo")
        fccmbOpcion.Items.Add("Puesto")
        fccmbOpcion.Items.Add("Tipo Trabajador")
        ' This combo box is handed to the prefilter as its grouping choices and is never added to
        ' the form itself.
        mPREFILTRO.cmbOpciones = fccmbOpcion
        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False
        mPREFILTRO.chklTrabajadores.Enabled = False
        mPREFILTRO.setCoordenadaspnlAgrupacion()
    End Sub

    Private Sub NR8W0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    End Sub

    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbtrab.GotFocus, dtpFechaFinal.GotFocus, dtpFechaInicial.GotFocus, btnAceptar.GotFocus, pnlPrefiltro.GotFocus
        If sender Is pnlPrefiltro Then sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        If sender Is cmbtrab Then sbpMensaje.Text = "Seleccione el tipo de trabajador que desea consultar"
        If sender Is dtpFechaInicial Then sbpMensaje.Text = "Seleccione la Fecha Inicial"
        If sender Is dtpFechaFinal Then sbpMensaje.Text = "Seleccione la Fecha Final"
        If sender Is btnAceptar Then sbpMensaje.Text = ""
    End Sub

    ''' <summary>
    ''' Setting the other picker raises this handler again, but the comparison is then false, so the
    ''' update stops after one step.
    ''' </summary>
    Private Sub dtps_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpFechaInicial.ValueChanged, dtpFechaFinal.ValueChanged
        If sender Is dtpFechaInicial Then
            If dtpFechaInicial.Value > dtpFechaFinal.Value Then dtpFechaFinal.Value = dtpFechaInicial.Value
        Else
            If dtpFechaFinal.Value < dtpFechaInicial.Value Then dtpFechaInicial.Value = dtpFechaFinal.Value
        End If
    End Sub

End Class
