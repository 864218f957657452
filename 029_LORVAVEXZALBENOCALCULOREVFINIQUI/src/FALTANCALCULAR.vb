' Shows, in a read-only grid, each worker whose CALCULADO field in dbTRABNOMI_ACT is not blank,
' with the worker's key and a name joined from three fields of dbENC77. On load the grid's first
' table style gets its two column styles, and then the query result is bound. The style applies
' because its mapping name equals the table name set on that result.
Imports LORVAVEX.PROCNASA.DataAccess

Public Class FALTANCALCULAR
    Inherits System.Windows.Forms.Form

    Dim dsTABLAS As New DataSet
    Dim lContinua As Boolean = True

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private Sub FALTANCALCULAR_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetTableStyle_()
        GetTrabajadores_()
    End Sub

    Private Sub FALTANCALCULAR_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter acts like Tab and moves focus to the next control.
        If e.KeyCode = Keys.Enter Then ProcessTabKey(True)
    End Sub

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Dispose(True)
    End Sub

#Region " FUNCIONES Y SUBS"

    Private Sub SetTableStyle_()
        Try
            ' Needs a table style already present at index 0; otherwise the exception is caught
            ' and shown as a message.
            With dgFaltanCalcular.TableStyles(0)
                .MappingName = "TRABAJADORES"
                Dim ColAux As DataGridTextBoxColumn
                ColAux = New DataGridTextBoxColumn
                With ColAux
                    .MappingName = "CLAVE"
                    .HeaderText = "CLAVE"
                    .Width = 50
                End With
                .GridColumnStyles.Add(ColAux)
                ColAux = New DataGridTextBoxColumn
                With ColAux
                    .MappingName = "NOMBRE"
                    .HeaderText = "NOMBRE"
                    .Width = 400
                End With
                .GridColumnStyles.Add(ColAux)
                .RowHeadersVisible = False
                .ReadOnly = True
            End With
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub GetTrabajadores_()
        Try
            ' RTRIM makes a value of only spaces count as blank, and a NULL CALCULADO is left out
            ' too, because the comparison is not true for it.
            Dim sqlCmd As String = "select N.CLAVE_TRABAJADOR AS CLAVE,(RTRIM(T.txt91)+' '+RTRIM(T.txt92)+' '+RTRIM(T.txt93)) AS NOMBRE from dbTRABNOMI_ACT N INNER JOIN dbENC77 T ON N.CLAVE_TRABAJADOR = T.cve107 where RTRIM(N.CALCULADO) <> '' "
            Dim tb As DataTable = SqlHelper.ExecuteDatatable(sqlCmd, gCONFIG.CONN_STRING_BOOK)
            ' Must equal the MappingName set in SetTableStyle_, or the grid ignores that style and
            ' shows default columns.
            tb.TableName = "TRABAJADORES"
            tb.DefaultView.AllowNew = False
            dgFaltanCalcular.DataSource = tb
        Catch ex As Exception
            MessageBox.Show("GetTrabajadores_ : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
