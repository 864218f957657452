' Libro por omisión del eBook (LORVAVEX.MINETRA.CoreFoundation.eBook ...DefaultBooks):
' la compañía emisora y las monedas.
Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
    ''' <summary>Datos de la compañía emisora de los comprobantes.</summary>
    Public Class CLS_CompaniaInfo
        Public Property Rfc As String
        Public Property RazonSocial As String
    End Class
End Namespace

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>
    ''' Lee la compañía del libro "CompanyInfo": la primera fila viva (num_doc &gt; 0) de su tabla de encabezado.
    ''' </summary>
    Public Class CLS_CompaniaBAL
        ''' <summary>
        ''' The same name is used for the book structure's name and header table, and as the key
        ''' given to GetHeaderTableName.
        ''' </summary>
        Public Const BookName As String = "CompanyInfo"

        ''' <summary>
        ''' Defaults to the system connection string. GetCompaniaInfo uses it both to resolve the
        ''' table name and to read the row.
        ''' </summary>
        Public Property ConnectionString As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>El libro CompanyInfo (lo instalan los módulos que emiten comprobantes, como ReciboNET).</summary>
        Public Function GetCompanyInfoBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            ' The detail table name is the book name plus "_DET", which gives "CompanyInfo_DET".
            ' Each array row is field name, type and section, and all thirteen fields are header
            ' ("E") text fields.
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {
                {"Rfc", "TEXTO", "E"}, {"RazonSocial", "TEXTO", "E"}, {"NombreComercial", "TEXTO", "E"}, {"Calle", "TEXTO", "E"},
                {"NoExterior", "TEXTO", "E"}, {"NoInterior", "TEXTO", "E"}, {"Colonia", "TEXTO", "E"}, {"Municipio", "TEXTO", "E"},
                {"Estado", "TEXTO", "E"}, {"Pais", "TEXTO", "E"}, {"CodigoPostal", "TEXTO", "E"}, {"Email", "TEXTO", "E"}, {"Telefono", "TEXTO", "E"}})
        End Function

        ''' <summary>
        ''' Returns Nothing when the book has no registered header table or no row with num_doc
        ''' above 0. Otherwise it returns the row with the lowest num_doc.
        ''' </summary>
        Public Function GetCompaniaInfo() As EntityObjects.DefaultBooks.CLS_CompaniaInfo
            Try
                Dim Maestra As New DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}
                Dim Tabla As String = Maestra.GetHeaderTableName(BookName)
                If String.IsNullOrEmpty(Tabla) Then Return Nothing
                ' The table name is formatted into the SQL because an identifier cannot be passed
                ' as a parameter; it comes from GetHeaderTableName.
                Dim Filas As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(String.Format("SELECT TOP 1 Rfc, RazonSocial FROM {0} WHERE num_doc > 0 ORDER BY num_doc", Tabla), ConnectionString)
                If Filas Is Nothing OrElse Filas.Rows.Count = 0 Then Return Nothing
                ' DBNull values become String.Empty and other values are trimmed.
                Return New EntityObjects.DefaultBooks.CLS_CompaniaInfo With {.Rfc = If(IsDBNull(Filas.Rows(0)("Rfc")), String.Empty, CStr(Filas.Rows(0)("Rfc")).Trim),
                                                                             .RazonSocial = If(IsDBNull(Filas.Rows(0)("RazonSocial")), String.Empty, CStr(Filas.Rows(0)("RazonSocial")).Trim)}
            Catch ex As Exception
                ' Any failure is rethrown as a new exception whose message is the original message
                ' prefixed with the method name.
                Throw New Exception(String.Format("GetCompaniaInfo: {0}", ex.Message))
            End Try
        End Function
    End Class
End Namespace

Namespace Global.LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
    ''' <summary>Libro de monedas ("Currency"): clave ISO 4217, descripción y decimales.</summary>
    Public Class CLS_Currency
        Public Const BookName As String = "Currency"

        Public Function GetBookStructure(ByVal AssemblyName As String) As CLS_BookStructure
            ' Three header fields are defined: the text code, the description and the number of
            ' decimals.
            Return CLS_BookStructure.Create(AssemblyName, BookName, BookName, BookName & "_DET", "1.0.0.0", New String(,) {{"Clave", "TEXTO", "E"}, {"Descripcion", "TEXTO", "E"}, {"Decimales", "NUMERO", "E"}})
        End Function

        ''' <summary>Deja en el libro las monedas con que se factura (MXN y USD) si no están.</summary>
        Public Shared Sub VerifyData(Optional ByVal ConnectionString As String = "")
            Dim Tabla As String = New DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' The book must already be installed; without its header table, nothing is inserted.
            If String.IsNullOrEmpty(Tabla) Then Throw New Exception("No existe el libro " & BookName)
            For Each Moneda As String() In {New String() {"MXN", "Peso Mexicano"}, New String() {"USD", "Dólar americano"}}
                ' A currency is inserted only when no live row (NUM_DOC > 0) has its code, so
                ' running this again adds no duplicates.
                If CInt(DataLayer.CLS_Conexion.Escalar(String.Format("SELECT COUNT(*) FROM {0} WHERE Clave = @CLAVE AND NUM_DOC > 0", Tabla), ConnectionString, "@CLAVE", Moneda(0))) = 0 Then
                    ' The next document number is one more than the maximum over all rows (max 7
                    ' gives 8), or 1 when the table is empty.
                    Dim Doc As Integer = CInt(DataLayer.CLS_Conexion.Escalar(String.Format("SELECT ISNULL(MAX(NUM_DOC), 0) + 1 FROM {0}", Tabla), ConnectionString))
                    ' CVE_ENC and NUM_DOC both take the new number, CVE_BLOQ is copied from the
                    ' dbMAESTRA row whose TAB_ENC is this table, and Decimales is fixed at 2. If
                    ' no such master row exists, the INSERT…SELECT inserts nothing.
                    DataLayer.CLS_Conexion.Ejecutar(String.Format("INSERT INTO {0} (CVE_ENC, CVE_BLOQ, NUM_DOC, FHA_ALTA, Clave, Descripcion, Decimales) SELECT @DOC, CVE_BLOQ, @DOC, GETDATE(), @CLAVE, @DESCRIPCION, 2 FROM dbMAESTRA WHERE TAB_ENC = @TABLA", Tabla),
                                                    ConnectionString, "@DOC", Doc, "@CLAVE", Moneda(0), "@DESCRIPCION", Moneda(1), "@TABLA", Tabla)
                End If
            Next
        End Sub
    End Class
End Namespace
