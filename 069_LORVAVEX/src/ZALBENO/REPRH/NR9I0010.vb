' A Windows form that builds a report from a prefilter control's choices and shows it in a viewer
' dialog. On load, it creates the prefilter control, places it in a panel, gives it the report
' fields to filter on and the grouping options to offer, and hides some of its parts. On accept,
' the prefilter's filter string, the chosen order, the grouping option and the date are applied to
' the report, which is shown modally and then closed and disposed. The prefilter field is created
' only in Load, so the accept handler depends on Load having run first.
Imports LORVAVEX.Comunes
Imports LORVAVEX.Precompiladores

Namespace ZALBENO.REPRH
Partial Public Class NR9I0010
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Created in Load; the click handler reads its validation, filter string and grouping choice.
    ''' </summary>
    Private mPREFILTRO As CTRL_PREFILTRO2
    ''' <summary>
    ''' Works only when the prefilter lists validate. The buttons are disabled while the report runs
    ''' and are re-enabled in the outer Finally, even after an error is shown in a message box.
    ''' </summary>
    Private Sub btnAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim FechaBaja As String = ""
        Try

            If Me.mPREFILTRO.validaListas = True Then
                Me.btnAceptar.Enabled = False
                Me.btnCancelar.Enabled = False
                Cursor.Current = Cursors.WaitCursor


                Dim mrptVigentesSinFechNacimientoE As New NR9I0010_R
                Dim cr As New CR_VISOR
                Try

                cr.ReporteLogon(mrptVigentesSinFechNacimientoE)
                mrptVigentesSinFechNacimientoE.RecordSelectionFormula = Me.mPREFILTRO.Filtro


                'CAMBIAR EL ORDEN 

                If cmbTipoOrden.SelectedIndex = 0 Then
                    ' Index 0 of the order combo selects numeric order; any other index selects
                    ' alphabetic order.
                    mrptVigentesSinFechNacimientoE.SetParameterValue("@Orden", "Numerico")
                Else
                    mrptVigentesSinFechNacimientoE.SetParameterValue("@Orden", "Alfabetico")
                End If

                mrptVigentesSinFechNacimientoE.SetParameterValue("@CampoAgrupacion", mPREFILTRO.cmbOpcionSeleccionada)
                mrptVigentesSinFechNacimientoE.SetParameterValue("@fecha_i", dtpFecha.Value)
                cr.crvVisor.ReportSource = mrptVigentesSinFechNacimientoE
                cr.ShowDialog()
                Finally
                    ' The viewer and the report are released even if setting parameters or showing
                    ' the dialog throws; the outer Catch then reports the error.
                    cr.Dispose()
                    mrptVigentesSinFechNacimientoE.Close()
                    mrptVigentesSinFechNacimientoE.Dispose()
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show("btnAceptar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            Me.btnAceptar.Enabled = True
            Me.btnCancelar.Enabled = True

        End Try
    End Sub

    Private Sub NR9I0010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' This combo is not added to this form; it only carries the list of grouping options given
        ' to the prefilter.
        Dim mcmb As New ComboBox

        ' Makes numeric order the default.
        Me.cmbTipoOrden.SelectedIndex = 0

        mPREFILTRO = New CTRL_PREFILTRO2
        pnlPrefiltro.Controls.Add(mPREFILTRO)
        mPREFILTRO.CheckAllItems()


        ''''ASIGNAR LOS CAMPOS PARA EL FILTRO DEL PREFILTRO
        mPREFILTRO.campoCia = "{sp_RPT_SinFechaTarjetasSalud_;1.CLAVE_COMPANIA}"
        ' Each field name is in braced report field syntax, so it can be used in the selection
        ' formula that the click handler takes from the prefilter.
        mPREFILTRO.campoSuc = "{sp_RPT_SinFechaTarjetasSalud_;1.CLAVE_SUCURSAL}"
        mPREFILTRO.campoDepto = "{sp_RPT_SinFechaTarjetasSalud_;1.CLAVE_DEPTO}"
        mPREFILTRO.campoCentroCosto = "{sp_RPT_SinFechaTarjetasSalud_;1.CLAVE_CENTRO}"
        mPREFILTRO.campoPuesto = "{sp_RPT_SinFechaTarjetasSalud_;1.CLAVE_PUESTO}"
        mPREFILTRO.campoTipoTrabajador = "{sp_RPT_SinFechaTarjetasSalud_;1.CLAVE_FACTOR}"

        mcmb.Items.Add("Departamento")
        mcmb.Items.Add("Centro Costo")
        mcmb.Items.Add("Puesto")
        mcmb.Items.Add("Tipo Trabajador")
        mcmb.Items.Add("General")

        mPREFILTRO.cmbOpciones = mcmb

        mPREFILTRO.Label7.Visible = False
        mPREFILTRO.btnSeleccion3.Visible = False
        mPREFILTRO.chklTrabajadores.Enabled = False

        mPREFILTRO.setCoordenadaspnlAgrupacion()

    End Sub
    Private Sub NR9I0010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter moves focus to the next control, the same as Tab.
        If e.KeyCode = Keys.Return Then
            Me.ProcessTabKey(True)
        End If
    End Sub

    ''' <summary>
    ''' Shows a status bar hint for the focused control. Focusing the accept button clears the hint.
    ''' </summary>
    Private Sub Campos_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPrefiltro.GotFocus, cmbTipoOrden.GotFocus, btnAceptar.GotFocus, dtpFecha.GotFocus
        If sender Is Me.pnlPrefiltro Then
            Me.sbpMensaje.Text = "Ajuste las opciones del Prefiltro"
        ElseIf sender Is Me.cmbTipoOrden Then
            Me.sbpMensaje.Text = "Seleccione el tipo de Orden que desea para el Reporte"
        ElseIf sender Is Me.dtpFecha Then
            Me.sbpMensaje.Text = "Seleccione la Fecha hasta la que desea Consultar"
        ElseIf sender Is btnAceptar Then
            Me.sbpMensaje.Text = ""
        End If
    End Sub
End Class
End Namespace
