' Reloads a series of catalogue tables, named like SATBancos, by fetching each catalogue's rows
' from its business object and writing them into the matching database table. GetCatalogueSAT
' walks the catalogues in a fixed order and, when asked, shows a DevExpress wait form whose
' caption names the catalogue being loaded. Each catalogue's data goes to SaveCatalogue, which
' empties the destination table, copies the usable rows into a table with the destination's
' structure, stamps bookkeeping columns, bulk inserts them and updates the folio. Any error is
' wrapped and rethrown, so one failure stops the catalogues after it while those already saved
' stay replaced.
Imports System.Windows.Forms

Namespace BusinessLayer
Public Class CLS_CatalogosSAT_BAL
    Property CallBack As PROCNASA.BackgroundTask.CLS_BackgroundCallBack

    ''' <summary>
    ''' Pass False to run with no UI, for example from a background process. Catalogues are saved
    ''' one after another, and each one is fully rewritten before the next is fetched.
    ''' </summary>
    Sub GetCatalogueSAT(Optional _Forms As Boolean = True)
        Try
            ' This form is never shown itself. It only serves as the owner passed to every
            ' ShowForm call.
            Dim f As New Form()

            Dim poBanco As New CLS_SATBancosBAL
            If _Forms Then
                ' ShowForm is called before each catalogue, and SetWaitFormDescription then
                ' changes the caption so the user sees which catalogue is loading.
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book Sat Bancos")
            End If
            ' GetData runs before SaveCatalogue is entered, so if fetching throws, the destination
            ' table has not been truncated yet.
            SaveCatalogue("SATBancos", poBanco.GetData())

            Dim poEstado As New CLS_SATEstadosBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book Sat Estados")
            End If
            SaveCatalogue("SATEstados", poEstado.GetData())

            Dim poOrigRecurso As New CLS_SATOrigenRecursoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatOrigenRecurso")
            End If
            SaveCatalogue("SATOrigenRecurso", poOrigRecurso.GetData())

            Dim poPeriodicidad As New CLS_SATPeriodicidadPagoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book Sat Periocidad")
            End If
            SaveCatalogue("SATPeriodicidadPago", poPeriodicidad.GetData())


            Dim poRegimenFiscal As New CLS_SATRegimenFiscalBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book Sat Tipo Regimen Fiscal")
            End If
            SaveCatalogue("SATRegimenFiscal", poRegimenFiscal.GetData())

            Dim poTipoContrato As New CLS_SATTipoContratoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoContrato")
            End If
            SaveCatalogue("SATTipoContrato", poTipoContrato.GetData())

            Dim poTipoDeduccion As New CLS_SATTipoDeduccionBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoDeducción")
            End If
            SaveCatalogue("SATTipoDeduccion", poTipoDeduccion.GetData())

            Dim poTipoHoras As New CLS_SATTipoHorasBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoTipoHoras")
            End If
            SaveCatalogue("SATTipoHoras", poTipoHoras.GetData())

            Dim psTipoIncapacidad As New CLS_SATTipoIncapacidadBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoIncapaciodad")
            End If
            SaveCatalogue("SATTipoIncapacidad", psTipoIncapacidad.GetData())

            Dim psTipoJornada As New CLS_SATTipoJornadaBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoJornada")
            End If
            SaveCatalogue("SATTipoJornada", psTipoJornada.GetData())

            Dim psTipoNomina As New CLS_SATTipoNominaBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoNomina")
            End If
            SaveCatalogue("SATTipoNomina", psTipoNomina.GetData())

            Dim psTipoOtroPago As New CLS_SATTipoOtroPagoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoOtropago")
            End If
            SaveCatalogue("SATTipoOtroPago", psTipoOtroPago.GetData())

            Dim psTipoPercepcion As New CLS_SATTipoPercepcionBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoPercepcion")
            End If
            SaveCatalogue("SATTipoPercepcion", psTipoPercepcion.GetData())

            Dim psTipoRegimen As New CLS_SATTipoRegimenBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoRegimen")
            End If
            SaveCatalogue("SATTipoRegimen", psTipoRegimen.GetData())

            Dim psRiesgoPuesto As New CLS_SATRiesgoPuestoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatRiesgoPuesto")
            End If
            SaveCatalogue("SATRiesgoPuesto", psRiesgoPuesto.GetData())

            ' This catalogue comes from a different namespace and is saved under a table name
            ' without the SAT prefix.
            Dim psMotivoCancelacion As New Facturak.Business.CLS_CFDIMotivoCancelacionBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(f, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatRiesgoPuesto")
            End If
            SaveCatalogue("MotivoCancelacion", psMotivoCancelacion.GetData())

            ' The wait form is closed here on success and in the Catch block on failure, so it is
            ' not left open either way.
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()
            End If
        Catch ex As Exception
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)
            End If
            ' Only the original message text goes into the new exception, prefixed with the method
            ' name.
            Throw New Exception(String.Format("GetCatalogueSAT:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 when every step succeeds. It never returns any other value, because every failure
    ''' is rethrown as an exception whose message includes the table name.
    ''' </summary>
    Function SaveCatalogue(BookName As String, TableTMP As DataTable) As Integer
        Try
            Dim _DAL As New DataLayer.CLS_CatalogosSAT_DAL

            ' The book id is looked up by table name through the system connection string and is
            ' stamped into CVE_BLOQ on every inserted row.
            Dim _BookID = (New COREFoundation.eBOOK.DataLayer.CLS_MAESTRA() With {.ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString}).GetBookIdbyTableName(BookName)
            ' Today's date at midnight, kept as a date (no text, so no culture is involved), is
            ' written to every row as FHA_ALTA.
            Dim FhaAlta As Date = Date.Today

            ' The table is emptied before the new rows are built and inserted. If anything after
            ' this step throws, the table remains empty until a later successful run.
            _DAL.TruncateTable(BookName)

            ' GetStructure supplies an empty table shaped like the destination. New rows created
            ' from it accept only the destination's column names.
            Dim tdx As DataTable = _DAL.GetStructure(BookName)
            ' NUM_DOC counts only the rows that are kept. For source rows A, one with a blank
            ' Clave, and C, the result is A=1 and C=2.
            Dim numDB As Integer = 1

            For Each RowTMP As DataRow In TableTMP.Rows
                ' Rows whose Clave is null or empty are dropped entirely and do not use up a
                ' NUM_DOC number.
                If Not HasEmptyClave(RowTMP) Then
                    Dim rwDB As DataRow = tdx.NewRow

                    ' The bookkeeping columns are filled first. A source column with the same name
                    ' and a non-empty value is copied afterwards and overwrites it.
                    rwDB("CVE_BLOQ") = _BookID
                    rwDB("NUM_DOC") = numDB
                    rwDB("FHA_ALTA") = FhaAlta
                    rwDB("USUARIO") = PROCNASA.GLOBAL.gUsuario.Login

                    For Each cl As DataColumn In RowTMP.Table.Columns
                        ' Columns are matched by name, so a source column missing from the
                        ' destination structure makes the indexer throw, and the whole save fails.
                        ' Null or empty source values are skipped, and the destination column
                        ' keeps its default.
                        If Not IsDBNull(RowTMP.Item(cl.ColumnName)) AndAlso Not String.IsNullOrEmpty(RowTMP.Item(cl.ColumnName)) Then rwDB(cl.ColumnName) = RowTMP.Item(cl.ColumnName)
                    Next

                    tdx.Rows.Add(rwDB)
                    numDB += 1
                End If
            Next

            ' All rows are inserted in one bulk call. The same filled table is then handed to
            ' UpdateFolio.
            _DAL.BulkIns(BookName, tdx)

            _DAL.UpdateFolio(BookName, tdx)

            Return 1
        Catch ex As Exception
            ' The message is written to the console before being rethrown, so it also shows up
            ' when no caller displays it.
            Dim msgError As String = String.Format("Catalogos.Save {0}: {1}", BookName, ex.Message)
            Console.WriteLine(msgError)
            Throw New Exception(msgError)
        End Try
    End Function


    ''' <summary>
    ''' Returns True only when the row's table has a Clave column and that value is DBNull or an
    ''' empty string. Tables without a Clave column keep every row.
    ''' </summary>
    Private Function HasEmptyClave(rw As DataRow) As Boolean
        If rw.Table.Columns.Contains("Clave") Then
            If IsDBNull(rw.Item("Clave")) OrElse String.IsNullOrEmpty(rw.Item("Clave")) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Renumbers NUM_DOC in place as 1, 2, 3 and so on, following the current row order, and
    ''' returns the same table instance. The table must contain a NUM_DOC column.
    ''' </summary>
    Function SetNumDoc(td As DataTable) As DataTable
        Dim num As Integer = 1
        For Each rw As DataRow In td.Rows
            rw.Item("NUM_DOC") = num
            num += 1
        Next

        Return td
    End Function
End Class
End Namespace
