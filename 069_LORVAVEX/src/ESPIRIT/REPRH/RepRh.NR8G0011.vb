' Shows a grid of workers and their course records, fetched once when the form loads, and can copy
' that grid into a new Excel workbook. The caller sets the filter properties before the form is
' shown, because Load runs the query only once. The query takes the trimmed filters and fills
' dtEmpleados, which becomes the grid's data source. The export reads column headers and mapping
' names from the grid's first table style, then writes one header row and one sheet row per
' DataTable row.
Imports MinetraPresentation
Imports Procnasa.BaseDatos
Imports System.Runtime.InteropServices
Imports Procnasa.Win

Namespace ESPIRIT.REPRH
Partial Public Class NR8G0011
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Declaraciones "
    ''' <summary>
    ''' Backing fields for the filter properties, which GeneraEmpleados passes on to CLS_CATALOGOS;
    ''' every string field must be non-Nothing by load time because each one is trimmed.
    ''' </summary>
    Private _cveemp As String
    Private _filtroNomina As String
    Private _fechai As Date
    Private _fechaf As Date
    Private _filtroActivo As String
    Private _filtroSucursal As String
    Private _filtroTipoTrab As String
    Private _filtroAgrupado As String
    Private _filtroAprobado As String
    Private _filtroCurso As String
    ''' <summary>
    ''' Holds the last query result and is the same object bound to dgEmpleados, so the export reads
    ''' its rows back through the grid's DataSource.
    ''' </summary>
    Private dtEmpleados As DataTable
    Private dtCursos As DataTable

    Public Property fechai() As Date
        Get
            Return _fechai
        End Get
        Set(ByVal Value As Date)
            _fechai = Value
        End Set
    End Property

    Public Property fechaf() As Date
        Get
            Return _fechaf
        End Get
        Set(ByVal Value As Date)
            _fechaf = Value
        End Set
    End Property

    Public Property filtroCurso() As String
        Get
            Return _filtroCurso
        End Get
        Set(ByVal Value As String)
            _filtroCurso = Value
        End Set
    End Property

    Public Property filtroAprobado() As String
        Get
            Return _filtroAprobado
        End Get
        Set(ByVal Value As String)
            _filtroAprobado = Value
        End Set
    End Property

    Public Property cveemp() As String
        Get
            Return _cveemp
        End Get
        Set(ByVal Value As String)
            _cveemp = Value
        End Set
    End Property

    Public Property filtroNomina() As String
        Get
            Return _filtroNomina
        End Get
        Set(ByVal Value As String)
            _filtroNomina = Value
        End Set
    End Property

    Public Property filtroActivo() As String
        Get
            Return _filtroActivo
        End Get
        Set(ByVal Value As String)
            _filtroActivo = Value
        End Set
    End Property

    Public Property filtroSucursal() As String
        Get
            Return _filtroSucursal
        End Get
        Set(ByVal Value As String)
            _filtroSucursal = Value
        End Set
    End Property

    Public Property filtroTipoTrab() As String
        Get
            Return _filtroTipoTrab
        End Get
        Set(ByVal Value As String)
            _filtroTipoTrab = Value
        End Set
    End Property

    Public Property filtroAgrupado() As String
        Get
            Return _filtroAgrupado
        End Get
        Set(ByVal Value As String)
            _filtroAgrupado = Value
        End Set
    End Property

#End Region

#Region " Eventos del Formulario "

    ''' <summary>
    ''' The query runs only here, so changing a filter property after the form has loaded has no
    ''' effect on the grid.
    ''' </summary>
    Private Sub NR8G0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GeneraEmpleados()
    End Sub

    ''' <summary>
    ''' Enter behaves like Tab and moves focus to the next control in tab order.
    ''' </summary>
    Private Sub NR8G0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Me.ProcessTabKey(True)
        End Select
    End Sub

    ''' <summary>
    ''' If any string filter is Nothing, its Trim call throws, and the catch below shows the error
    ''' while the grid keeps whatever it had before.
    ''' </summary>
    Private Sub GeneraEmpleados()
        Try
            Dim cls_catalogosp As New CLS_CATALOGOS
            With cls_catalogosp
                .cveemp = cveemp.Trim
                .filtroNomina = filtroNomina.Trim
                .fechai = fechai
                .fechaf = fechaf
                .filtroActivo = filtroActivo.Trim
                .filtroSucursal = filtroSucursal.Trim
                .filtroTipoTrab = filtroTipoTrab.Trim
                .filtroAgrupado = filtroAgrupado.Trim
                .filtroAprobado = filtroAprobado.Trim
                .filtroCurso = filtroCurso.Trim
                .Operacion = "T"
            End With
            dtEmpleados = cls_catalogosp.GetTrabajadoresCursosSTPS
            ' An empty or missing result clears the grid and disables export, so the export button
            ' is enabled only while there are rows to copy.
            If Not dtEmpleados Is Nothing AndAlso dtEmpleados.Rows.Count > 0 Then
                dgEmpleados.DataSource = dtEmpleados
                btnExportar1.Enabled = True
                ' The format adds thousands separators, so 1234 rows shows as "Registros: 1,234".
                Label1.Text = "Registros: " & Format(dtEmpleados.Rows.Count, "#,##0")
            Else
                dgEmpleados.DataSource = Nothing
                btnExportar1.Enabled = False
                Label1.Text = "Registros: 0"
            End If
        Catch ex As Exception
            MessageBox.Show("GeneraEmpleados : " & ex.Message)
        End Try
    End Sub

    Private Sub btnExportar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar1.Click
        ' The button is disabled while Excel is being filled so that a second click cannot start a
        ' parallel export.
        If sender Is btnExportar1 Then
            btnExportar1.Enabled = False
            ExportaDataGridToExcel(dgEmpleados)
            btnExportar1.Enabled = True
        End If
    End Sub

    Sub ExportaDataGridToExcel(ByVal Datos As System.Windows.Forms.DataGrid)
        Dim XL As Object
        Dim i As Integer
        Dim fila As Integer
        Dim col As Integer
        Dim fila_trab As DataRow
        ' Each array has indices 0 to 200, so at most 201 styled columns fit.
        Dim Columnas(200) As String
        Dim Mapeos(200) As String
        Dim X As Integer
        Dim Titulo As String
        Dim Estilo As DataGridTableStyle
        Dim Columna As DataGridColumnStyle
        Try
            If Datos.DataSource Is Nothing Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            fila = 1
            i = 0
            X = 0
            ' Only the columns defined in the first table style are exported, in that style's
            ' order; if it defines none, X stays 0 and no cells are written.
            If Not Datos.TableStyles(0) Is Nothing Then
                Estilo = Datos.TableStyles(0)
                For Each Columna In Estilo.GridColumnStyles
                    Columnas(X) = Columna.HeaderText
                    Mapeos(X) = Columna.MappingName
                    X = X + 1
                Next
            End If
            ' Excel is created by late-bound COM automation, so it must be installed on the
            ' machine; a failure here is reported by the catch below.
            XL = CreateObject("Excel.Application")
            With XL
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                For i = 0 To X - 1
                    Titulo = Columnas(i)
                    ' The leading apostrophe makes Excel store each header as text rather than
                    ' parse it.
                    .Cells(fila, i + 1).Value = "'" + Titulo
                Next
                fila = fila + 1
                ' The DataSource must be a DataTable or the CType throws. With three styled
                ' columns, the first table row is written to sheet row 2, in cells A2 through C2.
                For Each fila_trab In CType(Datos.DataSource, DataTable).Rows
                    i = 1
                    col = 0
                    For i = 0 To X - 1
                        ' Each value is looked up by its trimmed mapping name and prefixed with an
                        ' apostrophe, so codes with leading zeros or date-like text keep their
                        ' exact form.
                        .Cells(fila, i + 1).Value = "'" & fila_trab(Mapeos(i).Trim)
                    Next
                    fila = fila + 1
                Next
                ' The workbook is left open for the user; Quit is never called.
                XL.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If Not XL Is Nothing Then
                ' Releasing the COM reference frees the form's hold on the Excel application
                ' object, while Excel itself stays open and visible.
                Marshal.ReleaseComObject(XL)
            End If
        End Try
    End Sub

#End Region
End Class
End Namespace
