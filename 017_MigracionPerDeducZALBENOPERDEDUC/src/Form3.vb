''' <summary>
''' Shows the rows of a DataTable that the caller passes in through dtE in DataGrid1, with four
''' styled columns: employee key, concept key, description and error text. The caller must set dtE
''' before the form loads, because the Load handler reads its TableName and binds it to the grid.
''' Button1 only closes the form.
''' </summary>
Public Class Form3
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region
    Dim TableStyle2 As New DataGridTableStyle
    ''' <summary>
    ''' Must be assigned before the form is shown, because if it is Nothing, Load fails when it
    ''' reads dtE.TableName.
    ''' </summary>
    Public dtE As DataTable

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Forma de la tabla 
        TableStyle2.MappingName = dtE.TableName
        ' The colours and columns below apply only because the style's MappingName equals the
        ' bound table's TableName.
        TableStyle2.AlternatingBackColor = Color.GhostWhite
        TableStyle2.BackColor = Color.GhostWhite
        TableStyle2.ForeColor = Color.MidnightBlue
        TableStyle2.GridLineColor = Color.RoyalBlue
        TableStyle2.HeaderBackColor = Color.MidnightBlue
        TableStyle2.HeaderFont = New Font("Tahoma", 8, FontStyle.Bold)
        TableStyle2.HeaderForeColor = Color.Lavender
        TableStyle2.LinkColor = Color.Teal
        TableStyle2.SelectionBackColor = Color.MediumSlateBlue
        TableStyle2.SelectionForeColor = Color.White
        Dim TextCol As DataGridTextBoxColumn
        'Clave empleado
        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "Clave"
        TextCol.NullText = "XXXX"
        TextCol.Width = 50
        ' Each MappingName must match a dtE column name exactly. Columns of dtE not listed here
        ' are not shown, and cells holding null display XXXX.
        TextCol.MappingName = "Clave Empleado"
        TableStyle2.GridColumnStyles.Add(TextCol)
        'Clave concepto
        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "Concepto"
        TextCol.NullText = "XXXX"
        TextCol.Width = 40
        TextCol.MappingName = "Clave Concepto"
        TextCol.Alignment = HorizontalAlignment.Center
        TableStyle2.GridColumnStyles.Add(TextCol)
        'Descripcion
        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "Descripción"
        TextCol.NullText = "XXXX"
        TextCol.Width = 120
        TextCol.MappingName = "Descripción"
        TableStyle2.GridColumnStyles.Add(TextCol)
        'Error
        TextCol = New DataGridTextBoxColumn
        TextCol.HeaderText = "Error"
        TextCol.NullText = "XXXX"
        TextCol.Width = 200
        TextCol.MappingName = "Error"
        TableStyle2.GridColumnStyles.Add(TextCol)

        DataGrid1.TableStyles.Add(TableStyle2)
        'Llenamos el grid
        DataGrid1.DataSource = dtE
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Close y no Dispose: en Mono, desechar la forma dentro de su ShowDialog deja deshabilitada la que la abrió.
        Me.Close()
    End Sub
End Class
