' Reloads a fixed series of SAT catalogue books, replacing each book's rows with data supplied by
' a matching business-layer object. GetCatalogueSAT walks the catalogues in a set order,
' optionally updating a DevExpress wait form before each one, and hands every resulting DataTable
' to SaveCatalogue. SaveCatalogue empties the named table, stamps each incoming row with the book
' id, a running document number, today's date and the current user's login, then bulk-inserts the
' rows and updates the folio. Failures are rethrown as new exceptions whose message gains a prefix
' naming the step. SetNumDoc separately renumbers NUM_DOC on an existing table.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.CoreFoundation

Namespace BusinessLayer
Public Class CLS_CatalogosSAT_BAL
    ''' <summary>
    ''' Passing False runs the whole load with no wait form, for callers without a UI. Catalogues
    ''' load one after another, and the first failure stops the sequence: books already saved keep
    ''' their new rows and later books are left untouched. Only the message text survives the
    ''' rethrow, so a failure in the first book reads "GetCatalogueSAT:Catalogos.Save SATBancos: "
    ''' followed by the original message.
    ''' </summary>
    Public Sub GetCatalogueSAT(Optional _Forms As Boolean = True)
        Try
            ' Serves only as the owner passed to ShowForm; it is never shown itself.
            Dim form As New Windows.Forms.Form()

            Dim TBancosSAT As New CLS_SATBancosBAL
            If _Forms Then
                ' The same ShowForm call is repeated before every catalogue, followed by a new
                ' description, so the wait form names the book that is currently loading.
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book Sat Bancos")
            End If
            SaveCatalogue("SATBancos", TBancosSAT.GetData())

            Dim TEstadosSAT As New CLS_SATEstadosBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book Sat Estados")
            End If
            SaveCatalogue("SATEstados", TEstadosSAT.GetData())

            Dim TOrigenRecursosSAT As New CLS_SATOrigenRecursoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatOrigenRecurso")
            End If
            SaveCatalogue("SATOrigenRecurso", TOrigenRecursosSAT.GetData())

            Dim TPeriodicidaSAT As New CLS_SATPeriodicidadPagoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book Sat Periocidad")
            End If
            SaveCatalogue("SATPeriodicidadPago", TPeriodicidaSAT.GetData())

            Dim TRegimenFiscal As New CLS_SATRegimenFiscalBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book Sat Tipo Regimen Fiscal")
            End If
            SaveCatalogue("SATRegimenFiscal", TRegimenFiscal.GetData())

            Dim TTipoContratoSAT As New CLS_SATTipoContratoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoContrato")
            End If
            SaveCatalogue("SATTipoContrato", TTipoContratoSAT.GetData())

            Dim TTipoDeduccionSAT As New CLS_SATTipoDeduccionBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoDeducción")
            End If
            SaveCatalogue("SATTipoDeduccion", TTipoDeduccionSAT.GetData())

            Dim TTipoHorasSAT As New CLS_SATTipoHorasBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoTipoHoras")
            End If
            SaveCatalogue("SATTipoHoras", TTipoHorasSAT.GetData())

            Dim TTipoIncapaciodadSAT As New CLS_SATTipoIncapacidadBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoIncapaciodad")
            End If
            SaveCatalogue("SATTipoIncapacidad", TTipoIncapaciodadSAT.GetData())

            Dim TTipoJornadaSAT As New CLS_SATTipoJornadaBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoJornada")
            End If
            SaveCatalogue("SATTipoJornada", TTipoJornadaSAT.GetData())

            Dim TTipoNominaSAT As New CLS_SATTipoNominaBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoNomina")
            End If
            SaveCatalogue("SATTipoNomina", TTipoNominaSAT.GetData())

            Dim TTipoOtropagoSAT As New CLS_SATTipoOtroPagoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoOtropago")
            End If
            SaveCatalogue("SATTipoOtroPago", TTipoOtropagoSAT.GetData())
            ' This extra step follows SaveCatalogue for SATTipoOtroPago and is given to no other
            ' catalogue in the sequence.
            TTipoOtropagoSAT.VerifyData()

            Dim TTipoPercepcionSAT As New CLS_SATTipoPercepcionBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoPercepcion")
            End If
            SaveCatalogue("SATTipoPercepcion", TTipoPercepcionSAT.GetData())

            Dim TTipoRegimenSAT As New CLS_SATTipoRegimenBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatTipoRegimen")
            End If
            SaveCatalogue("SATTipoRegimen", TTipoRegimenSAT.GetData())

            Dim TRiesgoPuestoSAT As New CLS_SATRiesgoPuestoBAL
            If _Forms Then
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowForm(form, GetType(WinForms.WaitForm1), True, True, False)
                DevExpress.XtraSplashScreen.SplashScreenManager.Default.SetWaitFormDescription("Cargando información en Book SatRiesgoPuesto")
                ' The wait form closes here, before the SATRiesgoPuesto save, so the last
                ' catalogue loads with no form on screen.
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm()
            End If
            SaveCatalogue("SATRiesgoPuesto", TRiesgoPuestoSAT.GetData())

        Catch ex As Exception
            ' Closes the wait form only when one may have been opened, so the error does not leave
            ' it hanging.
            If _Forms Then DevExpress.XtraSplashScreen.SplashScreenManager.CloseForm(False)
            Throw New Exception(String.Format("GetCatalogueSAT:{0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Returns 1 on success; every failure throws instead, so 1 is the only value a caller can
    ''' receive.
    ''' </summary>
    Public Function SaveCatalogue(BookName As String, TableTMP As DataTable) As Integer
        Try
            Dim bl = New DataLayer.CLS_CatalogosSAT_DAL()
            Dim dalMAESTRA As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {
                .ConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            }

            ' The book id comes from the master data layer using the system connection string; the
            ' same id is written to every row of this book.
            Dim CVE_BLOQ = dalMAESTRA.GetBookIdbyTableName(BookName)
            ' Today's date at midnight, kept as a date (no text, so no culture is involved). This
            ' happens before truncation.
            Dim FHA_ALTA As Date = Date.Today

            ' Truncation comes before the rows are rebuilt, so a later failure in the copy, bulk
            ' insert or folio update leaves the book without its previous rows, and nothing here
            ' restores them.
            bl.TruncateTable(BookName)
            Dim td = bl.GetStructure(BookName)
            Dim num_doc As Integer = 1
            ' Rows are numbered in source order starting at 1: a three-row source gets NUM_DOC 1,
            ' 2 and 3. An empty source still truncates the book and inserts nothing.
            For Each r As DataRow In TableTMP.Rows
                Dim tr = td.NewRow
                tr("CVE_BLOQ") = CVE_BLOQ
                tr("NUM_DOC") = num_doc
                tr("FHA_ALTA") = FHA_ALTA
                tr("USUARIO") = gUsuario.Login
                ' Every source column is copied by name, so the target structure must contain each
                ' one, or the DataRow indexer throws. Because the copy runs after the four fixed
                ' fields are set, a source column named CVE_BLOQ, NUM_DOC, FHA_ALTA or USUARIO
                ' overwrites that field.
                For Each c As DataColumn In r.Table.Columns
                    tr(c.ColumnName) = r(c.ColumnName)
                Next
                td.Rows.Add(tr)
                num_doc += 1
            Next
            ' The folio update receives the same table as the bulk insert and runs only after the
            ' insert has succeeded.
            bl.BulkIns(BookName, td)
            bl.UpdateFolio(BookName, td)
            Return 1
        Catch ex As Exception
            ' The message names the book, is written to the console and then thrown; the outer
            ' caller adds its own prefix on top of it.
            Dim msg = String.Format("Catalogos.Save {0}: {1}", BookName, ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
        End Try
    End Function

    ''' <summary>
    ''' Renumbers NUM_DOC in place from 1 in row order and returns the same table instance. The
    ''' table must have a NUM_DOC column, and an empty table comes back unchanged.
    ''' </summary>
    Public Function SetNumDoc(td As DataTable) As DataTable

        Dim nDoc As Integer = 1
        For Each tr As DataRow In td.Rows()
            tr("NUM_DOC") = nDoc
            nDoc += 1
        Next

        Return td
    End Function

End Class
End Namespace
