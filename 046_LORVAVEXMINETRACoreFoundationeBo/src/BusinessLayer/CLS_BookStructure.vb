Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' Lo que un módulo declara de uno de sus books: datos del book y su plantilla. Execute lo
    ''' deja en la base: registro en dbCONF_BLOQ / dbMAESTRA / dbCONF_DOC, campos en dbDOC_GRL y
    ''' tablas de encabezado y detalle con una columna por campo.
    ''' </summary>
    Public Class CLS_BookStructure

        Public Property AssemblyName As String = ""
        Public Property BookInfo As CLS_BookInfo = New CLS_BookInfo
        Public Property Description As String = ""
        Public Property Template As CLS_Template = New CLS_Template

        Public Sub New()
        End Sub

        Public Sub New(ByVal AssemblyName As String, ByVal BookInfo As CLS_BookInfo, ByVal Description As String, ByVal Template As CLS_Template)
            Me.AssemblyName = AssemblyName
            Me.BookInfo = BookInfo
            Me.Description = Description
            Me.Template = Template
        End Sub

        ''' <summary>
        ''' El book de un módulo desde su lista de campos {nombre, tipo (TEXTO, NUMERO, FECHA, SINO, ARCHIVO...), sección E/D},
        ''' como arman a mano los BAL de libro: campos en orden, Y de 20 en 20 y TabIndex de 5 en 5. Tablas vacías: dbENCnn.
        ''' </summary>
        Public Shared Function Create(ByVal AssemblyName As String, ByVal BookName As String, ByVal HeaderTableName As String, ByVal DetailTableName As String,
                                      ByVal TemplateVersion As String, ByVal Campos(,) As String) As CLS_BookStructure
            Dim Info As New CLS_BookInfo With {.Description = BookName, .Name = BookName, .ModuleName = AssemblyName,
                                               .HeaderTableName = HeaderTableName, .DetailTableName = DetailTableName}
            Dim Plantilla As New CLS_Template With {.Description = BookName, .Fields = Fields(Campos), .Version = TemplateVersion}
            Return New CLS_BookStructure(AssemblyName, Info, "Book para el registro de " & BookName, Plantilla)
        End Function

        ''' <summary>Los campos de la plantilla de Create.</summary>
        Public Shared Function Fields(ByVal Campos(,) As String) As CLS_Template_Field_Collection
            Dim Coleccion As New CLS_Template_Field_Collection
            For i As Integer = 0 To Campos.GetUpperBound(0)
                Coleccion.Add(New CLS_Template_Fields With {.Coord_X = 5, .Coord_Y = 20 + i * 20, .Description = Campos(i, 0), .FieldName = Campos(i, 0),
                                                            .FieldType = Campos(i, 1), .Length = If(Campos(i, 1) = "TEXTO", 250, 20), .Read_Only = False,
                                                            .SectionType = Campos(i, 2).Chars(0), .TabIndex = 5 + i * 5, .Width = 112})
            Next
            Return Coleccion
        End Function

        ''' <summary>Crea o completa el book en la base. Regresa su id (CVE_BLOQ).</summary>
        Public Function Execute(Optional ByVal ConnectionString As String = "") As Integer
            Dim Maestra As New CLS_MAESTRA With {.ConnectionString = ConnectionString}
            Dim dr As DataRow = Maestra.GetBookRow(BookInfo.Name)
            Dim BookId As Integer
            Dim TemplateId As Integer
            If dr Is Nothing Then
                BookId = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(CVE_BLOQ), 0) + 1 FROM dbCONF_BLOQ", ConnectionString))
                ' Sin tablas propias, el book toma dbENCnn / dbDETnn de su id: un id cuya tabla ya existe (la nombra otro book) se salta.
                While (String.IsNullOrEmpty(BookInfo.HeaderTableName) AndAlso ExisteTabla("dbENC" & BookId, ConnectionString)) OrElse
                      (String.IsNullOrEmpty(BookInfo.DetailTableName) AndAlso ExisteTabla("dbDET" & BookId, ConnectionString))
                    BookId += 1
                End While
                TemplateId = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(CVE_DOC), 0) + 1 FROM dbCONF_DOC", ConnectionString))
                Dim Enc As String = If(String.IsNullOrEmpty(BookInfo.HeaderTableName), "dbENC" & BookId, BookInfo.HeaderTableName.Trim)
                Dim Det As String = If(String.IsNullOrEmpty(BookInfo.DetailTableName), "dbDET" & BookId, BookInfo.DetailTableName.Trim)
                CLS_Conexion.Ejecutar("INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, MODULO, CVE_DOC, FHA_CREA, FOL_INIT, FOL_ACT, ESTATUS) " &
                                      "VALUES (@ID, @NOMBRE, @DESCRIPCION, @MODULO, @CVE_DOC, @FHA, 0, 1, 'A')", ConnectionString,
                                      "@ID", BookId, "@NOMBRE", BookInfo.Name, "@DESCRIPCION", If(BookInfo.Description, Description),
                                      "@MODULO", If(BookInfo.IsForModule, BookInfo.ModuleName, AssemblyName), "@CVE_DOC", TemplateId, "@FHA", Now)
                CLS_Conexion.Ejecutar("INSERT INTO dbMAESTRA (CVE_BLOQ, ID_DOC, TAB_ENC, TAB_DET) VALUES (@ID, @CVE_DOC, @ENC, @DET)", ConnectionString,
                                      "@ID", BookId, "@CVE_DOC", TemplateId, "@ENC", Enc, "@DET", Det)
                CLS_Conexion.Ejecutar("INSERT INTO dbCONF_DOC (CVE_DOC, TIPO_DOC, DESC_DOC, CVE_BLOQ, VERSION, ESTATUS) VALUES (@CVE_DOC, 0, @DESC, @ID, @VERSION, 'A')",
                                      ConnectionString, "@CVE_DOC", TemplateId, "@DESC", If(Template.Description, BookInfo.Name), "@ID", BookId, "@VERSION", If(Template.Version, ""))
            Else
                BookId = CInt(dr("CVE_BLOQ"))
                TemplateId = CInt(CLS_Conexion.Escalar("SELECT CVE_DOC FROM dbCONF_BLOQ WHERE CVE_BLOQ = @ID", ConnectionString, "@ID", BookId))
                CLS_Conexion.Ejecutar("UPDATE dbCONF_DOC SET VERSION = @VERSION WHERE CVE_DOC = @CVE_DOC", ConnectionString,
                                      "@VERSION", If(Template.Version, ""), "@CVE_DOC", TemplateId)
            End If
            BookInfo.Id = BookId
            BookInfo.TemplateId = TemplateId
            Template.Id = TemplateId
            BookInfo.HeaderTableName = Maestra.GetHeaderTableName(BookInfo.Name)
            BookInfo.DetailTableName = Maestra.GetDetailTableName(BookInfo.Name)

            ' Campos: los que faltan se agregan; los existentes conservan su id (y su ayuda).
            Dim Existentes As CLS_Template_Field_Collection = CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.TemplateId = TemplateId})
            If Template.Fields IsNot Nothing Then
                For Each Campo As CLS_Template_Fields In Template.Fields
                    Campo.TemplateId = TemplateId
                    Dim Previo As CLS_Template_Fields = Existentes.Find(Function(c) String.Equals(c.FieldName, Campo.FieldName, StringComparison.OrdinalIgnoreCase) AndAlso
                                                                                      String.Equals(c.SectionType, Campo.SectionType, StringComparison.OrdinalIgnoreCase))
                    If Previo IsNot Nothing Then
                        Campo.Id = Previo.Id
                        If Campo.HelpId = 0 Then Campo.HelpId = Previo.HelpId
                    End If
                    Campo.Save()
                Next
            End If
            CreaTabla(BookInfo.HeaderTableName, False, ConnectionString)
            CreaTabla(BookInfo.DetailTableName, True, ConnectionString)
            Return BookId
        End Function

        Private Shared Function ExisteTabla(ByVal Tabla As String, ByVal ConnectionString As String) As Boolean
            Return CInt(CLS_Conexion.Escalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE LOWER(TABLE_NAME) = LOWER(@TABLA)", ConnectionString, "@TABLA", Tabla)) > 0
        End Function

        ''' <summary>Crea la tabla si no existe y le agrega las columnas de los campos de su sección que le falten.</summary>
        Private Sub CreaTabla(ByVal Tabla As String, ByVal EsDetalle As Boolean, ByVal ConnectionString As String)
            Dim Existe As Boolean = CInt(CLS_Conexion.Escalar("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE LOWER(TABLE_NAME) = LOWER(@TABLA)", ConnectionString, "@TABLA", Tabla)) > 0
            If Not Existe Then
                If EsDetalle Then
                    CLS_Conexion.Ejecutar(String.Format("CREATE TABLE {0} (idDet int NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, CVE_ENC int NULL, NUM_DOC int NULL, " &
                                                        "FHA_ALTA timestamp NULL, FHA_CAMBIO timestamp NULL, USUARIO citext NULL)", Tabla), ConnectionString)
                Else
                    CLS_Conexion.Ejecutar(String.Format("CREATE TABLE {0} (CVE_ENC int NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, " &
                                                        "FHA_ALTA timestamp NULL, FHA_CAMBIO timestamp NULL, USUARIO citext NULL)", Tabla), ConnectionString)
                End If
            End If
            Dim dtColumnas As DataTable = CLS_Conexion.Tabla("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE LOWER(TABLE_NAME) = LOWER(@TABLA)", ConnectionString, "@TABLA", Tabla)
            Dim Columnas As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each dr As DataRow In dtColumnas.Rows
                Columnas.Add(CStr(dr(0)).Trim)
            Next
            ' Columnas base de un book que falten a una tabla hecha por otro lado (CVE_BLOQ la mueve ChangeBookId).
            For Each Base As String In New String() {"CVE_BLOQ int", "NUM_DOC int", "FHA_ALTA timestamp", "FHA_CAMBIO timestamp", "USUARIO citext"}
                If Columnas.Add(Base.Split(" "c)(0)) Then CLS_Conexion.Ejecutar(String.Format("ALTER TABLE {0} ADD {1} NULL", Tabla, Base), ConnectionString)
            Next
            If Template.Fields Is Nothing Then Return
            For Each Campo As CLS_Template_Fields In Template.Fields
                If String.IsNullOrEmpty(Campo.FieldName) Then Continue For
                If String.Equals(Campo.SectionType, "D", StringComparison.OrdinalIgnoreCase) <> EsDetalle Then Continue For
                If Columnas.Contains(Campo.FieldName.Trim) Then Continue For
                ' Un campo numérico o fecha de book nunca queda nulo: vale 0 (una fecha vacía, 1900-01-01 como en SQL Server)
                ' mientras no se capture, también en los renglones que ya estaban.
                Dim Tipo As String = Campo.TipoColumna()
                CLS_Conexion.Ejecutar(String.Format("ALTER TABLE {0} ADD {1} {2} NULL{3}", Tabla, Campo.FieldName.Trim, Tipo,
                                                    If(Tipo = "citext", "", If(Tipo = "timestamp", " DEFAULT '1900-01-01'", " DEFAULT 0"))), ConnectionString)
                Columnas.Add(Campo.FieldName.Trim)
            Next
        End Sub

    End Class

End Namespace
