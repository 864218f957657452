' Builds an ad-hoc report on a Windows Forms screen. The user picks a company, a status, a report
' type and a set of fields. The generate button joins the checked field names into a comma list
' and sends it, with the filters, to a stored procedure, then binds the returned table to a grid.
' The export button copies the grid's first table style columns and the bound rows into a new
' Excel workbook through COM. Load must run first: it fills the lists, sets FiltroEmpresa and only
' then sets lcontinua, so later company changes update the filter.
#Region "Imports"
Imports System.Windows.Forms.Cursor
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
#End Region
Namespace ESPIRIT.REPORTES
Public Class NR160010

#Region "Variables"
    Private da As DataHelper
    Private dt As DataTable
    Private mPREFILTRO As CTRL_PREFILTRO2
    Private renglon As DataRow
    Private dtCOMPANIAS As DataTable
    Private dtSUCURSALES As DataTable
    Private dtDEPARTAMENTOS As DataTable
    Private dtCENTROCOSTO As DataTable
    Private dtPUESTO As DataTable
    Private dtTIPOTRABAJADOR As DataTable
    Private dtCONCEPTOS As DataTable
    Private dtCAMPOS As DataTable
    Private dtACUMULADOS As DataTable
    Private dtREPCAMPOS As DataTable
    Public cmbOpcionSeleccionada As String = ""
    Private FiltroEmpresa As String
    ''' <summary>
    ''' Stays False until Load has bound every combo, so SelectedIndexChanged events raised during
    ''' binding do not overwrite FiltroEmpresa.
    ''' </summary>
    Private lcontinua As Boolean = False
#End Region

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

#Region "Eventos Click"

    ''' <summary>
    ''' Locks the buttons while the query runs. Export is re-enabled only when rows come back, while
    ''' Generar and Cancelar are always re-enabled in Finally. A Nothing result from
    ''' GetCamposReporte, as after a query error, takes the empty branch.
    ''' </summary>
    Private Sub btnGenerar_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerar.Click
        Dim lcCadena As String
        Dim GridStyle As New DataGridTableStyle
        Label2.Visible = True
        Label2.Text = "Realizando Consulta..."
        Label2.ForeColor = Color.Red
        Me.btnGenerar.Enabled = False
        Me.btnExportar.Enabled = False
        Me.btnCancelar.Enabled = False
        Me.dgDatos.TableStyles.Clear()
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            lcCadena = armaCadenaSQL(clbCampos, "")
            Label2.Enabled = False
            dtREPCAMPOS = GetCamposReporte(lcCadena, Me.cmbestatus.Text, Me.FiltroEmpresa.Trim)
            If Not dtREPCAMPOS Is Nothing AndAlso dtREPCAMPOS.Rows.Count > 0 Then
                ' Shows the number of rows returned.
                Label5.Text = dtREPCAMPOS.Rows.Count
                Me.dgDatos.DataSource = dtREPCAMPOS
                Me.btnExportar.Enabled = True
                Me.dgDatos.Select(0)
                Me.dgDatos.TableStyles.Add(GridStyle)

                Me.btnGenerar.Enabled = True
                Me.btnExportar.Enabled = True
                Me.btnCancelar.Enabled = True
                Label2.Text = "Consulta Existosa..."
                Label2.ForeColor = Color.Green
                Label2.Enabled = True
            Else
                Me.dgDatos.DataSource = Nothing
                Me.btnExportar.Enabled = False
                Label2.Text = "Consulta sin registros..."
                Label2.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("btnGenerar_Click : " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
            btnGenerar.Enabled = True
            btnCancelar.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' The combo's value is read directly into FiltroEmpresa here because the change handler is
    ''' still ignored while lcontinua is False.
    ''' </summary>
    Private Sub NR160010_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.cmbEmpresa.DataSource = CLS_CATALOGOS.GetCatalogoCompaniasPfl(gUSUARIO.Login.Trim)
        Me.cmbEmpresa.DisplayMember = "nombre_compania"
        Me.cmbEmpresa.ValueMember = "CLAVE_COMPANIA"
        Me.cmbEmpresa.SelectedIndex = 0
        Me.FiltroEmpresa = Me.cmbEmpresa.SelectedValue

        SetCatalogosGenerales_()
        Me.cmbestatus.SelectedIndex = 0
        Me.cmbRepTipo.SelectedIndex = 0
        lcontinua = True
    End Sub

    Private Sub NR160010_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Enter moves focus forward like Tab when the form receives the key.
        If e.KeyCode = Keys.Enter Then Me.ProcessTabKey(True)
    End Sub

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Returns a single space when nothing is checked or the list is disabled. Otherwise it joins
    ''' the checked values with commas. For example, with A and B checked it builds "A,B," and Mid
    ''' drops the final comma, giving "A,B". The campo argument is only a prefix.
    ''' </summary>
    Private Function armaCadenaSQL(ByVal clb As CheckedListBox, ByVal campo As String) As String
        Dim lcCads As String = " "
        Dim lcComa As String = ""

        If clb.CheckedItems.Count > 0 And clb.Enabled = True Then
            lcCads = campo & ""
            Dim lscoll As CheckedListBox.CheckedItemCollection = clb.CheckedItems
            For li As Integer = 0 To lscoll.Count - 1
                ' Selecting each checked item makes SelectedValue return that item's ValueMember,
                ' which the CheckedItemCollection does not expose directly.
                clb.SelectedItem = lscoll(li)
                lcCads = lcCads & clb.SelectedValue.ToString.Trim & ","
            Next
            lcCads = Mid(lcCads, 1, Len(lcCads) - 1)
            lcCads = lcCads & ""
        End If
        Return lcCads
    End Function


    Private Function SetCatalogosGenerales_()
        ' Display and value are both CAMPO, so armaCadenaSQL sends the same field names the user
        ' sees.
        dtCAMPOS = ZALBENO.REPORTES.CLS_CATALOGOS.GetCatalogoCamposTrabajador()
        clbCampos.DataSource = dtCAMPOS
        clbCampos.DisplayMember = "CAMPO"
        clbCampos.ValueMember = "CAMPO"
    End Function

    Private Sub btns_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSeleccionar1.Click
        If sender Is btnSeleccionar1 Then selecdeselec(sender, clbCampos, btnSeleccionar1, e, 0)
    End Sub

    Private Sub selecdeselec(ByVal sender As Object, ByVal clb As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        ' The button's first letter holds the toggle state. "S" means select all, and Replace
        ' turns each uppercase S into "Des"; any other letter unchecks all and turns "Des" back
        ' into "S". With nothing checked it always checks all.
        Dim st As String = Mid$(boton.Text, 1, 1)
        If clb.CheckedItems.Count = 0 Or st = "S" Then
            CheckCLB_(clb)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckCLB_(clb)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub
    Private Sub CheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            ' Both the CheckState and the Checked flag are set for each item; the unchecking loops
            ' below do the same with the opposite values.
            clb.SetItemCheckState(i, CheckState.Checked)
            clb.SetItemChecked(i, True)
        Next i
    End Sub

    Private Sub UnCheckCLB_(ByVal clb As CheckedListBox)
        Dim i As Integer
        For i = 0 To clb.Items.Count - 1
            clb.SetItemCheckState(i, CheckState.Unchecked)
            clb.SetItemChecked(i, False)
        Next i
    End Sub

    Public Function infoLstconceptos(ByVal clb As CheckedListBox, ByVal dt As DataTable, ByVal display As String, ByVal value As String)
        clb.DataSource = dt
        clb.DisplayMember = display
        clb.ValueMember = value
    End Function

    '--- Coloca Check a todas las opciones del checkbox
    Private Sub CheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Checked)
            chkList.SetItemChecked(i, True)
        Next
    End Sub
    Private Sub selecdeselec(ByVal chkList As CheckedListBox, ByVal boton As Button, ByVal e As System.EventArgs, ByVal opcion As Integer)
        Dim st As String = Mid(boton.Text, 1, 1)
        If chkList.CheckedItems.Count = 0 Or st = "S" Then
            CheckListItems_(chkList)
            boton.Text = boton.Text.Replace("S", "Des")
        Else
            UnCheckListItems_(chkList)
            boton.Text = boton.Text.Replace("Des", "S")
        End If
    End Sub

    Private Sub UnCheckListItems_(ByVal chkList As CheckedListBox)
        Dim i As Integer
        For i = 0 To chkList.Items.Count - 1
            chkList.SetItemCheckState(i, CheckState.Unchecked)
            chkList.SetItemChecked(i, False)
        Next i
    End Sub

    ''' <summary>
    ''' Calls sp_RPT_CamposReporte_ with the field list, the status text, the trimmed report type
    ''' from cmbRepTipo and the trimmed company key. The timeout of 500 seconds allows long reports.
    ''' On an exception it shows the message and the function returns Nothing.
    ''' </summary>
    Private Function GetCamposReporte(ByVal camposreporte As String, ByVal ESTATUS As String, ByVal cveempresa As String) As DataTable
        Dim cnSQL As SqlConnection
        Dim cmdSQL As SqlCommand
        Dim da As SqlDataAdapter

        Dim dtt As New DataTable

        Try
            cnSQL = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cnSQL.Open()
            cmdSQL = New SqlCommand
            cmdSQL.Connection = cnSQL
            cmdSQL.CommandTimeout = 500
            cmdSQL.CommandType = CommandType.StoredProcedure
            cmdSQL.CommandText = "sp_RPT_CamposReporte_"
            cmdSQL.Parameters.Add("@campos", camposreporte)
            cmdSQL.Parameters.Add("@ESTATUS", ESTATUS)
            cmdSQL.Parameters.Add("@TipoReporte", Me.cmbRepTipo.Text.Trim)
            cmdSQL.Parameters.Add("@CVEEMPRESA", cveempresa.Trim)
            da = New SqlDataAdapter(cmdSQL)
            da.Fill(dtt)
            Return dtt
        Catch ex As Exception
            MessageBox.Show("GetCamposReporte : " & ex.Message)
        Finally
            If Not cnSQL Is Nothing Then cnSQL.Close()
            If Not cmdSQL Is Nothing Then cmdSQL.Dispose()
            dtt.Dispose()
            If Not da Is Nothing Then da.Dispose()
            If Not cnSQL Is Nothing Then cnSQL.Dispose()
        End Try
    End Function

    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        ExportaDataGridToExcel(dgDatos)
    End Sub

    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim FilEx As Integer = 1
        Dim drfila As DataRow
        Dim dcCol As DataColumn
        Dim oExcel As Object
        Dim columna As Integer
        Dim I, K As Integer
        Dim GridStyle As DataGridTableStyle
        Dim Column As DataGridColumnStyle
        Dim ColHeaderTxt(300) As String
        Dim ColMapName(300) As String
        Dim ciAnterior As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            If Datos.DataSource Is Nothing = True Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            K = 0
            columna = 0
            If Not Datos.TableStyles(0) Is Nothing Then
                GridStyle = CType(Datos.TableStyles(0), DataGridTableStyle)
                For Each Column In GridStyle.GridColumnStyles
                    ColHeaderTxt(K) = Column.HeaderText
                    ColMapName(K) = Column.MappingName
                    K += 1
                Next
            End If
            ' Excel calls run under en-US. The previous culture is restored on this thread
            ' after the export.
            Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.CreateSpecificCulture("en-US")
            oExcel = CreateObject("Excel.Application")
            With oExcel
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()
                ' The message box pauses before the cell-by-cell writes, which can take a while
                ' for large tables.
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                For I = 0 To K - 1
                    .Cells(FilEx, I + 1).Value = ColHeaderTxt(I)
                Next
                FilEx = FilEx + 1
                ' Rows are read from the bound DataTable by mapping name, so only the columns in
                ' the table style are exported, in the style's order.
                For Each drfila In CType(Datos.DataSource, DataTable).Rows
                    columna = 1 'Columna Inicial
                    I = 0 'Primera Columna 
                    For I = 0 To K - 1
                        .Cells(FilEx, I + 1).Value = drfila.Item(ColMapName(I))
                    Next I
                    FilEx = FilEx + 1
                Next
                ' Excel is shown only after every row is written.
                oExcel.Visible = True
            End With
        Catch ex As Exception
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            ' Releases the COM reference without closing Excel, so the visible workbook stays open
            ' for the user.
            If Not oExcel Is Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcel)
            Threading.Thread.CurrentThread.CurrentCulture = ciAnterior
        End Try
    End Sub

#End Region

    Private Sub cmbEmpresa_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpresa.SelectedIndexChanged
        ' Ignored until Load completes, since binding the DataSource raises this event before
        ' ValueMember is set.
        If lcontinua Then Me.FiltroEmpresa = Me.cmbEmpresa.SelectedValue
    End Sub

End Class
End Namespace
