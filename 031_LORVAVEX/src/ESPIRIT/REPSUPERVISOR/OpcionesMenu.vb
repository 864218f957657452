' Loads a catalogue of menu options into a grid, lets the user narrow it with two text boxes, and
' copies the visible rows into a new Excel workbook. When the form loads it builds the grid's
' column styles. The catalogue button then fetches a fresh DataTable, binds it to the grid and
' reapplies the current filter text. The filter is set on the table's DefaultView, which both the
' grid and the export read, so the sheet matches what is on screen. The export takes its headers
' and column order from the grid's first table style.
Imports Procnasa.Clases
Imports Procnasa.Videos
Imports Procnasa.Tools
Imports Procnasa.Comunicaciones
Imports Procnasa.Windows.Controles
Imports Procnasa.Windows.Controles.ColumnasEditables

Namespace ESPIRIT.REPSUPERVISOR
    Partial Public Class OpcionesMenu

        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
        End Sub

        Private existe As String
        Private CODBARRA As String
        Private CLAVE As String
        Private dtMOTIVOS As DataTable
        Private dtCATPRODUCTOS As DataTable
        Private dsTABLAS As New DataSet
        Private MOVANTERIOR As String
        Private diferente As Boolean
        Private nivel As Integer
        Private LONcomentario As Integer

        ''' <summary>
        ''' This runs once, before anything is bound, so the column styles already exist when the
        ''' catalogue button binds data.
        ''' </summary>
        Private Sub Bar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Call SetTableStyle_()
        End Sub

        Private Sub btnCatProductos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatProductos.Click
            dtCATPRODUCTOS = ZALBENO.REPSUPERVISOR.CLS_CATALOGOS.GetCatalogoOpcionesMenu(gCONFIG.DbSystem, gCONFIG.DbPass, gCONFIG.DbEstuder)
            ' Each click replaces the table. The new DefaultView starts unfiltered, so the text
            ' in the login box is applied to it again.
            dtCATPRODUCTOS.DefaultView.AllowNew = False
            dgDatos.DataSource = dtCATPRODUCTOS
            ' Passing txtFClave as the sender stands in for a real text change. The handler
            ' ignores both of its arguments.
            Call txtFClave_TextChanged(txtFClave, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Adds eight centred text columns to tsDatosProductos in the order they are shown. When
        ''' this is the grid's first table style, that order is also the order of the columns in the
        ''' Excel export.
        ''' </summary>
        Private Sub SetTableStyle_()
            Dim TCS As New DataGridTextBoxColumn
            Try
                With tsDatosProductos
                    TCS = New DataGridTextBoxColumn
                    TCS.MappingName = "INICIALES" : TCS.HeaderText = "INICIALES"
                    TCS.Alignment = HorizontalAlignment.Center
                    TCS.Width = 100
                    TCS.NullText = ""
                    .GridColumnStyles.Add(TCS)

                    TCS = New DataGridTextBoxColumn
                    TCS.MappingName = "NOMBRE" : TCS.HeaderText = "NOMBRE"
                    TCS.Alignment = HorizontalAlignment.Center
                    TCS.Width = 200
                    TCS.NullText = ""
                    .GridColumnStyles.Add(TCS)

                    TCS = New DataGridTextBoxColumn
                    TCS.MappingName = "LOGIN_" : TCS.HeaderText = "LOGIN_"
                    TCS.Alignment = HorizontalAlignment.Center
                    TCS.Width = 100
                    TCS.NullText = ""
                    .GridColumnStyles.Add(TCS)

                    TCS = New DataGridTextBoxColumn
                    TCS.MappingName = "OPCION" : TCS.HeaderText = "OPCION"
                    TCS.Alignment = HorizontalAlignment.Center
                    TCS.Width = 200
                    TCS.NullText = ""
                    .GridColumnStyles.Add(TCS)

                    TCS = New DataGridTextBoxColumn
                    TCS.MappingName = "SecuenciainMENU" : TCS.HeaderText = "SecuenciainMENU"
                    TCS.Alignment = HorizontalAlignment.Center
                    TCS.Width = 100
                    TCS.NullText = ""
                    .GridColumnStyles.Add(TCS)

                    TCS = New DataGridTextBoxColumn
                    TCS.MappingName = "RUTA" : TCS.HeaderText = "RUTA"
                    TCS.Alignment = HorizontalAlignment.Center
                    TCS.Width = 500
                    TCS.NullText = ""
                    .GridColumnStyles.Add(TCS)

                    TCS = New DataGridTextBoxColumn
                    TCS.MappingName = "CARPETA" : TCS.HeaderText = "CARPETA"
                    TCS.Alignment = HorizontalAlignment.Center
                    TCS.Width = 500
                    TCS.NullText = ""
                    .GridColumnStyles.Add(TCS)

                    TCS = New DataGridTextBoxColumn
                    TCS.MappingName = "PARAMETROS" : TCS.HeaderText = "PARAMETROS"
                    TCS.Alignment = HorizontalAlignment.Center
                    TCS.Width = 150
                    TCS.NullText = ""
                    .GridColumnStyles.Add(TCS)

                    ' ReadOnly applies to every column in the style, and row headers are hidden.
                    .ReadOnly = True
                    .RowHeadersVisible = False

                End With
            Catch EX As Exception
                ' Any error is only reported. Columns added before the failure stay in the style.
                MessageBox.Show("SetTableStyle_ : " & EX.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Builds a DataView filter from the two boxes. For example, login "ab" with initials "X"
        ''' gives "(LOGIN_ LIKE 'ab*')  AND (INICIALES LIKE 'X')".
        ''' </summary>
        Private Sub txtFClave_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFClave.TextChanged
            Dim wStr As String
            Try
                ' Without login text only the initials condition is used, so the filter needs no
                ' leading AND.
                If txtFClave.Text.Trim = "" Then
                    ' When both boxes are blank the filter stays empty, and every row is shown.
                    wStr = ""
                    If txtFMov.Text.Trim <> "" Then
                        wStr = wStr & "(INICIALES LIKE '" & txtFMov.Text & "') "
                    End If
                Else
                    ' The trailing * makes this a prefix match on the login. The initials text
                    ' gets no wildcard, so it matches whole values unless the user types one.
                    wStr = "(LOGIN_ LIKE '" & txtFClave.Text & "*') "
                    If txtFMov.Text.Trim <> "" Then
                        wStr = wStr & " AND (INICIALES LIKE '" & txtFMov.Text & "') "
                    End If
                End If
                ' The grid shows the table's DefaultView, so the filter applies without rebinding.
                ' Before the catalogue button is clicked the table is Nothing, and no filter is set.
                If dtCATPRODUCTOS IsNot Nothing Then
                    dtCATPRODUCTOS.DefaultView.RowFilter = wStr
                End If
            Catch EX As Exception
                MessageBox.Show("txtFClave_TextChanged_ : " & EX.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Writes a header row and then one row per visible record into a new Excel workbook
        ''' through late-bound COM calls.
        ''' </summary>
        Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
            Dim Excel As Object = Nothing
            Dim I, J, fila, Y As Integer
            Dim F As DataRow
            Dim C As DataColumn
            ' The arrays are indexed from 0 to 200, so at most 201 column styles fit.
            Dim Columna(200), Campos(200) As String
            Dim ColEnum As System.Collections.IEnumerator
            Dim CS As DataGridColumnStyle
            Dim Ts As DataGridTableStyle
            Try
                If Datos.DataSource Is Nothing Then
                    MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                fila = 1
                I = 0
                J = 0
                ' Reads headers and mapping names in style order. Afterwards J holds the number of
                ' columns.
                If Datos.TableStyles(0) Is Nothing = False Then
                    Ts = Datos.TableStyles(0)
                    ColEnum = Ts.GridColumnStyles.GetEnumerator()
                    While ColEnum.MoveNext()
                        CS = CType(ColEnum.Current, DataGridColumnStyle)
                        Columna(J) = CS.HeaderText
                        Campos(J) = CS.MappingName
                        J = J + 1
                    End While
                End If
                ' This needs Excel to be registered for COM. If it is not, the call throws and the
                ' Catch reports the error.
                Excel = CreateObject("Excel.Application")
                With Excel
                    ' A new workbook then has a single sheet, which is the one selected.
                    .SheetsInNewWorkbook = 1
                    .Workbooks.Add()
                    .Worksheets(1).Select()
                    ' The message box is modal, so no cells are written until the user clicks OK.
                    MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Excel cells are 1-based. With eight styles the headers fill row 1, columns 1
                    ' to 8, and the data starts on row 2.
                    For I = 0 To J - 1
                        .Cells(fila, I + 1).Value = Columna(I)
                    Next I
                    fila = fila + 1
                    ' This walks the table's DefaultView, so only the rows the grid shows are
                    ' exported.
                    For Each RV As DataRowView In CType(Datos.DataSource, DataTable).DefaultView
                        F = RV.Row
                        I = 1 : Y = 0
                        For I = 0 To J - 1
                            ' Each value is looked up by mapping name, and each cell is a separate
                            ' COM call, so large tables are slow to export.
                            .Cells(fila, I + 1).Value = F.Item(Campos(I))
                        Next
                        fila = fila + 1
                    Next RV
                    ' Excel is shown only after every row is written, and the workbook is left
                    ' open for the user.
                    Excel.Visible = True
                End With
            Catch EX As Exception
                MessageBox.Show("ExportaDataGridToExcel : " & EX.Message)
            Finally
                If Excel IsNot Nothing Then
                    ' Releases the reference held here, including after an error. Excel itself is
                    ' not closed.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(Excel)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Exports whatever dgDatos currently shows, with the current filter applied.
        ''' </summary>
        Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
            Call ExportaDataGridToExcel(dgDatos)
        End Sub

    End Class
End Namespace
