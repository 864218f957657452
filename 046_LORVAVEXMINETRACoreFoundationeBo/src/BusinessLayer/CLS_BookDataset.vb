' Wraps a book's header table in a DataSet so callers can edit documents as ordinary DataRow
' changes and then push them back. The constructor resolves the header table from the book name
' and loads it as Tables(0). Update walks each row's RowState and sends additions and changes
' through the book Functions; deletions go straight to the table by NUM_DOC. Campos turns one row
' into the field list those Functions take, leaving out the columns the book keeps itself.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace BusinessLayer

    ''' <summary>
    ''' Los documentos de un book que cumplen un filtro, como DataSet: Tables(0) = HeaderTable
    ''' (encabezados). Update guarda en el book las filas agregadas (folio nuevo), cambiadas y
    ''' borradas. Un filtro "1>2" da la tabla vacía con sus columnas, para agregar filas.
    ''' </summary>
    Public Class CLS_BookDataset
        Inherits DataSet

        ''' <summary>
        ''' These columns are never sent as field values from a row. Campos matches them regardless
        ''' of case.
        ''' </summary>
        Private Shared ReadOnly Propias As String() = {"CVE_ENC", "CVE_BLOQ", "NUM_DOC", "FHA_ALTA", "FHA_CAMBIO"}

        Public Property BookName As String = ""
        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal BookName As String, Optional ByVal Filter As String = "")
            Me.BookName = BookName
            ' The load uses whatever ConnectionString holds while the constructor runs, which is
            ' its initial value because no argument sets it. Assigning the property afterwards
            ' affects only Update.
            Dim Enc As String = Functions.GetHeaderTableName(BookName, ConnectionString)
            ' With no filter, only rows with NUM_DOC > 0 load. A filter replaces that condition
            ' entirely, so "1>2" loads zero rows but keeps all the columns for adding rows.
            Dim SQL As String = String.Format("SELECT * FROM {0}{1}", Enc, If(String.IsNullOrEmpty(Filter), " WHERE NUM_DOC > 0", " WHERE " & Filter))
            Dim dt As DataTable = CLS_Conexion.Tabla(SQL, ConnectionString)
            dt.TableName = Enc
            Tables.Add(dt)
        End Sub

        Public ReadOnly Property HeaderTable As DataTable
            Get
                If Tables.Count = 0 Then Return Nothing
                Return Tables(0)
            End Get
        End Property

        ''' <summary>Guarda los cambios de HeaderTable en el book. Regresa cuántas filas se guardaron.</summary>
        Public Overloads Function Update() As Integer
            Dim Cuantas As Integer = 0
            Dim Enc As String = Functions.GetHeaderTableName(BookName, ConnectionString)
            ' Deleted rows stay in Rows until AcceptChanges, which is why the Deleted case below
            ' still sees them.
            For Each dr As DataRow In HeaderTable.Rows
                Select Case dr.RowState
                    Case DataRowState.Added
                        ' The folio returned for the insert is written back into the row, so
                        ' callers can read the new document number after Update.
                        dr("NUM_DOC") = Functions.InsertinBook(BookName, Campos(dr), Nothing, CLS_Conexion.Cadena(ConnectionString))
                        Cuantas += 1
                    Case DataRowState.Modified
                        ' Adds whatever UpdateinBook returns, keyed by the row's current NUM_DOC.
                        Cuantas += Functions.UpdateinBook(BookName, Campos(dr), Nothing, CLng(dr("NUM_DOC")), CLS_Conexion.Cadena(ConnectionString))
                    Case DataRowState.Deleted
                        ' A deleted row's values can only be read through DataRowVersion.Original;
                        ' reading the current version would throw.
                        Cuantas += CLS_Conexion.Ejecutar(String.Format("DELETE FROM {0} WHERE NUM_DOC = @NUM_DOC", Enc), ConnectionString,
                                                        "@NUM_DOC", dr("NUM_DOC", DataRowVersion.Original))
                End Select
            Next
            ' Every row becomes Unchanged and deleted rows are removed, so a second Update sends
            ' nothing. If a save throws mid-loop, this line is not reached and all row states stay
            ' as they were.
            HeaderTable.AcceptChanges()
            Return Cuantas
        End Function

        Private Function Campos(ByVal dr As DataRow) As List(Of CLS_FieldValues)
            Dim Lista As New List(Of CLS_FieldValues)
            For Each Columna As DataColumn In dr.Table.Columns
                If Array.Exists(Propias, Function(p) String.Equals(p, Columna.ColumnName, StringComparison.OrdinalIgnoreCase)) Then Continue For
                Dim Valor As Object = dr(Columna)
                Dim Tipo As FieldType = FieldType.Text
                ' Date maps to DateTime and Boolean to Boolean. Any other type that is not String
                ' or Byte() (Integer, Decimal…) maps to Numeric. String and Byte() stay Text.
                If Columna.DataType Is GetType(Date) Then
                    Tipo = FieldType.DateTime
                ElseIf Columna.DataType Is GetType(Boolean) Then
                    Tipo = FieldType.Boolean
                ElseIf Columna.DataType IsNot GetType(String) AndAlso Columna.DataType IsNot GetType(Byte()) Then
                    Tipo = FieldType.Numeric
                End If
                ' DBNull is passed as Nothing.
                Lista.Add(New CLS_FieldValues(Columna.ColumnName, If(IsDBNull(Valor), Nothing, Valor), Tipo))
            Next
            Return Lista
        End Function

    End Class

End Namespace
