' Loads a table from CLS_TRABAJADORc.ValidaCapturas45 using the three key properties and shows it
' read-only in dgContratos, with four column styles built in code. The Excel button copies the
' grid into a new workbook through late-bound COM. It takes headers and column names from the
' grid's first table style, not from the DataTable. CveEmp, CveNom and FilSuc must be set before
' the form loads, because Load trims each backing field.
Imports System.Globalization.CultureInfo
Imports System.DateTime
Imports System.Convert
Namespace ZALBENO.CALCULO
Public Class NC560011
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the table returned at load, which the export later reads back through the grid's
    ''' DataSource.
    ''' </summary>
    Dim dtCAPTURAS45 As DataTable
    Dim _cveemp As String
    Dim _cvenom As String
    Dim _filsuc As String
    Public Property FilSuc() As String
        Get
            Return _filsuc
        End Get
        Set(ByVal Value As String)
            _filsuc = Value

        End Set
    End Property
    Public Property CveEmp() As String
        Get
            Return _cveemp
        End Get
        Set(ByVal Value As String)
            _cveemp = Value
        End Set
    End Property
    Public Property CveNom() As String
        Get
            Return _cvenom
        End Get
        Set(ByVal Value As String)
            _cvenom = Value
        End Set
    End Property


    Private Sub NC560011_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call SetTableStyle_()

        ' If any key property was never set, its field is Nothing and Trim throws here, before the
        ' grid is bound.
        dtCAPTURAS45 = CLS_TRABAJADORc.ValidaCapturas45(_cveemp.Trim(), _cvenom.Trim(), _filsuc.Trim())
        dgContratos.DataSource = dtCAPTURAS45

    End Sub
    '###################################################################################################################
    Private Sub SetTableStyle_()
        Dim ts As DataGridTableStyle
        Dim nc As DataGridTextBoxColumn
        Try
            ' If this is the grid's first table style, the order of the Add calls below is also
            ' the column order in the Excel export.
            ts = Me.DataGridTableStyle1

            nc = New DataGridTextBoxColumn
            ' MappingName must match a column of the returned table, and the export uses it as the
            ' row key, so a missing name makes the export fail at that cell.
            nc.MappingName = "CLAVE_TRABAJADOR"
            nc.HeaderText = "CLAVE"
            nc.Alignment = HorizontalAlignment.Left
            nc.Width = 100
            nc.NullText = ""
            ts.GridColumnStyles.Add(nc)

            nc = New DataGridTextBoxColumn
            nc.MappingName = "NOMBRE"
            nc.HeaderText = "Nombre"
            nc.Alignment = HorizontalAlignment.Left
            nc.Width = 300
            nc.NullText = ""
            ts.GridColumnStyles.Add(nc)

            nc = New DataGridTextBoxColumn
            nc.MappingName = "FACTOR"
            nc.HeaderText = "Factor"
            nc.Alignment = HorizontalAlignment.Left
            nc.Width = 100
            nc.NullText = ""
            ts.GridColumnStyles.Add(nc)

            nc = New DataGridTextBoxColumn
            nc.MappingName = "PUESTO"
            nc.HeaderText = "Puesto"
            nc.Alignment = HorizontalAlignment.Left
            nc.Width = 200
            nc.NullText = ""
            ts.GridColumnStyles.Add(nc)

            ' The grid is display-only, with no editing, no sorting and no row headers.
            ts.ReadOnly = True
            ts.AllowSorting = False
            ts.RowHeadersVisible = False

        Catch ex As Exception
            MessageBox.Show("SetTableStyle_ : " & ex.Message)
        End Try
    End Sub
    Private Sub btnExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExcel.Click
        ExportaDataGridToExcel(dgContratos)
    End Sub
    Public Sub ExportaDataGridToExcel(ByVal Datos As DataGrid)
        Dim oRow As DataRow
        Dim myCol As DataColumn
        Dim oXL As Object = Nothing
        Dim ix As Integer
        Dim ixTable As Integer
        Dim ixCol As Integer
        Dim ts As DataGridTableStyle
        Dim nc As DataGridColumnStyle
        ' Indices 0 through 200 give room for at most 201 column styles; one more would raise an
        ' index error, which is caught below.
        Dim mySrCol(200) As String
        Dim myDbCol(200) As String


        Dim ContCol As Integer
        Dim Columna As String
        Dim Alfabeto As String

        Try

            ' Only a missing DataSource stops the export; an empty table still opens Excel with
            ' just the header row.
            If (Datos.DataSource Is Nothing) Then
                MessageBox.Show("No hay datos para ser exportados", "Presione el botón para continuar", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                MessageBox.Show("Presione el boton para continuar y espere unos minutos por favor", "Cargando información a Excel", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ix = 1
            ixTable = 0
            ContCol = 0

            ' Only styled columns are exported, in style order, so table columns without a style
            ' never reach the sheet.
            If Datos.TableStyles(0) IsNot Nothing Then
                ts = Datos.TableStyles(0)
                For Each nc In ts.GridColumnStyles
                    mySrCol(ContCol) = nc.HeaderText
                    myDbCol(ContCol) = nc.MappingName
                    ContCol += 1
                Next
            End If

            ' If Excel cannot be created, control goes to the catch with oXL still Nothing.
            oXL = CreateObject("Excel.Application")

            With oXL
                .SheetsInNewWorkbook = 1
                .Workbooks.Add()
                .Worksheets(1).Select()

                For ixTable = 0 To ContCol - 1
                    Columna = mySrCol(ixTable)
                    ' Excel cells are 1-based, hence ixTable + 1, and headers go in row 1.
                    .Cells(ix, ixTable + 1).Value = Columna
                Next

                ix += 1

                ' DataSource is cast to DataTable. For example, four styles and two rows fill
                ' A1:D1 with headers and A2:D3 with data.
                For Each oRow In CType(Datos.DataSource, DataTable).Rows
                    ixTable = 1
                    ixCol = 0

                    For ixTable = 0 To ContCol - 1
                        .Cells(ix, ixTable + 1).Value = oRow.Item(myDbCol(ixTable).Trim)
                    Next
                    ix += 1
                Next

                ' Excel is shown once every cell is written, and it stays open for the user.
                oXL.Visible = True

            End With

        Catch ex As Exception
            ' Shows a partly filled workbook instead of leaving Excel running hidden.
            If oXL IsNot Nothing Then
                oXL.Visible = True
            End If
            MessageBox.Show("ExportaDataGridToExcel : " & ex.Message)
        Finally
            If oXL IsNot Nothing Then
                ' Releases only the COM reference held here; Excel stays open for the user.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oXL)
            End If

        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.Dispose(True)

    End Sub
End Class
End Namespace
