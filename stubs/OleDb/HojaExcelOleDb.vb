' Part of the stand-in for the Jet/ACE OLE DB provider (System.Data.OleDb, see
' OleDbConnection.vb): reads one sheet of an .xls or .xlsx workbook through ExcelDataReader as
' Jet's Excel driver shows it: table [Name$] is sheet Name; with HDR=Yes (the default) the first
' row gives the column names (an empty one becomes Fn, n its position), else columns are F1, F2, ...
' A column whose values are all numbers, all dates or all booleans takes that type; any other
' column is text.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO

Namespace Global.System.Data.OleDb

    Friend NotInheritable Class HojaExcelOleDb

        Private Sub New()
        End Sub

        Friend Shared Function Leer(archivo As String, tablaSql As String, conEncabezados As Boolean) As DataTable
            Dim nombreHoja As String = tablaSql.Trim("'"c)
            If nombreHoja.EndsWith("$") Then nombreHoja = nombreHoja.Substring(0, nombreHoja.Length - 1)
            Using flujo As New FileStream(archivo, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using lector As ExcelDataReader.IExcelDataReader = ExcelDataReader.ExcelReaderFactory.CreateReader(flujo)
                    Do
                        If String.Equals(lector.Name, nombreHoja, StringComparison.OrdinalIgnoreCase) Then Return LeerHoja(lector, conEncabezados)
                    Loop While lector.NextResult()
                End Using
            End Using
            Throw New InvalidOperationException("El motor de base de datos Microsoft Jet no pudo encontrar el objeto '" & tablaSql & "'. Asegúrese de que el objeto existe y de que escribe su nombre y la ruta de acceso correctamente.")
        End Function

        Private Shared Function LeerHoja(lector As ExcelDataReader.IExcelDataReader, conEncabezados As Boolean) As DataTable
            Dim filas As New List(Of Object())
            Dim ancho As Integer = 0
            While lector.Read()
                Dim valores(lector.FieldCount - 1) As Object
                For i As Integer = 0 To lector.FieldCount - 1
                    Dim v As Object = lector.GetValue(i)
                    If TypeOf v Is String AndAlso CStr(v) = "" Then v = Nothing
                    valores(i) = v
                    If v IsNot Nothing AndAlso i + 1 > ancho Then ancho = i + 1
                Next
                filas.Add(valores)
            End While
            ' rows past the last one holding a value are not part of the sheet's range
            While filas.Count > 0 AndAlso Array.TrueForAll(filas(filas.Count - 1), Function(v) v Is Nothing)
                filas.RemoveAt(filas.Count - 1)
            End While

            Dim tabla As New DataTable()
            Dim primera As Integer = 0
            Dim nombres As New List(Of String)
            For c As Integer = 0 To ancho - 1
                Dim nombre As String = "F" & (c + 1)
                If conEncabezados AndAlso filas.Count > 0 Then
                    Dim encabezado As Object = If(c < filas(0).Length, filas(0)(c), Nothing)
                    If encabezado IsNot Nothing Then nombre = Convert.ToString(encabezado, CultureInfo.CurrentCulture).Trim()
                    If nombre = "" OrElse nombres.Exists(Function(n) String.Equals(n, nombre, StringComparison.OrdinalIgnoreCase)) Then nombre = "F" & (c + 1)
                End If
                nombres.Add(nombre)
            Next
            If conEncabezados AndAlso filas.Count > 0 Then primera = 1

            For c As Integer = 0 To ancho - 1
                tabla.Columns.Add(nombres(c), TipoDeColumna(filas, primera, c))
            Next
            For f As Integer = primera To filas.Count - 1
                Dim fila As DataRow = tabla.NewRow()
                For c As Integer = 0 To ancho - 1
                    Dim v As Object = If(c < filas(f).Length, filas(f)(c), Nothing)
                    If v Is Nothing Then
                        fila(c) = DBNull.Value
                    ElseIf tabla.Columns(c).DataType Is GetType(String) Then
                        fila(c) = Convert.ToString(v, CultureInfo.CurrentCulture)
                    Else
                        fila(c) = v
                    End If
                Next
                tabla.Rows.Add(fila)
            Next
            tabla.AcceptChanges()
            Return tabla
        End Function

        ''' <summary>
        ''' Every data row is scanned, and any mix of types gives a text column. Jet's Excel driver
        ''' instead samples only the first rows (eight by default) and takes the majority type. It
        ''' then reads cells of other types as null unless IMEX=1 is set.
        ''' </summary>
        Private Shared Function TipoDeColumna(filas As List(Of Object()), primera As Integer, c As Integer) As Type
            Dim tipo As Type = Nothing
            For f As Integer = primera To filas.Count - 1
                Dim v As Object = If(c < filas(f).Length, filas(f)(c), Nothing)
                If v Is Nothing Then Continue For
                Dim t As Type = v.GetType()
                If t Is GetType(Integer) OrElse t Is GetType(Single) OrElse t Is GetType(Decimal) Then t = GetType(Double)
                If tipo Is Nothing Then
                    tipo = t
                ElseIf tipo IsNot t Then
                    Return GetType(String)
                End If
            Next
            If tipo Is GetType(Double) OrElse tipo Is GetType(DateTime) OrElse tipo Is GetType(Boolean) Then Return tipo
            Return GetType(String)
        End Function

    End Class

End Namespace
