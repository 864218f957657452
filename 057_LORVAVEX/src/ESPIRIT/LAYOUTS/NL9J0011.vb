' Shows, in a read-only grid, the error rows that CLS_CATALOGOS.GetErroresCargaTrabajadoresIDSE
' returns for one company key, employer registration and folio, and prints a report over the same
' keys. The caller sets RegpatronalDesc, Folio, Fecha, Regpat and Cveemp before the form loads.
' Load then copies the display values into the text boxes, builds the grid columns, and queries
' and binds the data. The print button first calls CLS_CATALOGOS.CreaEncabezadoIDSE, then fills
' the report's parameters with the same keys and type "M" and shows the report in a modal viewer.
Imports Generales.Validaciones
Imports System.Data.SqlClient
Imports LORVAVEX.Datos
Namespace ESPIRIT.LAYOUTS
Partial Public Class NL9J0011
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each backing field starts as an empty string, so the Trim calls in Load and
    ''' btnImprimir_Click work even when the caller never sets the property. Assigning Nothing
    ''' through a setter would make those calls throw.
    ''' </summary>
    Private _regpatronalDesc As String = ""
    Private _folio As String = ""
    Private _fecha As String = ""
    Private _regpat As String = ""
    Private _cveemp As String = ""

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Only shown in txtRegPat; the query, header call and report use Regpat instead.
    ''' </summary>
    Public Property RegpatronalDesc() As String
        Get
            Return _regpatronalDesc
        End Get
        Set(ByVal Value As String)
            _regpatronalDesc = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied into txtFolio at load. Load queries with this value, while printing reads the text
    ''' box, so an edit there changes only the printed folio.
    ''' </summary>
    Public Property Folio() As String
        Get
            Return _folio
        End Get
        Set(ByVal Value As String)
            _folio = Value
        End Set
    End Property
    Public Property Fecha() As String
        Get
            Return _fecha
        End Get
        Set(ByVal Value As String)
            _fecha = Value
        End Set
    End Property
    Public Property Regpat() As String
        Get
            Return _regpat
        End Get
        Set(ByVal Value As String)
            _regpat = Value
        End Set
    End Property
    Public Property Cveemp() As String
        Get
            Return _cveemp
        End Get
        Set(ByVal Value As String)
            _cveemp = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region
    ''' <summary>
    ''' Holds the table returned at load; if the query returns Nothing, the grid is left unbound.
    ''' </summary>
    Dim dtERRORES As DataTable
    Private Sub NL9J0011_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtRegPat.Text = _regpatronalDesc.Trim
        txtFolio.Text = _folio.Trim
        txtFecha.Text = _fecha.Trim

        ' The column styles are built before the data is bound to the grid.
        SetTableStyle_()
        dtERRORES = CLS_CATALOGOS.GetErroresCargaTrabajadoresIDSE(_cveemp.Trim, _regpat.Trim, _folio.Trim)

        ' A Nothing result and an empty table are treated alike: "Errores: 0" and no data source.
        ' The count gets a group separator, so 1234 rows show "Errores: 1,234" (the separator
        ' follows the current culture). Select(0) is only reached when at least one row exists.
        If dtERRORES IsNot Nothing AndAlso dtERRORES.Rows.Count > 0 Then
            Label7.Text = "Errores: " & Format(dtERRORES.Rows.Count, "#,##0")
            dgDatos.DataSource = dtERRORES
            dgDatos.Select(0)
        Else
            Label7.Text = "Errores: 0"
            dgDatos.DataSource = Nothing
        End If

    End Sub

    Private Sub NL9J0011_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Turns Enter into Tab, so Enter moves focus to the next control.
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub


    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Dispose(True)
    End Sub

    ''' <summary>
    ''' Appends eight text columns to the grid's first table style, so that style must already
    ''' exist; otherwise the indexer throws and the catch only shows a message. A column shows data
    ''' only when its MappingName matches a column of the bound table. The widths add up to 900
    ''' pixels. Every column but the first sets NullText to blank, so nulls in those columns show as
    ''' empty cells.
    ''' </summary>
    Private Sub SetTableStyle_()
        Dim _columTextBoxStyle As DataGridTextBoxColumn
        Try

            dgDatos.AllowNavigation = True
            Dim TableStyle As DataGridTableStyle = dgDatos.TableStyles(0)
            ''Create the Object as the column
            _columTextBoxStyle = New DataGridTextBoxColumn
            ' ''Set the Object property 
            _columTextBoxStyle.MappingName = "CLAVE_TRABAJADOR"
            _columTextBoxStyle.HeaderText = "Clave"
            _columTextBoxStyle.Alignment = HorizontalAlignment.Left
            _columTextBoxStyle.Width = 57
            TableStyle.GridColumnStyles.Add(_columTextBoxStyle)

            _columTextBoxStyle = New DataGridTextBoxColumn
            ' ''Set the Object property 
            _columTextBoxStyle.MappingName = "NOMBRE"
            _columTextBoxStyle.HeaderText = "Nombre"
            _columTextBoxStyle.Alignment = HorizontalAlignment.Left
            _columTextBoxStyle.Width = 215
            _columTextBoxStyle.NullText = ""
            TableStyle.GridColumnStyles.Add(_columTextBoxStyle)


            _columTextBoxStyle = New DataGridTextBoxColumn
            ' ''Set the Object property 
            _columTextBoxStyle.MappingName = "AFILIACION"
            _columTextBoxStyle.HeaderText = "Afiliacion"
            _columTextBoxStyle.Alignment = HorizontalAlignment.Left
            _columTextBoxStyle.Width = 78
            _columTextBoxStyle.NullText = ""
            TableStyle.GridColumnStyles.Add(_columTextBoxStyle)

            _columTextBoxStyle = New DataGridTextBoxColumn
            ' ''Set the Object property 
            _columTextBoxStyle.MappingName = "TIPO_MOV"
            _columTextBoxStyle.HeaderText = "Movimiento"
            _columTextBoxStyle.Alignment = HorizontalAlignment.Left
            _columTextBoxStyle.Width = 76
            _columTextBoxStyle.NullText = ""
            TableStyle.GridColumnStyles.Add(_columTextBoxStyle)

            _columTextBoxStyle = New DataGridTextBoxColumn
            ' ''Set the Object property 
            _columTextBoxStyle.MappingName = "FECHA_MOV"
            _columTextBoxStyle.HeaderText = "Fecha Mov."
            _columTextBoxStyle.Alignment = HorizontalAlignment.Left
            _columTextBoxStyle.Width = 76
            _columTextBoxStyle.NullText = ""
            ' Dates show as a two-digit day and month, then a four-digit year, separated by
            ' slashes.
            _columTextBoxStyle.Format = "dd/MM/yyyy"
            TableStyle.GridColumnStyles.Add(_columTextBoxStyle)

            _columTextBoxStyle = New DataGridTextBoxColumn
            ' ''Set the Object property 
            _columTextBoxStyle.MappingName = "SUELDO"
            _columTextBoxStyle.HeaderText = "Sueldo"
            _columTextBoxStyle.Alignment = HorizontalAlignment.Right
            _columTextBoxStyle.Width = 62
            _columTextBoxStyle.NullText = ""
            ' Salary is right-aligned with grouping and two decimals, so 12345.5 shows as
            ' 12,345.50.
            _columTextBoxStyle.Format = "#,##0.00"
            TableStyle.GridColumnStyles.Add(_columTextBoxStyle)

            _columTextBoxStyle = New DataGridTextBoxColumn
            ' ''Set the Object property 
            _columTextBoxStyle.MappingName = "CAUSA_BAJA"
            _columTextBoxStyle.HeaderText = "Causa Baja"
            _columTextBoxStyle.Alignment = HorizontalAlignment.Left
            _columTextBoxStyle.Width = 74
            _columTextBoxStyle.NullText = ""
            TableStyle.GridColumnStyles.Add(_columTextBoxStyle)

            _columTextBoxStyle = New DataGridTextBoxColumn
            ' ''Set the Object property 
            _columTextBoxStyle.MappingName = "OBSERVACION"
            _columTextBoxStyle.HeaderText = "Observacion"
            _columTextBoxStyle.Alignment = HorizontalAlignment.Left
            _columTextBoxStyle.Width = 262
            _columTextBoxStyle.NullText = ""
            TableStyle.GridColumnStyles.Add(_columTextBoxStyle)

            ' Set after all columns are added, so no cell in this style can be edited.
            TableStyle.ReadOnly = True
        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImprimir.Click
        Try
            ' The header call runs before the report is built, with the same keys and type "M"
            ' that the report then receives as parameters.
            CLS_CATALOGOS.CreaEncabezadoIDSE(_cveemp.Trim,
                                             _regpat.Trim,
                                             txtFolio.Text.Trim,
                                             "M",
                                             _fecha.Trim)

            Dim rpt As New NL9J0011_R
            Dim vstPreview As New CR_VISOR

            ' The viewer's logon is applied to the report before any parameter is set.
            vstPreview.ReporteLogon(rpt)
            rpt.SetParameterValue("@CLAVE_EMPRESA", _cveemp.Trim)
            rpt.SetParameterValue("@REGPATRONAL", _regpat.Trim)
            rpt.SetParameterValue("@LOTE", txtFolio.Text.Trim)
            rpt.SetParameterValue("@LOTE_FECHA", _fecha.Trim)
            rpt.SetParameterValue("@TIPO", "M")

            Cursor.Current = Cursors.Default
            vstPreview.crvVisor.ReportSource = rpt
            ' ShowDialog blocks until the viewer closes; only then are the viewer and the report
            ' disposed.
            vstPreview.ShowDialog()
            vstPreview.Dispose()
            rpt.Close()
            rpt.Dispose()
        Catch ex As Exception
            MessageBox.Show("btnImprimir_Click :" & ex.Message)
        End Try
    End Sub
End Class
End Namespace
