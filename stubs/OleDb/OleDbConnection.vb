' Stand-in for System.Data.OleDb.OleDbConnection (Jet 4.0 / ACE 12.0 providers), which Mono
' does not implement ("OleDb is not implemented"). Compiled into the projects that use it
' (OleDb.props); Visual Basic takes this type, declared in source, before System.Data's. The
' stand-in types are Friend, so that each project sees only its own copy.
' Two kinds of source, as the suite uses them:
'   Extended Properties=Excel 8.0[;HDR=Yes|No]  Data Source = an .xls/.xlsx workbook; each
'     sheet is a table [Sheet$], read through ExcelDataReader (HojaExcelOleDb.vb).
'   Extended Properties=dBASE IV                 Data Source = a folder; each NAME.dbf in it is
'     the table NAME (ArchivoDbf.vb).
' Only what the suite calls: New(connectionString), Open, Close, Dispose.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection
        Implements IDisposable

        Private _Abierta As Boolean

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String = ""

        Public Sub Open()
            Dim origen As String = OrigenDeDatos()
            If EsDbase() Then
                If Not Directory.Exists(CarpetaDbase()) Then Throw New InvalidOperationException("La ruta '" & origen & "' no es una ruta válida.")
            ElseIf Not File.Exists(origen) Then
                Throw New InvalidOperationException("No se encuentra el archivo '" & origen & "'.")
            End If
            _Abierta = True
        End Sub

        Public Sub Close()
            _Abierta = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Friend ReadOnly Property Abierta As Boolean
            Get
                Return _Abierta
            End Get
        End Property

        Private Function Valor(clave As String) As String
            Dim lector As New DbConnectionStringBuilder()
            lector.ConnectionString = ConnectionString
            Dim v As Object = Nothing
            If lector.TryGetValue(clave, v) Then Return CStr(v).Trim()
            Return ""
        End Function

        ' Data Source with the Windows separators turned into this system's.
        Friend Function OrigenDeDatos() As String
            Dim origen As String = Valor("Data Source")
            If Path.DirectorySeparatorChar <> "\"c Then origen = origen.Replace("\"c, Path.DirectorySeparatorChar)
            Return origen
        End Function

        Friend Function EsDbase() As Boolean
            Return Valor("Extended Properties").IndexOf("dBASE", StringComparison.OrdinalIgnoreCase) >= 0
        End Function

        ' HDR=No in the Extended Properties: the first row is data and columns are F1, F2, ...
        Friend Function ConEncabezados() As Boolean
            Dim propiedades As String = Valor("Extended Properties").Replace(" ", "")
            Return propiedades.IndexOf("HDR=No", StringComparison.OrdinalIgnoreCase) < 0
        End Function

        ' The folder of the .dbf tables (a Data Source naming a file stands for its folder).
        Friend Function CarpetaDbase() As String
            Dim origen As String = OrigenDeDatos()
            If File.Exists(origen) Then Return Path.GetDirectoryName(origen)
            Return origen
        End Function

        ' Runs one statement against the source; the result table for SELECT, else Nothing.
        Friend Function Ejecutar(sql As String, parametros As OleDbParameterCollection, ByRef filasAfectadas As Integer) As DataTable
            If Not _Abierta Then Throw New InvalidOperationException("ExecuteNonQuery requiere una conexión abierta y disponible. El estado actual de la conexión es Cerrada.")
            Dim sentencia As SentenciaOleDb = SentenciaOleDb.Analizar(sql, parametros)
            If EsDbase() Then Return ArchivoDbf.Ejecutar(CarpetaDbase(), sentencia, filasAfectadas)
            If sentencia.Clase <> SentenciaOleDb.Tipo.Seleccion Then Throw New NotSupportedException("Solo se leen hojas de Excel: " & sql)
            Dim tabla As DataTable = HojaExcelOleDb.Leer(OrigenDeDatos(), sentencia.Tabla, ConEncabezados())
            tabla = sentencia.Filtrar(tabla)
            filasAfectadas = tabla.Rows.Count
            Return tabla
        End Function

    End Class

End Namespace
