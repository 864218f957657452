' Reads the CREATE TABLE statements from the "db.*.sql" scripts embedded in this assembly and
' turns each table of the requested schema into a DataTable with one row per column. Tablas walks
' the resources and hands each script to LeeScript. LeeScript tracks the current search_path, uses
' Cierre to cut out each table body, and builds the table with Tabla. Tabla splits the body with
' Partes, parses each column, and converts its type with TipoSqlServer. Only the first definition
' of a table name is kept, so the script order decides which one wins.
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions

Namespace DataLayer

    ''' <summary>
    ''' Estructura esperada de las tablas del suite, leída de los scripts de db/ que lleva este ensamblado como
    ''' recursos (db.NNN_*.sql): los CREATE TABLE de un esquema (una base de SQL Server) en el formato de
    ''' 024 CLS_DbSTRUCTURE: una tabla por tabla con un renglón por columna (campo, tipo, default, null,
    ''' IDENTITY, nuevo, initQuery). Los tipos vuelven con su nombre de SQL Server.
    ''' </summary>
    Friend Class CLS_EstructuraScripts

        ''' <summary>Tablas del esquema; Archivo limita la lectura a un script (p. ej. "020_minetra.sql").</summary>
        Friend Shared Function Tablas(ByVal Esquema As String, Optional ByVal Archivo As String = Nothing) As DataSet
            Dim ds As New DataSet(Esquema)
            Dim ensamblado As [Assembly] = GetType(CLS_EstructuraScripts).Assembly
            ' Ordinal ordering processes the scripts by their numeric prefix, so an earlier
            ' script's definition of a table takes precedence over a later one.
            For Each recurso As String In ensamblado.GetManifestResourceNames().Where(Function(n) n.StartsWith("db.") AndAlso n.EndsWith(".sql")).OrderBy(Function(n) n, StringComparer.Ordinal)
                ' Archivo must match the whole resource name after "db.", ignoring case.
                If Archivo IsNot Nothing AndAlso Not recurso.Equals("db." & Archivo, StringComparison.OrdinalIgnoreCase) Then Continue For
                Using lector As New StreamReader(ensamblado.GetManifestResourceStream(recurso))
                    LeeScript(lector.ReadToEnd(), Esquema, ds)
                End Using
            Next
            Return ds
        End Function

        Private Shared Sub LeeScript(ByVal Script As String, ByVal Esquema As String, ByVal ds As DataSet)
            ' Line comments are removed first so that commented-out statements are not matched.
            Dim sinComentarios As String = Regex.Replace(Script, "--[^\n]*", "")
            Dim actual As String = ""
            ' Group 1 captures a SET search_path schema; groups 2 and 3 capture the optional
            ' schema qualifier and the table name; the match ends at the opening parenthesis.
            Dim patron As New Regex("SET\s+search_path\s*=\s*(\w+)|CREATE\s+TABLE\s+(?:IF\s+NOT\s+EXISTS\s+)?(?:(\w+)\.)?(\w+)\s*\(", RegexOptions.IgnoreCase)
            Dim m As Match = patron.Match(sinComentarios)
            While m.Success
                If m.Groups(1).Success Then
                    actual = m.Groups(1).Value
                Else
                    ' An unqualified table belongs to the schema of the most recent search_path,
                    ' or to "" if none has appeared yet.
                    Dim esquemaTabla As String = If(m.Groups(2).Success, m.Groups(2).Value, actual)
                    ' The last character of the match is the "(" that opens the column list.
                    Dim fin As Integer = Cierre(sinComentarios, m.Index + m.Length - 1)
                    If esquemaTabla.Equals(Esquema, StringComparison.OrdinalIgnoreCase) AndAlso Not ds.Tables.Contains(m.Groups(3).Value) Then
                        ' The body excludes both parentheses: for "CREATE TABLE t (a int)" the
                        ' substring is "a int".
                        ds.Tables.Add(Tabla(m.Groups(3).Value, sinComentarios.Substring(m.Index + m.Length, fin - m.Index - m.Length)))
                    End If
                End If
                m = m.NextMatch()
            End While
        End Sub

        ''' <summary>Posición del paréntesis que cierra al que está en Abre.</summary>
        Private Shared Function Cierre(ByVal Texto As String, ByVal Abre As Integer) As Integer
            ' Depth starts at 0 and the opening paren makes it 1; the first point where it returns
            ' to 0 is the matching close. If that never happens, the text length is returned, so
            ' the body runs to the end.
            Dim nivel As Integer = 0
            For i As Integer = Abre To Texto.Length - 1
                If Texto(i) = "("c Then nivel += 1
                If Texto(i) = ")"c Then nivel -= 1
                If nivel = 0 Then Return i
            Next
            Return Texto.Length
        End Function

        Private Shared Function Tabla(ByVal Nombre As String, ByVal Columnas As String) As DataTable
            Dim dt As New DataTable(Nombre)
            dt.Columns.Add("campo", GetType(String))
            dt.Columns.Add("tipo", GetType(String))
            dt.Columns.Add("default", GetType(String))
            dt.Columns.Add("null", GetType(Boolean))
            dt.Columns.Add("IDENTITY", GetType(Boolean))
            dt.Columns.Add("nuevo", GetType(Boolean)).DefaultValue = True
            dt.Columns.Add("initQuery", GetType(String)).DefaultValue = ""
            ' Group 2 is the type, taken lazily up to the first constraint keyword; group 3 is the
            ' rest. For "precio numeric(10,2) NOT NULL", this gives campo = precio, tipo =
            ' numeric(10,2) and resto = " NOT NULL".
            Dim definicion As New Regex("^(\w+)\s+(.+?)(?=\s+(?:NOT|NULL|DEFAULT|PRIMARY|GENERATED|REFERENCES|UNIQUE|CHECK)\b|$)(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            For Each parte As String In Partes(Columnas)
                Dim m As Match = definicion.Match(parte.Trim())
                ' Parts that start with a constraint keyword are table-level constraints, not
                ' columns.
                If Not m.Success OrElse Regex.IsMatch(m.Groups(1).Value, "^(PRIMARY|UNIQUE|CONSTRAINT|FOREIGN|CHECK)$", RegexOptions.IgnoreCase) Then Continue For
                Dim resto As String = m.Groups(3).Value
                Dim tipo As String = m.Groups(2).Value.Trim().ToLowerInvariant()
                Dim identidad As Boolean = tipo.EndsWith("serial") OrElse Regex.IsMatch(resto, "GENERATED\s+\w+(\s+BY\s+DEFAULT)?\s+AS\s+IDENTITY", RegexOptions.IgnoreCase)
                ' A default is either a quoted literal (which may contain doubled quotes) or a
                ' word or dotted name, optionally followed by "()", such as now().
                Dim omision As Match = Regex.Match(resto, "DEFAULT\s+('(?:[^']|'')*'|[\w.]+(?:\(\))?)", RegexOptions.IgnoreCase)
                Dim dr As DataRow = dt.NewRow()
                dr("campo") = m.Groups(1).Value
                dr("default") = If(omision.Success, omision.Groups(1).Value, "")
                ' The default is also appended to tipo, which gives a column such as "int DEFAULT
                ' 0".
                dr("tipo") = TipoSqlServer(tipo) & If(omision.Success, " DEFAULT " & omision.Groups(1).Value, "")
                ' A column is nullable unless it is an identity column or is marked NOT NULL or
                ' PRIMARY KEY.
                dr("null") = Not (identidad OrElse Regex.IsMatch(resto, "NOT\s+NULL|PRIMARY\s+KEY", RegexOptions.IgnoreCase))
                dr("IDENTITY") = identidad
                dt.Rows.Add(dr)
            Next
            Return dt
        End Function

        ''' <summary>Las definiciones separadas por comas fuera de paréntesis.</summary>
        Private Shared Function Partes(ByVal Texto As String) As List(Of String)
            Dim lista As New List(Of String)
            Dim nivel As Integer = 0, inicio As Integer = 0
            For i As Integer = 0 To Texto.Length - 1
                If Texto(i) = "("c Then nivel += 1
                If Texto(i) = ")"c Then nivel -= 1
                ' Commas inside parentheses are ignored, so numeric(10,2) stays in one part.
                If Texto(i) = ","c AndAlso nivel = 0 Then lista.Add(Texto.Substring(inicio, i - inicio)) : inicio = i + 1
            Next
            ' The text after the last comma is always added as the final part.
            lista.Add(Texto.Substring(inicio))
            Return lista
        End Function

        Private Shared Function TipoSqlServer(ByVal Tipo As String) As String
            Select Case True
                Case Tipo = "citext" OrElse Tipo = "text" : Return "nvarchar(max)"
                ' varchar(50) becomes nvarchar(50); a varchar without a length becomes
                ' nvarchar(max).
                Case Tipo.StartsWith("varchar") OrElse Tipo.StartsWith("character varying") : Return If(Tipo.Contains("("), "nvarchar" & Tipo.Substring(Tipo.IndexOf("("c)), "nvarchar(max)")
                Case Tipo = "boolean" : Return "bit"
                Case Tipo.StartsWith("timestamp") : Return "datetime"
                Case Tipo = "bytea" : Return "varbinary(max)"
                Case Tipo = "serial" OrElse Tipo = "integer" : Return "int"
                Case Tipo = "bigserial" : Return "bigint"
                Case Tipo = "double precision" : Return "float"
                ' Any other type is returned in lowercase and otherwise unchanged.
                Case Else : Return Tipo
            End Select
        End Function

    End Class

End Namespace
