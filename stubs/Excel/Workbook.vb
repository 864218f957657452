' Stand-in for Excel's Workbooks collection and Workbook object (COM, late-bound), kept as a
' ClosedXML workbook. Only what the suite calls: Workbooks.Add, Workbook.Worksheets,
' SaveAs (any FileFormat: the file is always written in .xlsx format, also under an .xls
' name) and Close.
Imports ClosedXML.Excel

Public Class Workbooks

    Private ReadOnly _App As Application
    Friend ReadOnly Lista As New List(Of Workbook)
    Friend Activo As Workbook

    Friend Sub New(app As Application)
        _App = app
    End Sub

    Public Function Add(Optional Template As Object = Nothing) As Workbook
        SyncLock _App.Candado
            Dim libro As New Workbook(_App, Me, _App.SiguienteNombreLibro(), Math.Max(1, _App.SheetsInNewWorkbook))
            Lista.Add(libro)
            Activo = libro
            _App.Cambio()
            Return libro
        End SyncLock
    End Function

    Friend Sub Quitar(libro As Workbook)
        Lista.Remove(libro)
        If Activo Is libro Then Activo = If(Lista.Count > 0, Lista(Lista.Count - 1), Nothing)
    End Sub

    Friend Sub CerrarTodos()
        For Each libro As Workbook In Lista.ToArray()
            libro.Descartar()
        Next
        Lista.Clear()
        Activo = Nothing
    End Sub

End Class

Public Class Workbook

    Friend ReadOnly App As Application
    Private ReadOnly _Coleccion As Workbooks
    Friend ReadOnly Libro As XLWorkbook
    Private ReadOnly _Hojas As Sheets
    Friend HojaActiva As Worksheet
    Friend ReadOnly Nombre As String
    ' Path given to SaveAs; Nothing while the workbook was never saved.
    Friend Ruta As String
    ' True when there are changes not yet written.
    Friend Pendiente As Boolean
    Private _ArchivoTemporal As String
    Private _UltimoFlujo As MemoryStream

    Friend Sub New(app As Application, coleccion As Workbooks, nombre As String, numHojas As Integer)
        Me.App = app
        _Coleccion = coleccion
        Me.Nombre = nombre
        Libro = New XLWorkbook()
        _Hojas = New Sheets(Me)
        For i As Integer = 1 To numHojas
            _Hojas.Agregar(New Worksheet(Me, Libro.Worksheets.Add("Hoja" & i)))
        Next
        HojaActiva = _Hojas.Lista(0)
        Pendiente = True
    End Sub

    ' Worksheets is the Sheets collection; Worksheets(i) or Worksheets("name") is one sheet.
    Public ReadOnly Property Worksheets(Optional Index As Object = Nothing) As Object
        Get
            If Index Is Nothing Then Return _Hojas
            Return _Hojas(Index)
        End Get
    End Property

    Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing,
                      Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing,
                      Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing)
        Dim ruta As String = If(Filename Is Nothing, Nothing, CStr(Filename))
        If String.IsNullOrEmpty(ruta) Then ruta = Path.Combine(Environment.CurrentDirectory, Nombre & ".xlsx")
        SyncLock App.Candado
            Escribir(ruta)
            Me.Ruta = ruta
        End SyncLock
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing)
        SyncLock App.Candado
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then
                If Filename IsNot Nothing AndAlso CStr(Filename) <> "" Then
                    Ruta = CStr(Filename)
                End If
                If Ruta IsNot Nothing Then Escribir(Ruta) Else GuardarTemporal()
            End If
            Descartar()
            _Coleccion.Quitar(Me)
        End SyncLock
    End Sub

    Friend Sub Descartar()
        Libro.Dispose()
        If _UltimoFlujo IsNot Nothing Then _UltimoFlujo.Dispose()
        _UltimoFlujo = Nothing
    End Sub

    Friend Sub Marcar()
        Pendiente = True
        App.Cambio()
    End Sub

    ' Writes the workbook the user would see on screen to <temp>/LORVAVEX-Excel/.
    Friend Sub GuardarTemporal()
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "LORVAVEX-Excel")
        Directory.CreateDirectory(carpeta)
        If _ArchivoTemporal Is Nothing Then
            _ArchivoTemporal = Path.Combine(carpeta, Nombre & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss", CultureInfo.InvariantCulture) &
                                   "_" & Diagnostics.Process.GetCurrentProcess().Id & ".xlsx")
        End If
        Escribir(_ArchivoTemporal)
    End Sub

    ' ClosedXML refuses names not ending in .xlsx, so the workbook is written to a stream and
    ' the stream to the file. A workbook saved to a stream reads that stream again on its next
    ' save, so the last one is kept open until the workbook is closed.
    Private Sub Escribir(ruta As String)
        Dim flujo As New MemoryStream()
        Libro.SaveAs(flujo)
        File.WriteAllBytes(ruta, flujo.ToArray())
        If _UltimoFlujo IsNot Nothing Then _UltimoFlujo.Dispose()
        _UltimoFlujo = flujo
        Pendiente = False
    End Sub

End Class

Public Class Sheets

    Private ReadOnly _Libro As Workbook
    Friend ReadOnly Lista As New List(Of Worksheet)

    Friend Sub New(libro As Workbook)
        _Libro = libro
    End Sub

    Friend Sub Agregar(hoja As Worksheet)
        Lista.Add(hoja)
    End Sub

    ' Sheets(i) (1-based) or Sheets("name").
    Default Public ReadOnly Property Item(Index As Object) As Worksheet
        Get
            If TypeOf Index Is String Then
                For Each hoja As Worksheet In Lista
                    If String.Equals(hoja.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return hoja
                Next
                Throw New Runtime.InteropServices.COMException("No existe la hoja " & CStr(Index) & ".")
            End If
            Dim i As Integer = CInt(Index)
            If i < 1 OrElse i > Lista.Count Then Throw New Runtime.InteropServices.COMException("Índice de hoja fuera del intervalo: " & i)
            Return Lista(i - 1)
        End Get
    End Property

End Class
