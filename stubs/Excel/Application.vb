' Stand-in for Microsoft Excel's Application object, reached through COM as
' CreateObject("Excel.Application") and driven late-bound. Mono has no COM; its Visual Basic
' run-time finds this class by its ProgId among the assemblies beside the program (bin/).
' Only the members the suite calls: SheetsInNewWorkbook, Workbooks, ActiveWorkbook,
' Worksheets, Cells, Visible, DisplayAlerts and Quit. The workbooks are ClosedXML workbooks (Workbook.vb).
' A workbook that is shown (Visible = True) and never saved with SaveAs is written to
' <temp>/LORVAVEX-Excel/LibroN_yyyyMMdd_HHmmss_PID.xlsx, as the user would have had it on screen.
Imports System.Runtime.InteropServices
Imports System.Threading

<ComVisible(True), ProgId("Excel.Application")>
Public Class Application

    ' Every change to a workbook and every save take this lock: the saving of the shown
    ' workbooks runs on a timer thread.
    Friend ReadOnly Candado As New Object
    Private ReadOnly _Libros As Workbooks
    Private _Visible As Boolean
    Private _Temporizador As Timer
    Private _NumLibro As Integer

    Public Sub New()
        _Libros = New Workbooks(Me)
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf AlSalir
    End Sub

    ' Number of sheets a new workbook gets (Excel 2003/2007 default: 3).
    Public Property SheetsInNewWorkbook As Integer = 3

    Public ReadOnly Property Workbooks As Workbooks
        Get
            Return _Libros
        End Get
    End Property

    Public ReadOnly Property ActiveWorkbook As Workbook
        Get
            Return _Libros.Activo
        End Get
    End Property

    ' Worksheets of the active workbook; Worksheets(i) or Worksheets("name") is one sheet.
    Public ReadOnly Property Worksheets(Optional Index As Object = Nothing) As Object
        Get
            Dim libro As Workbook = LibroActivo()
            Return libro.Worksheets(Index)
        End Get
    End Property

    ' Cells of the active sheet; Cells(row, column) is one cell (1-based).
    Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
        Get
            Return LibroActivo().HojaActiva.Cells(RowIndex, ColumnIndex)
        End Get
    End Property

    Public Property Visible As Boolean
        Get
            Return _Visible
        End Get
        Set(value As Boolean)
            _Visible = value
            If value Then GuardarVisibles()
        End Set
    End Property

    ' Real Excel asks nothing while this is False (e.g. Quit on an unsaved workbook); the stand-in never asks.
    Public Property DisplayAlerts As Boolean = True

    Public Sub Quit()
        If _Visible Then GuardarVisibles()
        _Visible = False
        If _Temporizador IsNot Nothing Then _Temporizador.Dispose()
        _Temporizador = Nothing
        RemoveHandler AppDomain.CurrentDomain.ProcessExit, AddressOf AlSalir
        _Libros.CerrarTodos()
    End Sub

    Private Function LibroActivo() As Workbook
        Dim libro As Workbook = _Libros.Activo
        If libro Is Nothing Then Throw New COMException("No hay un libro abierto.")
        Return libro
    End Function

    Friend Function SiguienteNombreLibro() As String
        _NumLibro += 1
        Return "Libro" & _NumLibro
    End Function

    ' Called after each change: a shown workbook is written again one second after the last change.
    Friend Sub Cambio()
        If Not _Visible Then Return
        If _Temporizador Is Nothing Then
            _Temporizador = New Timer(Sub(s) GuardarVisibles(), Nothing, 1000, Timeout.Infinite)
        Else
            _Temporizador.Change(1000, Timeout.Infinite)
        End If
    End Sub

    Private Sub GuardarVisibles()
        SyncLock Candado
            For Each libro As Workbook In _Libros.Lista
                If libro.Ruta Is Nothing AndAlso libro.Pendiente Then libro.GuardarTemporal()
            Next
        End SyncLock
    End Sub

    Private Sub AlSalir(sender As Object, e As EventArgs)
        If _Visible Then GuardarVisibles()
    End Sub

End Class
