' Looks up one book by joining its configuration row in dbCONF_BLOQ with its master row in
' dbMAESTRA and maps the first match into a CLS_BookInfo. GetId narrows that lookup to the id and
' returns 0 when the lookup returns Nothing.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer

    ''' <summary>Consulta del registro de books.</summary>
    Public Class CLS_Book

        ''' <summary>El book por nombre (o por su tabla); Nothing si no existe.</summary>
        Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
            ' The name is compared with both DES_BLOQ and TAB_ENC, so a header table name finds
            ' the same book as its name. A Nothing name becomes "" before Trim, so it does not
            ' throw.
            Dim dt As DataTable = CLS_Conexion.Tabla(
                "SELECT B.CVE_BLOQ, B.DES_BLOQ, B.DESCRIPCION, B.MODULO, B.CVE_DOC, M.TAB_ENC, M.TAB_DET FROM dbCONF_BLOQ B " &
                "INNER JOIN dbMAESTRA M ON M.CVE_BLOQ = B.CVE_BLOQ WHERE B.DES_BLOQ = @NOMBRE OR M.TAB_ENC = @NOMBRE", "", "@NOMBRE", If(BookName, "").Trim)
            If dt.Rows.Count = 0 Then Return Nothing
            ' If the name matches one book and the table name matches another, only the first
            ' returned row is used. The query sets no ORDER BY.
            Dim dr As DataRow = dt.Rows(0)
            ' IsForModule is true only when MODULO gives non-empty text. A NULL CVE_DOC becomes
            ' TemplateId 0.
            Return New CLS_BookInfo With {
                .Id = CInt(dr("CVE_BLOQ")), .Name = CLS_Template.Texto(dr("DES_BLOQ")), .Description = CLS_Template.Texto(dr("DESCRIPCION")),
                .ModuleName = CLS_Template.Texto(dr("MODULO")), .IsForModule = CLS_Template.Texto(dr("MODULO")) <> "",
                .TemplateId = If(IsDBNull(dr("CVE_DOC")), 0, CInt(dr("CVE_DOC"))),
                .HeaderTableName = CLS_Template.Texto(dr("TAB_ENC")), .DetailTableName = CLS_Template.Texto(dr("TAB_DET"))}
        End Function

        ''' <summary>Id (CVE_BLOQ) del book; 0 si no existe.</summary>
        Public Function GetId(ByVal BookName As String) As Integer
            Dim Info As CLS_BookInfo = GetBook(BookName)
            ' Callers recognise a missing book by the 0 result.
            If Info Is Nothing Then Return 0
            Return Info.Id
        End Function

    End Class

End Namespace
