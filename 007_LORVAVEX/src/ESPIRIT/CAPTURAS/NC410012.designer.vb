Namespace ESPIRIT.CAPTURAS
Partial Class NC410012
    Inherits System.Windows.Forms.Form

    Public Sub New()
        lContinua = False
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' El diseño de la pantalla: crea los controles que usa el código y
    ''' los acomoda en el encabezado (empresa, sucursal, tipo de parámetro y ejercicio), cuatro pestañas (nómina,
    ''' conceptos, otros y proyección) y los botones. Los combos sin catálogo llevan las opciones que leen y escriben
    ''' sus índices en NC410012.3/.4 (0 = NO y 1 = SI donde el código guarda un Boolean o "SI"/"NO"); los importes que
    ''' Grabar asigna sin Val empiezan en 0.
    ''' </summary>
    Private Sub InitializeComponent()
        Dim NoSi() As Object = {"NO", "SI"}
        Me.Panel4 = New Panel With {.BorderStyle = BorderStyle.FixedSingle, .Location = New Point(8, 8), .Size = New Size(808, 32), .BackColor = SystemColors.ActiveCaption}
        Me.Label1 = New Label With {.Dock = DockStyle.Fill, .Text = "PARAMETROS", .TextAlign = ContentAlignment.MiddleCenter,
                                    .Font = New Font("Microsoft Sans Serif", 15.75!, FontStyle.Bold), .ForeColor = SystemColors.HighlightText}
        Me.Panel4.Controls.Add(Me.Label1)
        Me.pnlLlave = New Panel With {.BorderStyle = BorderStyle.FixedSingle, .Location = New Point(8, 44), .Size = New Size(808, 60)}
        Me.lblCveEmpresa = New Label With {.Location = New Point(8, 8), .Size = New Size(60, 18), .Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold)}
        Me.lblNombreCompania = New Label With {.Location = New Point(72, 8), .Size = New Size(400, 18), .Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold)}
        Me.pnlLlave.Controls.AddRange(New Control() {Me.lblCveEmpresa, Me.lblNombreCompania})
        Me.cmbSucursales = Combo(Nothing) : Fila(Me.pnlLlave, Me.Label56, "Sucursal", Me.cmbSucursales, 8, 32, 60, 220)
        Me.cmbParametro = Combo({"NORMAL", "PROYECCION"}) : Fila(Me.pnlLlave, Me.Label22, "Parametros", Me.cmbParametro, 300, 32, 70, 110)
        Me.cmbEjercicio = Combo(Nothing) : Fila(Me.pnlLlave, Me.Label68, "Ejercicio", Me.cmbEjercicio, 490, 32, 60, 70)
        Me.LinkLabel1 = New LinkLabel With {.Text = "Video de Ayuda", .Location = New Point(690, 8), .AutoSize = True}
        Me.pnlLlave.Controls.Add(Me.LinkLabel1)

        Me.TabControl1 = New TabControl With {.Location = New Point(8, 110), .Size = New Size(808, 420)}
        Me.TabPage1 = New TabPage With {.Text = "Nomina"}
        Me.TabPage2 = New TabPage With {.Text = "Conceptos"}
        Me.TabPage3 = New TabPage With {.Text = "Otros"}
        Me.TabPage4 = New TabPage With {.Text = "Proyeccion"}
        Me.TabControl1.TabPages.AddRange({Me.TabPage1, Me.TabPage2, Me.TabPage3, Me.TabPage4})

        ' Nómina: sindicato, seguros, prima dominical, comedor y los importes por tipo de trabajador.
        Me.txtClaveSindicalizado = New TextBox : Fila(Me.TabPage1, Me.Label3, "Clave Sindicalizados", Me.txtClaveSindicalizado, 8, 8)
        Me.txtCuotaSindicalC = New TextBox : Fila(Me.TabPage1, Me.Label4, "Cuota Sindical $", Me.txtCuotaSindicalC, 8, 34)
        Me.txtCuotaSindicalP = New TextBox : Fila(Me.TabPage1, Me.Label63, "Cuota Sindical %", Me.txtCuotaSindicalP, 8, 60)
        Me.txtInscripcionSindical = New TextBox : Fila(Me.TabPage1, Me.Label5, "Inscripcion Sindical", Me.txtInscripcionSindical, 8, 86)
        Me.txtSeguroVidaSindicato = New TextBox : Fila(Me.TabPage1, Me.Label25, "Seguro Vida Sindicato", Me.txtSeguroVidaSindicato, 8, 112)
        Me.txtSeguroVidaConfianza = New TextBox : Fila(Me.TabPage1, Me.Label64, "Seguro Vida Confianza", Me.txtSeguroVidaConfianza, 8, 138)
        Me.txtPrimaDominical = New TextBox : Fila(Me.TabPage1, Me.Label13, "Prima Dominical %", Me.txtPrimaDominical, 8, 164)
        Me.cmbPrimaDomAuto = Combo(NoSi) : Fila(Me.TabPage1, Me.Label12, "Prima Dom. Automatica", Me.cmbPrimaDomAuto, 8, 190)
        Me.cmbDestoComedor = Combo(NoSi) : Fila(Me.TabPage1, Me.Label24, "Descuento Comedor", Me.cmbDestoComedor, 8, 216)
        Me.txtAlimentos = New TextBox : Fila(Me.TabPage1, Me.Label19, "Alimentos", Me.txtAlimentos, 8, 242)
        Me.txtCuartosExtras = New TextBox : Fila(Me.TabPage1, Me.Label17, "Cuartos Extras", Me.txtCuartosExtras, 8, 268)
        Me.txtFactorSubcidio = New TextBox : Fila(Me.TabPage1, Me.Label16, "Factor Subsidio", Me.txtFactorSubcidio, 8, 294)
        Me.txtPolizaInfonavit = New TextBox : Fila(Me.TabPage1, Me.Label15, "Poliza Seguro Infonavit", Me.txtPolizaInfonavit, 8, 320)
        Me.txt2pSn = New TextBox : Fila(Me.TabPage1, Me.Label18, "2% Sobre Nomina", Me.txt2pSn, 8, 346)
        Me.Panel1 = New Panel With {.BorderStyle = BorderStyle.FixedSingle, .Location = New Point(264, 8), .Size = New Size(528, 136)}
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.Label30 = New Label With {.Text = "Sind. %", .Location = New Point(160, 6), .AutoSize = True}
        Me.Label31 = New Label With {.Text = "Sind. $", .Location = New Point(250, 6), .AutoSize = True}
        Me.Label32 = New Label With {.Text = "Conf. %", .Location = New Point(340, 6), .AutoSize = True}
        Me.Label33 = New Label With {.Text = "Conf. $", .Location = New Point(430, 6), .AutoSize = True}
        Me.Panel1.Controls.AddRange(New Control() {Me.Label30, Me.Label31, Me.Label32, Me.Label33})
        Me.txtValesDespensaPs = New TextBox : Me.txtValesDespensaCs = New TextBox : Me.txtValesDespensaPc = New TextBox : Me.txtValesDespensaCc = New TextBox
        Me.txtFondoAhorroPs = New TextBox : Me.txtFondoAhorroCs = New TextBox : Me.txtFondoAhorroPc = New TextBox : Me.txtFondoAhorroCc = New TextBox
        Me.txtPremioAsistenciaPs = New TextBox : Me.txtPremioAsistenciaCs = New TextBox : Me.txtPremioAsistenciaPc = New TextBox : Me.txtPremioAsistenciaCc = New TextBox
        Me.txtPremioPuntualidadPs = New TextBox : Me.txtPremioPuntualidadCs = New TextBox : Me.txtPremioPuntualidadPc = New TextBox : Me.txtPremioPuntualidadCc = New TextBox
        Dim Importes(,) As TextBox = {{txtValesDespensaPs, txtValesDespensaCs, txtValesDespensaPc, txtValesDespensaCc},
                                      {txtFondoAhorroPs, txtFondoAhorroCs, txtFondoAhorroPc, txtFondoAhorroCc},
                                      {txtPremioAsistenciaPs, txtPremioAsistenciaCs, txtPremioAsistenciaPc, txtPremioAsistenciaCc},
                                      {txtPremioPuntualidadPs, txtPremioPuntualidadCs, txtPremioPuntualidadPc, txtPremioPuntualidadCc}}
        Me.Label8 = New Label : Me.Label6 = New Label : Me.Label27 = New Label : Me.Label14 = New Label
        Dim Renglones() As Label = {Label8, Label6, Label27, Label14}
        Dim Nombres() As String = {"Vales Despensa", "Fondo Ahorro", "Premio Asistencia", "Premio Puntualidad"}
        For r As Integer = 0 To 3
            Fila(Me.Panel1, Renglones(r), Nombres(r), Importes(r, 0), 8, 28 + r * 26)
            For c As Integer = 1 To 3
                Importes(r, c).Location = New Point(158 + c * 90, 28 + r * 26)
                Importes(r, c).Size = New Size(80, 20)
                Me.Panel1.Controls.Add(Importes(r, c))
            Next
        Next
        Me.GroupBox3 = Grupo(Me.TabPage1, "Socios", 264, 152, 260, 76)
        Me.cmbAplicaSocio = Combo(NoSi) : Fila(Me.GroupBox3, Me.Label59, "Aplica Socio", Me.cmbAplicaSocio, 8, 20, 110)
        Me.txtPorceSocio = New TextBox : Fila(Me.GroupBox3, Me.Label36, "Porcentaje Socio", Me.txtPorceSocio, 8, 46, 110)
        Me.GroupBox4 = Grupo(Me.TabPage1, "Aplicar Vacaciones", 532, 152, 260, 76)
        Me.cmbAplicaVacC = Combo(NoSi) : Fila(Me.GroupBox4, Me.Label61, "Confianza", Me.cmbAplicaVacC, 8, 20, 110)
        Me.cmbAplicaVacS = Combo(NoSi) : Fila(Me.GroupBox4, Me.Label62, "Sindicalizados", Me.cmbAplicaVacS, 8, 46, 110)
        Me.cmbModoOperacion = Combo(Nothing) : Fila(Me.TabPage1, Me.Label58, "Modo Operacion", Me.cmbModoOperacion, 264, 240, 150, 200)
        Me.cmbValesFPago = Combo({"IMPRESOS", "ELECTRONICOS"}) : Fila(Me.TabPage1, Me.Label65, "Vales Forma de Pago", Me.cmbValesFPago, 264, 266, 150, 120)
        Me.cmbSubIncap = Combo(NoSi) : Fila(Me.TabPage1, Me.Label66, "Subsidio en Incapacidad", Me.cmbSubIncap, 264, 292, 150)
        Me.chkAplicaIntegridad = New CheckBox With {.Text = "Aplica Integridad", .Location = New Point(264, 318), .AutoSize = True}
        Me.TabPage1.Controls.Add(Me.chkAplicaIntegridad)

        ' Conceptos: listas de conceptos, puestos y departamentos que se excluyen.
        Me.txtConceptoPrevisionSocial = New TextBox : Fila(Me.TabPage2, Me.Label23, "Conceptos Prevision Social", Me.txtConceptoPrevisionSocial, 8, 8, 200, 560)
        Me.txtConceptos2PSN = New TextBox : Fila(Me.TabPage2, Me.Label35, "Conceptos 2% S/N", Me.txtConceptos2PSN, 8, 34, 200, 560)
        Me.chkAplicaConSN = New CheckBox With {.Text = "Aplica Conceptos S/N", .Location = New Point(208, 60), .AutoSize = True}
        Me.TabPage2.Controls.Add(Me.chkAplicaConSN)
        Me.txtNoPagaFondoPuesto = New TextBox : Fila(Me.TabPage2, Me.Label21, "No Paga Fondo (Puestos)", Me.txtNoPagaFondoPuesto, 8, 86, 200, 560)
        Me.txtNoPagaFondoDepto = New TextBox : Fila(Me.TabPage2, Me.Label20, "No Paga Fondo (Deptos)", Me.txtNoPagaFondoDepto, 8, 112, 200, 560)
        Me.txtNoPagaPrimaDominicalPuesto = New TextBox : Fila(Me.TabPage2, Me.Label41, "No Paga Prima Dom. (Puestos)", Me.txtNoPagaPrimaDominicalPuesto, 8, 138, 200, 560)
        Me.txtNoPagaPrimaDominicalDepto = New TextBox : Fila(Me.TabPage2, Me.Label42, "No Paga Prima Dom. (Deptos)", Me.txtNoPagaPrimaDominicalDepto, 8, 164, 200, 560)
        Me.txtNoPagaPrimaDominicalTipoTrabajador = New TextBox : Fila(Me.TabPage2, Me.Label43, "No Paga Prima Dom. (Tipo Trab.)", Me.txtNoPagaPrimaDominicalTipoTrabajador, 8, 190, 200, 560)
        Me.txtConceptosIETU = New TextBox : Fila(Me.TabPage2, Me.Label44, "Conceptos IETU", Me.txtConceptosIETU, 8, 216, 200, 560)
        Me.txtValorIETU = New TextBox : Fila(Me.TabPage2, Me.Label49, "Valor IETU", Me.txtValorIETU, 8, 242, 200)

        ' Otros: formulario, cortes, pagos, prima vacacional, proyección de ISR, PTU y finiquitos.
        Me.txtFormulario = New TextBox : Fila(Me.TabPage3, Me.Label45, "Formulario", Me.txtFormulario, 8, 8, 150, 120)
        Me.txtTipoCambio = New TextBox With {.Text = "0"} : Fila(Me.TabPage3, Me.Label46, "Tipo de Cambio", Me.txtTipoCambio, 8, 34)
        Me.txtDiasProyecta = New TextBox With {.Text = "30.4166"} : Fila(Me.TabPage3, Me.Label50, "Dias Proyecta", Me.txtDiasProyecta, 8, 60)
        Me.txtDiasAplicar = New TextBox : Fila(Me.TabPage3, Me.Label51, "Dias Aplicar", Me.txtDiasAplicar, 8, 86)
        Me.txtTipoTrabajador = New TextBox : Fila(Me.TabPage3, Me.Label53, "Tipo Trabajador", Me.txtTipoTrabajador, 8, 112)
        Me.cmbISPTproy = Combo(Nothing) : Fila(Me.TabPage3, Me.Label54, "ISPT Proyecta Periodo", Me.cmbISPTproy, 8, 138, 150, 220)
        Me.cmbComplementoPTU = Combo(NoSi) : Fila(Me.TabPage3, Me.Label55, "Complemento PTU", Me.cmbComplementoPTU, 8, 164)
        Me.txtComplementoImporte = New TextBox With {.Text = "0", .Location = New Point(252, 164), .Size = New Size(80, 20)}
        Me.TabPage3.Controls.Add(Me.txtComplementoImporte)
        Me.txtPremioPunt = New TextBox : Fila(Me.TabPage3, Me.Label57, "Trab. Premio Puntualidad", Me.txtPremioPunt, 8, 190)
        Me.txtPremioAsis = New TextBox : Fila(Me.TabPage3, Me.Label48, "Trab. Premio Asistencia", Me.txtPremioAsis, 8, 216)
        Me.GroupBox1 = Grupo(Me.TabPage3, "Tipo de Corte", 400, 8, 392, 102)
        Me.cmbAusentismos = Combo({"A", "C"}) : Fila(Me.GroupBox1, Me.Label37, "Ausentismos", Me.cmbAusentismos, 8, 20)
        Me.cmbVacaciones = Combo({"A", "C"}) : Fila(Me.GroupBox1, Me.Label38, "Vacaciones", Me.cmbVacaciones, 8, 46)
        Me.cmbIncapacidades = Combo({"A", "C"}) : Fila(Me.GroupBox1, Me.Label39, "Incapacidades", Me.cmbIncapacidades, 8, 72)
        Me.GroupBox2 = Grupo(Me.TabPage3, "Pagos", 400, 114, 392, 102)
        Me.cmbPagoConfianza = Combo(NoSi) : Fila(Me.GroupBox2, Me.Label40, "Pago Confianza", Me.cmbPagoConfianza, 8, 20)
        Me.cmbPagoSindicalizado = Combo(NoSi) : Fila(Me.GroupBox2, Me.Label60, "Pago Sindicalizado", Me.cmbPagoSindicalizado, 8, 46)
        Me.cmbPagoVigencia = Combo({"SI", "NO"}) : Fila(Me.GroupBox2, Me.Label52, "Pago Vigencia", Me.cmbPagoVigencia, 8, 72)
        Me.GroupBox5 = Grupo(Me.TabPage3, "Prima Vacacional", 400, 220, 392, 76)
        Me.cmbTipoPrimaVacacional = Combo({"P", "A", "C"}) : Fila(Me.GroupBox5, Me.Label47, "Tipo", Me.cmbTipoPrimaVacacional, 8, 20)
        Me.cmbFPPrima = Combo({"PA", "IM", "FM"}) : Fila(Me.GroupBox5, Me.Label67, "Frecuencia", Me.cmbFPPrima, 8, 46)
        ' La carga no le da índice: empieza en PA, la frecuencia que toma CLS_PARAMETROS cuando no hay otra.
        Me.cmbFPPrima.SelectedIndex = 0
        Me.GroupBox7 = Grupo(Me.TabPage3, "Contratos", 400, 300, 192, 50)
        Me.cmbTipoContrato = Combo({"Todos", "Eventual", "Permanente"}) : Fila(Me.GroupBox7, Me.Label75, "Tipo", Me.cmbTipoContrato, 8, 20, 50)
        Me.GroupBox8 = Grupo(Me.TabPage3, "Finiquitos", 600, 300, 192, 50)
        Me.cmbFiniBaja = Combo(NoSi) : Fila(Me.GroupBox8, Me.Label76, "Finiquito Baja", Me.cmbFiniBaja, 8, 20, 90)

        ' Proyección (sólo con parámetros de proyección): nómina, staffing, días, aumentos y UMA del ejercicio.
        Me.gbProyeccion = Grupo(Me.TabPage4, "Proyeccion", 8, 8, 784, 210)
        Me.cmbNomina = Combo(Nothing) : Fila(Me.gbProyeccion, Me.Label73, "Nomina", Me.cmbNomina, 8, 20, 150, 220)
        Me.chkStaffing = New CheckBox With {.Text = "Aplica Staffing", .Location = New Point(8, 48), .AutoSize = True}
        Me.gbProyeccion.Controls.Add(Me.chkStaffing)
        Me.ndStaffing = New NumericUpDown With {.Minimum = 0, .Maximum = 100} : Fila(Me.gbProyeccion, Me.Label69, "Valor Staffing", Me.ndStaffing, 200, 48, 90)
        Me.ndDias = New NumericUpDown With {.Minimum = 1, .Maximum = 31} : Fila(Me.gbProyeccion, Me.Label70, "Dias Pago", Me.ndDias, 8, 76)
        Me.cmbPersonal = Combo({"TODOS", "CONFIANZA", "SINDICALIZADO"}) : Fila(Me.gbProyeccion, Me.Label71, "Personal", Me.cmbPersonal, 8, 102, 150, 140)
        Me.txtSalMin = New TextBox : Fila(Me.gbProyeccion, Me.Label72, "Salario Minimo", Me.txtSalMin, 8, 128)
        Me.txtAumento = New TextBox With {.Text = "0"} : Fila(Me.gbProyeccion, Me.Label74, "Aumento Sueldo %", Me.txtAumento, 8, 154)
        Me.chkAplicaUMA = New CheckBox With {.Text = "Aplica UMA", .Location = New Point(400, 76), .AutoSize = True}
        Me.gbProyeccion.Controls.Add(Me.chkAplicaUMA)
        Me.GroupBox6 = Grupo(Me.gbProyeccion, "UMA", 400, 100, 260, 50)
        Me.txtAumentoUMA = New TextBox With {.Text = "0"} : Fila(Me.GroupBox6, New Label, "Aumento UMA %", Me.txtAumentoUMA, 8, 20, 110)

        Me.Panel3 = New Panel With {.BorderStyle = BorderStyle.FixedSingle, .Location = New Point(608, 536), .Size = New Size(208, 44)}
        Me.btnGrabar = New Button With {.Text = "&Grabar", .Location = New Point(6, 5), .Size = New Size(94, 32)}
        Me.btnCancelar = New Button With {.Text = "&Cancelar", .Location = New Point(106, 5), .Size = New Size(94, 32)}
        Me.Panel3.Controls.AddRange(New Control() {Me.btnGrabar, Me.btnCancelar})
        Me.sbpEsc = New StatusBarPanel With {.Text = "<Esc> Menú anterior", .AutoSize = StatusBarPanelAutoSize.Contents}
        Me.sbpMensaje = New StatusBarPanel With {.AutoSize = StatusBarPanelAutoSize.Spring}
        Me.staBar = New StatusBar With {.ShowPanels = True, .SizingGrip = False}
        Me.staBar.Panels.AddRange(New StatusBarPanel() {Me.sbpEsc, Me.sbpMensaje})
        Me.Controls.AddRange(New Control() {Me.Panel4, Me.pnlLlave, Me.TabControl1, Me.Panel3, Me.staBar})
        Me.ClientSize = New Size(824, 610)
        Me.KeyPreview = True
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "NC410012"
        Me.Text = "NC410012"
    End Sub

    ''' <summary>Un combo de lista fija (Opciones Nothing: lo llena un catálogo).</summary>
    Private Shared Function Combo(ByVal Opciones() As Object) As ComboBox
        Dim cmb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        If Opciones IsNot Nothing Then cmb.Items.AddRange(Opciones)
        Return cmb
    End Function

    Private Shared Function Grupo(ByVal Padre As Control, ByVal Texto As String, ByVal x As Integer, ByVal y As Integer, ByVal Ancho As Integer, ByVal Alto As Integer) As GroupBox
        Dim gb As New GroupBox With {.Text = Texto, .Location = New Point(x, y), .Size = New Size(Ancho, Alto)}
        Padre.Controls.Add(gb)
        Return gb
    End Function

    ''' <summary>Pone en Padre la etiqueta (la crea si es Nothing) con su texto y, a su derecha, el campo.</summary>
    Private Sub Fila(ByVal Padre As Control, ByRef Etiqueta As Label, ByVal Texto As String, ByVal Campo As Control,
                     ByVal x As Integer, ByVal y As Integer, Optional ByVal AnchoEtiqueta As Integer = 150, Optional ByVal AnchoCampo As Integer = 80)
        If Etiqueta Is Nothing Then Etiqueta = New Label
        Etiqueta.Text = Texto
        Etiqueta.Location = New Point(x, y + 3)
        Etiqueta.Size = New Size(AnchoEtiqueta - 4, 16)
        Campo.Location = New Point(x + AnchoEtiqueta, y)
        Campo.Size = New Size(AnchoCampo, 20)
        Padre.Controls.Add(Etiqueta)
        Padre.Controls.Add(Campo)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents btnGrabar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents staBar As System.Windows.Forms.StatusBar
    Friend WithEvents sbpEsc As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpMensaje As System.Windows.Forms.StatusBarPanel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txt2pSn As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtPolizaInfonavit As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cmbDestoComedor As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPrimaDomAuto As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtPremioAsistenciaCc As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsistenciaPc As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsistenciaCs As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioAsistenciaPs As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtPremioPuntualidadCc As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioPuntualidadPc As System.Windows.Forms.TextBox
    Friend WithEvents txtPremioPuntualidadCs As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents txtFondoAhorroCc As System.Windows.Forms.TextBox
    Friend WithEvents txtFondoAhorroCs As System.Windows.Forms.TextBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSeguroVidaSindicato As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents txtAlimentos As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents txtCuartosExtras As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtFactorSubcidio As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtPremioPuntualidadPs As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtPrimaDominical As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtValesDespensaCc As System.Windows.Forms.TextBox
    Friend WithEvents txtValesDespensaPc As System.Windows.Forms.TextBox
    Friend WithEvents txtValesDespensaCs As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtValesDespensaPs As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class
End Namespace
