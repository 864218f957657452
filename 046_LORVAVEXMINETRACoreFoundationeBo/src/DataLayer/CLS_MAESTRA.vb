Namespace DataLayer

    ''' <summary>
    ''' Registro maestro de books: dbCONF_BLOQ (CVE_BLOQ = id del book, DES_BLOQ = nombre,
    ''' FOL_ACT = siguiente folio) y dbMAESTRA (TAB_ENC / TAB_DET = tablas de encabezado y detalle).
    ''' </summary>
    Public Class CLS_MAESTRA

        Public Property ConnectionString As String = ""

        Private Const SQL_BOOK As String =
            "SELECT B.CVE_BLOQ, B.DES_BLOQ, M.TAB_ENC, M.TAB_DET FROM dbCONF_BLOQ B INNER JOIN dbMAESTRA M ON M.CVE_BLOQ = B.CVE_BLOQ " &
            "WHERE B.DES_BLOQ = @NOMBRE OR M.TAB_ENC = @NOMBRE OR M.TAB_DET = @NOMBRE"

        ''' <summary>
        ''' Fila del book por nombre, o por el nombre de su tabla de encabezado o de detalle.
        ''' Nothing si no existe.
        ''' </summary>
        Friend Function GetBookRow(ByVal BookName As String) As DataRow
            Dim dt As DataTable = CLS_Conexion.Tabla(SQL_BOOK, ConnectionString, "@NOMBRE", If(BookName, "").Trim)
            If dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        End Function

        Private Function GetBookRowObligatorio(ByVal BookName As String) As DataRow
            Dim dr As DataRow = GetBookRow(BookName)
            If dr Is Nothing Then Throw New Exception(String.Format("No existe el book '{0}'.", BookName))
            Return dr
        End Function

        ''' <summary>Books internos del framework: sus tablas propias, sin registro en dbMAESTRA.</summary>
        Private Shared ReadOnly LibrosInternos As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"ProceduresDb", "dbPROCEDURES"}}

        Public Function GetHeaderTableName(ByVal BookName As String) As String
            Dim dr As DataRow = GetBookRow(BookName)
            If dr Is Nothing Then Return If(LibrosInternos.ContainsKey(If(BookName, "").Trim), LibrosInternos(If(BookName, "").Trim), "")
            Return CStr(dr("TAB_ENC")).Trim
        End Function

        Public Function GetDetailTableName(ByVal BookName As String) As String
            Dim dr As DataRow = GetBookRow(BookName) : If dr Is Nothing Then Return ""
            Return CStr(dr("TAB_DET")).Trim
        End Function

        ''' <summary>Id (CVE_BLOQ) del book cuyo nombre o tabla se da; 0 si no existe.</summary>
        Public Function GetBookIdbyTableName(ByVal TableName As String) As Integer
            Dim dr As DataRow = GetBookRow(TableName)
            If dr Is Nothing Then Return 0
            Return CInt(dr("CVE_BLOQ"))
        End Function

        ''' <summary>
        ''' Da al book el id NewBookId (CVE_BLOQ) en el registro maestro, su plantilla y sus tablas;
        ''' las tablas nombradas por el id anterior (dbENCnn / dbDETnn) toman el nuevo. Si otro book
        ''' tiene ese id, pasa al siguiente libre. False si el book no existe.
        ''' </summary>
        Public Function ChangeBookId(ByVal BookName As String, ByVal NewBookId As Integer) As Boolean
            Dim dr As DataRow = GetBookRow(BookName)
            If dr Is Nothing Then Return False
            Dim Anterior As Integer = CInt(dr("CVE_BLOQ"))
            If Anterior = NewBookId Then Return True
            Dim dtOcupado As DataTable = CLS_Conexion.Tabla("SELECT DES_BLOQ FROM dbCONF_BLOQ WHERE CVE_BLOQ = @ID", ConnectionString, "@ID", NewBookId)
            If dtOcupado.Rows.Count > 0 Then
                Dim Libre As Integer = CInt(CLS_Conexion.Escalar("SELECT MAX(CVE_BLOQ) FROM dbCONF_BLOQ", ConnectionString)) + 1
                MoverBook(NewBookId, Libre)
            End If
            MoverBook(Anterior, NewBookId)
            Return True
        End Function

        Private Sub MoverBook(ByVal Anterior As Integer, ByVal Nuevo As Integer)
            Dim dt As DataTable = CLS_Conexion.Tabla("SELECT TAB_ENC, TAB_DET FROM dbMAESTRA WHERE CVE_BLOQ = @ID", ConnectionString, "@ID", Anterior)
            Dim Enc As String = CStr(dt.Rows(0)("TAB_ENC")).Trim
            Dim Det As String = CStr(dt.Rows(0)("TAB_DET")).Trim
            For Each Tabla As String In New String() {"dbCONF_BLOQ", "dbMAESTRA", "dbCONF_DOC"}
                CLS_Conexion.Ejecutar(String.Format("UPDATE {0} SET CVE_BLOQ = @NUEVO WHERE CVE_BLOQ = @ANTERIOR", Tabla), ConnectionString,
                                      "@NUEVO", Nuevo, "@ANTERIOR", Anterior)
            Next
            CLS_Conexion.Ejecutar(String.Format("UPDATE {0} SET CVE_BLOQ = @NUEVO", Enc), ConnectionString, "@NUEVO", Nuevo)
            CLS_Conexion.Ejecutar(String.Format("UPDATE {0} SET CVE_BLOQ = @NUEVO", Det), ConnectionString, "@NUEVO", Nuevo)
            ' Las tablas nombradas por el id siguen al id (el código llama dbENC46, dbENC102... por nombre).
            If String.Equals(Enc, "dbENC" & Anterior, StringComparison.OrdinalIgnoreCase) Then
                CLS_Conexion.Ejecutar("EXEC sp_rename @ANTES, @DESPUES", ConnectionString, "@ANTES", Enc, "@DESPUES", "dbENC" & Nuevo)
                CLS_Conexion.Ejecutar("EXEC sp_rename @ANTES, @DESPUES", ConnectionString, "@ANTES", Det, "@DESPUES", "dbDET" & Nuevo)
                CLS_Conexion.Ejecutar("UPDATE dbMAESTRA SET TAB_ENC = @ENC, TAB_DET = @DET WHERE CVE_BLOQ = @ID", ConnectionString,
                                      "@ENC", "dbENC" & Nuevo, "@DET", "dbDET" & Nuevo, "@ID", Nuevo)
            End If
        End Sub

        ''' <summary>
        ''' Regresa el registro maestro del book a su tabla de encabezado dbENCnn / dbDETnn
        ''' (nn = id del book, o BookId cuando se da) cuando apunta a otra.
        ''' </summary>
        Public Function RestoreBookHeaderTableName(ByVal BookName As String, Optional ByVal BookId As Integer = 0) As Boolean
            Dim dr As DataRow = GetBookRowObligatorio(BookName)
            Dim Id As Integer = CInt(dr("CVE_BLOQ"))
            If BookId > 0 Then Id = BookId
            CLS_Conexion.Ejecutar("UPDATE dbMAESTRA SET TAB_ENC = @ENC, TAB_DET = @DET WHERE CVE_BLOQ = @ID", ConnectionString,
                                  "@ENC", "dbENC" & Id, "@DET", "dbDET" & Id, "@ID", Id)
            Return True
        End Function

    End Class

End Namespace
