Imports System.Text

Namespace DataLayer

    ''' <summary>
    ''' Pasa el cuerpo T-SQL de un procedimiento guardado (dbPROCEDURES.STOREDPROCEDURE, lo que
    ''' escriben las formas de conceptos de cálculo) al cuerpo PL/pgSQL de la función usp_Name que
    ''' lo sustituye en PostgreSQL. Cubre lo que esos cuerpos usan: DECLARE, SET @x = ...,
    ''' SELECT @x = ... FROM ..., IF / ELSE / WHILE con BEGIN ... END o una sola sentencia, RETURN,
    ''' UPDATE / INSERT / DELETE. Los parámetros (@E...) se escriben calificados con el nombre de la
    ''' función y las variables con la etiqueta del bloque, para no confundirse con columnas.
    ''' </summary>
    Friend NotInheritable Class CLS_TraduceProcedimiento

        Private Const ETIQUETA As String = "cuerpo"

        Private Class Tok
            Public Texto As String
            Public Tipo As Char        ' w palabra, v @variable, s cadena, o otro
            Public Espacio As String = ""
            Public Function Es(ParamArray Palabras As String()) As Boolean
                If Tipo <> "w"c Then Return False
                For Each p As String In Palabras
                    If String.Equals(Texto, p, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
                Return False
            End Function
            Public Function EsOp(ByVal Op As String) As Boolean
                Return Tipo = "o"c AndAlso Texto = Op
            End Function
        End Class

        Private ReadOnly m_Funcion As String
        Private ReadOnly m_Parametros As HashSet(Of String)
        Private ReadOnly m_Locales As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_Salida As New StringBuilder
        Private m_Sentencias As List(Of List(Of Tok))

        Private Sub New(ByVal Funcion As String, ByVal Parametros As IEnumerable(Of String))
            m_Funcion = Funcion.ToLowerInvariant
            m_Parametros = New HashSet(Of String)(Parametros, StringComparer.OrdinalIgnoreCase)
        End Sub

        ''' <summary>Cuerpo PL/pgSQL para la función Funcion con los parámetros dados (sin @).</summary>
        Public Shared Function Traduce(ByVal CuerpoTSql As String, ByVal Funcion As String, ByVal Parametros As IEnumerable(Of String)) As String
            Dim t As New CLS_TraduceProcedimiento(Funcion, Parametros)
            Return t.Genera(If(CuerpoTSql, ""))
        End Function

        Private Function Genera(ByVal Texto As String) As String
            m_Sentencias = Separa(Tokens(Texto))
            Dim Declaraciones As New StringBuilder
            For Each s As List(Of Tok) In m_Sentencias
                If s.Count > 0 AndAlso s(0).Es("DECLARE") Then Declara(s, Declaraciones)
            Next
            Dim i As Integer = 0
            While i < m_Sentencias.Count
                i = Sentencia(i)
            End While
            Return "#variable_conflict use_column" & vbLf & "<<" & ETIQUETA & ">>" & vbLf & "DECLARE" & vbLf & Declaraciones.ToString() &
                   "BEGIN" & vbLf & m_Salida.ToString() & "END " & ETIQUETA & ";"
        End Function

        ' ---- tokens ----
        Private Shared Function Tokens(ByVal s As String) As List(Of Tok)
            Dim Lista As New List(Of Tok)
            Dim Espacio As New StringBuilder
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                If Char.IsWhiteSpace(c) Then
                    Espacio.Append(c) : i += 1 : Continue While
                End If
                If c = "-"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "-"c Then
                    While i < s.Length AndAlso s(i) <> ControlChars.Lf : i += 1 : End While
                    Espacio.Append(" "c) : Continue While
                End If
                If c = "/"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "*"c Then
                    Dim Fin As Integer = s.IndexOf("*/", i + 2, StringComparison.Ordinal)
                    i = If(Fin < 0, s.Length, Fin + 2)
                    Espacio.Append(" "c) : Continue While
                End If
                Dim t As New Tok With {.Espacio = If(Espacio.Length > 0, " ", "")}
                Espacio.Clear()
                If c = "'"c Then
                    Dim j As Integer = i + 1
                    While j < s.Length
                        If s(j) = "'"c Then
                            If j + 1 < s.Length AndAlso s(j + 1) = "'"c Then j += 2 : Continue While
                            Exit While
                        End If
                        j += 1
                    End While
                    t.Tipo = "s"c : t.Texto = s.Substring(i, Math.Min(j + 1, s.Length) - i) : i = j + 1
                ElseIf c = "N"c AndAlso i + 1 < s.Length AndAlso s(i + 1) = "'"c Then
                    i += 1 : Espacio.Append(t.Espacio) : Continue While
                ElseIf c = "["c Then
                    Dim j As Integer = s.IndexOf("]"c, i + 1)
                    If j < 0 Then j = s.Length
                    t.Tipo = "w"c : t.Texto = s.Substring(i + 1, j - i - 1) : i = j + 1
                ElseIf c = "@"c Then
                    Dim j As Integer = i + 1
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "@"c) : j += 1 : End While
                    t.Tipo = "v"c : t.Texto = s.Substring(i, j - i) : i = j
                ElseIf Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c Then
                    Dim j As Integer = i + 1
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "#"c OrElse s(j) = "$"c OrElse (s(j) = "."c AndAlso Char.IsDigit(c))) : j += 1 : End While
                    t.Tipo = "w"c : t.Texto = s.Substring(i, j - i) : i = j
                Else
                    Dim Dos As String = If(i + 1 < s.Length, s.Substring(i, 2), "")
                    If Dos = "<>" OrElse Dos = ">=" OrElse Dos = "<=" OrElse Dos = "!=" Then
                        t.Texto = Dos : i += 2
                    Else
                        t.Texto = c.ToString() : i += 1
                    End If
                    t.Tipo = "o"c
                End If
                Lista.Add(t)
            End While
            Return Lista
        End Function

        ' ---- sentencias ----
        Private Shared ReadOnly Inicios As String() = {"SELECT", "SET", "IF", "ELSE", "BEGIN", "END", "UPDATE", "INSERT", "DELETE", "DECLARE", "RETURN", "WHILE", "PRINT"}

        Private Shared Function Separa(ByVal Lista As List(Of Tok)) As List(Of List(Of Tok))
            Dim Sentencias As New List(Of List(Of Tok))
            Dim Actual As New List(Of Tok)
            Dim Parentesis As Integer = 0
            Dim Casos As Integer = 0
            For Each t As Tok In Lista
                If t.EsOp("(") Then Parentesis += 1
                If t.EsOp(")") Then Parentesis -= 1
                If t.EsOp(";") AndAlso Parentesis = 0 Then
                    If Actual.Count > 0 Then Sentencias.Add(Actual)
                    Actual = New List(Of Tok)
                    Continue For
                End If
                Dim Nueva As Boolean = False
                If t.Es("CASE") Then
                    Casos += 1
                ElseIf t.Es("END") AndAlso Casos > 0 Then
                    Casos -= 1
                ElseIf Parentesis = 0 AndAlso Casos = 0 AndAlso t.Es(Inicios) AndAlso Actual.Count > 0 Then
                    Nueva = True
                    If t.Es("SELECT") AndAlso Actual(0).Es("INSERT") Then Nueva = False
                    If t.Es("SET") AndAlso Actual(0).Es("UPDATE") Then Nueva = False
                End If
                If Nueva Then
                    Sentencias.Add(Actual)
                    Actual = New List(Of Tok)
                End If
                Actual.Add(t)
                ' BEGIN, END y ELSE son sentencias de una palabra (salvo BEGIN TRAN...).
                If Parentesis = 0 AndAlso Casos = 0 AndAlso Actual.Count = 1 AndAlso (t.Es("BEGIN") OrElse t.Es("ELSE") OrElse (t.Es("END") AndAlso Casos = 0)) Then
                    Sentencias.Add(Actual)
                    Actual = New List(Of Tok)
                End If
            Next
            If Actual.Count > 0 Then Sentencias.Add(Actual)
            Return Sentencias
        End Function

        ''' <summary>Escribe la sentencia i (con su cuerpo si es IF / WHILE / BEGIN). Regresa el índice de la siguiente.</summary>
        Private Function Sentencia(ByVal i As Integer) As Integer
            Dim s As List(Of Tok) = m_Sentencias(i)
            Dim Primero As Tok = s(0)
            If Primero.Es("IF") Then
                Linea("IF " & Texto(s, 1, s.Count) & " THEN")
                Dim j As Integer = Cuerpo(i + 1)
                If j < m_Sentencias.Count AndAlso m_Sentencias(j)(0).Es("ELSE") Then
                    Linea("ELSE")
                    j = Cuerpo(j + 1)
                End If
                Linea("END IF;")
                Return j
            ElseIf Primero.Es("WHILE") Then
                Linea("WHILE " & Texto(s, 1, s.Count) & " LOOP")
                Dim j As Integer = Cuerpo(i + 1)
                Linea("END LOOP;")
                Return j
            ElseIf Primero.Es("BEGIN") Then
                If s.Count > 1 Then Return i + 1  ' BEGIN TRAN: la función ya corre en una transacción
                Linea("BEGIN")
                Dim j As Integer = i + 1
                While j < m_Sentencias.Count AndAlso Not m_Sentencias(j)(0).Es("END")
                    j = Sentencia(j)
                End While
                Linea("END;")
                Return j + 1
            ElseIf Primero.Es("END", "ELSE", "DECLARE", "PRINT") Then
                Return i + 1
            ElseIf Primero.Es("SET") Then
                If s.Count > 2 AndAlso s(1).Tipo = "v"c AndAlso s(2).EsOp("=") Then
                    Linea(Variable(s(1).Texto) & " := " & Texto(s, 3, s.Count) & ";")
                End If  ' SET NOCOUNT ON y demás opciones de sesión no aplican
                Return i + 1
            ElseIf Primero.Es("RETURN") Then
                Linea("RETURN;")
                Return i + 1
            ElseIf Primero.Es("SELECT") Then
                Linea(Seleccion(s))
                Return i + 1
            Else
                Linea(Texto(s, 0, s.Count) & ";")
                Return i + 1
            End If
        End Function

        ''' <summary>Cuerpo de un IF / ELSE / WHILE: un bloque BEGIN ... END o una sola sentencia.</summary>
        Private Function Cuerpo(ByVal i As Integer) As Integer
            If i >= m_Sentencias.Count Then Return i
            If m_Sentencias(i)(0).Es("BEGIN") AndAlso m_Sentencias(i).Count = 1 Then
                Dim j As Integer = i + 1
                While j < m_Sentencias.Count AndAlso Not m_Sentencias(j)(0).Es("END")
                    j = Sentencia(j)
                End While
                Return j + 1
            End If
            Return Sentencia(i)
        End Function

        ''' <summary>SELECT @a = x, @b = y FROM ... -> SELECT x, y INTO a, b FROM ...; sin asignaciones, PERFORM.</summary>
        Private Function Seleccion(ByVal s As List(Of Tok)) As String
            Dim k As Integer = 1
            Dim Limite As String = ""
            If k + 1 < s.Count AndAlso s(k).Es("TOP") Then
                Limite = " LIMIT " & s(k + 1).Texto
                k += 2
            End If
            ' Lista de columnas hasta FROM (a nivel 0).
            Dim Fin As Integer = s.Count
            Dim Nivel As Integer = 0
            Dim Elementos As New List(Of (Integer, Integer))
            Dim Inicio As Integer = k
            For j As Integer = k To s.Count - 1
                If s(j).EsOp("(") Then Nivel += 1
                If s(j).EsOp(")") Then Nivel -= 1
                If Nivel = 0 AndAlso s(j).Es("FROM", "WHERE", "ORDER", "GROUP") Then Fin = j : Exit For
                If Nivel = 0 AndAlso s(j).EsOp(",") Then Elementos.Add((Inicio, j)) : Inicio = j + 1
            Next
            Elementos.Add((Inicio, Fin))
            Dim Destinos As New List(Of String)
            Dim Expresiones As New List(Of String)
            For Each e In Elementos
                If e.Item2 - e.Item1 >= 3 AndAlso s(e.Item1).Tipo = "v"c AndAlso s(e.Item1 + 1).EsOp("=") Then
                    Destinos.Add(Variable(s(e.Item1).Texto))
                    Expresiones.Add(Texto(s, e.Item1 + 2, e.Item2))
                Else
                    Expresiones.Add(Texto(s, e.Item1, e.Item2))
                End If
            Next
            Dim Resto As String = Texto(s, Fin, s.Count)
            If Destinos.Count = 0 Then Return "PERFORM " & String.Join(", ", Expresiones) & If(Resto = "", "", " " & Resto) & Limite & ";"
            Return "SELECT " & String.Join(", ", Expresiones) & " INTO " & String.Join(", ", Destinos) & If(Resto = "", "", " " & Resto) & Limite & ";"
        End Function

        ''' <summary>DECLARE @a int, @b varchar(10) = 'x' -> a integer; b citext := 'x';</summary>
        Private Sub Declara(ByVal s As List(Of Tok), ByVal Destino As StringBuilder)
            Dim Nivel As Integer = 0
            Dim Inicio As Integer = 1
            For j As Integer = 1 To s.Count
                If j < s.Count Then
                    If s(j).EsOp("(") Then Nivel += 1
                    If s(j).EsOp(")") Then Nivel -= 1
                    If Not (Nivel = 0 AndAlso s(j).EsOp(",")) Then Continue For
                End If
                If j - Inicio >= 2 AndAlso s(Inicio).Tipo = "v"c Then
                    Dim Nombre As String = s(Inicio).Texto.TrimStart("@"c).ToLowerInvariant
                    m_Locales(Nombre) = Nombre
                    Dim Igual As Integer = s.FindIndex(Inicio, j - Inicio, Function(x) x.EsOp("="))
                    Dim Tipo As String = Tipo_(s(Inicio + 1).Texto)
                    Dim Valor As String = If(Igual > 0, " := " & Texto(s, Igual + 1, j), "")
                    Destino.Append("  " & Nombre & " " & Tipo & Valor & ";" & vbLf)
                End If
                Inicio = j + 1
            Next
        End Sub

        Private Shared Function Tipo_(ByVal TipoTSql As String) As String
            Select Case TipoTSql.ToUpperInvariant
                Case "INT", "INTEGER", "SMALLINT", "TINYINT", "BIT" : Return "integer"
                Case "BIGINT" : Return "bigint"
                Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY", "FLOAT", "REAL" : Return "numeric"
                Case "DATETIME", "DATE", "SMALLDATETIME", "DATETIME2" : Return "timestamp"
                Case Else : Return "citext"
            End Select
        End Function

        ''' <summary>Nombre PL/pgSQL de @x: parámetro calificado con la función, variable con la etiqueta del bloque.</summary>
        Private Function Variable(ByVal Nombre As String) As String
            Dim n As String = Nombre.TrimStart("@"c).ToLowerInvariant
            If m_Parametros.Contains(n) Then Return m_Funcion & "." & n
            If m_Locales.ContainsKey(n) Then Return ETIQUETA & "." & n
            Return n
        End Function

        Private Function Texto(ByVal s As List(Of Tok), ByVal Desde As Integer, ByVal Hasta As Integer) As String
            Dim sb As New StringBuilder
            For j As Integer = Desde To Hasta - 1
                Dim t As Tok = s(j)
                If j > Desde Then sb.Append(t.Espacio)
                sb.Append(If(t.Tipo = "v"c, Variable(t.Texto), t.Texto))
            Next
            Return sb.ToString()
        End Function

        Private Sub Linea(ByVal Texto As String)
            m_Salida.Append("  ").Append(Texto).Append(vbLf)
        End Sub

    End Class

End Namespace
