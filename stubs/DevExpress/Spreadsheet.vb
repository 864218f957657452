' Stands in for DevExpress.Spreadsheet (the Office File API workbook): the members 058's xINC310010 uses to
' write a DataTable to an .xlsx as a styled table. The work is handed to ClosedXML, so the file is a real workbook.
Imports ClosedXML.Excel

Namespace DevExpress.Spreadsheet

    Public Enum DocumentFormat
        Undefined = 0
        Xlsx = 1
    End Enum

    ''' <summary>Estilos de tabla de Excel, en el orden de DevExpress (TableStyleLight1 = 0, ...).</summary>
    Public Enum BuiltInTableStyleId
        TableStyleLight1
        TableStyleLight2
        TableStyleLight3
        TableStyleLight4
        TableStyleLight5
        TableStyleLight6
        TableStyleLight7
        TableStyleLight8
        TableStyleLight9
        TableStyleLight10
        TableStyleLight11
        TableStyleLight12
        TableStyleLight13
        TableStyleLight14
        TableStyleLight15
        TableStyleLight16
        TableStyleLight17
        TableStyleLight18
        TableStyleLight19
        TableStyleLight20
        TableStyleLight21
        TableStyleMedium1
        TableStyleMedium2
        TableStyleMedium3
        TableStyleMedium4
        TableStyleMedium5
        TableStyleMedium6
        TableStyleMedium7
        TableStyleMedium8
        TableStyleMedium9
        TableStyleMedium10
        TableStyleMedium11
        TableStyleMedium12
        TableStyleMedium13
        TableStyleMedium14
        TableStyleMedium15
        TableStyleMedium16
        TableStyleMedium17
        TableStyleMedium18
        TableStyleMedium19
        TableStyleMedium20
        TableStyleMedium21
        TableStyleMedium22
        TableStyleMedium23
        TableStyleMedium24
        TableStyleMedium25
        TableStyleMedium26
        TableStyleMedium27
        TableStyleMedium28
        TableStyleDark1
        TableStyleDark2
        TableStyleDark3
        TableStyleDark4
        TableStyleDark5
        TableStyleDark6
        TableStyleDark7
        TableStyleDark8
        TableStyleDark9
        TableStyleDark10
        TableStyleDark11
    End Enum

    ''' <summary>Un estilo de tabla: el tema de ClosedXML del mismo nombre.</summary>
    Public Class TableStyle
        Friend ReadOnly Tema As XLTableTheme

        Friend Sub New(ByVal Tema As XLTableTheme)
            Me.Tema = Tema
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Tema.Name
            End Get
        End Property
    End Class

    Public Class TableStyleCollection
        Default Public ReadOnly Property Item(ByVal id As BuiltInTableStyleId) As TableStyle
            Get
                Return New TableStyle(If(XLTableTheme.FromName(id.ToString()), XLTableTheme.TableStyleLight1))
            End Get
        End Property
    End Class

    ''' <summary>Un rango de celdas de una hoja.</summary>
    Public Class CellRange
        Friend ReadOnly Rango As IXLRange

        Friend Sub New(ByVal Rango As IXLRange)
            Me.Rango = Rango
        End Sub
    End Class

    Public Class Table
        Private ReadOnly mTabla As IXLTable

        Friend Sub New(ByVal Tabla As IXLTable)
            mTabla = Tabla
        End Sub

        Public Property Style As TableStyle
            Get
                Return New TableStyle(mTabla.Theme)
            End Get
            Set(value As TableStyle)
                If value IsNot Nothing Then mTabla.Theme = value.Tema
            End Set
        End Property

        Public Property ShowTableStyleRowStripes As Boolean
            Get
                Return mTabla.ShowRowStripes
            End Get
            Set(value As Boolean)
                mTabla.ShowRowStripes = value
            End Set
        End Property

        Public Property ShowTableStyleColumnStripes As Boolean
            Get
                Return mTabla.ShowColumnStripes
            End Get
            Set(value As Boolean)
                mTabla.ShowColumnStripes = value
            End Set
        End Property
    End Class

    Public Class TableCollection
        Private ReadOnly mHoja As IXLWorksheet
        Private ReadOnly mTablas As New List(Of Table)

        Friend Sub New(ByVal Hoja As IXLWorksheet)
            mHoja = Hoja
        End Sub

        ''' <summary>Convierte el rango en tabla de Excel (con su primer renglón como encabezados).</summary>
        Public Function Add(ByVal range As CellRange, ByVal hasHeaders As Boolean) As Table
            Dim Tabla As IXLTable = range.Rango.CreateTable()
            Tabla.ShowHeaderRow = hasHeaders
            Dim t As New Table(Tabla)
            mTablas.Add(t)
            Return t
        End Function

        Default Public ReadOnly Property Item(ByVal index As Integer) As Table
            Get
                Return mTablas(index)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Friend ReadOnly Hoja As IXLWorksheet

        Friend Sub New(ByVal Hoja As IXLWorksheet)
            Me.Hoja = Hoja
            Tables = New TableCollection(Hoja)
        End Sub

        Public ReadOnly Property Tables As TableCollection

        Public Property Name As String
            Get
                Return Hoja.Name
            End Get
            Set(value As String)
                ' Excel admite 31 caracteres en el nombre de la hoja.
                If Not String.IsNullOrEmpty(value) Then Hoja.Name = If(value.Length > 31, value.Substring(0, 31), value)
            End Set
        End Property

        ''' <summary>
        ''' Escribe la tabla a partir del renglón y columna dados (base 0), con los nombres de las
        ''' columnas en el primer renglón si addHeader.
        ''' </summary>
        Public Sub Import(ByVal source As DataTable, ByVal addHeader As Boolean, ByVal firstRowIndex As Integer, ByVal firstColumnIndex As Integer)
            Dim Renglon As Integer = firstRowIndex + 1
            If addHeader Then
                For j As Integer = 0 To source.Columns.Count - 1
                    Hoja.Cell(Renglon, firstColumnIndex + j + 1).Value = source.Columns(j).ColumnName
                Next
                Renglon += 1
            End If
            For Each Fila As DataRow In source.Rows
                For j As Integer = 0 To source.Columns.Count - 1
                    Dim Valor As Object = Fila(j)
                    If Valor Is Nothing OrElse IsDBNull(Valor) Then Continue For
                    Hoja.Cell(Renglon, firstColumnIndex + j + 1).Value = XLCellValue.FromObject(Valor)
                Next
                Renglon += 1
            Next
        End Sub

        ''' <summary>El rango de las celdas con datos (Nothing si la hoja está vacía).</summary>
        Public Function GetUsedRange() As CellRange
            Dim Rango As IXLRange = Hoja.RangeUsed()
            Return If(Rango Is Nothing, Nothing, New CellRange(Rango))
        End Function
    End Class

    Public Class WorksheetCollection
        Private ReadOnly mLibro As XLWorkbook
        Private ReadOnly mHojas As New List(Of Worksheet)

        Friend Sub New(ByVal Libro As XLWorkbook)
            mLibro = Libro
            ' Un libro nuevo trae una hoja, como en Excel.
            mHojas.Add(New Worksheet(Libro.Worksheets.Add("Sheet1")))
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As Worksheet
            Get
                Return mHojas(index)
            End Get
        End Property
    End Class

    ''' <summary>Libro de Excel sin interfaz (ClosedXML).</summary>
    Public Class Workbook
        Implements IDisposable

        Private ReadOnly mLibro As New XLWorkbook()

        Public Sub New()
            Worksheets = New WorksheetCollection(mLibro)
        End Sub

        Public ReadOnly Property Worksheets As WorksheetCollection
        Public ReadOnly Property TableStyles As New TableStyleCollection

        Public Sub SaveDocument(ByVal fileName As String, ByVal format As DocumentFormat)
            mLibro.SaveAs(fileName)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mLibro.Dispose()
        End Sub
    End Class

End Namespace
