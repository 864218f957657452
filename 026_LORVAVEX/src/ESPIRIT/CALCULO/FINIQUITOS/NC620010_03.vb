' Captura de un concepto del finiquito, el diálogo que abre "Agregar concepto" de NC620010_01 con la tabla de
' conceptos de su rejilla (Conceptos), el finiquito (IdFin) y el trabajador (ClaveTrab). Agrega o cambia un solo
' renglón de esa tabla, marcado como capturado: NC620010_01 toma el primer renglón cambiado (GetChanges) y lo pasa a
' los conceptos del finiquito. Los conceptos son las percepciones y deducciones del catálogo (CLS_CATALOGOS).

Namespace ESPIRIT.CALCULO.FINIQUITOS
    Public Class NC620010_03

#Region "Declaraciones"

        Private _Conceptos As DataTable
        Private _IdFin As Integer
        Private _ClaveTrab As String = String.Empty

#End Region

        Public Sub New()
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

        End Sub

#Region "Propiedades"

        ''' <summary>
        ''' La tabla de la rejilla de conceptos (CLAVE_CONCEPTO, descripcion, captura, cap1..cap3, total, exento,
        ''' gravado, capturado, orden).
        ''' </summary>
        Public Property Conceptos() As DataTable
            Get
                Return _Conceptos
            End Get
            Set(ByVal Value As DataTable)
                _Conceptos = Value
            End Set
        End Property

        Public Property IdFin() As Integer
            Get
                Return _IdFin
            End Get
            Set(ByVal Value As Integer)
                _IdFin = Value
            End Set
        End Property

        Public Property ClaveTrab() As String
            Get
                Return _ClaveTrab
            End Get
            Set(ByVal Value As String)
                _ClaveTrab = Value
            End Set
        End Property

#End Region

#Region "Eventos CONTROLES"

        Private Sub NC620010_03_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Try
                Dim dt As DataTable = CLS_CATALOGOS.GetCatalogoConceptos()
                If dt IsNot Nothing Then
                    ' Sólo percepciones y deducciones se capturan.
                    dt.DefaultView.RowFilter = "tipo IN ('P','D')"
                    dt.Columns.Add("clave_nombre", GetType(String), "TRIM(CLAVE_CONCEPTO) + ' - ' + descripcion")
                    With cmbConcepto
                        .DataSource = dt.DefaultView
                        .DisplayMember = "clave_nombre"
                        .ValueMember = "CLAVE_CONCEPTO"
                    End With
                End If
            Catch ex As Exception
                MessageBox.Show("NC620010_03_Load : " & ex.Message)
            End Try

        End Sub

        Private Sub NC620010_03_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

            If e.KeyCode = Keys.Enter Then
                ProcessTabKey(True)
            End If

        End Sub

        Private Sub cmbConcepto_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbConcepto.SelectedIndexChanged

            ' Un concepto que ya está en el finiquito muestra lo que tiene capturado; uno nuevo parte de cero.
            If _Conceptos Is Nothing OrElse cmbConcepto.SelectedValue Is Nothing Then Exit Sub
            Dim dr() As DataRow = _Conceptos.Select("CLAVE_CONCEPTO='" & CStr(cmbConcepto.SelectedValue).Trim.Replace("'", "''") & "'")
            txtCap1.Text = "0"
            txtCap2.Text = "0"
            txtCap3.Text = "0"
            If dr.Length > 0 Then
                txtCap1.Text = CStr(IIf(IsDBNull(dr(0)("cap1")), 0, dr(0)("cap1")))
                txtCap2.Text = CStr(IIf(IsDBNull(dr(0)("cap2")), 0, dr(0)("cap2")))
                txtCap3.Text = CStr(IIf(IsDBNull(dr(0)("cap3")), 0, dr(0)("cap3")))
            End If

        End Sub

        Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

            Try
                If cmbConcepto.SelectedValue Is Nothing Then
                    MessageBox.Show("Seleccione un concepto", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    cmbConcepto.Focus()
                    Exit Sub
                End If

                Dim clave As String = CStr(cmbConcepto.SelectedValue).Trim
                Dim dr As DataRow
                Dim drs() As DataRow = _Conceptos.Select("CLAVE_CONCEPTO='" & clave.Replace("'", "''") & "'")

                If drs.Length > 0 Then
                    dr = drs(0)
                Else
                    dr = _Conceptos.NewRow
                    dr("ID") = 0
                    dr("CLAVE_CONCEPTO") = clave
                    dr("descripcion") = CType(cmbConcepto.SelectedItem, DataRowView)("descripcion")
                    ' La tabla de la requisición (NC660010_01) no lleva exento ni gravado.
                    For Each columna As String In New String() {"total", "exento", "gravado"}
                        If _Conceptos.Columns.Contains(columna) Then dr(columna) = 0
                    Next
                    dr("orden") = _Conceptos.Rows.Count + 1
                End If

                dr("cap1") = Val(txtCap1.Text)
                dr("cap2") = Val(txtCap2.Text)
                dr("cap3") = Val(txtCap3.Text)
                dr("capturado") = True
                If _Conceptos.Columns.Contains("captura") Then dr("captura") = "CAPTURADO"

                If dr.RowState = DataRowState.Detached Then _Conceptos.Rows.Add(dr)

                Me.DialogResult = DialogResult.OK
                Me.Close()

            Catch ex As Exception
                MessageBox.Show("btnAceptar_Click : " & ex.Message)
            End Try

        End Sub

        Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

            Me.Close()

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Captura de un concepto de la requisición de personal, el diálogo que abre NC660010_01 con la tabla de su
    ''' rejilla en dtConceptos: el mismo que el del finiquito.
    ''' </summary>
    Public Class NC660010_03
        Inherits NC620010_03

        Public Sub New()
            MyBase.New()
            Me.Label1.Text = "CONCEPTOS DE LA REQUISICIÓN"
        End Sub

        Public Property dtConceptos() As DataTable
            Get
                Return Me.Conceptos
            End Get
            Set(ByVal Value As DataTable)
                Me.Conceptos = Value
            End Set
        End Property

    End Class
End Namespace
