' Part of the stand-in for the Jet OLE DB provider with "Extended Properties=dBASE IV"
' (System.Data.OleDb, see OleDbConnection.vb): a small dBASE III/IV reader and writer. The
' connection's Data Source is a folder and table NAME is the file NAME.dbf in it. Field types
' C (text), N and F (numbers), D (dates) and L (logical); text in Windows-1252 unless the file's
' language byte says code page 437 or 850. Runs SELECT, INSERT, UPDATE and CREATE TABLE
' (SentenciaOleDb.vb).
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class ArchivoDbf

        Private Class Campo
            Friend Nombre As String
            Friend Tipo As Char
            Friend Longitud As Integer
            Friend Decimales As Integer
            Friend Desplazamiento As Integer
        End Class

        Private ReadOnly _Ruta As String
        Private ReadOnly _Campos As New List(Of Campo)
        Private _Registros As Integer
        Private _LongEncabezado As Integer
        Private _LongRegistro As Integer
        Private _Codificacion As Encoding

        Private Sub New(ruta As String)
            _Ruta = ruta
        End Sub

        Friend Shared Function Ejecutar(carpeta As String, s As SentenciaOleDb, ByRef filasAfectadas As Integer) As DataTable
            Dim ruta As String = RutaDeTabla(carpeta, s.Tabla)
            filasAfectadas = 0
            If s.Clase = SentenciaOleDb.Tipo.Creacion Then
                ' Failures in this stub are InvalidOperationException or NotSupportedException,
                ' while the Jet provider reports them as OleDbException.
                If File.Exists(ruta) Then Throw New InvalidOperationException("La tabla '" & s.Tabla & "' ya existe.")
                Crear(ruta, s.Definiciones)
                Return Nothing
            End If
            If Not File.Exists(ruta) Then Throw New InvalidOperationException("El motor de base de datos Microsoft Jet no pudo encontrar el objeto '" & s.Tabla & "'. Asegúrese de que el objeto existe y de que escribe su nombre y la ruta de acceso correctamente.")
            Dim dbf As ArchivoDbf = Abrir(ruta)
            Select Case s.Clase
                Case SentenciaOleDb.Tipo.Seleccion
                    Dim tabla As DataTable = s.Filtrar(dbf.Leer(Nothing))
                    filasAfectadas = tabla.Rows.Count
                    Return tabla
                Case SentenciaOleDb.Tipo.Insercion
                    dbf.Insertar(s)
                    filasAfectadas = 1
                Case SentenciaOleDb.Tipo.Actualizacion
                    filasAfectadas = dbf.Actualizar(s)
            End Select
            Return Nothing
        End Function

        ' NAME.dbf in the folder, whatever the case of the name on disk.
        Private Shared Function RutaDeTabla(carpeta As String, tabla As String) As String
            Dim nombre As String = tabla
            If Not nombre.EndsWith(".dbf", StringComparison.OrdinalIgnoreCase) Then nombre &= ".dbf"
            Dim ruta As String = Path.Combine(carpeta, nombre)
            If File.Exists(ruta) OrElse Not Directory.Exists(carpeta) Then Return ruta
            For Each archivo As String In Directory.GetFiles(carpeta)
                If String.Equals(Path.GetFileName(archivo), nombre, StringComparison.OrdinalIgnoreCase) Then Return archivo
            Next
            Return ruta
        End Function

        Private Shared Sub Crear(ruta As String, definiciones As List(Of SentenciaOleDb.Definicion))
            Dim dbf As New ArchivoDbf(ruta)
            dbf._Codificacion = Encoding.GetEncoding(1252)
            Dim desplazamiento As Integer = 1
            For Each d As SentenciaOleDb.Definicion In definiciones
                Dim c As New Campo With {.Nombre = d.Nombre.ToUpperInvariant()}
                Select Case d.TipoSql
                    Case "CHAR", "VARCHAR", "TEXT", "STRING", "NCHAR", "NVARCHAR"
                        c.Tipo = "C"c : c.Longitud = If(d.Longitud > 0, Math.Min(d.Longitud, 254), 254)
                    Case "NUMERIC", "DECIMAL", "NUMBER"
                        c.Tipo = "N"c : c.Longitud = If(d.Longitud > 0, d.Longitud, 18) : c.Decimales = Math.Max(d.Decimales, 0)
                    Case "DOUBLE", "FLOAT", "REAL", "SINGLE"
                        c.Tipo = "N"c : c.Longitud = 20 : c.Decimales = 5
                    Case "CURRENCY", "MONEY"
                        c.Tipo = "N"c : c.Longitud = 20 : c.Decimales = 4
                    Case "INTEGER", "INT", "LONG"
                        c.Tipo = "N"c : c.Longitud = 11
                    Case "SMALLINT", "SHORT", "BYTE", "TINYINT"
                        c.Tipo = "N"c : c.Longitud = 6
                    Case "DATE", "DATETIME"
                        c.Tipo = "D"c : c.Longitud = 8
                    Case "BIT", "LOGICAL", "YESNO", "BOOLEAN"
                        c.Tipo = "L"c : c.Longitud = 1
                    Case Else
                        Throw New NotSupportedException("Tipo de campo no admitido en dBASE: " & d.TipoSql)
                End Select
                c.Desplazamiento = desplazamiento
                desplazamiento += c.Longitud
                dbf._Campos.Add(c)
            Next
            dbf._LongRegistro = desplazamiento
            dbf._LongEncabezado = 32 + 32 * dbf._Campos.Count + 1
            Using flujo As New FileStream(ruta, FileMode.CreateNew, FileAccess.ReadWrite)
                dbf.EscribirEncabezado(flujo, True)
                flujo.WriteByte(&H1A)
            End Using
        End Sub

        Private Shared Function Abrir(ruta As String) As ArchivoDbf
            Dim dbf As New ArchivoDbf(ruta)
            Using flujo As New FileStream(ruta, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim encabezado(31) As Byte
                flujo.Read(encabezado, 0, 32)
                dbf._Registros = BitConverter.ToInt32(encabezado, 4)
                dbf._LongEncabezado = BitConverter.ToInt16(encabezado, 8)
                dbf._LongRegistro = BitConverter.ToInt16(encabezado, 10)
                Select Case encabezado(29)
                    Case &H1 : dbf._Codificacion = Encoding.GetEncoding(437)
                    Case &H2 : dbf._Codificacion = Encoding.GetEncoding(850)
                    Case Else : dbf._Codificacion = Encoding.GetEncoding(1252)
                End Select
                Dim desplazamiento As Integer = 1
                Dim descriptor(31) As Byte
                While flujo.Position + 32 <= dbf._LongEncabezado
                    flujo.Read(descriptor, 0, 1)
                    If descriptor(0) = &HD Then Exit While
                    flujo.Read(descriptor, 1, 31)
                    Dim nombre As String = Encoding.ASCII.GetString(descriptor, 0, 11)
                    Dim fin As Integer = nombre.IndexOf(ChrW(0))
                    If fin >= 0 Then nombre = nombre.Substring(0, fin)
                    Dim c As New Campo With {.Nombre = nombre.Trim(), .Tipo = ChrW(descriptor(11)), .Longitud = descriptor(16),
                                             .Decimales = descriptor(17), .Desplazamiento = desplazamiento}
                    desplazamiento += c.Longitud
                    dbf._Campos.Add(c)
                End While
            End Using
            Return dbf
        End Function

        ' Header and field descriptors; the record count and the date of last change.
        Private Sub EscribirEncabezado(flujo As Stream, conCampos As Boolean)
            Dim hoy As DateTime = DateTime.Today
            Dim encabezado(31) As Byte
            encabezado(0) = &H3
            encabezado(1) = CByte((hoy.Year - 1900) Mod 256)
            encabezado(2) = CByte(hoy.Month)
            encabezado(3) = CByte(hoy.Day)
            BitConverter.GetBytes(_Registros).CopyTo(encabezado, 4)
            BitConverter.GetBytes(CShort(_LongEncabezado)).CopyTo(encabezado, 8)
            BitConverter.GetBytes(CShort(_LongRegistro)).CopyTo(encabezado, 10)
            encabezado(29) = &H3
            flujo.Position = 0
            If Not conCampos Then
                flujo.Write(encabezado, 0, 8)
                Return
            End If
            flujo.Write(encabezado, 0, 32)
            For Each c As Campo In _Campos
                Dim descriptor(31) As Byte
                Dim nombre As Byte() = Encoding.ASCII.GetBytes(c.Nombre)
                Array.Copy(nombre, descriptor, Math.Min(nombre.Length, 10))
                descriptor(11) = CByte(AscW(c.Tipo))
                descriptor(16) = CByte(c.Longitud)
                descriptor(17) = CByte(c.Decimales)
                flujo.Write(descriptor, 0, 32)
            Next
            flujo.WriteByte(&HD)
        End Sub

        ' The records that are not deleted; with posiciones, also the number of each.
        Private Function Leer(posiciones As List(Of Integer)) As DataTable
            Dim tabla As New DataTable(Path.GetFileNameWithoutExtension(_Ruta))
            For Each c As Campo In _Campos
                Select Case c.Tipo
                    Case "N"c, "F"c : tabla.Columns.Add(c.Nombre, GetType(Double))
                    Case "D"c : tabla.Columns.Add(c.Nombre, GetType(DateTime))
                    Case "L"c : tabla.Columns.Add(c.Nombre, GetType(Boolean))
                    ' Memo fields and any other type besides N, F, D and L are read here as the
                    ' raw text of their bytes in the record, while Jet reads a memo's text from
                    ' the table's .dbt file.
                    Case Else : tabla.Columns.Add(c.Nombre, GetType(String))
                End Select
            Next
            Using flujo As New FileStream(_Ruta, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim registro(_LongRegistro - 1) As Byte
                For n As Integer = 0 To _Registros - 1
                    flujo.Position = _LongEncabezado + CLng(n) * _LongRegistro
                    If flujo.Read(registro, 0, _LongRegistro) < _LongRegistro Then Exit For
                    If registro(0) = AscW("*"c) Then Continue For
                    Dim fila As DataRow = tabla.NewRow()
                    For i As Integer = 0 To _Campos.Count - 1
                        fila(i) = LeerCampo(_Campos(i), registro)
                    Next
                    tabla.Rows.Add(fila)
                    If posiciones IsNot Nothing Then posiciones.Add(n)
                Next
            End Using
            tabla.AcceptChanges()
            Return tabla
        End Function

        Private Function LeerCampo(c As Campo, registro As Byte()) As Object
            Dim texto As String = _Codificacion.GetString(registro, c.Desplazamiento, c.Longitud)
            Select Case c.Tipo
                Case "N"c, "F"c
                    Dim numero As Double
                    If Double.TryParse(texto.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, numero) Then Return numero
                    Return DBNull.Value
                Case "D"c
                    Dim fecha As DateTime
                    If DateTime.TryParseExact(texto.Trim(), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, fecha) Then Return fecha
                    Return DBNull.Value
                Case "L"c
                    Select Case texto.Trim().ToUpperInvariant()
                        Case "T", "Y", "S" : Return True
                        Case "F", "N" : Return False
                        Case Else : Return DBNull.Value
                    End Select
                Case Else
                    Return texto.TrimEnd(" "c, ChrW(0))
            End Select
        End Function

        Private Function BuscarCampo(nombre As String) As Integer
            For i As Integer = 0 To _Campos.Count - 1
                If String.Equals(_Campos(i).Nombre, nombre, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New InvalidOperationException("El destino de salida '" & Path.GetFileNameWithoutExtension(_Ruta) & "' no contiene el campo '" & nombre & "'.")
        End Function

        Private Sub EscribirCampo(c As Campo, valor As Object, registro As Byte())
            Dim texto As String = ""
            If valor IsNot Nothing AndAlso Not TypeOf valor Is DBNull Then
                Select Case c.Tipo
                    Case "N"c, "F"c
                        Dim numero As Double
                        If TypeOf valor Is String Then
                            If Not Double.TryParse(CStr(valor).Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, numero) Then
                                numero = Double.Parse(CStr(valor).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture)
                            End If
                        Else
                            numero = Convert.ToDouble(valor, CultureInfo.InvariantCulture)
                        End If
                        texto = numero.ToString("F" & c.Decimales, CultureInfo.InvariantCulture)
                        If texto.Length > c.Longitud Then Throw New InvalidOperationException("Desbordamiento del campo numérico '" & c.Nombre & "'.")
                        texto = texto.PadLeft(c.Longitud)
                    Case "D"c
                        Dim fecha As DateTime
                        If TypeOf valor Is DateTime Then
                            fecha = CDate(valor)
                        Else
                            Dim s As String = CStr(valor).Trim().Replace("a. m.", "AM").Replace("p. m.", "PM").Replace("a.m.", "AM").Replace("p.m.", "PM")
                            If Not DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, fecha) Then
                                fecha = DateTime.Parse(s, CultureInfo.InvariantCulture)
                            End If
                        End If
                        texto = fecha.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
                    Case "L"c
                        texto = If(Convert.ToBoolean(valor, CultureInfo.InvariantCulture), "T", "F")
                    Case Else
                        texto = Convert.ToString(valor, CultureInfo.CurrentCulture)
                        If texto.Length > c.Longitud Then texto = texto.Substring(0, c.Longitud)
                End Select
            End If
            Dim bytes As Byte() = _Codificacion.GetBytes(texto.PadRight(c.Longitud))
            Array.Copy(bytes, 0, registro, c.Desplazamiento, c.Longitud)
        End Sub

        Private Sub Insertar(s As SentenciaOleDb)
            Dim nombres As List(Of String) = s.Columnas
            If nombres.Count = 0 Then nombres = _Campos.ConvertAll(Function(c) c.Nombre)
            If nombres.Count <> s.Valores.Count Then Throw New InvalidOperationException("El número de valores de la consulta y el número de campos de destino son diferentes.")
            Dim registro(_LongRegistro - 1) As Byte
            For i As Integer = 0 To registro.Length - 1
                registro(i) = AscW(" "c)
            Next
            For i As Integer = 0 To nombres.Count - 1
                EscribirCampo(_Campos(BuscarCampo(nombres(i))), s.Valores(i), registro)
            Next
            Using flujo As New FileStream(_Ruta, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
                flujo.Position = _LongEncabezado + CLng(_Registros) * _LongRegistro
                flujo.Write(registro, 0, registro.Length)
                flujo.WriteByte(&H1A)
                flujo.SetLength(flujo.Position)
                _Registros += 1
                EscribirEncabezado(flujo, False)
            End Using
        End Sub

        Private Function Actualizar(s As SentenciaOleDb) As Integer
            Dim posiciones As New List(Of Integer)
            Dim tabla As DataTable = Leer(posiciones)
            Dim indices As New List(Of Integer)
            For Each nombre As String In s.Columnas
                indices.Add(BuscarCampo(nombre))
            Next
            Dim cambiadas As Integer = 0
            Using flujo As New FileStream(_Ruta, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
                Dim registro(_LongRegistro - 1) As Byte
                For f As Integer = 0 To tabla.Rows.Count - 1
                    If Not s.Cumple(tabla.Rows(f)) Then Continue For
                    Dim posicion As Long = _LongEncabezado + CLng(posiciones(f)) * _LongRegistro
                    flujo.Position = posicion
                    flujo.Read(registro, 0, _LongRegistro)
                    For i As Integer = 0 To indices.Count - 1
                        EscribirCampo(_Campos(indices(i)), s.Valores(i), registro)
                    Next
                    flujo.Position = posicion
                    flujo.Write(registro, 0, _LongRegistro)
                    cambiadas += 1
                Next
                If cambiadas > 0 Then EscribirEncabezado(flujo, False)
            End Using
            Return cambiadas
        End Function

    End Class

End Namespace
