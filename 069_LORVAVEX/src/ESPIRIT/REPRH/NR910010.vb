' A form that lets the user narrow a report through an embedded prefilter control and a
' worker-status combo, then builds a selection formula and shows NR910010_R in a viewer dialog.
' The Load handler creates and configures mPREFILTRO, so the accept click depends on Load having
' run first. The click handler takes the prefilter's Filtro, appends a status condition and passes
' the status text and grouping choice as report parameters.
Imports LORVAVEX.ESPIRIT.REPRH
Imports LORVAVEX.PROCNASA.DataAccess
Namespace ESPIRIT.REPRH
Public Class NR910010
    Private da As DataHelper
    Private dt As DataTable
    Private mPREFILTRO As CTRL_PREFILTRO2


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        'SE GENERA FORMULA PARA PASARSELA AL VISOR DE CR

        Dim Reporte As NR910010_R
        Dim visor As CR_VISOR
        Dim Wc As String = "" 'Almacena el where en cuestión

        Try

            ' When validaListas returns False nothing is shown, but the Finally block still runs
            ' and re-enables the buttons.
            If mPREFILTRO.validaListas Then

                btnAceptar.Enabled = False
                btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor 'cursor en WAIT

                Reporte = New NR910010_R
                visor = New CR_VISOR
                ' Logon is applied to the report before its formula and parameters are set.
                visor.ReporteLogon(Reporte)

                Wc = mPREFILTRO.Filtro

                ' Index 0 appends the 'SI' condition and index 1 the 'NO' condition; any other
                ' index adds none. For example, Filtro "F" with index 1 becomes "F AND
                ' {dbENC77.cve343} = 'NO'".
                If cmbtrab.SelectedIndex = 0 Then
                    Wc += " AND {dbENC77.cve343} = 'SI'"
                ElseIf cmbtrab.SelectedIndex = 1 Then
                    Wc += " AND {dbENC77.cve343} = 'NO'"
                End If

                Reporte.RecordSelectionFormula = Wc

                ' The parameter receives the combo's displayed text, not its index.
                Reporte.SetParameterValue("@Estatus", cmbtrab.Text)
                Reporte.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)

                visor.crvVisor.ReportSource = Reporte

                visor.ShowDialog()
            End If

        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " + ex.Message)

        Finally
            Cursor.Current = Cursors.Default 'cursor en su estado natural
            ' Both objects stay Nothing when validation fails or construction throws, hence the
            ' checks before releasing them.
            If visor IsNot Nothing Then
                visor.Dispose()
            End If
            If Reporte IsNot Nothing Then
                Reporte.Close()
                Reporte.Dispose()
            End If
            btnAceptar.Enabled = True
            btnCancelar.Enabled = True
        End Try

    End Sub

    
    Private Sub NR910010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This combo is never placed on the form; it only carries the grouping choices handed to
        ' the prefilter.
        Dim combo As New ComboBox
        'Por default seleccionamos activos
        cmbtrab.SelectedIndex = 0


        'Definimos las opciones para la agrupacion del reporte
        mPREFILTRO = New CTRL_PREFILTRO2()
        pnlPrefiltro.Controls.Add(mPREFILTRO)


        mPREFILTRO.CheckAllItems()
        ' These field names tell the prefilter which report fields each of its lists filters on
        ' when it builds Filtro.
        mPREFILTRO.campoCia = "{dbENC77.cve340}"
        mPREFILTRO.campoSuc = "{dbENC77.cve111}"
        mPREFILTRO.campoDepto = "{dbENC77.cve109}"
        mPREFILTRO.campoCentroCosto = "{dbENC77.cve342}"
        mPREFILTRO.campoPuesto = "{dbENC77.cve110}"
        mPREFILTRO.campoTipoTrabajador = "{dbENC77.cve329}"

        combo.Items.Add("Departamento")
        combo.Items.Add("Centro Costo")
        combo.Items.Add("Puesto")
        combo.Items.Add("Tipo Trabajador")

        mPREFILTRO.cmbOpciones = combo
        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False
        mPREFILTRO.chklTrabajadores.Enabled = False
        mPREFILTRO.setCoordenadaspnlAgrupacion()
    End Sub

    Private Sub NR910010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter moves focus to the next control, the same as Tab.
            Me.ProcessTabKey(True)
        End If
    End Sub
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, cmbtrab.GotFocus, btnAceptar.GotFocus
        ' Shows a status-bar hint for the focused control; focusing the accept button clears it.
        If sender Is pnlPrefiltro Then
            sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is cmbtrab Then
            sbpMensaje.Text = "Seleccione el tipo de Trabajador"
        ElseIf sender Is btnAceptar Then
            sbpMensaje.Text = ""
        End If
    End Sub

End Class
End Namespace
