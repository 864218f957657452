' Shows a caller-supplied table of XML-concept rows in a grid, exports that grid to Excel, and
' opens the stored XML for a chosen row. The caller sets dtRes, CveConcepto and Anio before the
' form loads. Load binds dtRes to the grid and shows the concept key. Double-clicking a data cell
' calls loadxml, which takes the focused row's UUID, queries the payroll receipt business layer by
' year and UUID, and passes the XMLSAT text and UUID to a modal xINC470010 form.
Imports DevExpress.XtraBars
Imports GarreVel.BusinessLayer
Imports GarreVel.ObjectLayer
Imports LORVAVEX.MINETRA.WinForms.Common

Public Class xINC390010

    ''' <summary>
    ''' A new instance is created on each loadxml call, and it is used only there.
    ''' </summary>
    Dim ReciboBAL As CLS_ReciboNomina_BAL

    REM Variables locales
    Private _dtRes As DataTable
    Public Property dtRes() As DataTable
        Get
            Return _dtRes
        End Get
        Set(value As DataTable)
            _dtRes = value
        End Set
    End Property

    Private _CveConcepto As String
    Public Property CveConcepto() As String
        Get
            Return _CveConcepto
        End Get
        Set(value As String)
            _CveConcepto = value
        End Set
    End Property

    ''' <summary>
    ''' Year sent to the XML lookup, so it must be set before any row is opened.
    ''' </summary>
    Private _Anio As Integer
    Public Property Anio() As Integer
        Get
            Return _Anio
        End Get
        Set(value As Integer)
            _Anio = value
        End Set
    End Property

    Public Sub loadxml()
        Try
            Dim xmlReporte As String = String.Empty
            Dim UUID As String
            ReciboBAL = New CLS_ReciboNomina_BAL
            If Not _dtRes Is Nothing Then
                If _dtRes.Rows.Count > 0 Then
                    ' The UUID is read from the focused row rather than from the click position.
                    Dim valor As Integer = GridViewXML.FocusedRowHandle
                    UUID = GridViewXML.GetRowCellValue(valor, "UUID")

                    'Cargamos el emitido seleccionado
                    Dim _DataTable As DataTable = ReciboBAL.getXMLPorEmpleado(String.Empty, _Anio, UUID)
                    'pasamos el valor
                    If _DataTable IsNot Nothing Then
                        If _DataTable.Rows.Count > 0 Then
                            xmlReporte = _DataTable.Rows(0).Item("XMLSAT")
                        End If
                    End If

                    ' If the lookup returns no rows, xmlReporte stays empty and the dialog still
                    ' opens with only the UUID.
                    Dim form As New xINC470010 With {
                        .xmlString = xmlReporte,
                        .UUIDString = UUID
                    }
                    form.ShowDialog()
                End If
            End If
        Catch ex As Exception
            ' Errors are reported in a message prefixed with the method name instead of being
            ' rethrown.
            MessageBox.Show(String.Format("loadxml: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try

    End Sub

    Private Sub xINC390010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            REM Cambiar titulo del form
            FormNameBarStaticItem.Caption = "xINC390010"
            Me.Text = "Reporte Detalles XML-Concepto"

            'asignamos las propiedades necesarias
            GridControlXML.DataSource = dtRes
            'asignamos el valor de la clave concepto
            TextEditCveConcepto.Text = CveConcepto

            'Redimencionamos las columnas
            GridViewXML.BestFitColumns()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BarButtonItem1_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarButtonItem1.ItemClick
        Try
            ' bEnableEvents blocks a second export while one is running, and Finally restores it
            ' and the cursor even when the export fails.
            If bEnableEvents Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                ' An empty view shows a message instead of exporting.
                If GridViewXML.RowCount > 0 Then
                    LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(GridControlXML)
                Else
                    MessageBox.Show("No se encontraron registros para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("BarButtonItem1_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    Private Sub GridViewXML_DoubleClick(sender As Object, e As EventArgs) Handles GridViewXML.DoubleClick
        Try
            'Identificar posición del click
            Dim me2 As DevExpress.Utils.DXMouseEventArgs = CType(e, DevExpress.Utils.DXMouseEventArgs)
            Dim view As DevExpress.XtraGrid.Views.Grid.GridView = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            Dim info As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo
            info = view.CalcHitInfo(me2.Location)

            'preguntamos si la ubicación del click es sobre la fila o no
            If info.InRowCell AndAlso info.Column.FieldName IsNot Nothing Then
                loadxml()
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
