' Loads receipt-detail movement rows through CLS_CATALOGOS, shows them in a read-only grid and
' exports them to an Excel workbook or to a pipe-delimited text file, naming the file with the
' Nominas_Fiscales or Finiquitos_Fiscales prefix. The caller sets the public properties before the
' form loads. Load then picks a column layout by Version (1 uses the 12 layout; 2 and 3 use the 11
' layout), and MostrarDetalles runs the matching query and binds the result to dgDatos. The export
' button reads the rows back from the grid's DataSource and the column list from its first table
' style. Column order in the SetTableStyle methods therefore decides both the Excel columns and
' the positions each export treats specially. The output path lives in txtRuta, which the format
' combo and the browse button fill in.
Imports System
Imports System.Data
Imports System.IO

Namespace ESPIRIT.REPNOM
Public Class NR990011
    Inherits System.Windows.Forms.Form


    Private da As PROCNASA.DataAccess.DataHelper
    Private dt As DataTable
    Private row As DataRow
    ''' <summary>
    ''' Result of the query run in MostrarDetalles. It becomes dgDatos.DataSource, and every export
    ''' later reads that same table back through the grid instead of through this field.
    ''' </summary>
    Private dtDETRECIBOS As DataTable
    ''' <summary>
    ''' Set to True only when Load gets through styling and data loading without an exception
    ''' escaping.
    ''' </summary>
    Private lcontinua As Boolean = False
    ''' <summary>
    ''' Company key, trimmed and passed to the query. When Version is 1, 2 or 3 it must be non-null
    ''' before Load runs, because Trim is called on it.
    ''' </summary>
    Private _cveemp As String
    ''' <summary>
    ''' Payroll type and period (next field) are also trimmed and passed to the query, so both share
    ''' the non-null requirement of _cveemp.
    ''' </summary>
    Private _TipoNomina As String
    Private _Periodo As String
    ''' <summary>
    ''' Passed unchanged to the query; the form reads it nowhere else.
    ''' </summary>
    Private _EstadoFIn As Integer
    ''' <summary>
    ''' Receipt kind. 0 selects the Nominas_Fiscales file prefix and any other value selects
    ''' Finiquitos_Fiscales; it is also passed to the query.
    ''' </summary>
    Private _TipoRecibo As Integer
    ''' <summary>
    ''' Start of the date range; it and the end date in the next field are handed to the query
    ''' unchanged, and the form does no range check of its own.
    ''' </summary>
    Private _fechaIni As Date
    Private _fechaFin As Date
    ''' <summary>
    ''' Save-dialog filter, rebuilt by cmbFormato_SelectedIndexChanged: the xls filter for index 0
    ''' and the txt filter for any other index.
    ''' </summary>
    Private FiltroFiles As String
    ''' <summary>
    ''' Default output path. The format combo sets it and a save dialog closed with OK replaces it;
    ''' btnExaminar_Click copies it into txtRuta even when the dialog is cancelled.
    ''' </summary>
    Private fileName As String
    ''' <summary>
    ''' Extension matching FiltroFiles, appended to the default path built in
    ''' cmbFormato_SelectedIndexChanged.
    ''' </summary>
    Private _extension As String
    ''' <summary>
    ''' Layout selector read by Load, MostrarDetalles, btnExportar_Click and the format handler. 1
    ''' uses the 12 column layout and query, 2 and 3 use the 11 layout and query, and 0 uses
    ''' neither.
    ''' </summary>
    Private _version As Integer
    ''' <summary>
    ''' Set in MostrarDetalles before cmbFormato.SelectedIndex is assigned. That assignment can
    ''' raise cmbFormato_SelectedIndexChanged, which calls Trim on this field.
    ''' </summary>
    Private _PrefijoArchivo As String
    ''' <summary>
    ''' Only builds the designer controls. No data is loaded until the Load event, so the properties
    ''' can still be set between New and Show.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Must be assigned before the form is shown, because Load reads it once to pick the grid
    ''' columns and the query. Changing it afterwards changes only which export branch
    ''' btnExportar_Click runs, not the grid columns.
    ''' </summary>
    Public Property Version As Integer
        Get
            Return _version
        End Get
        Set(ByVal value As Integer)
            _version = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other public properties below, this only passes through to its backing field. The
    ''' fields are read only when Load runs, so all of them must be set before Show or ShowDialog.
    ''' </summary>
    Public Property cveemp() As String
        Get
            Return Me._cveemp
        End Get
        Set(ByVal Value As String)
            Me._cveemp = Value
        End Set
    End Property
    Public Property TipoNomina() As String
        Get
            Return Me._TipoNomina
        End Get
        Set(ByVal Value As String)
            Me._TipoNomina = Value
        End Set
    End Property
    Public Property Periodo() As String
        Get
            Return Me._Periodo
        End Get
        Set(ByVal Value As String)
            Me._Periodo = Value
        End Set
    End Property
    Public Property EstadoFIn() As Integer
        Get
            Return Me._EstadoFIn
        End Get
        Set(ByVal Value As Integer)
            Me._EstadoFIn = Value
        End Set
    End Property
    Public Property TipoRecibo() As Integer
        Get
            Return Me._TipoRecibo
        End Get
        Set(ByVal Value As Integer)
            Me._TipoRecibo = Value
        End Set
    End Property
    Public Property fechaIni() As Date
        Get
            Return Me._fechaIni
        End Get
        Set(ByVal Value As Date)
            Me._fechaIni = Value
        End Set
    End Property
    Public Property fechaFin() As Date
        Get
            Return Me._fechaFin
        End Get
        Set(ByVal Value As Date)
            Me._fechaFin = Value
        End Set
    End Property

    ''' <summary>
    ''' Styles the grid before loading data, so the column styles already exist when the table is
    ''' bound. Each style method catches its own errors, so a styling failure does not stop the data
    ''' load that follows.
    ''' </summary>
    Private Sub NR990011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Version 0 adds no columns, and MostrarDetalles has no query for it either, so the
            ' grid ends up empty with Export disabled.
            Select Case _version
                Case 0
                Case 1
                    SetTableStyle12_()
                Case 2
                    SetTableStyle11_()
                Case 3
                    SetTableStyle11_()
            End Select

            ' Loading must follow styling; MostrarDetalles reports its own errors, so the flag
            ' below is normally reached even when the query failed.
            Call SetCatalogosGenerales_()
            lcontinua = True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("NR990011_Load  : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Appends the 11 layout's 63 column styles to the grid's first table style, in the order the
    ''' exports number them from 0. Each MappingName must name a column of the query result, because
    ''' ExportaDataGridToExcel11 reads every row by these names and throws on a missing one. A
    ''' failure is shown in a message box and keeps the columns added up to that point.
    ''' </summary>
    Private Sub SetTableStyle11_()
        Try
            Dim myStyle As System.Windows.Forms.DataGridTableStyle
            Dim textColumn1 As System.Windows.Forms.DataGridTextBoxColumn
            ' TableStyles(0) throws if the grid has no table style; the Catch then reports it and
            ' no columns are added.
            myStyle = dgDatos.TableStyles(0)

            ' One DataGridTextBoxColumn per field. Reusing textColumn1 works because each New
            ' creates a fresh object before it is added. The position in this sequence is the
            ' index the exports test, so inserting or moving a block shifts every later index.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SERIE"
            textColumn1.HeaderText = "SERIE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SUCURSAL"
            textColumn1.HeaderText = "SUCURSAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "MONEDA"
            textColumn1.HeaderText = "MONEDA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPODECAMBIO"
            textColumn1.HeaderText = "TIPODECAMBIO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NOCONTROL"
            textColumn1.HeaderText = "NOCONTROL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            ' Index 5 in this layout. ExportaDataGridToExcel11 writes this position with a leading
            ' apostrophe so Excel stores the cell as text.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "METODODEPAGO"
            textColumn1.HeaderText = "METODODEPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 70
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CONDICIONESDEPAGO"
            textColumn1.HeaderText = "CONDICIONESDEPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 90
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FORMADEPAGO"
            textColumn1.HeaderText = "FORMADEPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 70
            myStyle.GridColumnStyles.Add(textColumn1)

            ' RFC at index 8. Here it directly follows FORMADEPAGO, while the 12 layout puts
            ' EMISORCURP between them.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "RFC"
            textColumn1.HeaderText = "RFC"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "RAZONSOCIAL"
            textColumn1.HeaderText = "RAZONSOCIAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 250
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CALLE"
            textColumn1.HeaderText = "CALLE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 250
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NOEXTERIOR"
            textColumn1.HeaderText = "NOEXTERIOR"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NOINTERIOR"
            textColumn1.HeaderText = "NOINTERIOR"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "REFERENCIA"
            textColumn1.HeaderText = "REFERENCIA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "COLONIA"
            textColumn1.HeaderText = "COLONIA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "LOCALIDAD"
            textColumn1.HeaderText = "LOCALIDAD"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "MUNICIPIO"
            textColumn1.HeaderText = "MUNICIPIO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            ' ESTADO at index 17. The 12 layout inserts CLAVEENTFED just before it.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESTADO"
            textColumn1.HeaderText = "ESTADO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "PAIS"
            textColumn1.HeaderText = "PAIS"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CODIGOPOSTAL"
            textColumn1.HeaderText = "CODIGOPOSTAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "EMAIL"
            textColumn1.HeaderText = "EMAIL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 200
            myStyle.GridColumnStyles.Add(textColumn1)

            ' Format changes only how the grid displays the value, for example 1234.5 shown as
            ' 1,234.50. The exports read the raw DataRow value, so the files are not affected.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SUBTOTAL"
            textColumn1.HeaderText = "SUBTOTAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "IVAIMPORTE"
            textColumn1.HeaderText = "IVAIMPORTE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TOTAL"
            textColumn1.HeaderText = "TOTAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CONCEPTOPAGO"
            textColumn1.HeaderText = "CONCEPTOPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 90
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "REGISTROPATRONAL"
            textColumn1.HeaderText = "REGISTROPATRONAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NUMEMPLEADO"
            textColumn1.HeaderText = "NUMEMPLEADO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CURP"
            textColumn1.HeaderText = "CURP"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 250
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOREGIMEN"
            textColumn1.HeaderText = "TIPOREGIMEN"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            ' Index 29, the second position ExportaDataGridToExcel11 writes as text.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NUMSEGURIDADSOCIAL"
            textColumn1.HeaderText = "NUMSEGURIDADSOCIAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            myStyle.GridColumnStyles.Add(textColumn1)

            ' Display format only. The 11 text export applies the same yyyy-MM-dd pattern itself
            ' with Format when it writes the GT line.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FECHAPAGO"
            textColumn1.HeaderText = "FECHAPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            textColumn1.Format = "yyyy-MM-dd"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FECHAINICIALPAGO"
            textColumn1.HeaderText = "FECHAINICIALPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            textColumn1.Format = "yyyy-MM-dd"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FECHAFINALPAGO"
            textColumn1.HeaderText = "FECHAFINALPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            textColumn1.Format = "yyyy-MM-dd"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' Right-aligned with two decimals, so 15 displays as 15.00.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NUMDIASPAGADOS"
            textColumn1.HeaderText = "NUMDIASPAGADOS"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 80
            textColumn1.Format = "##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "DEPARTAMENTO"
            textColumn1.HeaderText = "DEPARTAMENTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 250
            myStyle.GridColumnStyles.Add(textColumn1)

            ' Index 35, the third and last position written as text by the 11 Excel export.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CLABE"
            textColumn1.HeaderText = "CLABE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "BANCO"
            textColumn1.HeaderText = "BANCO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FECHAINICIORELLABORAL"
            textColumn1.HeaderText = "FECHAINICIORELLABORAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "yyyy-MM-dd"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ANTIGUEDAD"
            textColumn1.HeaderText = "ANTIGUEDAD"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "PUESTO"
            textColumn1.HeaderText = "PUESTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOCONTRATO"
            textColumn1.HeaderText = "TIPOCONTRATO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOJORNADA"
            textColumn1.HeaderText = "TIPOJORNADA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "PERIODICIDADPAGO"
            textColumn1.HeaderText = "PERIODICIDADPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SALARIOBASECOTAPOR"
            textColumn1.HeaderText = "SALARIOBASECOTAPOR"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "RIESGOPUESTO"
            textColumn1.HeaderText = "RIESGOPUESTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SALARIODIARIOINTEGRADO"
            textColumn1.HeaderText = "SALARIODIARIOINTEGRADO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' TIPOMOVIMIENTO drives the 11 text export: P rows become DP lines, D rows become DD
            ' lines, and any other value produces no detail line.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOMOVIMIENTO"
            textColumn1.HeaderText = "TIPOMOVIMIENTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOPERCEPCION_DEDUCCION"
            textColumn1.HeaderText = "TIPOPERCEPCION_DEDUCCION"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CLAVE"
            textColumn1.HeaderText = "CLAVE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CONCEPTO"
            textColumn1.HeaderText = "CONCEPTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 200
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "IMPORTEGRAVADO"
            textColumn1.HeaderText = "IMPORTEGRAVADO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "IMPORTEEXENTO"
            textColumn1.HeaderText = "IMPORTEEXENTO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' The text export reads DIASINCAPACIDAD and HORASEXTRA with CInt, which throws on an
            ' empty or non-numeric cell.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "DIASINCAPACIDAD"
            textColumn1.HeaderText = "DIASINCAPACIDAD"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOINCAPACIDAD"
            textColumn1.HeaderText = "TIPOINCAPACIDAD"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "DESCUENTOINCAPACIDAD"
            textColumn1.HeaderText = "DESCUENTOINCAPACIDAD"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "DIASHORASEXTRA"
            textColumn1.HeaderText = "DIASHORASEXTRA"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOHORASEXTRA"
            textColumn1.HeaderText = "TIPOHORASEXTRA"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "HORASEXTRA"
            textColumn1.HeaderText = "HORASEXTRA"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "IMPORTEPAGADOHORASEXTRA"
            textColumn1.HeaderText = "IMPORTEPAGADOHORASEXTRA"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' The four ESPIRIT_ columns close the layout at indexes 59 to 62, after every position
            ' that the exports test by number.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESPIRIT_EMPRESA"
            textColumn1.HeaderText = "ESPIRIT_EMPRESA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESPIRIT_SUCURSAL"
            textColumn1.HeaderText = "ESPIRIT_SUCURSAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESPIRIT_PERIODO"
            textColumn1.HeaderText = "ESPIRIT_PERIODO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESPIRIT_TIPONOMINA"
            textColumn1.HeaderText = "ESPIRIT_TIPONOMINA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)

            ' Set after all columns are added: the grid is display-only and shows no row header
            ' cells.
            myStyle.ReadOnly = True
            myStyle.RowHeadersVisible = False
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SetTableStyle11_ : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the 12 layout on the same first table style with 93 columns. To the 11 set it adds
    ''' EMISORCURP, CLAVEENTFED, TIPONOMINA, the RFCPATRONORIGEN to MONTORECURSOPROPIO group,
    ''' CUENTABANCARIA, SINDICALIZADO, the SUB and ACCION columns, and the JUB, SEP, OTROPAGO and
    ''' COMPENSACION groups. ExportaDataGridToExcel12, ExportaDataGridToExcel12dt and
    ''' ExportaDataGridToTextoAlterno all test column indexes taken from this order. Their index
    ''' lists must be updated whenever a column here is inserted or moved.
    ''' </summary>
    Private Sub SetTableStyle12_()
        Try
            Dim myStyle As System.Windows.Forms.DataGridTableStyle
            Dim textColumn1 As System.Windows.Forms.DataGridTextBoxColumn
            myStyle = dgDatos.TableStyles(0)

            ' Position in this list is the index the 12 exports test, counting from 0 at SERIE.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SERIE"
            textColumn1.HeaderText = "SERIE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SUCURSAL"
            textColumn1.HeaderText = "SUCURSAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "MONEDA"
            textColumn1.HeaderText = "MONEDA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPODECAMBIO"
            textColumn1.HeaderText = "TIPODECAMBIO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NOCONTROL"
            textColumn1.HeaderText = "NOCONTROL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            ' METODODEPAGO at index 5, written as text by the 12 Excel exports, as in the 11
            ' layout.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "METODODEPAGO"
            textColumn1.HeaderText = "METODODEPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 70
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CONDICIONESDEPAGO"
            textColumn1.HeaderText = "CONDICIONESDEPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 90
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FORMADEPAGO"
            textColumn1.HeaderText = "FORMADEPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 70
            myStyle.GridColumnStyles.Add(textColumn1)

            ' EMISORCURP at index 8 is not in the 11 layout. Every later field therefore sits
            ' further right than in SetTableStyle11_, and the 11 and 12 Excel exports test
            ' different index lists.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "EMISORCURP"
            textColumn1.HeaderText = "EMISORCURP"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 70
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "RFC"
            textColumn1.HeaderText = "RFC"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "RAZONSOCIAL"
            textColumn1.HeaderText = "RAZONSOCIAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 250
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CALLE"
            textColumn1.HeaderText = "CALLE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 250
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NOEXTERIOR"
            textColumn1.HeaderText = "NOEXTERIOR"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NOINTERIOR"
            textColumn1.HeaderText = "NOINTERIOR"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "REFERENCIA"
            textColumn1.HeaderText = "REFERENCIA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "COLONIA"
            textColumn1.HeaderText = "COLONIA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "LOCALIDAD"
            textColumn1.HeaderText = "LOCALIDAD"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "MUNICIPIO"
            textColumn1.HeaderText = "MUNICIPIO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            ' CLAVEENTFED at index 18, just before ESTADO. The RE line of the 12 text export also
            ' carries it.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CLAVEENTFED"
            textColumn1.HeaderText = "CLAVEENTFED"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESTADO"
            textColumn1.HeaderText = "ESTADO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "PAIS"
            textColumn1.HeaderText = "PAIS"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 150
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CODIGOPOSTAL"
            textColumn1.HeaderText = "CODIGOPOSTAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "EMAIL"
            textColumn1.HeaderText = "EMAIL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 200
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SUBTOTAL"
            textColumn1.HeaderText = "SUBTOTAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "IVAIMPORTE"
            textColumn1.HeaderText = "IVAIMPORTE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TOTAL"
            textColumn1.HeaderText = "TOTAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CONCEPTOPAGO"
            textColumn1.HeaderText = "CONCEPTOPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 90
            myStyle.GridColumnStyles.Add(textColumn1)

            ' TIPONOMINA at index 27. The GR line of the 12 text export reads it, and the
            ' alternate text export reads it under the spelling TipoNomina.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPONOMINA"
            textColumn1.HeaderText = "TIPONOMINA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 90
            myStyle.GridColumnStyles.Add(textColumn1)

            ' REGISTROPATRONAL (28) and RFCPATRONORIGEN (29) are both written as text by the 12
            ' Excel exports.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "REGISTROPATRONAL"
            textColumn1.HeaderText = "REGISTROPATRONAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "RFCPATRONORIGEN"
            textColumn1.HeaderText = "RFCPATRONORIGEN"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ORIGENRECURSO"
            textColumn1.HeaderText = "ORIGENRECURSO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "MONTORECURSOPROPIO"
            textColumn1.HeaderText = "MONTORECURSOPROPIO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' NUMEMPLEADO at index 32 is written as text. It is also the field shown in the
            ' progress label and the key the text exports group rows by.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NUMEMPLEADO"
            textColumn1.HeaderText = "NUMEMPLEADO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CURP"
            textColumn1.HeaderText = "CURP"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 250
            myStyle.GridColumnStyles.Add(textColumn1)

            ' TIPOREGIMEN at 34 and NUMSEGURIDADSOCIAL at 35 are text positions in the 12 Excel
            ' exports.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOREGIMEN"
            textColumn1.HeaderText = "TIPOREGIMEN"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NUMSEGURIDADSOCIAL"
            textColumn1.HeaderText = "NUMSEGURIDADSOCIAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            myStyle.GridColumnStyles.Add(textColumn1)

            ' FECHAPAGO, FECHAINICIALPAGO and FECHAFINALPAGO take indexes 36 to 38. The 12 Excel
            ' exports convert these with CDate and write them as yyyy-MM-dd text.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FECHAPAGO"
            textColumn1.HeaderText = "FECHAPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            textColumn1.Format = "yyyy-MM-dd"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FECHAINICIALPAGO"
            textColumn1.HeaderText = "FECHAINICIALPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            textColumn1.Format = "yyyy-MM-dd"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FECHAFINALPAGO"
            textColumn1.HeaderText = "FECHAFINALPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 100
            textColumn1.Format = "yyyy-MM-dd"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "NUMDIASPAGADOS"
            textColumn1.HeaderText = "NUMDIASPAGADOS"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 80
            textColumn1.Format = "##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "DEPARTAMENTO"
            textColumn1.HeaderText = "DEPARTAMENTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 250
            myStyle.GridColumnStyles.Add(textColumn1)

            ' CUENTABANCARIA, CLABE and BANCO take indexes 41 to 43, and all three are written as
            ' text.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CUENTABANCARIA"
            textColumn1.HeaderText = "CUENTABANCARIA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CLABE"
            textColumn1.HeaderText = "CLABE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "BANCO"
            textColumn1.HeaderText = "BANCO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            ' Index 44, the fourth date position that the 12 Excel exports reformat.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "FECHAINICIORELLABORAL"
            textColumn1.HeaderText = "FECHAINICIORELLABORAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "yyyy-MM-dd"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ANTIGUEDAD"
            textColumn1.HeaderText = "ANTIGUEDAD"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "PUESTO"
            textColumn1.HeaderText = "PUESTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOCONTRATO"
            textColumn1.HeaderText = "TIPOCONTRATO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            ' SINDICALIZADO at index 48 is not in the 11 layout; only the RE line and the
            ' alternate text export carry it.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SINDICALIZADO"
            textColumn1.HeaderText = "SINDICALIZADO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            ' TIPOJORNADA at 49 and PERIODICIDADPAGO at 50 are text positions; SALARIOBASECOTAPOR
            ' at 51 is not.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOJORNADA"
            textColumn1.HeaderText = "TIPOJORNADA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "PERIODICIDADPAGO"
            textColumn1.HeaderText = "PERIODICIDADPAGO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SALARIOBASECOTAPOR"
            textColumn1.HeaderText = "SALARIOBASECOTAPOR"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' RIESGOPUESTO at 52 is exported as text even though its grid format is numeric.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "RIESGOPUESTO"
            textColumn1.HeaderText = "RIESGOPUESTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SALARIODIARIOINTEGRADO"
            textColumn1.HeaderText = "SALARIODIARIOINTEGRADO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SUBRFCLABORA"
            textColumn1.HeaderText = "SUBRFCLABORA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SUBPORCENTAJETIEMPO"
            textColumn1.HeaderText = "SUBPORCENTAJETIEMPO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOMOVIMIENTO"
            textColumn1.HeaderText = "TIPOMOVIMIENTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            ' TIPOPERCEPCION_DEDUCCION at 57 and CLAVE at 58 are text positions in the 12 Excel
            ' exports. They also get the $_ header prefix in the alternate text export.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOPERCEPCION_DEDUCCION"
            textColumn1.HeaderText = "TIPOPERCEPCION_DEDUCCION"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 60
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CLAVE"
            textColumn1.HeaderText = "CLAVE"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 80
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "CONCEPTO"
            textColumn1.HeaderText = "CONCEPTO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 200
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "IMPORTEGRAVADO"
            textColumn1.HeaderText = "IMPORTEGRAVADO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "IMPORTEEXENTO"
            textColumn1.HeaderText = "IMPORTEEXENTO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' The two ACCION amounts (62 and 63) fill fields six and seven of the DP, DH and DI
            ' lines in the 12 text export.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ACCIONVALORMERCADO"
            textColumn1.HeaderText = "ACCIONVALORMERCADO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ACCIONPRECIOALOTORGARSE"
            textColumn1.HeaderText = "ACCIONPRECIOALOTORGARSE"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "DIASINCAPACIDAD"
            textColumn1.HeaderText = "DIASINCAPACIDAD"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' TIPOINCAPACIDAD at index 65 is a text position.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOINCAPACIDAD"
            textColumn1.HeaderText = "TIPOINCAPACIDAD"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "DESCUENTOINCAPACIDAD"
            textColumn1.HeaderText = "DESCUENTOINCAPACIDAD"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "DIASHORASEXTRA"
            textColumn1.HeaderText = "DIASHORASEXTRA"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##0"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' TIPOHORASEXTRA at index 68 is a text position.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOHORASEXTRA"
            textColumn1.HeaderText = "TIPOHORASEXTRA"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "HORASEXTRA"
            textColumn1.HeaderText = "HORASEXTRA"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 120
            textColumn1.Format = "##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "IMPORTEPAGADOHORASEXTRA"
            textColumn1.HeaderText = "IMPORTEPAGADOHORASEXTRA"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' The five JUB columns (71 to 75) feed the DJ line of the 12 text export. That line is
            ' written when any of them rounds to a nonzero integer.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "JUBTOTALPAGADO"
            textColumn1.HeaderText = "JUBTOTALPAGADO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "JUBTOTALPARCIALIDAD"
            textColumn1.HeaderText = "JUBTOTALPARCIALIDAD"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "JUBMONTODIARIO"
            textColumn1.HeaderText = "JUBMONTODIARIO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "JUBINGRESOACUMULABLE"
            textColumn1.HeaderText = "JUBINGRESOACUMULABLE"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "JUBINGRESONOACUMULABLE"
            textColumn1.HeaderText = "JUBINGRESONOACUMULABLE"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' SEPTOTALPAGADO at 76 decides whether the 12 text export writes a DS line for a row.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SEPTOTALPAGADO"
            textColumn1.HeaderText = "SEPTOTALPAGADO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SEPNUMANIOSSERVICIO"
            textColumn1.HeaderText = "SEPNUMANIOSSERVICIO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SEPULTIMOSUELDOMENSORD"
            textColumn1.HeaderText = "SEPULTIMOSUELDOMENSORD"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SEPINGRESOACUMULABLE"
            textColumn1.HeaderText = "SEPINGRESOACUMULABLE"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "SEPINGRESONOACUMULABLE"
            textColumn1.HeaderText = "SEPINGRESONOACUMULABLE"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' TIPOOTROPAGO at 81 and OTROPAGOCLAVE at 82 are the last text positions. A nonzero
            ' TIPOOTROPAGO also triggers the Do line of the 12 text export.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "TIPOOTROPAGO"
            textColumn1.HeaderText = "TIPOOTROPAGO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "OTROPAGOCLAVE"
            textColumn1.HeaderText = "OTROPAGOCLAVE"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "OTROPAGOCONCEPTO"
            textColumn1.HeaderText = "OTROPAGOCONCEPTO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "OTROPAGOIMPORTE"
            textColumn1.HeaderText = "OTROPAGOIMPORTE"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "OTROPAGOSUBSIDIOCAUSADO"
            textColumn1.HeaderText = "OTROPAGOSUBSIDIOCAUSADO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "COMPENSACIONSALDOAFAVOR"
            textColumn1.HeaderText = "COMPENSACIONSALDOAFAVOR"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "COMPENSACIONANIO"
            textColumn1.HeaderText = "COMPENSACIONANIO"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "COMPENSASIONREMANENTESALFAV"
            textColumn1.HeaderText = "COMPENSASIONREMANENTESALFAV"
            textColumn1.Alignment = HorizontalAlignment.Right
            textColumn1.Width = 150
            textColumn1.Format = "##,##0.00"
            myStyle.GridColumnStyles.Add(textColumn1)

            ' The ESPIRIT_ columns come last, at 89 to 92. ExportaDataGridToTextoAlterno drops
            ' them from its header by their ESPIRIT_ prefix, and the 12 text export writes their
            ' values on the XX line.
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESPIRIT_EMPRESA"
            textColumn1.HeaderText = "ESPIRIT_EMPRESA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESPIRIT_SUCURSAL"
            textColumn1.HeaderText = "ESPIRIT_SUCURSAL"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESPIRIT_PERIODO"
            textColumn1.HeaderText = "ESPIRIT_PERIODO"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)
            textColumn1 = New DataGridTextBoxColumn
            textColumn1.MappingName = "ESPIRIT_TIPONOMINA"
            textColumn1.HeaderText = "ESPIRIT_TIPONOMINA"
            textColumn1.Alignment = HorizontalAlignment.Left
            textColumn1.Width = 120
            myStyle.GridColumnStyles.Add(textColumn1)

            myStyle.ReadOnly = True
            myStyle.RowHeadersVisible = False
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SetTableStyle12_ : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enter behaves like Tab: ProcessTabKey(True) moves focus forward to the next control in tab
    ''' order.
    ''' </summary>
    Private Sub NR990011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Enter Then
            ProcessTabKey(True)
        End If
    End Sub

    Private Sub SetCatalogosGenerales_()
        Call MostrarDetalles()
    End Sub
    ''' <summary>
    ''' Runs the receipt query for the current Version, then fills the grid and the summary labels.
    ''' The file prefix is chosen first and the format combo is reset next, because that reset can
    ''' raise cmbFormato_SelectedIndexChanged, which builds the default path from the prefix. A
    ''' table with rows is bound and Export enabled. If any row carries ERROR='SI', Export is hidden
    ''' and the error button shown instead. A Nothing or empty result clears the grid.
    ''' </summary>
    Private Sub MostrarDetalles()
        Try
            ' IIf returns Object, but both branches are literals, so only the choice matters: 0
            ' gives Nominas_Fiscales and, for example, 1 gives Finiquitos_Fiscales.
            _PrefijoArchivo = IIf(_TipoRecibo = 0, "Nominas_Fiscales", "Finiquitos_Fiscales")
            ' Resets the progress bar and re-enables the buttons before loading. It sets
            ' btnExportar.Enabled, which the empty-result branch below turns off again.
            Call Deshabilita_barra()
            ' Selecting index 0 (Excel) sets FiltroFiles, _extension, fileName and txtRuta through
            ' the combo's change handler.
            cmbFormato.SelectedIndex = 0
            Select Case _version
                Case 0
                Case 1
                    ' Version 1 runs the 12 query. The arguments are the trimmed strings, the
                    ' receipt kind, the status, the date range and the trimmed login from
                    ' gUSUARIO.
                    dtDETRECIBOS = CLS_CATALOGOS.GetDetallesRecibosFiscales12(_cveemp.Trim(), _TipoRecibo, _TipoNomina.Trim(), _Periodo.Trim(), _EstadoFIn, _fechaIni, _fechaFin, gUSUARIO.Login.Trim)
                Case 2
                    ' Versions 2 and 3 both run the 11 query, matching the 11 layout that Load
                    ' applied.
                    dtDETRECIBOS = CLS_CATALOGOS.GetDetallesRecibosFiscales11(_cveemp.Trim(), _TipoRecibo, _TipoNomina.Trim(), _Periodo.Trim(), _EstadoFIn, _fechaIni, _fechaFin, gUSUARIO.Login.Trim)
                Case 3
                    dtDETRECIBOS = CLS_CATALOGOS.GetDetallesRecibosFiscales11(_cveemp.Trim(), _TipoRecibo, _TipoNomina.Trim(), _Periodo.Trim(), _EstadoFIn, _fechaIni, _fechaFin, gUSUARIO.Login.Trim)
            End Select

            ' AndAlso skips Rows.Count when the query returned Nothing, which is always the case
            ' for Version 0 because no Case assigns the field then.
            If Not dtDETRECIBOS Is Nothing AndAlso dtDETRECIBOS.Rows.[Count] > 0 Then
                dgDatos.DataSource = dtDETRECIBOS
                ' Makes the first row the selected one right after binding.
                dgDatos.[Select](0)
                Me.btnExportar.Enabled = True
                ' Row count with thousands separators, so 12345 rows show as Movimientos : 12,345.
                Label2.Text = "Movimientos : " & Format(dtDETRECIBOS.Rows.Count, "###,##0")
                ' Employee count and total paid come from the first row only. TOTAL_EMPLEADOS and
                ' TOTAL_PAGADO must exist in the result, or this throws after the grid is already
                ' bound and the Catch reports it.
                Label6.Text = "Empleados : " & Format(dtDETRECIBOS.Rows(0)("TOTAL_EMPLEADOS"), "###,##0")
                Label7.Text = "Total Pagado : " & Format(dtDETRECIBOS.Rows(0)("TOTAL_PAGADO"), "###,##0.00")
                ' DataTable.Select with ERROR='SI' collects the flagged rows. The ERROR column
                ' must exist in the result, or Select throws.
                Dim row1 As DataRow() = dtDETRECIBOS.[Select]("ERROR='SI'")
                If row1.Length > 0 Then
                    ' With errors, Export is hidden rather than disabled, so the only way forward
                    ' is BtnErrores.
                    Me.btnExportar.Visible = False
                    Me.BtnErrores.Visible = True
                    Call MessageBox.Show("Se Presentaron ERRORES al Generar Movimientos de Recibos", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Else
                    Me.btnExportar.Enabled = True
                    Me.BtnErrores.Visible = False
                    Call MessageBox.Show("Movimientos de Recibos Generados Correctamente", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                ' Empty result: the grid is unbound and Export disabled. The employee and total
                ' labels keep whatever text they already had.
                Label2.Text = "Movimientos: 0"
                dgDatos.DataSource = Nothing
                btnExportar.Enabled = False
            End If
        Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("MostrarDetalles  : " & ex.Message)
        End Try
    End Sub
    Private Sub dgDatos_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgDatos.CurrentCellChanged

    End Sub

    ''' <summary>
    ''' Shows the progress bar, then dispatches on Version and the selected format. For Version 1,
    ''' index 0 goes to Excel, 1 to the 12 text layout and 2 to the single-line alternate text. For
    ''' Version 2, index 0 goes to Excel and any other index to the 11 text layout. Any other
    ''' Version passes both checks without writing a file. Errors not caught inside an exporter land
    ''' in this Catch, and the Finally always hides the bar and re-enables the buttons.
    ''' </summary>
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        Try
            ' Must run before exporting. It sets ProgressBar1.Maximum to the row count, and the
            ' exporters raise Value up to that count; a Value above Maximum would throw.
            Call Habilita_barra()

            If _version = 1 Then
                If cmbFormato.SelectedIndex = 0 Then
                    ExportaDataGridToExcel12(dgDatos)
                ElseIf cmbFormato.SelectedIndex = 1 Then
                    ExportaDataGridToTexto12(dgDatos)
                ElseIf cmbFormato.SelectedIndex = 2 Then
                    ExportaDataGridToTextoAlterno(dgDatos)
                End If
            End If
            If _version = 2 Then
                If cmbFormato.SelectedIndex = 0 Then
                    ExportaDataGridToExcel11(dgDatos)
                Else
                    ExportaDataGridToTexto11(dgDatos)
                End If
            End If

        Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("btnExportar_Click  : " & ex.Message)
        Finally
            Call Deshabilita_barra()
        End Try
    End Sub
    ''' <summary>
    ''' Disables Export and Cancel for the length of an export and sizes the bar to the bound table.
    ''' With no table bound, Dt is Nothing and Rows throws, which the caller's Catch reports. With
    ''' 250 rows, Maximum is 250 and the exporters move Value from 1 to 250.
    ''' </summary>
    Private Sub Habilita_barra()
        Label5.Visible = True
        ProgressBar1.Visible = True
        Me.btnExportar.Enabled = False
        Me.btnCancelar.Enabled = False

        Dim Dt As DataTable = dgDatos.DataSource
        ProgressBar1.Value = 0
        ProgressBar1.Maximum = Dt.Rows.Count
    End Sub
    ''' <summary>
    ''' Reverses Habilita_barra: hides the bar and label and re-enables both buttons. Value is
    ''' zeroed before Maximum so it never exceeds the new Maximum of 0.
    ''' </summary>
    Private Sub Deshabilita_barra()
        Label5.Visible = False
        ProgressBar1.Visible = False
        Me.btnExportar.Enabled = True
        Me.btnCancelar.Enabled = True
        ProgressBar1.Value = 0
        ProgressBar1.Maximum = 0
    End Sub

    ''' <summary>
    ''' Copies the grid's rows into a new Excel workbook through late-bound COM and saves it to the
    ''' path in txtRuta. Both the headers and the field names read from each row come from the first
    ''' table style, so the sheet follows SetTableStyle11_ column for column. Row 1 holds the
    ''' headers and data starts at row 2. Each cell is a separate COM call, so 1,000 rows of 63
    ''' columns means 63,000 writes.
    ''' </summary>
    Public Sub ExportaDataGridToExcel11(ByVal Datos As DataGrid)

        Dim xlApp As Object
        Dim i As Integer
        Dim dw As DataRow
        Dim dc As DataColumn
        Dim xlfila As Integer
        Dim k As Integer
        Dim dgts As DataGridTableStyle
        Dim dgcs As DataGridColumnStyle
        ' Room for 501 columns (indexes 0 to 500). Both layouts use far fewer, and k counts how
        ' many slots are filled.
        Dim HeaderText(500) As String
        Dim MappingName(500) As String
        Dim columna As Integer
        Dim fmt As String
        Dim newformat As String
        Dim LongFormat As Long
        ' Passed as the file-format argument of SaveAs below.
        LongFormat = -4143

        Try

            ' Stops only when nothing is bound. A bound table with no rows passes and yields a
            ' workbook with just the header row.
            If Datos.DataSource Is Nothing Then
                System.Windows.Forms.MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            xlfila = 1
            i = 0

            k = 0
            System.Windows.Forms.MessageBox.Show("Este proceso puede tardar unos minutos", "Cargando información a Excel", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            ' Columns come from the style, not the DataTable, so result columns without a style,
            ' such as ERROR or the TOTAL_ fields, are left out of the sheet.
            If Not Datos.TableStyles(0) Is Nothing Then
                dgts = Datos.TableStyles(0)
                For Each dgcs In dgts.GridColumnStyles

                    HeaderText(k) = dgcs.HeaderText
                    MappingName(k) = dgcs.MappingName
                    k = k + 1
                Next
            End If

            ' Late-bound CreateObject needs Excel on the machine. If it fails, xlApp stays Nothing
            ' and the Finally skips the release.
            xlApp = CreateObject("Excel.Application")
            With xlApp
                ' Set before Workbooks.Add so the new workbook starts with a single sheet, which
                ' Worksheets(1) then selects.
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()

                .Worksheets(1).Select()
                For i = 0 To k - 1
                    fmt = HeaderText(i)

                    ' Excel cells are 1-based, so style index i goes to column i + 1.
                    .Cells(xlfila, i + 1).Value = fmt
                Next
                xlfila = xlfila + 1

                For Each dw In CType(Datos.DataSource, DataTable).Rows
                    i = 1
                    columna = 0
                    ' Sheet row 2 reports progress 1, so the last data row reaches exactly the row
                    ' count that Habilita_barra set as Maximum.
                    ProgressBar1.Value = xlfila - 1
                    ' Trim is called late-bound on the cell value, so a null NUMEMPLEADO throws
                    ' here and ends the export through the Catch.
                    Label5.Text = "Empleado : " & dw("NUMEMPLEADO").trim() & "   Registro : " & Format(ProgressBar1.Value, "###,##0")
                    For i = 0 To k - 1

                        ' Indexes 5, 29 and 35 are METODODEPAGO, NUMSEGURIDADSOCIAL and CLABE in
                        ' SetTableStyle11_. They get a leading apostrophe so Excel keeps them as
                        ' text; a value 007 stays 007 instead of becoming 7.
                        If i = 5 Or i = 29 Or i = 35 Then
                            .Cells(xlfila, i + 1).Value = "'" & dw.Item(MappingName(i).Trim())

                        Else
                            .Cells(xlfila, i + 1).Value = dw.Item(MappingName(i).Trim())
                        End If

                    Next

                    xlfila += 1
                Next



                ' The workbook is made visible before saving and the application is left running
                ' for the user. SaveAs writes to the trimmed txtRuta path with the format code
                ' above.
                xlApp.Visible = True
                xlApp.ActiveWorkbook.SaveAs(txtRuta.Text.Trim, LongFormat, "", "", False, False)

            End With
        Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("ExportaDataGridToExcel11 : " & ex.Message)
        Finally
            ' Release the Excel application.
            If Not xlApp Is Nothing Then
                ' Releases only this process's COM reference. Excel is not told to quit, so it
                ' stays open with the saved workbook.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ExportaDataGridToExcel11, but for the 12 layout: many more positions are
    ''' written as text, and four date positions are reformatted. The index lists must follow the
    ''' SetTableStyle12_ order.
    ''' </summary>
    Public Sub ExportaDataGridToExcel12(ByVal Datos As DataGrid)

        Dim xlApp As Object
        Dim i As Integer
        Dim dw As DataRow
        Dim xlfila As Integer
        Dim k As Integer
        Dim dgts As DataGridTableStyle
        Dim dgcs As DataGridColumnStyle
        Dim HeaderText(500) As String
        Dim MappingName(500) As String
        Dim columna As Integer
        Dim fmt As String
        Dim dateValue As DateTime
        Dim LongFormat As Long
        LongFormat = -4143

        Try

            If Datos.DataSource Is Nothing Then
                System.Windows.Forms.MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            xlfila = 1
            i = 0

            k = 0
            System.Windows.Forms.MessageBox.Show("Este proceso puede tardar unos minutos", "Cargando información a Excel", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            If Not Datos.TableStyles(0) Is Nothing Then
                dgts = Datos.TableStyles(0)
                For Each dgcs In dgts.GridColumnStyles

                    HeaderText(k) = dgcs.HeaderText
                    MappingName(k) = dgcs.MappingName
                    k = k + 1
                Next
            End If

            xlApp = CreateObject("Excel.Application")
            With xlApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()

                .Worksheets(1).Select()
                For i = 0 To k - 1
                    fmt = HeaderText(i)

                    .Cells(xlfila, i + 1).Value = fmt
                Next
                xlfila = xlfila + 1

                For Each dw In CType(Datos.DataSource, DataTable).Rows
                    i = 1
                    columna = 0
                    ProgressBar1.Value = xlfila - 1
                    Label5.Text = "Empleado : " & dw("NUMEMPLEADO").trim() & "   Registro : " & Format(ProgressBar1.Value, "###,##0")
                    For i = 0 To k - 1

                        ' Text positions in SetTableStyle12_ order: 5 METODODEPAGO, 28
                        ' REGISTROPATRONAL, 29 RFCPATRONORIGEN, 32 NUMEMPLEADO, 34 TIPOREGIMEN, 35
                        ' NUMSEGURIDADSOCIAL, 41 to 43 the bank fields, 49 TIPOJORNADA, 50
                        ' PERIODICIDADPAGO, 52 RIESGOPUESTO, 57 TIPOPERCEPCION_DEDUCCION, 58
                        ' CLAVE, 65 TIPOINCAPACIDAD, 68 TIPOHORASEXTRA, 81 TIPOOTROPAGO and 82
                        ' OTROPAGOCLAVE. Each gets a leading apostrophe so Excel stores it as
                        ' text.
                        If i = 5 Or i = 28 Or i = 29 Or i = 32 Or i = 34 Or i = 35 Or i = 41 Or i = 42 Or i = 43 Or i = 49 Or i = 50 Or i = 52 Or i = 57 Or i = 58 Or i = 65 Or i = 68 Or i = 81 Or i = 82 Then
                            .Cells(xlfila, i + 1).Value = "'" & dw.Item(MappingName(i).Trim())
                        ElseIf i = 36 Or i = 37 Or i = 38 Or i = 44 Then
                            ' CDate throws on a null cell, which ends the export in the Catch with
                            ' the workbook only partly filled.
                            dateValue = CDate(dw.Item(MappingName(i).Trim()))
                            .Cells(xlfila, i + 1).Value = "'" & dateValue.ToString("yyyy-MM-dd")
                        Else
                            .Cells(xlfila, i + 1).Value = dw.Item(MappingName(i).Trim())
                        End If

                    Next

                    xlfila += 1
                Next



                ' As in the 11 export, Excel is shown before SaveAs and left open afterwards.
                xlApp.Visible = True
                xlApp.ActiveWorkbook.SaveAs(txtRuta.Text.Trim, LongFormat, "", "", False, False)

            End With
        Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("ExportaDataGridToExcel12 : " & ex.Message)
        Finally
            ' Release the Excel application.
            If Not xlApp Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Variant of ExportaDataGridToExcel12 that looks up each row value by the column's HeaderText
    ''' instead of its MappingName. In both layouts the two strings are identical for every column,
    ''' so the output is the same. A header renamed without its mapping name would make this version
    ''' throw on the row lookup.
    ''' </summary>
    Public Sub ExportaDataGridToExcel12dt(ByVal Datos As DataGrid)

        Dim xlApp As Object
        Dim i As Integer
        Dim xlfila As Integer
        Dim k As Integer
        Dim dgts As DataGridTableStyle
        Dim dgcs As DataGridColumnStyle
        Dim HeaderText(500) As String
        Dim MappingName(500) As String
        Dim columna As Integer
        Dim fmt As String
        Dim dateValue As DateTime
        Dim dt As DataTable
        Dim dw As DataRow
        Dim LongFormat As Long
        LongFormat = -4143

        Try

            If Datos.DataSource Is Nothing Then
                System.Windows.Forms.MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            xlfila = 1
            i = 0

            k = 0
            System.Windows.Forms.MessageBox.Show("Este proceso puede tardar unos minutos", "Cargando información a Excel", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            ' Same header collection as the other Excel exports. HeaderText is the array used both
            ' for row 1 and for reading values below.
            If Not Datos.TableStyles(0) Is Nothing Then
                dgts = Datos.TableStyles(0)
                For Each dgcs In dgts.GridColumnStyles

                    HeaderText(k) = dgcs.HeaderText
                    MappingName(k) = dgcs.MappingName
                    k = k + 1
                Next
            End If

            xlApp = CreateObject("Excel.Application")
            With xlApp
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()

                .Worksheets(1).Select()
                For i = 0 To k - 1
                    fmt = HeaderText(i)
                    .Cells(xlfila, i + 1).Value = fmt
                Next
                xlfila = xlfila + 1

                ' Cast once to a local table before the loop; the rows are the same DataTable the
                ' grid shows.
                dt = CType(Datos.DataSource, DataTable)
                For Each dw In dt.Rows
                    i = 1
                    columna = 0
                    ProgressBar1.Value = xlfila - 1
                    Label5.Text = "Empleado : " & dw("NUMEMPLEADO").trim() & "   Registro : " & Format(ProgressBar1.Value, "###,##0")

                    For i = 0 To k - 1

                        ' Same text positions as ExportaDataGridToExcel12, so this list must
                        ' change together with that one and with the SetTableStyle12_ order.
                        If i = 5 Or i = 28 Or i = 29 Or i = 32 Or i = 34 Or i = 35 Or i = 41 Or i = 42 Or i = 43 Or i = 49 Or i = 50 Or i = 52 Or i = 57 Or i = 58 Or i = 65 Or i = 68 Or i = 81 Or i = 82 Then
                            .Cells(xlfila, i + 1).Value = "'" & dw(HeaderText(i))
                        ElseIf i = 36 Or i = 37 Or i = 38 Or i = 44 Then
                            dateValue = CDate(dw(HeaderText(i)))
                            .Cells(xlfila, i + 1).Value = "'" & dateValue.ToString("yyyy-MM-dd")
                        Else
                            .Cells(xlfila, i + 1).Value = dw(HeaderText(i))
                        End If

                    Next
                    xlfila += 1
                Next

                xlApp.Visible = True
                xlApp.ActiveWorkbook.SaveAs(txtRuta.Text.Trim, LongFormat, "", "", False, False)

            End With
        Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("ExportaDataGridToExcel12 : " & ex.Message)
        Finally
            ' Release the Excel application.
            If Not xlApp Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the 11 text layout as one receipt block per run of consecutive rows with the same
    ''' trimmed NUMEMPLEADO. A block opens with FE, FD and GT lines from its first row and adds DP,
    ''' DD and DH lines for individual rows. It closes with the optional DI line from its last row
    ''' and an FR line. Rows of one employee must therefore be contiguous: employees 100, 100, 200
    ''' give two blocks, while 100, 200, 100 give three. The finished file is then opened with its
    ''' associated program.
    ''' </summary>
    Private Sub ExportaDataGridToTexto11(ByVal Datos As DataGrid)

        ' Opened before the Try, so a bad path throws straight to btnExportar_Click. Once the file
        ' is open, the Finally closes it even when a row fails, leaving a partial file.
        Dim sw As StreamWriter = New StreamWriter(txtRuta.Text.Trim)
        Dim dt As DataTable
        Dim dw As DataRow
        Dim cadena As String = ""
        Dim emp As String = ""
        ' pri marks the first block, which has no earlier block to close. ant keeps the last row
        ' seen so EscribeDI can read it when a block ends.
        Dim pri As Boolean = True
        Dim conreg As Integer = 0
        Dim ant As DataRow = Nothing

        Try
        dt = CType(Datos.DataSource, DataTable)

        For Each dw In dt.Rows
            ' The label shows the bar value before it is incremented, that is, the number of rows
            ' already written.
            Me.Label5.Text = "Exportando ... " & RTrim(dw("NUMEMPLEADO").ToString()) & " " & "Registro : " & ProgressBar1.Value
            conreg = conreg + 1
            ProgressBar1.Value = conreg

            ' A change of employee first closes the previous block with its DI and FR lines, then
            ' writes the new block's header lines.
            If RTrim(dw("NUMEMPLEADO").ToString()) <> emp Then
                If Not pri Then
                    EscribeDI(sw, ant)
                    cadena = "FR"
                    sw.WriteLine(cadena)
                End If
                pri = False
                emp = RTrim(dw("NUMEMPLEADO").ToString())
                ' FE line: the tag plus 24 header fields separated by |, with no trailing
                ' separator. RTrim removes trailing spaces only, so leading spaces in a value are
                ' kept.
                cadena = "FE" & "|"
                cadena = cadena & RTrim(dw("SERIE").ToString()) & "|"
                cadena = cadena & RTrim(dw("SUCURSAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("MONEDA").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPODECAMBIO").ToString()) & "|"
                cadena = cadena & RTrim(dw("NOCONTROL").ToString()) & "|"
                cadena = cadena & RTrim(dw("METODODEPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("CONDICIONESDEPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("FORMADEPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("RFC").ToString()) & "|"
                cadena = cadena & RTrim(dw("RAZONSOCIAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("CALLE").ToString()) & "|"
                cadena = cadena & RTrim(dw("NOEXTERIOR").ToString()) & "|"
                cadena = cadena & RTrim(dw("NOINTERIOR").ToString()) & "|"
                cadena = cadena & RTrim(dw("REFERENCIA").ToString()) & "|"
                cadena = cadena & RTrim(dw("COLONIA").ToString()) & "|"
                cadena = cadena & RTrim(dw("LOCALIDAD").ToString()) & "|"
                cadena = cadena & RTrim(dw("MUNICIPIO").ToString()) & "|"
                cadena = cadena & RTrim(dw("ESTADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("PAIS").ToString()) & "|"
                cadena = cadena & RTrim(dw("CODIGOPOSTAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("EMAIL").ToString()) & "|"
                cadena = cadena & RTrim(dw("SUBTOTAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("IVAIMPORTE").ToString()) & "|"
                cadena = cadena & RTrim(dw("TOTAL").ToString())
                sw.WriteLine(cadena)

                ' FD carries only CONCEPTOPAGO from the block's first row.
                cadena = "FD" & "|"
                cadena = cadena & RTrim(dw("CONCEPTOPAGO").ToString())
                sw.WriteLine(cadena)

                ' GT line with the employee data. Its four dates go through Format with
                ' yyyy-MM-dd, so they come out in that form whatever the machine's date settings.
                cadena = "GT" & "|"
                cadena = cadena & RTrim(dw("REGISTROPATRONAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("NUMEMPLEADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("CURP").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPOREGIMEN").ToString()) & "|"
                cadena = cadena & RTrim(dw("NUMSEGURIDADSOCIAL").ToString()) & "|"
                cadena = cadena & Format(dw("FECHAPAGO"), "yyyy-MM-dd") & "|"
                cadena = cadena & Format(dw("FECHAINICIALPAGO"), "yyyy-MM-dd") & "|"
                cadena = cadena & Format(dw("FECHAFINALPAGO"), "yyyy-MM-dd") & "|"
                cadena = cadena & RTrim(dw("NUMDIASPAGADOS").ToString()) & "|"
                cadena = cadena & RTrim(dw("DEPARTAMENTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("CLABE").ToString()) & "|"
                cadena = cadena & RTrim(dw("BANCO").ToString()) & "|"
                cadena = cadena & Format(dw("FECHAINICIORELLABORAL"), "yyyy-MM-dd") & "|"
                cadena = cadena & RTrim(dw("ANTIGUEDAD").ToString()) & "|"
                cadena = cadena & RTrim(dw("PUESTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPOCONTRATO").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPOJORNADA").ToString()) & "|"
                cadena = cadena & RTrim(dw("PERIODICIDADPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("SALARIOBASECOTAPOR").ToString()) & "|"
                cadena = cadena & RTrim(dw("RIESGOPUESTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("SALARIODIARIOINTEGRADO").ToString())
                sw.WriteLine(cadena)
            End If

            ' Only P and D movements produce a line here, tagged DP or DD with the same five
            ' fields. Other TIPOMOVIMIENTO values write nothing.
            If RTrim(dw("TIPOMOVIMIENTO").ToString()) = "P" Or RTrim(dw("TIPOMOVIMIENTO").ToString()) = "D" Then
                If RTrim(dw("TIPOMOVIMIENTO").ToString()) = "P" Then
                    cadena = "DP" & "|"
                Else
                    cadena = "DD" & "|"
                End If
                cadena = cadena & RTrim(dw("TIPOPERCEPCION_DEDUCCION").ToString()) & "|"
                cadena = cadena & RTrim(dw("CLAVE").ToString()) & "|"
                cadena = cadena & RTrim(dw("CONCEPTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("IMPORTEGRAVADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("IMPORTEEXENTO").ToString())
                sw.WriteLine(cadena)
            End If
            ' CInt rounds the text of HORASEXTRA to the nearest integer with ties to even, so 0.4
            ' or 0.5 hours count as zero and write no DH line, while 1.5 becomes 2 and does. An
            ' empty cell makes CInt throw.
            If CInt(dw("HORASEXTRA").ToString()) <> 0 Then
                cadena = "DH" & "|"
                cadena = cadena & RTrim(dw("DIASHORASEXTRA").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPOHORASEXTRA").ToString()) & "|"
                cadena = cadena & RTrim(dw("HORASEXTRA").ToString()) & "|"
                cadena = cadena & RTrim(dw("IMPORTEPAGADOHORASEXTRA").ToString())
                sw.WriteLine(cadena)
            End If

            ' Stored after the detail lines, so on the next employee change ant is this employee's
            ' last row.
            ant = dw
        Next

        ' Closes the final block. With an empty table ant is Nothing, so the file holds only the
        ' FR line.
        If Not ant Is Nothing Then EscribeDI(sw, ant)
        cadena = "FR"
        sw.WriteLine(cadena)
        Finally
            sw.Close()
        End Try
        ' Runs only after the writer has closed. An exception inside the loop leaves the method
        ' before this line.
        System.Diagnostics.Process.Start(txtRuta.Text.Trim)

    End Sub

    ''' <summary>
    ''' DI line of the 11 text layout, taken from an employee's last row. Nothing is written when
    ''' DIASINCAPACIDAD is 0.
    ''' </summary>
    Private Sub EscribeDI(ByVal sw As StreamWriter, ByVal ant As DataRow)
        Dim cadena As String
        ' CInt on the cell's text: an empty cell throws InvalidCastException up to
        ' btnExportar_Click, and a value such as 0.4 rounds to 0 and writes nothing.
        If CInt(ant("DIASINCAPACIDAD").ToString()) <> 0 Then
            cadena = "DI" & "|"
            cadena = cadena & RTrim(ant("DIASINCAPACIDAD").ToString()) & "|"
            cadena = cadena & RTrim(ant("TIPOINCAPACIDAD").ToString()) & "|"
            cadena = cadena & RTrim(ant("DESCUENTOINCAPACIDAD").ToString())
            sw.WriteLine(cadena)
        End If
    End Sub

    ''' <summary>
    ''' Writes the 12 text layout with the same employee grouping as the 11 export. FE, FD, GR, EM
    ''' and RE lines open a block and per-row detail lines follow. Each block ends with an XX line
    ''' carrying the ESPIRIT_ values, then FR. Unlike the 11 export, the DI, Do, DJ and DS lines are
    ''' decided row by row rather than once per employee.
    ''' </summary>
    Private Sub ExportaDataGridToTexto12(ByVal Datos As DataGrid)
        Dim sw As StreamWriter = New StreamWriter(txtRuta.Text.Trim)
        Dim dt As DataTable
        Dim dw As DataRow
        Dim cadena As String = ""
        Dim emp As String = ""
        Dim pri As Boolean = True
        Dim conreg As Integer = 0
        Dim c_espirit_empresa As String
        Dim c_espirit_sucursal As String
        Dim c_espirit_periodo As String
        Dim c_espirit_tiponomina As String
        ' Double holding the sum for the current DD line.
        Dim totaldeducciones As Double


        Try
        dt = CType(Datos.DataSource, DataTable)

        For Each dw In dt.Rows
            conreg = conreg + 1
            ProgressBar1.Value = conreg
            Label5.Text = "Empleado : " & RTrim(dw("NUMEMPLEADO").ToString()) & "   Registro : " & Format(ProgressBar1.Value, "###,##0")
            If RTrim(dw("NUMEMPLEADO").ToString()) <> emp Then
                If Not pri Then
                    ' XX uses the c_espirit_ values, which still hold the previous employee's last
                    ' row because they are refreshed only after this header block.
                    cadena = "XX" & "|"
                    cadena = cadena & RTrim(c_espirit_empresa) & "|"
                    cadena = cadena & RTrim(c_espirit_sucursal) & "|"
                    cadena = cadena & RTrim(c_espirit_periodo) & "|"
                    cadena = cadena & RTrim(c_espirit_tiponomina)
                    sw.WriteLine(cadena)

                    cadena = "FR"
                    sw.WriteLine(cadena)
                End If
                pri = False
                emp = RTrim(dw("NUMEMPLEADO").ToString())
                cadena = "FE" & "|"
                cadena = cadena & RTrim(dw("SERIE").ToString()) & "|"
                cadena = cadena & RTrim(dw("SUCURSAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("MONEDA").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPODECAMBIO").ToString()) & "|"
                cadena = cadena & RTrim(dw("NOCONTROL").ToString()) & "|"
                cadena = cadena & RTrim(dw("METODODEPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("CONDICIONESDEPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("FORMADEPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("RFC").ToString()) & "|"
                cadena = cadena & RTrim(dw("RAZONSOCIAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("CALLE").ToString()) & "|"
                cadena = cadena & RTrim(dw("NOEXTERIOR").ToString()) & "|"
                cadena = cadena & RTrim(dw("NOINTERIOR").ToString()) & "|"
                cadena = cadena & RTrim(dw("REFERENCIA").ToString()) & "|"
                cadena = cadena & RTrim(dw("COLONIA").ToString()) & "|"
                cadena = cadena & RTrim(dw("LOCALIDAD").ToString()) & "|"
                cadena = cadena & RTrim(dw("MUNICIPIO").ToString()) & "|"
                cadena = cadena & RTrim(dw("ESTADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("PAIS").ToString()) & "|"
                cadena = cadena & RTrim(dw("CODIGOPOSTAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("EMAIL").ToString()) & "|"
                cadena = cadena & RTrim(dw("SUBTOTAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("IVAIMPORTE").ToString()) & "|"
                cadena = cadena & RTrim(dw("TOTAL").ToString())
                sw.WriteLine(cadena)

                cadena = "FD" & "|"
                cadena = cadena & RTrim(dw("CONCEPTOPAGO").ToString())
                sw.WriteLine(cadena)

                ' GR line: TIPONOMINA, the three payment dates cut to ten characters, and
                ' NUMDIASPAGADOS.
                cadena = "GR" & "|"
                cadena = cadena & RTrim(dw("TIPONOMINA").ToString()) & "|"
                ' Mid keeps the first ten characters of the value's culture-dependent ToString;
                ' with a dd/MM/yyyy pattern that is exactly the date part.
                cadena = cadena & Mid(RTrim(dw("FECHAPAGO").ToString()), 1, 10) & "|"
                cadena = cadena & Mid(RTrim(dw("FECHAINICIALPAGO").ToString()), 1, 10) & "|"
                cadena = cadena & Mid(RTrim(dw("FECHAFINALPAGO").ToString()), 1, 10) & "|"
                cadena = cadena & RTrim(dw("NUMDIASPAGADOS").ToString())
                sw.WriteLine(cadena)

                cadena = "EM" & "|"
                cadena = cadena & RTrim(dw("CURP").ToString()) & "|"
                cadena = cadena & RTrim(dw("REGISTROPATRONAL").ToString()) & "|"
                cadena = cadena & RTrim(dw("RFCPATRONORIGEN").ToString()) & "|"
                cadena = cadena & RTrim(dw("ORIGENRECURSO").ToString()) & "|"
                cadena = cadena & RTrim(dw("MONTORECURSOPROPIO").ToString())
                sw.WriteLine(cadena)

                ' RE lists the employee fields in its own order, which differs from the grid order
                ' (BANCO comes before CUENTABANCARIA here). Changes must follow this line's order,
                ' not the style's.
                cadena = "RE" & "|"
                cadena = cadena & RTrim(dw("CURP").ToString()) & "|"
                cadena = cadena & RTrim(dw("NUMSEGURIDADSOCIAL").ToString()) & "|"
                cadena = cadena & Mid(RTrim(dw("FECHAINICIORELLABORAL").ToString()), 1, 10) & "|"
                cadena = cadena & RTrim(dw("ANTIGUEDAD").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPOCONTRATO").ToString()) & "|"
                cadena = cadena & RTrim(dw("SINDICALIZADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPOJORNADA").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPOREGIMEN").ToString()) & "|"
                cadena = cadena & RTrim(dw("NUMEMPLEADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("DEPARTAMENTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("PUESTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("RIESGOPUESTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("PERIODICIDADPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("BANCO").ToString()) & "|"
                cadena = cadena & RTrim(dw("CUENTABANCARIA").ToString()) & "|"
                cadena = cadena & RTrim(dw("SALARIOBASECOTAPOR").ToString()) & "|"
                cadena = cadena & RTrim(dw("SALARIODIARIOINTEGRADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("CLAVEENTFED").ToString()) & "|"
                cadena = cadena & RTrim(dw("SUBRFCLABORA").ToString()) & "|"
                cadena = cadena & RTrim(dw("SUBPORCENTAJETIEMPO").ToString())
                sw.WriteLine(cadena)

            End If

            ' Refreshed for every row after the header check, so at an employee change the XX line
            ' above still sees the previous employee's values.
            c_espirit_empresa = dw("ESPIRIT_EMPRESA").ToString()
            c_espirit_sucursal = dw("ESPIRIT_SUCURSAL").ToString
            c_espirit_periodo = dw("ESPIRIT_PERIODO").ToString
            c_espirit_tiponomina = dw("ESPIRIT_TIPONOMINA").ToString

            ' Of the four movement codes tested, a line is written below only for P with
            ' HORASEXTRA rounding to 0, H with HORASEXTRA nonzero, and D.
            If RTrim(dw("TIPOMOVIMIENTO").ToString()) = "P" Or RTrim(dw("TIPOMOVIMIENTO").ToString()) = "D" Or RTrim(dw("TIPOMOVIMIENTO").ToString()) = "H" Or RTrim(dw("TIPOMOVIMIENTO").ToString()) = "S" Then
                ' And does not short-circuit, so CInt on HORASEXTRA runs for every P, D, H or S
                ' row and throws on an empty cell even when the movement is not P.
                If RTrim(dw("TIPOMOVIMIENTO").ToString()) = "P" And CInt(dw("HORASEXTRA").ToString()) = 0 Then
                    cadena = "DP" & "|"
                    cadena = cadena & RTrim(dw("TIPOPERCEPCION_DEDUCCION").ToString()) & "|"
                    cadena = cadena & RTrim(dw("CLAVE").ToString()) & "|"
                    cadena = cadena & RTrim(dw("CONCEPTO").ToString()) & "|"
                    cadena = cadena & RTrim(dw("IMPORTEGRAVADO").ToString()) & "|"
                    cadena = cadena & RTrim(dw("IMPORTEEXENTO").ToString()) & "|"
                    cadena = cadena & RTrim(dw("ACCIONVALORMERCADO").ToString()) & "|"
                    cadena = cadena & RTrim(dw("ACCIONPRECIOALOTORGARSE").ToString()) & "|"
                    ' These nineteen separators add empty fields after the two ACCION values and
                    ' set the total field count of the DP line.
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    sw.WriteLine(cadena)
                End If
                If RTrim(dw("TIPOMOVIMIENTO").ToString()) = "H" And CInt(dw("HORASEXTRA").ToString()) <> 0 Then
                    cadena = "DH" & "|"
                    cadena = cadena & RTrim(dw("TIPOPERCEPCION_DEDUCCION").ToString()) & "|"
                    cadena = cadena & RTrim(dw("CLAVE").ToString()) & "|"
                    cadena = cadena & RTrim(dw("CONCEPTO").ToString()) & "|"
                    cadena = cadena & RTrim(dw("IMPORTEGRAVADO").ToString()) & "|"
                    cadena = cadena & RTrim(dw("IMPORTEEXENTO").ToString()) & "|"
                    cadena = cadena & RTrim(dw("ACCIONVALORMERCADO").ToString()) & "|"
                    cadena = cadena & RTrim(dw("ACCIONPRECIOALOTORGARSE").ToString()) & "|"
                    ' Twenty empty fields, the same padding as the DI line, so DIASHORASEXTRA
                    ' lands at the same field position as DIASINCAPACIDAD does there.
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & "|"
                    cadena = cadena & RTrim(dw("DIASHORASEXTRA").ToString()) & "|"
                    cadena = cadena & RTrim(dw("TIPOHORASEXTRA").ToString()) & "|"

                    cadena = cadena & RTrim(dw("HORASEXTRA").ToString()) & "|"
                    cadena = cadena & RTrim(dw("IMPORTEPAGADOHORASEXTRA").ToString())
                    sw.WriteLine(cadena)
                End If

                If RTrim(dw("TIPOMOVIMIENTO").ToString()) = "D" Then
                    ' Late-bound addition of the two amounts. With 120.25 and 30 the line gets
                    ' 150.25, and Double.ToString drops trailing zeros, so 100.50 plus 0 prints as
                    ' 100.5.
                    totaldeducciones = (dw("IMPORTEGRAVADO") + dw("IMPORTEEXENTO"))
                    cadena = "DD" & "|"
                    cadena = cadena & RTrim(dw("TIPOPERCEPCION_DEDUCCION").ToString()) & "|"
                    cadena = cadena & RTrim(dw("CLAVE").ToString()) & "|"
                    cadena = cadena & RTrim(dw("CONCEPTO").ToString()) & "|"
                    cadena = cadena & RTrim(totaldeducciones.ToString())
                    sw.WriteLine(cadena)
                End If

            End If

            ' Written for any row whose DIASINCAPACIDAD rounds to nonzero, whatever its
            ' TIPOMOVIMIENTO. It reuses the concept and amount fields of the same row.
            If CInt(dw("DIASINCAPACIDAD").ToString()) <> 0 Then

                cadena = "DI" & "|"
                cadena = cadena & RTrim(dw("TIPOPERCEPCION_DEDUCCION").ToString()) & "|"
                cadena = cadena & RTrim(dw("CLAVE").ToString()) & "|"
                cadena = cadena & RTrim(dw("CONCEPTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("IMPORTEGRAVADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("IMPORTEEXENTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("ACCIONVALORMERCADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("ACCIONPRECIOALOTORGARSE").ToString()) & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & RTrim(dw("DIASINCAPACIDAD").ToString()) & "|"
                cadena = cadena & RTrim(dw("TIPOINCAPACIDAD").ToString()) & "|"
                cadena = cadena & RTrim(dw("DESCUENTOINCAPACIDAD").ToString())
                sw.WriteLine(cadena)
            End If

            ' Do line, written for rows whose TIPOOTROPAGO rounds to a nonzero integer; the tag is
            ' written exactly as Do.
            If CInt(dw("TIPOOTROPAGO").ToString()) <> 0 Then
                cadena = "Do" & "|"
                cadena = cadena & RTrim(dw("TIPOOTROPAGO").ToString()) & "|"
                cadena = cadena & RTrim(dw("OTROPAGOCLAVE").ToString()) & "|"
                cadena = cadena & RTrim(dw("OTROPAGOCONCEPTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("OTROPAGOIMPORTE").ToString()) & "|"
                cadena = cadena & RTrim(dw("OTROPAGOSUBSIDIOCAUSADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("COMPENSACIONSALDOAFAVOR").ToString()) & "|"
                cadena = cadena & RTrim(dw("COMPENSACIONANIO").ToString()) & "|"
                cadena = cadena & RTrim(dw("COMPENSASIONREMANENTESALFAV").ToString())
                sw.WriteLine(cadena)
            End If
            ' Or evaluates every CInt, so all five JUB cells must be numeric text. The line is
            ' written if any of them rounds to nonzero; JUBMONTODIARIO at 0.3 with the others at 0
            ' writes nothing.
            If CInt(dw("JUBTOTALPAGADO").ToString()) <> 0 Or CInt(dw("JUBTOTALPARCIALIDAD").ToString()) <> 0 Or CInt(dw("JUBMONTODIARIO").ToString()) <> 0 Or CInt(dw("JUBINGRESOACUMULABLE").ToString()) <> 0 Or CInt(dw("JUBINGRESONOACUMULABLE").ToString()) <> 0 Then
                cadena = "DJ" & "|"
                cadena = cadena & RTrim(dw("JUBTOTALPAGADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("JUBTOTALPARCIALIDAD").ToString()) & "|"
                cadena = cadena & RTrim(dw("JUBMONTODIARIO").ToString()) & "|"
                cadena = cadena & RTrim(dw("JUBINGRESOACUMULABLE").ToString()) & "|"
                cadena = cadena & RTrim(dw("JUBINGRESONOACUMULABLE").ToString())
                sw.WriteLine(cadena)
            End If
            ' DS line: concept and amounts, two literal 0 fields, twenty-two empty fields, then
            ' the SEP figures and a final literal 0.
            If CInt(dw("SEPTOTALPAGADO").ToString()) <> 0 Then
                cadena = "DS" & "|"
                cadena = cadena & RTrim(dw("TIPOPERCEPCION_DEDUCCION").ToString()) & "|"
                cadena = cadena & RTrim(dw("CLAVE").ToString()) & "|"
                cadena = cadena & RTrim(dw("CONCEPTO").ToString()) & "|"
                cadena = cadena & RTrim(dw("IMPORTEGRAVADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("IMPORTEEXENTO").ToString()) & "|"
                cadena = cadena & "0|"
                cadena = cadena & "0|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & "|"
                cadena = cadena & RTrim(dw("SEPTOTALPAGADO").ToString()) & "|"
                cadena = cadena & RTrim(dw("SEPNUMANIOSSERVICIO").ToString()) & "|"
                cadena = cadena & RTrim(dw("SEPULTIMOSUELDOMENSORD").ToString()) & "|"
                cadena = cadena & RTrim(dw("SEPTOTALPAGADO").ToString()) & "|0"
                sw.WriteLine(cadena)
            End If

        Next
        ' Closes the last block. With an empty table the c_espirit_ variables were never set;
        ' RTrim returns an empty string for Nothing, so the file holds XX with four empty fields,
        ' then FR.
        cadena = "XX" & "|"
        cadena = cadena & RTrim(c_espirit_empresa) & "|"
        cadena = cadena & RTrim(c_espirit_sucursal) & "|"
        cadena = cadena & RTrim(c_espirit_periodo) & "|"
        cadena = cadena & RTrim(c_espirit_tiponomina)
        sw.WriteLine(cadena)

        cadena = "FR"
        sw.WriteLine(cadena)
        Finally
            sw.Close()
        End Try
        ' Opens the finished file with its associated program. A failure while writing skips this,
        ' because the exception leaves the method after the Finally.
        System.Diagnostics.Process.Start(txtRuta.Text.Trim)

    End Sub
    ''' <summary>
    ''' Writes one pipe-delimited line per grid row with every 12-layout field except the ESPIRIT_
    ''' ones, preceded by a header line built from the table style. The header follows
    ''' SetTableStyle12_, while the row fields are listed by hand below. Both must stay in the same
    ''' order, so a column added to one must be added to the other.
    ''' </summary>
    Private Sub ExportaDataGridToTextoAlterno(ByVal Datos As DataGrid)

        Dim sw As StreamWriter = New StreamWriter(txtRuta.Text.Trim)
        Dim dt As DataTable
        Dim dw As DataRow
        Dim cadena As String = ""
        Dim conreg As Integer = 0
        Dim i As Integer
        Dim k As Integer
        Dim dgts As DataGridTableStyle
        Dim dgcs As DataGridColumnStyle
        Dim HeaderText(500) As String
        Dim MappingName(500) As String
        Dim dateValue As DateTime

        Try
        k = 0
        ' Same header collection as the Excel exports; k ends as the number of styled columns.
        If Not Datos.TableStyles(0) Is Nothing Then
                dgts = Datos.TableStyles(0)
                For Each dgcs In dgts.GridColumnStyles
                    HeaderText(k) = dgcs.HeaderText
                    MappingName(k) = dgcs.MappingName
                k = k + 1
                Next
            End If

            cadena = ""
            For i = 0 To k - 1
            ' Mid with 1 and 8 compares the first eight characters with ESPIRIT_, dropping those
            ' four columns from the header. The index test below still uses style positions, which
            ' are unaffected because the ESPIRIT_ columns come last.
            If Mid(HeaderText(i).Trim(), 1, 8) <> "ESPIRIT_" Then
                If i = 5 Or i = 28 Or i = 29 Or i = 32 Or i = 34 Or i = 35 Or i = 41 Or i = 42 Or i = 43 Or i = 49 Or i = 50 Or i = 52 Or i = 57 Or i = 58 Or i = 65 Or i = 68 Or i = 81 Or i = 82 Then
                    ' Positions that the 12 Excel exports write as text get a $_ prefix in the
                    ' header, so CLAVE at index 58 is written as $_CLAVE|.
                    cadena = cadena & "$_" & HeaderText(i).Trim() & "|"
                Else
                    cadena = cadena & HeaderText(i).Trim() & "|"
                End If
                End If
            Next
            ' Header is written before the table is read, so it appears even when the table has no
            ' rows.
            sw.WriteLine(cadena)

            dt = CType(Datos.DataSource, DataTable)

        For Each dw In dt.Rows
            conreg = conreg + 1
            ProgressBar1.Value = conreg
            Label5.Text = "Empleado : " & RTrim(dw("NUMEMPLEADO").ToString()) & "   Registro : " & Format(ProgressBar1.Value, "###,##0")
            cadena = ""
            cadena = cadena & RTrim(dw("SERIE").ToString()) & "|"
            cadena = cadena & RTrim(dw("SUCURSAL").ToString()) & "|"
            cadena = cadena & RTrim(dw("MONEDA").ToString()) & "|"
            cadena = cadena & RTrim(dw("TIPODECAMBIO").ToString()) & "|"
            cadena = cadena & RTrim(dw("NOCONTROL").ToString()) & "|"
            cadena = cadena & RTrim(dw("METODODEPAGO").ToString()) & "|"
            cadena = cadena & RTrim(dw("CONDICIONESDEPAGO").ToString()) & "|"
            cadena = cadena & RTrim(dw("FORMADEPAGO").ToString()) & "|"
            cadena = cadena & RTrim(dw("EMISORCURP").ToString()) & "|"
            cadena = cadena & RTrim(dw("RFC").ToString()) & "|"
            cadena = cadena & RTrim(dw("RAZONSOCIAL").ToString()) & "|"
            cadena = cadena & RTrim(dw("CALLE").ToString()) & "|"
            cadena = cadena & RTrim(dw("NOEXTERIOR").ToString()) & "|"
            cadena = cadena & RTrim(dw("NOINTERIOR").ToString()) & "|"
            cadena = cadena & RTrim(dw("REFERENCIA").ToString()) & "|"
            cadena = cadena & RTrim(dw("COLONIA").ToString()) & "|"
            cadena = cadena & RTrim(dw("LOCALIDAD").ToString()) & "|"
            cadena = cadena & RTrim(dw("MUNICIPIO").ToString()) & "|"
            cadena = cadena & RTrim(dw("CLAVEENTFED").ToString()) & "|"
            cadena = cadena & RTrim(dw("ESTADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("PAIS").ToString()) & "|"
            cadena = cadena & RTrim(dw("CODIGOPOSTAL").ToString()) & "|"
            cadena = cadena & RTrim(dw("EMAIL").ToString()) & "|"
            cadena = cadena & RTrim(dw("SUBTOTAL").ToString()) & "|"
            cadena = cadena & RTrim(dw("IVAIMPORTE").ToString()) & "|"
            cadena = cadena & RTrim(dw("TOTAL").ToString()) & "|"
            cadena = cadena & RTrim(dw("CONCEPTOPAGO").ToString()) & "|"
            ' DataTable column lookup falls back to a case-insensitive match, so TipoNomina
            ' resolves to TIPONOMINA as long as no other column differs from it only by case.
            cadena = cadena & RTrim(dw("TipoNomina").ToString()) & "|"
            cadena = cadena & RTrim(dw("REGISTROPATRONAL").ToString()) & "|"
            cadena = cadena & RTrim(dw("RFCPATRONORIGEN").ToString()) & "|"
            cadena = cadena & RTrim(dw("ORIGENRECURSO").ToString()) & "|"
            cadena = cadena & RTrim(dw("MONTORECURSOPROPIO").ToString()) & "|"
            cadena = cadena & RTrim(dw("NUMEMPLEADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("CURP").ToString()) & "|"
            cadena = cadena & RTrim(dw("TIPOREGIMEN").ToString()) & "|"
            cadena = cadena & RTrim(dw("NUMSEGURIDADSOCIAL").ToString()) & "|"
            ' Dates go through CDate and are written as yyyy-MM-dd. A null date throws, and the
            ' Finally closes the partial file.
            dateValue = CDate(dw("FECHAPAGO"))
            cadena = cadena & dateValue.ToString("yyyy-MM-dd") & "|"
            dateValue = CDate(dw("FECHAINICIALPAGO"))
            cadena = cadena & dateValue.ToString("yyyy-MM-dd") & "|"
            dateValue = CDate(dw("FECHAFINALPAGO"))

            cadena = cadena & dateValue.ToString("yyyy-MM-dd") & "|"
            cadena = cadena & RTrim(dw("NUMDIASPAGADOS").ToString()) & "|"
            cadena = cadena & RTrim(dw("DEPARTAMENTO").ToString()) & "|"
            cadena = cadena & RTrim(dw("CUENTABANCARIA").ToString()) & "|"
            cadena = cadena & RTrim(dw("CLABE").ToString()) & "|"
            cadena = cadena & RTrim(dw("BANCO").ToString()) & "|"
            dateValue = CDate(dw("FECHAINICIORELLABORAL"))
            cadena = cadena & dateValue.ToString("yyyy-MM-dd") & "|"
            cadena = cadena & RTrim(dw("ANTIGUEDAD").ToString()) & "|"
            cadena = cadena & RTrim(dw("PUESTO").ToString()) & "|"
            cadena = cadena & RTrim(dw("TIPOCONTRATO").ToString()) & "|"
            cadena = cadena & RTrim(dw("SINDICALIZADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("TIPOJORNADA").ToString()) & "|"
            cadena = cadena & RTrim(dw("PERIODICIDADPAGO").ToString()) & "|"
            cadena = cadena & RTrim(dw("SALARIOBASECOTAPOR").ToString()) & "|"
            cadena = cadena & RTrim(dw("RIESGOPUESTO").ToString()) & "|"
            cadena = cadena & RTrim(dw("SALARIODIARIOINTEGRADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("SUBRFCLABORA").ToString()) & "|"
            cadena = cadena & RTrim(dw("SUBPORCENTAJETIEMPO").ToString()) & "|"

            cadena = cadena & RTrim(dw("TIPOMOVIMIENTO").ToString()) & "|"
            cadena = cadena & RTrim(dw("TIPOPERCEPCION_DEDUCCION").ToString()) & "|"
            cadena = cadena & RTrim(dw("CLAVE").ToString()) & "|"
            cadena = cadena & RTrim(dw("CONCEPTO").ToString()) & "|"
            cadena = cadena & RTrim(dw("IMPORTEGRAVADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("IMPORTEEXENTO").ToString()) & "|"
            cadena = cadena & RTrim(dw("ACCIONVALORMERCADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("ACCIONPRECIOALOTORGARSE").ToString()) & "|"

            cadena = cadena & RTrim(dw("DIASINCAPACIDAD").ToString()) & "|"
            cadena = cadena & RTrim(dw("TIPOINCAPACIDAD").ToString()) & "|"
            cadena = cadena & RTrim(dw("DESCUENTOINCAPACIDAD").ToString()) & "|"
            cadena = cadena & RTrim(dw("DIASHORASEXTRA").ToString()) & "|"
            cadena = cadena & RTrim(dw("TIPOHORASEXTRA").ToString()) & "|"
            cadena = cadena & RTrim(dw("HORASEXTRA").ToString()) & "|"
            cadena = cadena & RTrim(dw("IMPORTEPAGADOHORASEXTRA").ToString()) & "|"
            cadena = cadena & RTrim(dw("JUBTOTALPAGADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("JUBTOTALPARCIALIDAD").ToString()) & "|"
            cadena = cadena & RTrim(dw("JUBMONTODIARIO").ToString()) & "|"
            cadena = cadena & RTrim(dw("JUBINGRESOACUMULABLE").ToString()) & "|"
            cadena = cadena & RTrim(dw("JUBINGRESONOACUMULABLE").ToString()) & "|"
            cadena = cadena & RTrim(dw("SEPTOTALPAGADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("SEPNUMANIOSSERVICIO").ToString()) & "|"
            cadena = cadena & RTrim(dw("SEPULTIMOSUELDOMENSORD").ToString()) & "|"
            cadena = cadena & RTrim(dw("SEPINGRESOACUMULABLE").ToString()) & "|"
            cadena = cadena & RTrim(dw("SEPINGRESONOACUMULABLE").ToString()) & "|"
            cadena = cadena & RTrim(dw("TIPOOTROPAGO").ToString()) & "|"
            cadena = cadena & RTrim(dw("OTROPAGOCLAVE").ToString()) & "|"
            cadena = cadena & RTrim(dw("OTROPAGOCONCEPTO").ToString()) & "|"
            cadena = cadena & RTrim(dw("OTROPAGOIMPORTE").ToString()) & "|"
            cadena = cadena & RTrim(dw("OTROPAGOSUBSIDIOCAUSADO").ToString()) & "|"
            cadena = cadena & RTrim(dw("COMPENSACIONSALDOAFAVOR").ToString()) & "|"
            cadena = cadena & RTrim(dw("COMPENSACIONANIO").ToString()) & "|"
            cadena = cadena & RTrim(dw("COMPENSASIONREMANENTESALFAV").ToString()) & "|"

            ' Every value, the last one included, is followed by |, as in the header. Header and
            ' rows therefore both carry 89 separators for the 89 exported columns.
            sw.WriteLine(cadena)

        Next

        Finally
            sw.Close()
        End Try
        System.Diagnostics.Process.Start(txtRuta.Text.Trim)
    End Sub
    ''' <summary>
    ''' Lets the user pick the output path, starting from the current default name and the filter
    ''' set by the format combo. The result is copied to txtRuta even when the dialog is cancelled,
    ''' so a path typed by hand is replaced by the last stored fileName.
    ''' </summary>
    Private Sub btnExaminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExaminar.Click
        Try
            ' fileName is set when the format combo first changes. If it is still Nothing, Trim
            ' throws and the Catch reports it.
            SaveFileDialog1.FileName = fileName.Trim
            SaveFileDialog1.Filter = FiltroFiles
            SaveFileDialog1.FilterIndex = 1
            ' RestoreDirectory puts the working directory back after the dialog closes, so where
            ' the user browsed does not change it.
            SaveFileDialog1.RestoreDirectory = True
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
                fileName = SaveFileDialog1.FileName
            End If
            txtRuta.Text = fileName.Trim
        Catch ex As Exception
            MessageBox.Show("btnExaminar_Click  : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the default output file and the save filter whenever the format changes: index 0
    ''' means xls and any other index means txt. With Version 2, receipt kind 0 and index 1, the
    ''' path becomes My Documents\Nominas_Fiscales11.txt. It overwrites txtRuta, so changing the
    ''' format discards a path chosen earlier.
    ''' </summary>
    Private Sub cmbFormato_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFormato.SelectedIndexChanged
        Try
            ' _PrefijoArchivo must already be set, which MostrarDetalles does before touching the
            ' combo. If it is Nothing, Trim throws and the Catch reports it.
            Dim PrefijoArchivoConv As String = IIf(_version = 0, "\" & _PrefijoArchivo.Trim() & "12", "\" & _PrefijoArchivo.Trim() & "11")
            FiltroFiles = IIf(cmbFormato.SelectedIndex = 0, "xls Files (*.xls)|*.xls", "txt Files (*.txt)|*.txt")
            _extension = IIf(cmbFormato.SelectedIndex = 0, ".xls", ".txt")
            ' The path is built by string concatenation; the leading backslash in the prefix
            ' supplies the separator after the documents folder.
            fileName = My.Computer.FileSystem.SpecialDirectories.MyDocuments & PrefijoArchivoConv & _extension
            txtRuta.Text = fileName.Trim
        Catch ex As Exception
            MessageBox.Show("cmbFormato_SelectedIndexChanged  : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens NR990012 modally and disposes it after it closes. MostrarDetalles makes this button
    ''' visible when loaded rows carry ERROR='SI'.
    ''' </summary>
    Private Sub BtnErrores_Click(sender As Object, e As EventArgs) Handles BtnErrores.Click
        Dim f As New NR990012
        f.ShowDialog()
        f.Dispose()
    End Sub
End Class
End Namespace
