' Alta y cambio de un tipo de finiquito (dbENC199), el diálogo que abren Nuevo y Editar de NC600010 con
' Operacion "A" / "E" y CveTipo. Sus campos son las columnas que NC600010 muestra (MOD_FUNCIONES.GetTipoFiniquitos) y
' las reglas que lee CLS_FINIQUITO.GetConfiguracionFiniquito; el folio sale del bloque 199 como el de las causas
' (NC610010_01, bloque 200).
Imports System.Data.SqlClient

Namespace ESPIRIT.CALCULO.FINIQUITOS
    Public Class NC600010_01

#Region "Declaraciones"

        ''' <summary>
        ''' Any value other than "E" is treated as an insert, because both ValidaCampos_ and
        ''' btnGrabar_Click test for "E" and nothing else.
        ''' </summary>
        Private _Operacion As String = "A"
        ''' <summary>
        ''' Read only by LoadTipoFiniquito_, which runs in edit mode.
        ''' </summary>
        Private _CveTipo As String = String.Empty

#End Region

        Public Sub New()
            MyBase.New()

            'El Diseñador de Windows Forms requiere esta llamada.
            InitializeComponent()

        End Sub

#Region "Propiedades"

        ''' <summary>
        ''' "A" agrega un tipo nuevo; "E" edita el de CveTipo.
        ''' </summary>
        Public Property Operacion() As String
            Get
                Return _Operacion
            End Get
            Set(ByVal Value As String)
                _Operacion = Value
            End Set
        End Property

        Public Property CveTipo() As String
            Get
                Return _CveTipo
            End Get
            Set(ByVal Value As String)
                _CveTipo = Value
            End Set
        End Property

#End Region

#Region "Eventos CONTROLES"

        Private Sub NC600010_01_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' In add mode the fields start empty and the key stays editable.
            If _Operacion = "E" Then
                LoadTipoFiniquito_()
            End If

        End Sub

        Private Sub NC600010_01_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

            ' Enter moves focus to the next control, the same as Tab.
            If e.KeyCode = Keys.Enter Then
                ProcessTabKey(True)
            End If

        End Sub

        Private Sub btnGrabar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGrabar.Click

            Try

                ' When validation fails, ValidaCampos_ has already shown the message and set the
                ' focus, so the dialog stays open.
                If Me.ValidaCampos_() Then

                    Dim sql As String
                    ' The UPDATE finds the row by cve331 using txtClave. In edit mode that box is
                    ' read-only and filled from the loaded row, so the statement changes the
                    ' record that was loaded.
                    If _Operacion = "E" Then
                        sql = "UPDATE dbENC199 SET descripcion = @descripcion, dias_fijos = @dias_fijos, meses_fijos = @meses_fijos, " & _
                              "importe_fijo = @importe_fijo, prima_antiguedad = @prima_antiguedad, dias_var = @dias_var, " & _
                              "meses_var = @meses_var, importe_var = @importe_var WHERE cve331 = @clave"
                    Else
                        sql = "INSERT INTO dbENC199 (NUM_DOC, cve331, descripcion, dias_fijos, meses_fijos, importe_fijo, " & _
                              "prima_antiguedad, dias_var, meses_var, importe_var) VALUES (@folio, @clave, @descripcion, @dias_fijos, " & _
                              "@meses_fijos, @importe_fijo, @prima_antiguedad, @dias_var, @meses_var, @importe_var)"
                    End If

                    Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST), cmd As New SqlCommand(sql, cn)
                        cmd.Parameters.AddWithValue("@clave", Me.txtClave.Text.Trim)
                        cmd.Parameters.AddWithValue("@descripcion", Me.txtDescripcion.Text.Trim)
                        ' Val keeps only the leading numeric part and accepts only a period as the
                        ' decimal point, whatever the culture. For example, "12abc" gives 12,
                        ' "1,5" gives 1, and "abc" gives 0.
                        cmd.Parameters.AddWithValue("@dias_fijos", Val(Me.txtDiasFijos.Text))
                        cmd.Parameters.AddWithValue("@meses_fijos", Val(Me.txtMesesFijos.Text))
                        cmd.Parameters.AddWithValue("@importe_fijo", Val(Me.txtImporteFijo.Text))
                        cmd.Parameters.AddWithValue("@prima_antiguedad", Val(Me.txtPrimaAntiguedad.Text))
                        cmd.Parameters.AddWithValue("@dias_var", Val(Me.txtDiasVar.Text))
                        cmd.Parameters.AddWithValue("@meses_var", Val(Me.txtMesesVar.Text))
                        cmd.Parameters.AddWithValue("@importe_var", Val(Me.txtImporteVar.Text))

                        ' The block counter is advanced before the INSERT runs. If the INSERT
                        ' fails, the counter stays advanced and that folio is never used.
                        If _Operacion <> "E" Then
                            ' Como en NC610010_01: el folio del bloque avanza antes de grabar.
                            Dim iFolio As Integer = CInt(GetNextFolioBloque_(199))
                            SetNextFolioBloque_(199, iFolio + 1)
                            cmd.Parameters.AddWithValue("@folio", iFolio)
                        End If

                        cn.Open()
                        cmd.ExecuteNonQuery()
                    End Using

                    MessageBox.Show("Información actualizada", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    ' The dialog closes only after a successful save. Errors are shown and the
                    ' dialog stays open.
                    Me.Close()

                End If

            Catch Ex As Exception
                MessageBox.Show("btnGrabar_Click : " & Ex.Message)
            End Try

        End Sub

        Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click

            Me.Close()

        End Sub

#End Region

#Region "Métodos"

        Private Sub LoadTipoFiniquito_()
            Try

                Dim dt As DataTable = MOD_FUNCIONES.GetTipoFiniquitos(_CveTipo.Trim)
                If dt Is Nothing Then Exit Sub

                ' The table is still filtered by exact key, and single quotes are doubled for the
                ' filter expression. For example, O'NEIL becomes 'O''NEIL'.
                Dim drfound() As DataRow = dt.Select("CLAVE_FINIQUITO='" & Replace(_CveTipo.Trim, "'", "''") & "'")
                If drfound.Length > 0 Then
                    With drfound(0)
                        ' The key is locked so an edit cannot change the value used in the
                        ' UPDATE's WHERE clause.
                        Me.txtClave.ReadOnly = True
                        Me.txtClave.Text = Trim(CStr(.Item("CLAVE_FINIQUITO")))
                        Me.txtDescripcion.Text = Trim(CStr(.Item("descripcion")))
                        ' A DBNull in any of these columns makes CStr throw. The Catch then
                        ' reports it, and the remaining fields stay blank.
                        Me.txtDiasFijos.Text = CStr(.Item("dias_fijos"))
                        Me.txtMesesFijos.Text = CStr(.Item("meses_fijos"))
                        Me.txtImporteFijo.Text = CStr(.Item("importe_fijo"))
                        Me.txtPrimaAntiguedad.Text = CStr(.Item("prima_antiguedad"))
                        Me.txtDiasVar.Text = CStr(.Item("dias_var"))
                        Me.txtMesesVar.Text = CStr(.Item("meses_var"))
                        Me.txtImporteVar.Text = CStr(.Item("importe_var"))
                    End With
                End If

            Catch Ex As Exception
                MessageBox.Show("LoadTipoFiniquito_ : " & Ex.Message)
            End Try

        End Sub

        Private Function ValidaCampos_() As Boolean

            ' An empty or blank key is rejected in both modes.
            If Me.txtClave.Text.Trim = String.Empty Then
                MessageBox.Show("Ingrese clave de tipo de finiquito", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.txtClave.Focus()
                Return False
            End If

            ' The duplicate check runs only when adding. DataTable.Select compares without regard
            ' to case by default, so "ab" counts as a duplicate of an existing "AB".
            If _Operacion <> "E" Then
                Dim dt As DataTable = MOD_FUNCIONES.GetTipoFiniquitos(Me.txtClave.Text.Trim)
                If dt IsNot Nothing AndAlso dt.Select("CLAVE_FINIQUITO='" & Replace(Me.txtClave.Text.Trim, "'", "''") & "'").Length > 0 Then
                    MessageBox.Show("El tipo de finiquito ya existe", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Me.txtClave.Focus()
                    Return False
                End If
            End If

            Return True

        End Function

#End Region

    End Class
End Namespace
