' Stands in for Crystal Reports for .NET: CrystalDecisions.CrystalReports.Engine (ReportDocument, the typed
' reports' base ReportClass, database tables and log-on, layout sections and parameter fields, print options).
' A report keeps its file (never read), data source, parameters, selection formula and log-on; exporting writes them as
' plain text (report name, parameters name=value, selection formula, then the rows of each data-source table,
' tab-separated) into the file asked for; printing prints nothing.
Imports System.Globalization
Imports System.Text
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    ''' <summary>
    ''' ReportDocument holds all the state, and the other classes hang off it. Its Database,
    ''' Subreports, DataDefinition, ReportDefinition, ExportOptions and PrintOptions are each
    ''' created empty the first time they are read and then kept for the report's life. Parameters
    ''' are matched by subreport and name, ignoring case, so setting one again replaces its value in
    ''' place. TextoDelReporte builds the text that ExportToDisk and SaveAs write. SaveAs writes
    ''' something else only when the report was loaded from a file that exists, and then it copies
    ''' that file.
    ''' </summary>
    Public Class ReportDocument
        Inherits Component

        Private _archivo As String = ""
        Private ReadOnly _parametros As New List(Of ParametroReporte)
        Private ReadOnly _tablasDatos As New List(Of DataTable)
        Private _database As Database
        Private _subreports As Subreports
        Private _dataDefinition As DataDefinition
        Private _reportDefinition As ReportDefinition
        Private _exportOptions As ExportOptions
        Private _printOptions As PrintOptions

        ' The log-on given by SetDatabaseLogon (tables keep their own through ApplyLogOnInfo).
        Private ReadOnly _logOn As New ConnectionInfo

        Public Property RecordSelectionFormula As String = ""

        Public Sub Load(ByVal filename As String)
            Load(filename, OpenReportMethod.OpenReportByDefault)
        End Sub

        ' The report's path is its name, as a typed report's is its resource: the layout is never read, so the file
        ' need not exist here (a fixed C:\ path loads as well).
        Public Sub Load(ByVal filename As String, ByVal openMethod As OpenReportMethod)
            If String.IsNullOrEmpty(filename) Then Throw New ArgumentException("Load report failed: no file name.")
            _archivo = filename
        End Sub

        ''' <summary>Writes the report's file again under another name (its text when it was loaded from none).</summary>
        Public Sub SaveAs(ByVal filename As String)
            Dim carpeta As String = Path.GetDirectoryName(filename)
            If Not String.IsNullOrEmpty(carpeta) Then Directory.CreateDirectory(carpeta)
            If _archivo <> "" AndAlso File.Exists(_archivo) Then
                File.Copy(_archivo, filename, True)
            Else
                File.WriteAllText(filename, TextoDelReporte(), New UTF8Encoding(False))
            End If
        End Sub

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            _tablasDatos.Clear()
            If dataSet IsNot Nothing Then
                For Each tabla As DataTable In dataSet.Tables
                    _tablasDatos.Add(tabla)
                Next
            End If
            Database.Tables.Poner(_tablasDatos)
        End Sub

        Public Sub SetDataSource(ByVal dataTable As DataTable)
            _tablasDatos.Clear()
            If dataTable IsNot Nothing Then _tablasDatos.Add(dataTable)
            Database.Tables.Poner(_tablasDatos)
        End Sub

        ''' <summary>
        ''' Any name is accepted and added to the list. Crystal throws for a parameter the layout
        ''' does not define, but here a misspelt name just becomes one more line in the report's
        ''' text.
        ''' </summary>
        Public Sub SetParameterValue(ByVal name As String, ByVal val As Object)
            PonerParametro("", name, val)
        End Sub

        Public Sub SetParameterValue(ByVal name As String, ByVal val As Object, ByVal subreport As String)
            PonerParametro(If(subreport, ""), name, val)
        End Sub

        Private Sub PonerParametro(ByVal subreporte As String, ByVal nombre As String, ByVal valor As Object)
            For Each p As ParametroReporte In _parametros
                If String.Equals(p.Subreporte, subreporte, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(p.Nombre, nombre, StringComparison.OrdinalIgnoreCase) Then
                    p.Valor = valor
                    Exit Sub
                End If
            Next
            _parametros.Add(New ParametroReporte With {.Subreporte = subreporte, .Nombre = nombre, .Valor = valor})
        End Sub

        Public Sub SetDatabaseLogon(ByVal user As String, ByVal password As String)
            _logOn.UserID = user
            _logOn.Password = password
            For Each tabla As Table In Database.Tables
                tabla.LogOnInfo.ConnectionInfo.UserID = user
                tabla.LogOnInfo.ConnectionInfo.Password = password
            Next
        End Sub

        Public ReadOnly Property Database As Database
            Get
                If _database Is Nothing Then _database = New Database
                Return _database
            End Get
        End Property

        Public ReadOnly Property Subreports As Subreports
            Get
                If _subreports Is Nothing Then _subreports = New Subreports
                Return _subreports
            End Get
        End Property

        Public ReadOnly Property DataDefinition As DataDefinition
            Get
                If _dataDefinition Is Nothing Then _dataDefinition = New DataDefinition
                Return _dataDefinition
            End Get
        End Property

        Public ReadOnly Property ReportDefinition As ReportDefinition
            Get
                If _reportDefinition Is Nothing Then _reportDefinition = New ReportDefinition
                Return _reportDefinition
            End Get
        End Property

        Public ReadOnly Property ExportOptions As ExportOptions
            Get
                If _exportOptions Is Nothing Then _exportOptions = New ExportOptions
                Return _exportOptions
            End Get
        End Property

        Public ReadOnly Property PrintOptions As PrintOptions
            Get
                If _printOptions Is Nothing Then _printOptions = New PrintOptions
                Return _printOptions
            End Get
        End Property

        ''' <summary>Exports to the disk file that ExportOptions.DestinationOptions names.</summary>
        Public Sub Export()
            Dim destino As DiskFileDestinationOptions = TryCast(ExportOptions.DestinationOptions, DiskFileDestinationOptions)
            If ExportOptions.ExportDestinationType <> ExportDestinationType.DiskFile OrElse destino Is Nothing OrElse String.IsNullOrEmpty(destino.DiskFileName) Then
                Throw New InvalidOperationException("Export: ExportOptions names no disk file.")
            End If
            ExportToDisk(ExportOptions.ExportFormatType, destino.DiskFileName)
        End Sub

        ''' <summary>Writes the report as plain text into fileName, whatever the format asked.</summary>
        Public Sub ExportToDisk(ByVal formatType As ExportFormatType, ByVal fileName As String)
            Dim carpeta As String = Path.GetDirectoryName(fileName)
            If Not String.IsNullOrEmpty(carpeta) Then Directory.CreateDirectory(carpeta)
            File.WriteAllText(fileName, TextoDelReporte(), New UTF8Encoding(False))
        End Sub

        ''' <summary>
        ''' Crystal's Close unloads the whole report. Here the parameters, the selection formula and
        ''' the log-on stay, and Database.Tables still lists the tables of the last data source.
        ''' </summary>
        Public Sub Close()
            _archivo = ""
            _tablasDatos.Clear()
        End Sub

        ''' <summary>The report's name: the typed report's resource, else the file it was loaded from.</summary>
        Friend Overridable ReadOnly Property NombreReporte As String
            Get
                If _archivo <> "" Then Return _archivo
                Return Me.GetType().Name
            End Get
        End Property

        ''' <summary>The text that export writes and the viewer shows.</summary>
        Friend Function TextoDelReporte() As String
            Dim sb As New StringBuilder
            sb.AppendLine("Reporte: " & NombreReporte)
            sb.AppendLine("Parámetros:")
            For Each p As ParametroReporte In _parametros
                sb.AppendLine(If(p.Subreporte = "", "", p.Subreporte & ": ") & p.Nombre & "=" & TextoDeValor(p.Valor))
            Next
            sb.AppendLine("Fórmula de selección: " & RecordSelectionFormula)
            For Each tabla As DataTable In _tablasDatos
                sb.AppendLine("Tabla: " & tabla.TableName)
                sb.AppendLine(String.Join(vbTab, tabla.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
                For Each fila As DataRow In tabla.Rows
                    If fila.RowState = DataRowState.Deleted Then Continue For
                    sb.AppendLine(String.Join(vbTab, fila.ItemArray.Select(Function(v) TextoDeValor(v))))
                Next
            Next
            Return sb.ToString()
        End Function

        Private Shared Function TextoDeValor(ByVal valor As Object) As String
            If valor Is Nothing OrElse TypeOf valor Is DBNull Then Return ""
            If TypeOf valor Is String Then Return CStr(valor)
            If TypeOf valor Is Date Then
                Dim fecha As Date = CDate(valor)
                Return fecha.ToString(If(fecha.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture)
            End If
            If TypeOf valor Is IEnumerable Then
                Return String.Join(", ", CType(valor, IEnumerable).Cast(Of Object).Select(Function(v) TextoDeValor(v)))
            End If
            Return Convert.ToString(valor, CultureInfo.InvariantCulture)
        End Function

        Private Class ParametroReporte
            Public Subreporte As String
            Public Nombre As String
            Public Valor As Object
        End Class

    End Class

    ''' <summary>Base of the typed reports (the designer's classes over an embedded .rpt).</summary>
    Public Class ReportClass
        Inherits ReportDocument

        Public Overridable Property ResourceName As String = ""
        Public Overridable Property NewGenerator As Boolean
        Public Overridable Property FullResourceName As String = ""

        Friend Overrides ReadOnly Property NombreReporte As String
            Get
                If Not String.IsNullOrEmpty(ResourceName) Then Return ResourceName
                Return MyBase.NombreReporte
            End Get
        End Property
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    ''' <summary>The report's tables: one per table of its data source.</summary>
    Public Class Tables
        Implements IEnumerable(Of Table)

        Private ReadOnly _tablas As New List(Of Table)

        ''' <summary>
        ''' Crystal takes a report's tables from its layout. Here they exist only after
        ''' SetDataSource, so SetDatabaseLogon called earlier reaches no table. Each call also
        ''' rebuilds the tables, which drops any log-on given to the previous ones.
        ''' </summary>
        Friend Sub Poner(ByVal tablasDatos As IEnumerable(Of DataTable))
            _tablas.Clear()
            For Each t As DataTable In tablasDatos
                _tablas.Add(New Table With {.Location = t.TableName})
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Table) Implements IEnumerable(Of Table).GetEnumerator
            Return _tablas.GetEnumerator()
        End Function

        Private Function GetEnumeratorNoGenerico() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _tablas.GetEnumerator()
        End Function
    End Class

    Public Class Table
        Public Property Location As String = ""
        Public Property LogOnInfo As TableLogOnInfo = New TableLogOnInfo

        Public Sub ApplyLogOnInfo(ByVal logOnInfo As TableLogOnInfo)
            Me.LogOnInfo = logOnInfo
        End Sub
    End Class

    ''' <summary>The report's subreports (a placeholder layout has none).</summary>
    Public Class Subreports
        Private ReadOnly _subreportes As New List(Of ReportDocument)

        Public ReadOnly Property Count As Integer
            Get
                Return _subreportes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As ReportDocument
            Get
                Return _subreportes(index)
            End Get
        End Property
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New ParameterFieldDefinitions
    End Class

    ''' <summary>The layout's parameters by position (typed reports' Parameter_* accessors).</summary>
    Public Class ParameterFieldDefinitions
        Private ReadOnly _campos As New Dictionary(Of Integer, ParameterFieldDefinition)

        ''' <summary>
        ''' Any index returns a definition, created empty on first use, whereas Crystal throws for
        ''' an index beyond the layout's parameters. Sections.Item behaves the same way.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As ParameterFieldDefinition
            Get
                If Not _campos.ContainsKey(index) Then _campos(index) = New ParameterFieldDefinition
                Return _campos(index)
            End Get
        End Property
    End Class

    Public Class ParameterFieldDefinition
        Implements IParameterField
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Sections As New Sections
    End Class

    ''' <summary>The layout's sections by position (typed reports' *Section* accessors).</summary>
    Public Class Sections
        Private ReadOnly _secciones As New Dictionary(Of Integer, Section)

        Default Public ReadOnly Property Item(ByVal index As Integer) As Section
            Get
                If Not _secciones.ContainsKey(index) Then _secciones(index) = New Section
                Return _secciones(index)
            End Get
        End Property
    End Class

    Public Class Section
    End Class

    Public Class PrintOptions
        Public Property PrinterName As String = ""
        Public Property PaperSize As PaperSize = PaperSize.DefaultPaperSize
    End Class

    Public Class DataSourceException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
