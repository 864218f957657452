' Shows the field properties of one schema in a read-only grid, lets the user open the selected
' row in an NR160013-launched NR160014 dialog, and saves a count of blank fields for the schema.
' IdEsquema and Campos_Blancos are set by the caller before the form loads. Load builds the grid's
' column styles first and then calls CargaDatos, which fetches the rows and binds them. Both the
' edit dialog and the update button call CargaDatos again afterwards, so the grid and the numeric
' control are refreshed from the catalog after each change.
Imports LORVAVEX.ESPIRIT

Namespace ESPIRIT.REPRH
Public Class NR160013
    Public Property Descripcion() As String
        Get
            Return _descripcion
        End Get
        Set(ByVal Value As String)
            _descripcion = Value
        End Set
    End Property
    Dim _descripcion As String

    ''' <summary>
    ''' Identifies the schema whose field properties are read and whose blank-field count is
    ''' written.
    ''' </summary>
    Public Property IdEsquema() As Integer
        Get
            Return _idEsquema
        End Get
        Set(ByVal Value As Integer)
            _idEsquema = Value
        End Set
    End Property
    Dim _idEsquema As Integer
    ''' <summary>
    ''' Starting value for NumBlancos, used only when greater than zero.
    ''' </summary>
    Public Property Campos_Blancos() As Integer
        Get
            Return _campos_blancos
        End Get
        Set(ByVal Value As Integer)
            _campos_blancos = Value
        End Set
    End Property
    Dim _campos_blancos As Integer
    ''' <summary>
    ''' Last table fetched for the schema, bound as the grid's data source.
    ''' </summary>
    Dim dtCAMPOS As DataTable

    Private Sub NR160013_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Column styles are added before CargaDatos binds data, so the columns exist when the grid
        ' fills.
        SetTableStyle_()
        CargaDatos()
    End Sub
    Private Sub CargaDatos()
        ' A value of 0 or less leaves the control's current value untouched; for example, 3 sets
        ' the control to 3.
        Me.NumBlancos.Value = IIf(_campos_blancos > 0, _campos_blancos, Me.NumBlancos.Value)

        dtCAMPOS = CLS_CATALOGOS.GetEsquemasPropiedadesCampos(IdEsquema)

        ' Editing needs a current row, so the button is enabled only when at least one row came
        ' back, and the first row is selected.
        If Not dtCAMPOS Is Nothing AndAlso dtCAMPOS.Rows.Count > 0 Then

            Me.btnEditar.Enabled = True
            dgDatos.DataSource = dtCAMPOS
            dgDatos.Select(0)

        Else

            Me.btnEditar.Enabled = False

        End If
    End Sub
    Private Sub NR160013_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus to the next control the same way Tab does.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click

    End Sub
#Region "PROPIETARIOS"
    Private Sub SetTableStyle_()
        Dim textCol As DataGridTextBoxColumn = New DataGridTextBoxColumn
        Try

            ' Assumes the grid already holds a table style at index 0; if it does not, the
            ' exception is caught and shown in a message box.
            Dim ts As DataGridTableStyle = dgDatos.TableStyles(0)

            textCol = New DataGridTextBoxColumn()
            textCol.MappingName = "ID"
            textCol.HeaderText = "ID"
            ' A width of 0 hides the ID column while keeping it mapped, so each row still carries
            ' its ID.
            textCol.Width = 0
            textCol.NullText = ""
            ts.GridColumnStyles.Add(textCol)

            textCol = New DataGridTextBoxColumn()
            textCol.MappingName = "ORDEN"
            textCol.HeaderText = "Orden"
            textCol.Alignment = HorizontalAlignment.Left
            textCol.Width = 60
            textCol.NullText = ""
            ts.GridColumnStyles.Add(textCol)

            textCol = New DataGridTextBoxColumn()
            textCol.MappingName = "CAMPO"
            textCol.HeaderText = "Campo Sistema"
            textCol.Alignment = HorizontalAlignment.Left
            textCol.Width = 200
            textCol.NullText = ""
            ts.GridColumnStyles.Add(textCol)

            textCol = New DataGridTextBoxColumn()
            textCol.MappingName = "ALIAS"
            textCol.HeaderText = "Alias"
            textCol.Alignment = HorizontalAlignment.Left
            textCol.Width = 200
            textCol.NullText = ""
            ts.GridColumnStyles.Add(textCol)

            textCol = New DataGridTextBoxColumn()
            textCol.MappingName = "FORMATO_TXT"
            textCol.HeaderText = "Texto"
            textCol.Alignment = HorizontalAlignment.Left
            textCol.Width = 60
            textCol.NullText = ""
            ts.GridColumnStyles.Add(textCol)

            ' The grid is read-only and unsorted, so rows stay in the bound table's order.
            ts.ReadOnly = True
            ts.AllowSorting = False
            ts.RowHeadersVisible = False
            ts.AllowSorting = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
#End Region

    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged
        ' Whichever cell is clicked, the current cell moves back to column 0 of the same row and
        ' the whole row is selected, so the grid works as a row picker.
        Dim myCell As New DataGridCell()
        With myCell
            .RowNumber = dgDatos.CurrentRowIndex
            .ColumnNumber = 0
        End With
        dgDatos.CurrentCell = myCell
        dgDatos.Select(myCell.RowNumber)
    End Sub

    Private Sub btnEditar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditar.Click
        Try
            Dim dt As DataTable = dgDatos.DataSource
            Dim dr As DataRow
            Dim bmBase As BindingManagerBase
            Dim Id As Integer
            Dim Orden As Integer
            Dim Campo As String
            Dim Alias_ As String
            Dim FrmTxt As String

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' The binding manager's Current gives the row under the grid's cursor as a
                ' DataRowView.
                bmBase = dgDatos.BindingContext(dgDatos.DataSource, dgDatos.DataMember)
                dr = CType(bmBase.Current, DataRowView).Row
                ' Val turns numeric text into a number; text that is not numeric gives 0.
                Id = Val(dr("ID"))
                Orden = Val(dr("ORDEN"))
                Campo = dr("CAMPO").ToString()
                Alias_ = dr("ALIAS").ToString()
                FrmTxt = dr("FORMATO_TXT").ToString()
            End If
            ' NR160014
            Dim f As New NR160014
            ' Values are trimmed before they are passed, and the dialog is shown modally and
            ' disposed before the grid reloads.
            f.Id = Id
            f.Orden = Orden
            f.Campo = Campo.Trim
            f.Alais = Alias_.Trim
            f.FrmTxt = FrmTxt.Trim
            f.ShowDialog()
            f.Dispose()

            CargaDatos()

        Catch ex As Exception
            MessageBox.Show("btnExportar_Click : " & ex.Message)
        End Try
    End Sub

    Private Sub btnActualizar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActualizar.Click
        ' The field is updated first; otherwise CargaDatos would put the old positive count back
        ' into the control.
        _campos_blancos = Me.NumBlancos.Value
        CLS_CATALOGOS.ActualizaEsquemasPropiedadesCamposBlancos(IdEsquema, Me.NumBlancos.Value)
        CargaDatos()
    End Sub
End Class
End Namespace
