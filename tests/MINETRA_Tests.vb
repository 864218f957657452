' Checks that a module declaring one book with header and detail fields produces per-book tables
' named after the book's id, and that documents can be inserted, updated and read through
' Functions. PreparaBook runs first in each test: it sets the shared default connection, registers
' the test book and returns its id. Documents are written with InsertinBook and UpdateinBook, and
' Leer then reads the stored rows back with plain SQL. The folio check expects consecutive
' numbering between two inserts in a row.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

''' <summary>
''' Reglas de los books (LORVAVEX.MINETRA.CoreFoundation.eBook) en las que se apoyan los DAL:
''' tablas de encabezado/detalle por nombre de book, y alta / cambio / lectura de un documento con
''' InsertinBook / UpdateinBook, contra la base a través del stand-in de SQL Server.
''' </summary>
Public Class MINETRA_Tests

    ''' <summary>
    ''' One name serves both to declare the book and to look it up, so the table lookups and the
    ''' inserts all resolve to the same book.
    ''' </summary>
    Private Const BookName As String = "Pruebas MINETRA"

    ''' <summary>Un módulo de prueba que declara un book con encabezado y detalle.</summary>
    Private Class CLS_ModuloPrueba
        Inherits CLS_AssemblyStructure

        ''' <summary>
        ''' Fields marked SectionType "E" end up as columns of the header table (Clave, Importe,
        ''' Fecha are read from it below), and those marked "D" end up in the detail table
        ''' (Concepto, Monto).
        ''' </summary>
        Public Overrides Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
            Dim Campos As New CLS_Template_Field_Collection From {
                New CLS_Template_Fields With {.FieldName = "Clave", .Description = "Clave", .FieldType = "TEXTO", .Length = 20, .SectionType = "E"},
                New CLS_Template_Fields With {.FieldName = "Importe", .Description = "Importe", .FieldType = "NUMERO", .SectionType = "E"},
                New CLS_Template_Fields With {.FieldName = "Fecha", .Description = "Fecha", .FieldType = "FECHA", .SectionType = "E"},
                New CLS_Template_Fields With {.FieldName = "Concepto", .Description = "Concepto", .FieldType = "TEXTO", .SectionType = "D"},
                New CLS_Template_Fields With {.FieldName = "Monto", .Description = "Monto", .FieldType = "NUMERO", .SectionType = "D"}}
            Dim Info As New CLS_BookInfo With {.Name = BookName, .Description = "Book de pruebas", .IsForModule = True, .ModuleName = "Pruebas"}
            Dim Plantilla As New CLS_Template With {.Description = BookName, .Version = "1", .Fields = Campos}
            Return New List(Of CLS_BookStructure) From {New CLS_BookStructure("Pruebas", Info, "Book de pruebas", Plantilla)}
        End Function
    End Class

    ''' <summary>
    ''' Sets CLS_Conexion.DefaultConnectionString before anything else so that the book calls that
    ''' follow use the test database. Every test calls it, so registering an already-declared book
    ''' must still return 1 for the assertion to pass.
    ''' </summary>
    Private Shared Function PreparaBook() As Integer
        CLS_Conexion.DefaultConnectionString = Conexion
        Assert.Equal(1, New CLS_ModuloPrueba().ExecuteAssemblyBookStructure())
        Return New CLS_Book().GetId(BookName)
    End Function

    <Fact>
    Public Sub TablasDelBook_SonDbENCyDbDETConSuId()
        Dim Id As Integer = PreparaBook()
        Assert.True(Id > 0)
        ' Table names are the prefix plus the book id, e.g. an id of 7 gives dbENC7 and dbDET7.
        Assert.Equal("dbENC" & Id, Functions.GetHeaderTableName(BookName, Conexion))
        Assert.Equal("dbDET" & Id, Functions.GetDetailTableName(BookName, Conexion))
        ' El nombre de la tabla también identifica al book.
        Assert.Equal("dbDET" & Id, Functions.GetDetailTableName("dbENC" & Id, Conexion))
    End Sub

    <Fact>
    Public Sub InsertaCambiaYLee_UnDocumentoConDetalle()
        PreparaBook()
        ' Each inner list is one detail row. Monto is given once as the text "1500.5" and once as
        ' the integer 200, both tagged Numeric.
        Dim Detalle As New List(Of List(Of CLS_FieldValues)) From {
            New List(Of CLS_FieldValues) From {New CLS_FieldValues("Concepto", "Sueldo", FieldType.Text), New CLS_FieldValues("Monto", "1500.5", FieldType.Numeric)},
            New List(Of CLS_FieldValues) From {New CLS_FieldValues("Concepto", "Bono", FieldType.Text), New CLS_FieldValues("Monto", 200, FieldType.Numeric)}}
        Dim NumDoc As Integer = Functions.InsertinBook(BookName, New List(Of CLS_FieldValues) From {
            New CLS_FieldValues("Clave", "A-01", FieldType.Text), New CLS_FieldValues("Importe", "1700.5", FieldType.Numeric),
            New CLS_FieldValues("Fecha", New Date(2026, 1, 15), FieldType.Date)}, Detalle, Conexion)
        Assert.True(NumDoc > 0)
        ' El siguiente documento toma el folio siguiente.
        Dim Otro As Integer = Functions.InsertinBook(BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Clave", "A-02")}, Nothing, Conexion)
        ' This insert has only Clave and passes Nothing for the detail, so it adds a header with
        ' no detail rows. It must receive the next folio after NumDoc.
        Assert.Equal(NumDoc + 1, Otro)

        ' Only Importe is sent for the header. The single-row detail list replaces the two
        ' original detail rows, as the count of 1 checked below shows. The returned value counts
        ' the documents changed.
        Dim Cambiadas As Integer = Functions.UpdateinBook(BookName, New List(Of CLS_FieldValues) From {
            New CLS_FieldValues("Importe", 99.25, FieldType.Numeric)},
            New List(Of List(Of CLS_FieldValues)) From {New List(Of CLS_FieldValues) From {New CLS_FieldValues("Concepto", "Ajuste"), New CLS_FieldValues("Monto", 99.25)}},
            NumDoc, Conexion)
        Assert.Equal(1, Cambiadas)

        ' Clave and Fecha were not part of the update, so they keep their inserted values while
        ' Importe shows the new 99.25.
        Dim Enc As DataTable = Leer(String.Format("SELECT Clave, Importe, Fecha FROM {0} WHERE NUM_DOC = {1}", Functions.GetHeaderTableName(BookName, Conexion), NumDoc))
        Assert.Equal(1, Enc.Rows.Count)
        Assert.Equal("A-01", CStr(Enc.Rows(0)("Clave")))
        Assert.Equal(99.25, CDbl(Enc.Rows(0)("Importe")))
        Assert.Equal(New Date(2026, 1, 15), CDate(Enc.Rows(0)("Fecha")))
        Dim Det As DataTable = Leer(String.Format("SELECT Concepto, Monto FROM {0} WHERE NUM_DOC = {1}", Functions.GetDetailTableName(BookName, Conexion), NumDoc))
        Assert.Equal(1, Det.Rows.Count)
        Assert.Equal("Ajuste", CStr(Det.Rows(0)("Concepto")))
        Assert.Equal(99.25, CDbl(Det.Rows(0)("Monto")))
        ' Un documento que no existe no cambia nada.
        Assert.Equal(0, Functions.UpdateinBook(BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Clave", "X")}, Nothing, -999, Conexion))
    End Sub

    ''' <summary>
    ''' Opens its own connection through Conexion for each query and fills a fresh DataTable. The
    ''' table names in the SQL come from GetHeaderTableName and GetDetailTableName.
    ''' </summary>
    Private Shared Function Leer(ByVal SQL As String) As DataTable
        Using cn As New System.Data.SqlClient.SqlConnection(Conexion)
            Using da As New System.Data.SqlClient.SqlDataAdapter(SQL, cn)
                Dim dt As New DataTable
                da.Fill(dt)
                Return dt
            End Using
        End Using
    End Function

End Class
