' Part of the stand-in for the Jet/ACE OLE DB provider (System.Data.OleDb, see
' OleDbConnection.vb): reads the few SQL statements the suite sends to Excel sheets and .dbf
' files and evaluates their WHERE clauses.
'   SELECT * | col, ... FROM table [WHERE cond]
'   INSERT INTO table [(col, ...)] VALUES (value, ...)
'   UPDATE table SET col = value [, ...] [WHERE cond]
'   CREATE TABLE table (col type[(n[, d])], ...)
' cond: comparisons (= <> != < > <= >=), IS [NOT] NULL, AND, OR, NOT and parentheses.
' A value is 'text', a number, #date#, NULL or ? (the next parameter, by position).
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Namespace Global.System.Data.OleDb

    Friend Class SentenciaOleDb

        Friend Enum Tipo
            Seleccion
            Insercion
            Actualizacion
            Creacion
        End Enum

        ' A column definition of CREATE TABLE.
        Friend Class Definicion
            Friend Nombre As String
            Friend TipoSql As String
            Friend Longitud As Integer = -1
            Friend Decimales As Integer = -1
        End Class

        Friend Clase As Tipo
        Friend Tabla As String
        ' SELECT: the columns (empty for *). INSERT/UPDATE: the columns written.
        Friend Columnas As New List(Of String)
        ' INSERT/UPDATE: the values, in the order of Columnas.
        Friend Valores As New List(Of Object)
        Friend Definiciones As New List(Of Definicion)
        Private _Condicion As Nodo

        Private _Piezas As List(Of String)
        Private _Pos As Integer
        Private _Parametros As List(Of OleDbParameter)
        Private _SiguienteParametro As Integer

        Friend Shared Function Analizar(sql As String, parametros As OleDbParameterCollection) As SentenciaOleDb
            Dim s As New SentenciaOleDb()
            s._Piezas = Trocear(sql)
            s._Parametros = parametros.Lista
            Dim p As String = s.Tomar().ToUpperInvariant()
            Select Case p
                Case "SELECT"
                    s.Clase = Tipo.Seleccion
                    If s.Ver() = "*" Then
                        s.Tomar()
                    Else
                        ' Each item must be a bare column name. An alias with AS, which Jet's SQL
                        ' accepts, ends the list and then fails the FROM check below.
                        Do
                            s.Columnas.Add(SinCorchetes(s.Tomar()))
                        Loop While s.Saltar(",")
                    End If
                    s.Esperar("FROM")
                    s.Tabla = SinCorchetes(s.Tomar())
                    If s.Saltar("WHERE") Then s._Condicion = s.LeerO()
                Case "INSERT"
                    s.Clase = Tipo.Insercion
                    s.Esperar("INTO")
                    s.Tabla = SinCorchetes(s.Tomar())
                    If s.Saltar("(") Then
                        Do
                            s.Columnas.Add(SinCorchetes(s.Tomar()))
                        Loop While s.Saltar(",")
                        s.Esperar(")")
                    End If
                    s.Esperar("VALUES")
                    s.Esperar("(")
                    Do
                        s.Valores.Add(s.LeerValor())
                    Loop While s.Saltar(",")
                    s.Esperar(")")
                Case "UPDATE"
                    s.Clase = Tipo.Actualizacion
                    s.Tabla = SinCorchetes(s.Tomar())
                    s.Esperar("SET")
                    Do
                        s.Columnas.Add(SinCorchetes(s.Tomar()))
                        s.Esperar("=")
                        s.Valores.Add(s.LeerValor())
                    Loop While s.Saltar(",")
                    If s.Saltar("WHERE") Then s._Condicion = s.LeerO()
                Case "CREATE"
                    s.Clase = Tipo.Creacion
                    s.Esperar("TABLE")
                    s.Tabla = SinCorchetes(s.Tomar())
                    s.Esperar("(")
                    Do
                        Dim d As New Definicion()
                        d.Nombre = SinCorchetes(s.Tomar())
                        d.TipoSql = s.Tomar().ToUpperInvariant()
                        If s.Saltar("(") Then
                            d.Longitud = CInt(s.Tomar())
                            If s.Saltar(",") Then d.Decimales = CInt(s.Tomar())
                            s.Esperar(")")
                        End If
                        s.Definiciones.Add(d)
                    Loop While s.Saltar(",")
                    s.Esperar(")")
                ' DELETE, DROP TABLE and the other statements that Jet's SQL also has throw
                ' NotSupportedException here.
                Case Else
                    Throw New NotSupportedException("Instrucción SQL no válida: " & sql)
            End Select
            s.Saltar(";")
            ' Jet accepts clauses such as ORDER BY and GROUP BY after the parts read above. Here
            ' any such clause is left over and raises this syntax error.
            If s._Pos < s._Piezas.Count Then Throw New InvalidOperationException("Error de sintaxis en la instrucción SQL cerca de '" & s.Ver() & "': " & sql)
            Return s
        End Function

        ' The rows of the table that meet the WHERE clause, with the SELECT's columns.
        Friend Function Filtrar(tabla As DataTable) As DataTable
            Dim resultado As DataTable = tabla.Clone()
            For Each fila As DataRow In tabla.Rows
                If Cumple(fila) Then resultado.ImportRow(fila)
            Next
            If Columnas.Count > 0 Then
                For Each nombre As String In Columnas
                    If Not resultado.Columns.Contains(nombre) Then Throw New InvalidOperationException("No se han especificado valores para algunos de los parámetros requeridos.")
                Next
                ' The kept columns stay in the table's order, not in the order of the SELECT list
                ' as Jet returns them. A column named twice in the list appears only once.
                Dim quitar As New List(Of DataColumn)
                For Each c As DataColumn In resultado.Columns
                    If Not Columnas.Exists(Function(n) String.Equals(n, c.ColumnName, StringComparison.OrdinalIgnoreCase)) Then quitar.Add(c)
                Next
                For Each c As DataColumn In quitar
                    resultado.Columns.Remove(c)
                Next
            End If
            Return resultado
        End Function

        Friend Function Cumple(fila As DataRow) As Boolean
            If _Condicion Is Nothing Then Return True
            Return CBool(_Condicion.Evaluar(fila))
        End Function

        ' ---- lectura de piezas ----

        Private Shared Function Trocear(sql As String) As List(Of String)
            Dim piezas As New List(Of String)
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "'"c Then
                    Dim sb As New StringBuilder("'")
                    i += 1
                    While i < sql.Length
                        If sql(i) = "'"c Then
                            If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then
                                sb.Append("'"c) : i += 2 : Continue While
                            End If
                            Exit While
                        End If
                        sb.Append(sql(i)) : i += 1
                    End While
                    i += 1
                    piezas.Add(sb.ToString())
                ElseIf c = "["c Then
                    Dim fin As Integer = sql.IndexOf("]"c, i)
                    If fin < 0 Then fin = sql.Length - 1
                    piezas.Add(sql.Substring(i, fin - i + 1))
                    i = fin + 1
                ElseIf c = "#"c Then
                    Dim fin As Integer = sql.IndexOf("#"c, i + 1)
                    If fin < 0 Then fin = sql.Length - 1
                    piezas.Add(sql.Substring(i, fin - i + 1))
                    i = fin + 1
                ElseIf "<>!".IndexOf(c) >= 0 AndAlso i + 1 < sql.Length AndAlso "=>".IndexOf(sql(i + 1)) >= 0 Then
                    piezas.Add(sql.Substring(i, 2))
                    i += 2
                ElseIf "(),=<>*?;".IndexOf(c) >= 0 Then
                    piezas.Add(c.ToString())
                    i += 1
                Else
                    Dim ini As Integer = i
                    While i < sql.Length AndAlso Not Char.IsWhiteSpace(sql(i)) AndAlso "(),=<>!*?;'[#".IndexOf(sql(i)) < 0
                        i += 1
                    End While
                    ' a sign glued to a number (-5) stays with it
                    piezas.Add(sql.Substring(ini, i - ini))
                End If
            End While
            Return piezas
        End Function

        Private Function Ver() As String
            If _Pos < _Piezas.Count Then Return _Piezas(_Pos)
            Return ""
        End Function

        Private Function Tomar() As String
            If _Pos >= _Piezas.Count Then Throw New InvalidOperationException("Error de sintaxis: la instrucción SQL termina antes de tiempo.")
            _Pos += 1
            Return _Piezas(_Pos - 1)
        End Function

        Private Function Saltar(pieza As String) As Boolean
            If String.Equals(Ver(), pieza, StringComparison.OrdinalIgnoreCase) Then
                _Pos += 1
                Return True
            End If
            Return False
        End Function

        Private Sub Esperar(pieza As String)
            If Not Saltar(pieza) Then Throw New InvalidOperationException("Error de sintaxis en la instrucción SQL: se esperaba '" & pieza & "' y se encontró '" & Ver() & "'.")
        End Sub

        Private Shared Function SinCorchetes(nombre As String) As String
            If nombre.StartsWith("[") AndAlso nombre.EndsWith("]") Then Return nombre.Substring(1, nombre.Length - 2)
            Return nombre
        End Function

        ' A literal value, NULL or ?.
        Private Function LeerValor() As Object
            Dim p As String = Tomar()
            If p = "?" Then
                If _SiguienteParametro >= _Parametros.Count Then Throw New InvalidOperationException("No se han especificado valores para algunos de los parámetros requeridos.")
                _SiguienteParametro += 1
                Return _Parametros(_SiguienteParametro - 1).ValorEfectivo()
            End If
            If p.StartsWith("'") Then Return p.Substring(1)
            If p.StartsWith("#") Then Return DateTime.Parse(p.Trim("#"c), CultureInfo.InvariantCulture)
            If String.Equals(p, "NULL", StringComparison.OrdinalIgnoreCase) Then Return DBNull.Value
            If String.Equals(p, "TRUE", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(p, "FALSE", StringComparison.OrdinalIgnoreCase) Then Return False
            Dim numero As Double
            If Double.TryParse(p, NumberStyles.Float, CultureInfo.InvariantCulture, numero) Then Return numero
            Throw New InvalidOperationException("No se han especificado valores para algunos de los parámetros requeridos.")
        End Function

        ' ---- condición WHERE ----

        Private MustInherit Class Nodo
            Friend MustOverride Function Evaluar(fila As DataRow) As Object
        End Class

        Private Class Constante
            Inherits Nodo
            Friend Valor As Object
            Friend Overrides Function Evaluar(fila As DataRow) As Object
                Return Valor
            End Function
        End Class

        Private Class Columna
            Inherits Nodo
            Friend Nombre As String
            Friend Overrides Function Evaluar(fila As DataRow) As Object
                If Not fila.Table.Columns.Contains(Nombre) Then Throw New InvalidOperationException("No se han especificado valores para algunos de los parámetros requeridos.")
                Return fila(Nombre)
            End Function
        End Class

        Private Class Operacion
            Inherits Nodo
            Friend Operador As String
            Friend Izquierda, Derecha As Nodo
            Friend Overrides Function Evaluar(fila As DataRow) As Object
                Select Case Operador
                    Case "AND" : Return CBool(Izquierda.Evaluar(fila)) AndAlso CBool(Derecha.Evaluar(fila))
                    Case "OR" : Return CBool(Izquierda.Evaluar(fila)) OrElse CBool(Derecha.Evaluar(fila))
                    ' A comparison with NULL gives False here (see below), so NOT turns it into
                    ' True. In Jet's three-valued logic the result stays Null and the row is left
                    ' out.
                    Case "NOT" : Return Not CBool(Izquierda.Evaluar(fila))
                    Case "IS NULL" : Return EsNulo(Izquierda.Evaluar(fila))
                    Case "IS NOT NULL" : Return Not EsNulo(Izquierda.Evaluar(fila))
                End Select
                Dim a As Object = Izquierda.Evaluar(fila), b As Object = Derecha.Evaluar(fila)
                If EsNulo(a) OrElse EsNulo(b) Then Return False
                Dim r As Integer = Comparar(a, b)
                Select Case Operador
                    Case "=" : Return r = 0
                    Case "<>", "!=" : Return r <> 0
                    Case "<" : Return r < 0
                    Case ">" : Return r > 0
                    Case "<=" : Return r <= 0
                    Case Else : Return r >= 0
                End Select
            End Function
        End Class

        Private Shared Function EsNulo(v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull
        End Function

        Private Shared Function Comparar(a As Object, b As Object) As Integer
            Dim x, y As Double
            If EsNumero(a, x) AndAlso EsNumero(b, y) Then Return x.CompareTo(y)
            If TypeOf a Is DateTime OrElse TypeOf b Is DateTime Then
                Return Convert.ToDateTime(a, CultureInfo.CurrentCulture).CompareTo(Convert.ToDateTime(b, CultureInfo.CurrentCulture))
            End If
            Return String.Compare(Convert.ToString(a, CultureInfo.InvariantCulture).TrimEnd(),
                                  Convert.ToString(b, CultureInfo.InvariantCulture).TrimEnd(), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function EsNumero(v As Object, ByRef numero As Double) As Boolean
            If TypeOf v Is String OrElse TypeOf v Is DateTime OrElse TypeOf v Is Boolean Then Return False
            If TypeOf v Is IConvertible Then
                numero = Convert.ToDouble(v, CultureInfo.InvariantCulture)
                Return True
            End If
            Return False
        End Function

        Private Function LeerO() As Nodo
            Dim n As Nodo = LeerY()
            While Saltar("OR")
                n = New Operacion With {.Operador = "OR", .Izquierda = n, .Derecha = LeerY()}
            End While
            Return n
        End Function

        Private Function LeerY() As Nodo
            Dim n As Nodo = LeerNo()
            While Saltar("AND")
                n = New Operacion With {.Operador = "AND", .Izquierda = n, .Derecha = LeerNo()}
            End While
            Return n
        End Function

        Private Function LeerNo() As Nodo
            If Saltar("NOT") Then Return New Operacion With {.Operador = "NOT", .Izquierda = LeerNo()}
            If Saltar("(") Then
                Dim n As Nodo = LeerO()
                Esperar(")")
                Return n
            End If
            Dim izquierda As Nodo = LeerOperando()
            If Saltar("IS") Then
                Dim negado As Boolean = Saltar("NOT")
                Esperar("NULL")
                Return New Operacion With {.Operador = If(negado, "IS NOT NULL", "IS NULL"), .Izquierda = izquierda}
            End If
            Dim op As String = Ver()
            ' Only these comparisons are read. LIKE, IN and BETWEEN, which Jet's SQL has, end here
            ' with a syntax error.
            If Array.IndexOf(New String() {"=", "<>", "!=", "<", ">", "<=", ">="}, op) < 0 Then Throw New InvalidOperationException("Error de sintaxis en la cláusula WHERE cerca de '" & op & "'.")
            Tomar()
            Return New Operacion With {.Operador = op, .Izquierda = izquierda, .Derecha = LeerOperando()}
        End Function

        Private Function LeerOperando() As Nodo
            Dim p As String = Ver()
            ' TRUE, FALSE and double-quoted text are not constants here and fall through to a
            ' column name, which then throws when evaluated. Jet takes True and False as Boolean
            ' constants and double quotes as text delimiters.
            If p = "?" OrElse p.StartsWith("'") OrElse p.StartsWith("#") OrElse String.Equals(p, "NULL", StringComparison.OrdinalIgnoreCase) _
                    OrElse (p.Length > 0 AndAlso (Char.IsDigit(p(0)) OrElse p(0) = "-"c OrElse p(0) = "."c)) Then
                Return New Constante With {.Valor = LeerValor()}
            End If
            Return New Columna With {.Nombre = SinCorchetes(Tomar())}
        End Function

    End Class

End Namespace
