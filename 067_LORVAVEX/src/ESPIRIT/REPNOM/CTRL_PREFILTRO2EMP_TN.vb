Namespace ESPIRIT.REPNOM
''' <summary>
''' El prefiltro por empresa de 068 como lo usan las pantallas de REPNOM: con el tipo de personal (saldos de préstamos,
''' NR9S0010) y con sus combos de empresa y agrupación y la lista de conceptos a la vista (en 068 son Friend).
''' </summary>
Public Class CTRL_PREFILTRO2EMP
    Inherits Global.LORVAVEX.ESPIRIT.REPORTES.CTRL_PREFILTRO2EMP

    Public cmbPersonal As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
    Protected pnlNomina As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 30}

    Public Sub New()
        MyBase.New()
        cmbPersonal.Items.AddRange(New Object() {"Personal", "Practicantes", "", "Todos"})
        pnlNomina.Controls.AddRange(New Control() {New Label With {.Text = "Personal", .AutoSize = True}, cmbPersonal})
        Me.Controls.Add(pnlNomina)
        Me.Height += pnlNomina.Height
    End Sub

    Public Shadows ReadOnly Property cmbAgrupacion As ComboBox
        Get
            Return CType(Me.Controls.Find("cmbAgrupacion", True)(0), ComboBox)
        End Get
    End Property

    Public Shadows ReadOnly Property cmbEmpresa As ComboBox
        Get
            Return CType(Me.Controls.Find("cmbEmpresa", True)(0), ComboBox)
        End Get
    End Property

    Public Shadows ReadOnly Property chklConceptos As CheckedListBox
        Get
            Return CType(Me.Controls.Find("chklConceptos", True)(0), CheckedListBox)
        End Get
    End Property
End Class

''' <summary>
''' Prefiltro por empresa con tipo de nómina y periodo: amarre (NR7A0010) y egresos (NR9J0012).
''' El tipo de nómina se carga al elegir la empresa y los periodos al elegir el tipo de nómina.
''' </summary>
Public Class CTRL_PREFILTRO2EMP_TN
    Inherits CTRL_PREFILTRO2EMP

    Public WithEvents cmbTipoNomina As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
    Public WithEvents cmbPeriodos As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Public cmbImportes As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160}

    ''' <summary>Campo del reporte con la clave de tipo de nómina (p. ej. "{spAmarreDeNomina;1.NOMINA}").</summary>
    Public Property campoTipoNomina As String = ""
    ''' <summary>"N" nómina o "F" finiquitos.</summary>
    Public Property OperacionNF As String = "N"

    Public Sub New()
        MyBase.New()
        cmbImportes.Items.AddRange(New Object() {"Todos los importes", "Sólo con importe", "Sólo en ceros"})
        cmbImportes.SelectedIndex = 0
        pnlNomina.Controls.Clear()
        pnlNomina.Controls.AddRange(New Control() {New Label With {.Text = "Tipo de nómina", .AutoSize = True}, cmbTipoNomina,
                                                   New Label With {.Text = "Periodo", .AutoSize = True}, cmbPeriodos, cmbImportes})
        AddHandler cmbEmpresa.SelectedValueChanged, AddressOf CargaTiposNomina_
    End Sub

    Public ReadOnly Property campoPeriodo As String
        Get
            Return cmbPeriodos.Text
        End Get
    End Property

    Public ReadOnly Property campoOperacion As String
        Get
            Return OperacionNF
        End Get
    End Property

    Public ReadOnly Property campoNominaActual As String
        Get
            Return CStr(cmbTipoNomina.SelectedValue)
        End Get
    End Property

    ''' <summary>
    ''' El filtro de 068 más el tipo de nómina elegido, sobre campoTipoNomina.
    ''' </summary>
    Public Shadows ReadOnly Property Filtro As String
        Get
            Dim Cadena As String = MyBase.Filtro
            If campoTipoNomina <> "" AndAlso cmbTipoNomina.SelectedValue IsNot Nothing Then
                Cadena = Cadena & IIf(Cadena.Trim = "", "", " And ") & campoTipoNomina & " = '" & CStr(cmbTipoNomina.SelectedValue).Trim & "'"
            End If
            Return Cadena
        End Get
    End Property

    ' La empresa queda elegida al cargar el control (CTRL_PREFILTRO2EMP), sin que cambie su índice: sus tipos de nómina
    ' se cargan entonces.
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        CargaTiposNomina_(Me, e)
    End Sub

    Private Sub CargaTiposNomina_(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If cmbEmpresa.SelectedValue Is Nothing OrElse TypeOf cmbEmpresa.SelectedValue Is DataRowView Then Exit Sub
            cmbTipoNomina.DataSource = CLS_CATALOGOS.GetCatalogoTiposNominaPfl(gUSUARIO.Login, CStr(cmbEmpresa.SelectedValue))
            cmbTipoNomina.DisplayMember = "descripcion"
            cmbTipoNomina.ValueMember = "CLAVE_NOMINA"
            cmbTipoNomina_SelectedIndexChanged(cmbTipoNomina, e)
        Catch ex As Exception
            MessageBox.Show("CargaTiposNomina_ : " & ex.Message)
        End Try
    End Sub

    Private Sub cmbTipoNomina_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbTipoNomina.SelectedIndexChanged
        Try
            If cmbTipoNomina.SelectedValue Is Nothing OrElse TypeOf cmbTipoNomina.SelectedValue Is DataRowView Then Exit Sub
            cmbPeriodos.DataSource = CLS_CATALOGOS.GetPeriodosByTipoNomina(CStr(cmbTipoNomina.SelectedValue))
            cmbPeriodos.DisplayMember = "CLAVE_PERIODO"
        Catch ex As Exception
            MessageBox.Show("cmbTipoNomina_SelectedIndexChanged : " & ex.Message)
        End Try
    End Sub
End Class

''' <summary>
''' Prefiltro de netos a pagar (NR750010): además, banco, forma de pago, importes, orden y, en finiquitos, estado y fechas.
''' </summary>
Public Class CTRL_PREFILTRO2EMP_TN2
    Inherits CTRL_PREFILTRO2EMP_TN

    Public pnlFiniquitos As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 30}
    Public cmbEstadoFin As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Public dtpFechaIni As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Public dtpFechaFin As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Width = 100}
    Public cmbOrden As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Private cmbFormaPago As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
    Private txtBanco As New TextBox With {.Width = 60}
    Private txtMenoresA As New TextBox With {.Width = 70, .Text = "0"}
    Private chkNegativos As New CheckBox With {.Text = "Sólo negativos", .AutoSize = True}

    ''' <summary>Campo del banco para FiltroBanco (p. ej. "CLAVE_SAT").</summary>
    Public Property campoBanco As String = ""

    Public Sub New()
        MyBase.New()
        cmbEstadoFin.Items.AddRange(New Object() {"Todos", "Pendientes", "Pagados"})
        cmbOrden.Items.AddRange(New Object() {"Clave", "Nombre"})
        cmbOrden.SelectedIndex = 0
        cmbFormaPago.Items.AddRange(New Object() {"Todas", "Depósito", "Cheque", "Efectivo"})
        cmbFormaPago.SelectedIndex = 0
        pnlNomina.Controls.AddRange(New Control() {New Label With {.Text = "Orden", .AutoSize = True}, cmbOrden,
                                                   New Label With {.Text = "Pago", .AutoSize = True}, cmbFormaPago,
                                                   New Label With {.Text = "Banco", .AutoSize = True}, txtBanco,
                                                   New Label With {.Text = "Menores a", .AutoSize = True}, txtMenoresA, chkNegativos})
        pnlNomina.Height = 60
        pnlFiniquitos.Controls.AddRange(New Control() {New Label With {.Text = "Estado", .AutoSize = True}, cmbEstadoFin,
                                                       New Label With {.Text = "Del", .AutoSize = True}, dtpFechaIni,
                                                       New Label With {.Text = "Al", .AutoSize = True}, dtpFechaFin})
        Me.Controls.Add(pnlFiniquitos)
        Me.Height += 30 + pnlFiniquitos.Height
    End Sub

    Public ReadOnly Property FiltroBanco As String
        Get
            If txtBanco.Text.Trim = "" Then Return ""
            Return " And " & campoBanco & " = '" & txtBanco.Text.Trim & "'"
        End Get
    End Property

    Public ReadOnly Property FormadePago As Integer
        Get
            Return cmbFormaPago.SelectedIndex
        End Get
    End Property

    Public ReadOnly Property ImportesMenoresA As Double
        Get
            Return Val(txtMenoresA.Text)
        End Get
    End Property

    Public ReadOnly Property ImportesNegativos As String
        Get
            Return IIf(chkNegativos.Checked, "SI", "NO")
        End Get
    End Property
End Class

''' <summary>
''' Prefiltro del reporte por conceptos (NR790011): además, conceptos, nivel de agrupación, orden y ver capturas.
''' </summary>
Public Class CTRL_PREFILTRO2EMP_TN3
    Inherits CTRL_PREFILTRO2EMP_TN

    Public cmbNivel As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
    Public cmbOrden As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 120}
    Public ckbVerCapturas As New CheckBox With {.Text = "Ver capturas", .AutoSize = True}
    ''' <summary>Los conceptos de nómina del reporte (todos marcados al cargar).</summary>
    Public chklConceptosNomina As New CheckedListBox With {.Width = 260, .Height = 56, .CheckOnClick = True}

    ''' <summary>Campo de la clave de concepto para FiltroConceptos.</summary>
    Public Property campoConceptos As String = ""

    Public Sub New()
        MyBase.New()
        cmbNivel.Items.AddRange(New Object() {"CLAVE_SUCURSAL", "CLAVE_COMPANIA"})
        cmbNivel.SelectedIndex = 0
        cmbOrden.Items.AddRange(New Object() {"Clave", "Nombre"})
        cmbOrden.SelectedIndex = 0
        pnlNomina.Controls.AddRange(New Control() {New Label With {.Text = "Nivel", .AutoSize = True}, cmbNivel,
                                                   New Label With {.Text = "Orden", .AutoSize = True}, cmbOrden, ckbVerCapturas,
                                                   New Label With {.Text = "Conceptos", .AutoSize = True}, chklConceptosNomina})
        pnlNomina.Height = 120
        Me.Height += 90
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        chklConceptosNomina.DataSource = CLS_CATALOGOS.GetCatalogoConceptosPDC("", "", "")
        chklConceptosNomina.DisplayMember = "clave_nombre"
        chklConceptosNomina.ValueMember = "CLAVE_CONCEPTO"
        CheckListItems_(chklConceptosNomina)
    End Sub

    ''' <summary>
    ''' Los conceptos marcados, como "And [campoConceptos] in (...)" (la pantalla cambia los corchetes).
    ''' </summary>
    Public ReadOnly Property FiltroConceptos As String
        Get
            Return armaCadenaSQL(chklConceptosNomina, campoConceptos, "[", "]")
        End Get
    End Property
End Class
End Namespace
