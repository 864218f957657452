' Lets the user pick a business and a date range, runs a report query on a background thread,
' shows the result in a grid, and exports that result to one or more xlsx files. Worker code
' reports back by raising CallBack's GralCallBack event. The StepCustom string in each event
' (INIT, LOADDATA, FINISHED, LOADEXPORT, ERROR) drives the splash and the grid. The Load handler
' must run first, because it creates the business objects, the callback and the splash that
' querying and exporting use. bEnableEvents is a busy flag shared by the handlers and the
' callback.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports GarreVel.BusinessLayer
Imports GarreVel.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

Namespace Forms
Public Class xINC310010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    Private ProfileUserBAL As CLS_ProfileUser_BAL
    Private EmpresaBall As CLS_DatosEmpresasBAL
    Private ReporteNominaBall As CLS_ReporteNominaBAL
    Private CallBack As CLS_BackgroundCallBack
    Private Splash As CTRL_LoadingSplash
    Private DataTa As DataTable
    ''' <summary>
    ''' Created with the form. CONFIGinfo is filled from it in Load and read by CheckTypeImport.
    ''' </summary>
    Private cONFIGBAL As New CLS_NorberiaConfig_BAL
    Private CONFIGinfo As CLS_NorberiaConfig_INFO

    ''' <summary>
    ''' Dispatches on e.Response.StepCustom, and any other value is ignored. INIT clears the grid
    ''' and its columns and marks the form busy. LOADDATA binds the table. FINISHED clears the busy
    ''' flag. ERROR and FINISHED both hide the splash.
    ''' </summary>
    Private Sub CallBack_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show($"{e.Response.MssgError}")
                    Splash.Hide()
                Case "INIT"
                    bEnableEvents = False
                    GridControlReporte.DataSource = Nothing
                    GridViewReporte.Columns.Clear()
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "LOADDATA"
                    Splash.Hide()
                    GridControlReporte.DataSource = e.Response.TableValue
                    ' Keeps the same table the grid shows, so that export works from this
                    ' reference.
                    DtGrid = e.Response.TableValue
                Case "FINISHED"
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
                    bEnableEvents = True
                    Splash.Hide()
                Case "LOADEXPORT"
                    bEnableEvents = False
                    Splash.Show(e.Response.MssgGral, e.Response.MssgDet)
            End Select
        Catch ex As Exception
            ' Rethrows with only the message, prefixed by this method's name.
            Throw New Exception($"CallBack_GralCallBack:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one "code - name" item per business of the logged-in user. If no rows come back, the
    ''' combo stays empty and nothing is selected.
    ''' </summary>
    Private Sub LoadBusiness()
        Try
            Dim Ta = ProfileUserBAL.GetBusiness([GLOBAL].gUsuario.Login)

            If Ta.Rows.Count > 0 Then

                Dim Nfila As DataRow
                For Each Nfila In Ta.Rows
                    ' GetData takes the text before the first hyphen as the key. For example,
                    ' "ABC123 - Foo" becomes "ABC123".
                    ComboBoxEditBusiness.Properties.Items.Add($"{Nfila("cve153")} - {Nfila("txt204")}")
                Next
                ComboBoxEditBusiness.SelectedIndex = 0

            End If

        Catch ex As Exception
            MessageBox.Show($"{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shared part counter used by GetAndSaveDataByLimit to number the export files.
    ''' </summary>
    Private Shared DivisionNumber As Integer
    Private DtGrid As DataTable
    ''' <summary>
    ''' The dates are converted from the editors' text by Visual Basic's implicit conversion. The
    ''' query runs on a thread handed to CallBack.RunMethod, and its results come back through
    ''' CallBack_GralCallBack.
    ''' </summary>
    Private Sub GetData()
        Try

            Dim dtInicio As Date = DateEditStart.Text
            Dim dtFin As Date = DateEditFin.Text

            Dim strEmpresa As String = String.Empty
            Dim strUnidadN As String = String.Empty
            Dim strUnidadP As String = String.Empty

            Dim RFC As String = ComboBoxEditBusiness.Text.Split("-")(0).Trim
            Dim EMPRESAInfo As CLS_DatosEmpresasInfo = EmpresaBall.GetEntity(RFC)

            Dim reporteAnaliticoBall As New CLS_ReporteNominaBAL

            ' Index 0 or 1 of the radio group. CheckTypeImport can force 1.
            Dim tipoReporte As Integer = RadioGroupViewBy.SelectedIndex

            ' The lambda captures these locals, so EMPRESAInfo.RFC is read when the worker thread
            ' runs.
            Dim ThreadSearch As New Threading.Thread(Sub() reporteAnaliticoBall.GetCatalogoSatORCatalogoN(CallBack, EMPRESAInfo.RFC, dtInicio, dtFin, tipoReporte))
            CallBack.RunMethod(ThreadSearch)
        Catch ex As Exception
            MessageBox.Show($"GetData: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs right after the thread is started, not when the query ends.
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub xINC310010_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Ignores the event while another action has the form marked busy.
        If Not bEnableEvents Then Return
        bEnableEvents = False

        Try
            CONFIGinfo = cONFIGBAL.GetConfig()
            Cursor = Cursors.WaitCursor
            FormNameBarStaticItem.Caption = Name
            ProfileUserBAL = New CLS_ProfileUser_BAL
            EmpresaBall = New CLS_DatosEmpresasBAL
            ReporteNominaBall = New CLS_ReporteNominaBAL
            CallBack = New CLS_BackgroundCallBack
            AddHandler CallBack.GralCallBack, AddressOf CallBack_GralCallBack
            Splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.SplashCustom, DevExpress.Utils.HorzAlignment.Default)

            DateEditStart.EditValue = DateTime.Now
            ' Day 0 of the next month is the last day of the current month. For example, month 2
            ' gives DateSerial(year, 3, 0), the last day of February. In December, month 13 rolls
            ' over in the same way.
            DateEditFin.EditValue = DateSerial(DateAndTime.Now.Year, DateAndTime.Now.Month + 1, 0)

            RadioGroupViewBy.SelectedIndex = 0
            LoadBusiness()
            ' Must come after GetConfig, because it reads CONFIGinfo.
            CheckTypeImport()

        Catch ex As Exception
            MessageBox.Show($"ButtonEditIdProyect_ButtonClick: {ex.Message}")
        Finally
            SetProgramMessage("")
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try

    End Sub

    ''' <summary>
    ''' When the configured import type is "CATALOGOSAT", disables the "Catalogo Nomina" choice and
    ''' selects index 1. First throws if no item has that description.
    ''' </summary>
    Public Sub CheckTypeImport()
        If CONFIGinfo.TypeImport.Equals("CATALOGOSAT") Then
            RadioGroupViewBy.Properties.Items.First(Function(x) x.Description = "Catalogo Nomina").Enabled = False
            RadioGroupViewBy.SelectedIndex = 1
        End If
    End Sub

    ''' <summary>
    ''' There is no busy check here. GetData clears the busy flag in its Finally.
    ''' </summary>
    Private Sub BarButtonItemConsultar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemConsultar.ItemClick
        GetData()
    End Sub

    Private Sub BarButtonItemExportar_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItemExportar.ItemClick
        Try
            If Not bEnableEvents Then Return
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            ' Counts the rows in the grid view, but the file is written from DtGrid.
            If GridViewReporte.RowCount > 0 Then
                Dim fileToSave As String = CLS_Excel.AskForExcelFileNameToSave2()

                ' Runs on a worker thread, so the Finally below clears the busy flag as soon as
                ' the thread starts.
                Dim ThreadSearch As New Threading.Thread(Sub() GetAndSaveDataByLimit(CallBack, DtGrid, fileToSave))
                CallBack.RunMethod(ThreadSearch)
            Else
                MessageBox.Show("No hay registro para exportar", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show($"BarButtonItemExportar_ItemClick: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Holds the chunk currently being written.
    ''' </summary>
    Private Shared dtAux As DataTable
    ''' <summary>
    ''' Writes dt in chunks of at most limit rows, one file per chunk. With 450000 rows, ContRows
    ''' takes the values 0, 200000 and 400000. That gives Name.xlsx, Name-Parte1.xlsx and
    ''' Name-Parte2.xlsx, with sheets named Name-Parte0 to Name-Parte2. With 200000 rows or fewer,
    ''' one file is saved to nameFile with a sheet named Name.
    ''' </summary>
    Private Shared Sub GetAndSaveDataByLimit(CallBack As CLS_BackgroundCallBack, dt As DataTable, nameFile As String)
        Try
            Dim fileInf As New IO.FileInfo(nameFile)
            Dim limit As Integer = 200000

            Dim newFileName = nameFile
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "LOADEXPORT", .MssgGral = "Procesando....", .MssgDet = "Iniciando Exportacion"})
            Dim Name As String = IO.Path.GetFileNameWithoutExtension(nameFile)
            ' Assigning Nothing to an Integer sets it to 0.
            DivisionNumber = Nothing


            ' With an empty table the loop body never runs, so no file is written, but FINISHED is
            ' still raised.
            For ContRows = 0 To dt.Rows.Count - 1 Step limit
                ' Slices all rows with Skip and Take. Because ContRows is always below the row
                ' count, the slice is never empty, so CopyToDataTable has rows to copy.
                dtAux = dt.Select().Skip(ContRows).Take(limit).CopyToDataTable
                dtAux.TableName = Name
                dt.TableName = Name

                ' pasara cuando numrows tengo mas de los estipulados a capturar
                If dt.Rows.Count > limit Then
                    dtAux.TableName = $"{Name}-Parte{DivisionNumber}"

                    If DivisionNumber > 0 Then
                        newFileName = IO.Path.Combine(fileInf.DirectoryName, $"{Name}-Parte{DivisionNumber}.xlsx")
                    Else
                        newFileName = IO.Path.Combine(fileInf.DirectoryName, $"{Name}.xlsx")
                    End If

                End If

                SaveExcel(dtAux, newFileName)
                dtAux.Dispose()
                dtAux = Nothing
                DivisionNumber += 1
            Next
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})
            ' Shown from the worker thread after FINISHED is raised.
            MessageBox.Show("Proceso finalizado")
        Catch ex As Exception
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = $"GetAndSaveDataByLimit: {ex.Message}"})
            ' ERROR shows the message and hides the splash. FINISHED then clears the busy flag.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})
        End Try
    End Sub

    ''' <summary>
    ''' Imports the table with a header row at the first cell, turns the used range into a table
    ''' with the built-in style cast from 9, and turns stripes off. The sheet name is cut to 31
    ''' characters, which is Excel's limit.
    ''' </summary>
    Private Shared Sub SaveExcel(dt As DataTable, FileName As String)
        Try
            Using workbook = New Workbook()

                Dim sheet = workbook.Worksheets(0)
                sheet.Name = If(dt.TableName.Length > 31, dt.TableName.Substring(0, 31), dt.TableName)
                sheet.Import(dt, True, 0, 0)

                Dim range = sheet.GetUsedRange()
                workbook.Worksheets(0).Tables.Add(range, True)
                Dim Tabla = sheet.Tables(0)

                Dim style = workbook.TableStyles(CType(9, BuiltInTableStyleId))
                Tabla.Style = style
                Tabla.ShowTableStyleRowStripes = False
                Tabla.ShowTableStyleColumnStripes = False

                workbook.SaveDocument(FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsx)
            End Using
            ' Forces a collection after each file so that each chunk's workbook memory is
            ' reclaimed before the next one.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
            ' The "SaveExcel:" prefix ends up inside the ERROR message raised by
            ' GetAndSaveDataByLimit.
            Throw New Exception($"SaveExcel: {ex.Message}")
        End Try
    End Sub

End Class
End Namespace
