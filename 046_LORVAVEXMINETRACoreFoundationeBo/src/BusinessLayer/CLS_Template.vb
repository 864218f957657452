' Loads a book's template and its field definitions from the configuration tables, and writes
' field definitions back. The constructor turns a book name into a template row, then fills Fields
' through CLS_Template_Fields.FindBy. FindBy builds its WHERE clause only from the filter values
' that are set. Save inserts a field when Id is 0 and updates it otherwise. TipoColumna maps a
' field's type to the column type used in the book's table. Texto is the shared converter that
' turns null or DBNull into "" and trims everything else; the other classes in this layer use it
' too.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace BusinessLayer

    ''' <summary>
    ''' Plantilla de un book (dbCONF_DOC): describe los campos de su encabezado (SectionType "E")
    ''' y de su detalle ("D").
    ''' </summary>
    Public Class CLS_Template

        Public Property Id As Integer
        Public Property Description As String = ""
        Public Property Version As String = ""
        Public Property Fields As CLS_Template_Field_Collection = New CLS_Template_Field_Collection

        Public Sub New()
        End Sub

        ''' <summary>Carga la plantilla del book BookName con sus campos.</summary>
        Public Sub New(ByVal BookName As String)
            ' The name matches either the block description or the master's header table name, so
            ' callers may pass either one; when several rows match, only the first one is used.
            Dim dt As DataTable = CLS_Conexion.Tabla(
                "SELECT D.CVE_DOC, D.DESC_DOC, D.VERSION FROM dbCONF_DOC D INNER JOIN dbCONF_BLOQ B ON B.CVE_DOC = D.CVE_DOC " &
                "INNER JOIN dbMAESTRA M ON M.CVE_BLOQ = B.CVE_BLOQ WHERE B.DES_BLOQ = @NOMBRE OR M.TAB_ENC = @NOMBRE", "", "@NOMBRE", BookName)
            ' When no template is found, the object keeps its defaults: Id 0, empty strings and an
            ' empty Fields collection.
            If dt.Rows.Count = 0 Then Return
            Id = CInt(dt.Rows(0)("CVE_DOC"))
            Description = Texto(dt.Rows(0)("DESC_DOC"))
            Version = Texto(dt.Rows(0)("VERSION"))
            ' Only TemplateId is set on the filter, so FieldName is empty and every field of the
            ' template is returned, ordered by tab index and then Id.
            Fields = CLS_Template_Fields.FindBy(New CLS_Template_Fields With {.TemplateId = Id})
        End Sub

        ''' <summary>
        ''' Texto(Nothing) and Texto(DBNull.Value) return ""; Texto("  ABC ") returns "ABC".
        ''' </summary>
        Friend Shared Function Texto(ByVal Valor As Object) As String
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return ""
            Return CStr(Valor).Trim
        End Function

    End Class

    ''' <summary>Campos de una plantilla.</summary>
    Public Class CLS_Template_Field_Collection
        Inherits List(Of CLS_Template_Fields)
    End Class

    ''' <summary>
    ''' Un campo de plantilla (dbDOC_GRL). FieldName es la columna en la tabla del book;
    ''' FieldType: TEXTO, NUMERO, FECHA, CLAVE, SINO, ARCHIVO (o un tipo SQL).
    ''' </summary>
    Public Class CLS_Template_Fields

        Public Property Id As Integer
        Public Property TemplateId As Integer
        Public Property FieldName As String = ""
        Public Property Description As String = ""
        Public Property FieldType As String = "TEXTO"
        Public Property SectionType As Char = "E"c
        Public Property Length As Integer = 50
        Public Property Coord_X As Double
        Public Property Coord_Y As Double
        Public Property TabIndex As Double
        Public Property Width As Double
        Public Property Hide As Boolean
        Public Property Read_Only As Boolean
        Public Property isMandatory As Boolean
        Public Property DefaultValue As String = ""
        Public Property Letter As String = ""
        Public Property BaseField As Integer
        Public Property ActualizaChecka As Boolean
        Public Property HelpId As Integer

        Private Const COLUMNAS As String = "ID_DATO01, CVE_DOC, NOM_COL, DATO_GEN, TIPO, TIPO_SEC, LONGITUD, COORD_X, COORD_Y, IDX_TAB, WIDTH, " &
                                           "OCULTO, SOLOLECTURA, O_DATO, DEFVALUE, LETRA, CMPBASE, ACTUALIZA_CHECKA, HELP_ID"

        ''' <summary>
        ''' Campos que coinciden con los datos dados (TemplateId, FieldName, SectionType si no
        ''' están vacíos), en el orden de la plantilla.
        ''' </summary>
        Public Shared Function FindBy(ByVal Filtro As CLS_Template_Fields) As CLS_Template_Field_Collection
            ' "1 = 1" lets each filter append with " AND " without a special case for the first
            ' condition; with no filters the query returns every row of dbDOC_GRL.
            Dim Condiciones As New List(Of String) From {"1 = 1"}
            Dim Parametros As New List(Of Object)
            ' Parametros holds flat name/value pairs, added in the same order as their conditions.
            ' A filter Id also narrows the query even though the summary lists only TemplateId,
            ' FieldName and SectionType.
            If Filtro.TemplateId > 0 Then Condiciones.Add("CVE_DOC = @CVE_DOC") : Parametros.AddRange({"@CVE_DOC", Filtro.TemplateId})
            If Filtro.Id > 0 Then Condiciones.Add("ID_DATO01 = @ID") : Parametros.AddRange({"@ID", Filtro.Id})
            If Not String.IsNullOrEmpty(Filtro.FieldName) Then Condiciones.Add("NOM_COL = @NOM_COL") : Parametros.AddRange({"@NOM_COL", Filtro.FieldName})
            Dim dt As DataTable = CLS_Conexion.Tabla(String.Format("SELECT {0} FROM dbDOC_GRL WHERE {1} ORDER BY IDX_TAB, ID_DATO01", COLUMNAS, String.Join(" AND ", Condiciones)),
                                                     "", Parametros.ToArray())
            ' Numeric columns go through Numero, which rounds with CInt, so fractional coordinates
            ' or widths come back whole (2.5 becomes 2, 3.5 becomes 4).
            Dim Lista As New CLS_Template_Field_Collection
            For Each dr As DataRow In dt.Rows
                Lista.Add(New CLS_Template_Fields With {
                    .Id = CInt(dr("ID_DATO01")), .TemplateId = CInt(dr("CVE_DOC")), .FieldName = CLS_Template.Texto(dr("NOM_COL")),
                    .Description = CLS_Template.Texto(dr("DATO_GEN")), .FieldType = CLS_Template.Texto(dr("TIPO")),
                    .SectionType = CLS_Template.Texto(dr("TIPO_SEC")), .Length = Numero(dr("LONGITUD")), .Coord_X = Numero(dr("COORD_X")),
                    .Coord_Y = Numero(dr("COORD_Y")), .TabIndex = Numero(dr("IDX_TAB")), .Width = Numero(dr("WIDTH")),
                    .Hide = Numero(dr("OCULTO")) <> 0, .Read_Only = Numero(dr("SOLOLECTURA")) <> 0, .isMandatory = Numero(dr("O_DATO")) <> 0,
                    .DefaultValue = CLS_Template.Texto(dr("DEFVALUE")), .Letter = CLS_Template.Texto(dr("LETRA")), .BaseField = Numero(dr("CMPBASE")),
                    .ActualizaChecka = Numero(dr("ACTUALIZA_CHECKA")) <> 0, .HelpId = Numero(dr("HELP_ID"))})
            Next
            Lista.RemoveAll(Function(c) Not String.IsNullOrEmpty(Filtro.SectionType) AndAlso Filtro.FieldName <> "" AndAlso
                                        Not String.Equals(c.SectionType, Filtro.SectionType, StringComparison.OrdinalIgnoreCase))
            Return Lista
        End Function

        ''' <summary>
        ''' Null and DBNull become 0 so that optional numeric columns never throw during the
        ''' mapping.
        ''' </summary>
        Private Shared Function Numero(ByVal Valor As Object) As Integer
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return 0
            Return CInt(Valor)
        End Function

        ''' <summary>Guarda el campo (nuevo si Id = 0). Regresa su Id.</summary>
        Public Function Save() As Integer
            If Id = 0 Then
                ' The new Id is one more than the current maximum (max 41 gives 42), or 1 on an
                ' empty table. It is assigned before Parametros() is built, so the INSERT carries
                ' the new Id.
                Id = CInt(CLS_Conexion.Escalar("SELECT COALESCE(MAX(ID_DATO01), 0) + 1 FROM dbDOC_GRL", ""))
                ' The VALUES placeholders must stay in the same order as the column names in
                ' COLUMNAS.
                CLS_Conexion.Ejecutar(String.Format("INSERT INTO dbDOC_GRL ({0}) VALUES (@ID, @CVE_DOC, @NOM_COL, @DATO_GEN, @TIPO, @TIPO_SEC, @LONGITUD, " &
                                                    "@COORD_X, @COORD_Y, @IDX_TAB, @WIDTH, @OCULTO, @SOLOLECTURA, @O_DATO, @DEFVALUE, @LETRA, @CMPBASE, " &
                                                    "@ACTUALIZA_CHECKA, @HELP_ID)", COLUMNAS), "", Parametros())
            Else
                CLS_Conexion.Ejecutar("UPDATE dbDOC_GRL SET CVE_DOC = @CVE_DOC, NOM_COL = @NOM_COL, DATO_GEN = @DATO_GEN, TIPO = @TIPO, TIPO_SEC = @TIPO_SEC, " &
                                      "LONGITUD = @LONGITUD, COORD_X = @COORD_X, COORD_Y = @COORD_Y, IDX_TAB = @IDX_TAB, WIDTH = @WIDTH, OCULTO = @OCULTO, " &
                                      "SOLOLECTURA = @SOLOLECTURA, O_DATO = @O_DATO, DEFVALUE = @DEFVALUE, LETRA = @LETRA, CMPBASE = @CMPBASE, " &
                                      "ACTUALIZA_CHECKA = @ACTUALIZA_CHECKA, HELP_ID = @HELP_ID WHERE ID_DATO01 = @ID", "", Parametros())
            End If
            Return Id
        End Function

        ''' <summary>
        ''' Returns name/value pairs in sequence. Double properties are rounded to integers with
        ''' CInt, booleans become 1 or 0, and null strings become "".
        ''' </summary>
        Private Function Parametros() As Object()
            Return {"@ID", Id, "@CVE_DOC", TemplateId, "@NOM_COL", FieldName, "@DATO_GEN", Description, "@TIPO", FieldType, "@TIPO_SEC", SectionType,
                    "@LONGITUD", Length, "@COORD_X", CInt(Coord_X), "@COORD_Y", CInt(Coord_Y), "@IDX_TAB", CInt(TabIndex), "@WIDTH", CInt(Width),
                    "@OCULTO", If(Hide, 1, 0), "@SOLOLECTURA", If(Read_Only, 1, 0), "@O_DATO", If(isMandatory, 1, 0), "@DEFVALUE", If(DefaultValue, ""),
                    "@LETRA", If(Letter, ""), "@CMPBASE", BaseField, "@ACTUALIZA_CHECKA", If(ActualizaChecka, 1, 0), "@HELP_ID", HelpId}
        End Function

        ''' <summary>Tipo de la columna que guarda el campo en la tabla del book (tipos de PostgreSQL a través del stand-in).</summary>
        Friend Function TipoColumna() As String
            ' A null FieldType is handled as "". The comparison is upper-cased, so "fecha" and
            ' "FECHA" map the same way.
            Dim Tipo As String = If(FieldType, "").Trim.ToUpperInvariant
            ' Select Case True tries each case in order and returns on the first true one, so any
            ' "DATE…" prefix, such as DATETIME2, maps to timestamp.
            Select Case True
                Case Tipo = "NUMERO", Tipo = "FLOAT", Tipo = "REAL" : Return "float"
                Case Tipo = "CLAVE" : Return "citext"
                Case Tipo = "FECHA", Tipo.StartsWith("DATE"), Tipo = "SMALLDATETIME" : Return "timestamp"
                Case Tipo = "SINO", Tipo = "BIT" : Return "smallint"
                ' SQL numeric types keep the declared text, so "NUMERIC(10,2)" returns
                ' "NUMERIC(10,2)". MONEY written all upper or all lower case becomes
                ' "numeric(19,4)".
                Case Tipo.StartsWith("NUMERIC"), Tipo.StartsWith("DECIMAL"), Tipo = "INT", Tipo = "SMALLINT", Tipo = "BIGINT", Tipo = "MONEY" : Return FieldType.Trim.Replace("money", "numeric(19,4)").Replace("MONEY", "numeric(19,4)")
                ' Every other type, including TEXTO and ARCHIVO, is stored as citext.
                Case Else : Return "citext"
            End Select
        End Function

    End Class

End Namespace
