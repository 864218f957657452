' Stand-in for Excel's Worksheet, Range and Font objects (COM, late-bound) over ClosedXML.
' Only what the suite calls: Worksheet.Name, Select, Cells(row, column), Columns(i);
' Range.Value, NumberFormat, Font.Bold, ColumnWidth. A text written to Value is taken as
' Excel takes typed input: a leading apostrophe keeps it as text (the apostrophe is not
' stored) and a text that reads as a number becomes a number.
Imports ClosedXML.Excel

Public Class Worksheet

    Private ReadOnly _Libro As Workbook
    Friend ReadOnly Hoja As IXLWorksheet

    Friend Sub New(libro As Workbook, hoja As IXLWorksheet)
        _Libro = libro
        Me.Hoja = hoja
    End Sub

    Friend ReadOnly Property Libro As Workbook
        Get
            Return _Libro
        End Get
    End Property

    Public Property Name As String
        Get
            Return Hoja.Name
        End Get
        Set(value As String)
            SyncLock _Libro.App.Candado
                Hoja.Name = value
                _Libro.Marcar()
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' The Replace argument is ignored here and only the workbook's active sheet changes, while in
    ''' Excel a Replace of False adds the sheet to the current selection instead of replacing it.
    ''' </summary>
    Public Sub [Select](Optional Replace As Object = Nothing)
        _Libro.HojaActiva = Me
    End Sub

    ' Cells of the sheet; Cells(row, column) is one cell (1-based; the column may be a letter).
    Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
        Get
            Dim todas As New Range(Me, Range.Tipo.Celdas, 0, 0)
            If RowIndex Is Nothing Then Return todas
            Return todas(RowIndex, ColumnIndex)
        End Get
    End Property

    ' Columns of the sheet; Columns(i) is one column (1-based or a letter).
    Public ReadOnly Property Columns(Optional Index As Object = Nothing) As Range
        Get
            Dim todas As New Range(Me, Range.Tipo.Columnas, 0, 0)
            If Index Is Nothing Then Return todas
            Return todas(Index)
        End Get
    End Property

End Class

Public Class Range

    Friend Enum Tipo
        Celdas
        Columnas
        Celda
        Columna
    End Enum

    Private ReadOnly _Hoja As Worksheet
    Private ReadOnly _Tipo As Tipo
    Private ReadOnly _Fila As Integer
    Private ReadOnly _Columna As Integer

    Friend Sub New(hoja As Worksheet, tipo As Tipo, fila As Integer, columna As Integer)
        _Hoja = hoja
        _Tipo = tipo
        _Fila = fila
        _Columna = columna
    End Sub

    ' Cells(row, column) on all cells, Columns(i) on all columns.
    Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
        Get
            Select Case _Tipo
                Case Tipo.Celdas
                    Return New Range(_Hoja, Tipo.Celda, CInt(RowIndex), NumeroColumna(ColumnIndex))
                Case Tipo.Columnas
                    Return New Range(_Hoja, Tipo.Columna, 0, NumeroColumna(RowIndex))
                Case Tipo.Celda
                    Return New Range(_Hoja, Tipo.Celda, _Fila + CInt(RowIndex) - 1, _Columna + If(ColumnIndex Is Nothing, 1, CInt(ColumnIndex)) - 1)
                Case Else
                    Return New Range(_Hoja, Tipo.Celda, CInt(RowIndex), _Columna)
            End Select
        End Get
    End Property

    Public Property Value As Object
        Get
            Dim valor As XLCellValue = Celda().Value
            Select Case valor.Type
                Case XLDataType.Blank : Return Nothing
                Case XLDataType.Boolean : Return valor.GetBoolean()
                Case XLDataType.Number : Return valor.GetNumber()
                Case XLDataType.DateTime : Return valor.GetDateTime()
                Case XLDataType.TimeSpan : Return valor.GetTimeSpan()
                ' Error values come back here as their text, while Excel gives them as Integer
                ' error codes.
                Case Else : Return valor.ToString()
            End Select
        End Get
        Set(value As Object)
            SyncLock _Hoja.Libro.App.Candado
                Dim c As IXLCell = Celda()
                If value Is Nothing OrElse TypeOf value Is DBNull Then
                    c.Value = Blank.Value
                ElseIf TypeOf value Is String Then
                    Dim texto As String = CStr(value)
                    Dim numero As Double
                    If texto.StartsWith("'") Then
                        c.Value = texto.Substring(1)
                        c.Style.IncludeQuotePrefix = True
                    ElseIf texto = "" Then
                        c.Value = Blank.Value
                    ElseIf Double.TryParse(texto.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, numero) _
                            AndAlso Not Double.IsNaN(numero) AndAlso Not Double.IsInfinity(numero) Then
                        c.Value = numero
                    Else
                        c.Value = texto
                    End If
                ElseIf TypeOf value Is Boolean Then
                    c.Value = CBool(value)
                ElseIf TypeOf value Is DateTime Then
                    c.Value = CDate(value)
                ElseIf TypeOf value Is TimeSpan Then
                    c.Value = CType(value, TimeSpan)
                ElseIf TypeOf value Is IConvertible AndAlso IsNumeric(value) Then
                    c.Value = Convert.ToDouble(value, CultureInfo.InvariantCulture)
                Else
                    c.Value = value.ToString()
                End If
                _Hoja.Libro.Marcar()
            End SyncLock
        End Set
    End Property

    Public Property NumberFormat As Object
        Get
            Return Estilo().NumberFormat.Format
        End Get
        Set(value As Object)
            SyncLock _Hoja.Libro.App.Candado
                Estilo().NumberFormat.Format = CStr(value)
                _Hoja.Libro.Marcar()
            End SyncLock
        End Set
    End Property

    Public ReadOnly Property Font As Font
        Get
            Return New Font(Me)
        End Get
    End Property

    Public Property ColumnWidth As Object
        Get
            Return _Hoja.Hoja.Column(ColumnaDe()).Width
        End Get
        Set(value As Object)
            SyncLock _Hoja.Libro.App.Candado
                _Hoja.Hoja.Column(ColumnaDe()).Width = CDbl(value)
                _Hoja.Libro.Marcar()
            End SyncLock
        End Set
    End Property

    Friend ReadOnly Property Libro As Workbook
        Get
            Return _Hoja.Libro
        End Get
    End Property

    Friend Function Estilo() As IXLStyle
        Select Case _Tipo
            Case Tipo.Celda : Return Celda().Style
            Case Tipo.Columna : Return _Hoja.Hoja.Column(_Columna).Style
            Case Else : Return _Hoja.Hoja.Style
        End Select
    End Function

    Private Function Celda() As IXLCell
        ' Reading Value on all cells or on a whole column throws here, where Excel returns a
        ' two-dimensional array of values. Writing it throws too, where Excel puts the value in
        ' every cell of the range.
        If _Tipo <> Tipo.Celda Then Throw New Runtime.InteropServices.COMException("El rango no es una celda.")
        Return _Hoja.Hoja.Cell(_Fila, _Columna)
    End Function

    Private Function ColumnaDe() As Integer
        If _Tipo = Tipo.Celda OrElse _Tipo = Tipo.Columna Then Return _Columna
        Throw New Runtime.InteropServices.COMException("El rango no es una columna.")
    End Function

    Private Shared Function NumeroColumna(indice As Object) As Integer
        If TypeOf indice Is String AndAlso Not IsNumeric(indice) Then
            Return XLHelper.GetColumnNumberFromLetter(CStr(indice))
        End If
        Return CInt(indice)
    End Function

End Class

Public Class Font

    Private ReadOnly _Rango As Range

    Friend Sub New(rango As Range)
        _Rango = rango
    End Sub

    Public Property Bold As Object
        Get
            Return _Rango.Estilo().Font.Bold
        End Get
        Set(value As Object)
            SyncLock _Rango.Libro.App.Candado
                _Rango.Estilo().Font.Bold = CBool(value)
                _Rango.Libro.Marcar()
            End SyncLock
        End Set
    End Property

End Class
