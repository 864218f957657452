' Turns the rows of a payroll header table into Nomina 1.2 receipt entities and stamps them, one
' submission per payroll key. Keys come from GetClaveNomina. The rows of each key are selected and
' walked in order, and each accepted row adds its concepts to the receipt of its RFC. A 014
' perception and a 006 deduction are split between a main entity and a copied second one. After
' the last row of a key, CalcularTotales, CreateCfdWithLorvavexLibrary2 and SendRecibo2Guardata
' run, and the outcome goes back to the rows, to m_ReciboDAL and to the run log. Counters kept
' across keys decide the closing log update and the return value.
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Math

Imports CFDLib
Imports CFDLib.Entities.Complementos

Imports LORVAVEX.MINETRA.CoreFoundation

Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.EntityLayer
Imports DevExpress
Imports DevExpress.XtraSplashScreen

Namespace BusinessLayer


    Partial Public Class CLS_ReciboBAL

        ''' <summary>
        ''' Builds and stamps one payroll submission per ClaveNomina in HeaderTable. It writes each
        ''' row's status back to the table and to the receipt store, and it updates the run log. It
        ''' returns 1 when every row was visited and the log has an id, otherwise 0.
        ''' </summary>
        Public Function GenerarReciboNomina12(ByRef SplashScreen As SplashScreenManager,
                                            ByRef BookDataSet As eBook.BusinessLayer.CLS_BookDataset, Optional ShowSplashScreen As Boolean = True) As Integer
            ' An exception raised anywhere below reaches the Catch at the end and is rethrown, and
            ' that includes conversion errors from badly typed column values. Exceptions from the
            ' stamping call itself are the one case handled in place: an inner Try catches them
            ' for each key, so one failed key does not stop the keys after it.
            Try

                ' An empty or missing HeaderTable skips everything. No log entity is loaded or
                ' saved, and the method falls through to return 0. The row-count test also guards
                ' the read of Rows(0) just below, which would throw on an empty table.
                If BookDataSet.HeaderTable Is Nothing = False AndAlso
                   BookDataSet.HeaderTable.Rows.Count > 0 Then

                    ' gBitacoraBal loads and saves the run log. The same instance serves the save
                    ' after each key inside the loop and the closing save after all keys.
                    Dim gBitacoraBal As New CLS_BitacoraBAL
                    ' This empty entity is replaced by the result of GetentityObject once the id
                    ' has been read, so it only gives gBitacoraInfo a starting value.
                    Dim gBitacoraInfo As New EntityLayer.CLS_BitacoraInfo

                    ' cont counts keys whose stamping call finished without an exception. It is
                    ' written to NumRecinosGenerados after each key and compared with
                    ' claves.Length when the Completo flag is set at the end.
                    Dim cont As Integer = 0
                    ' Procesado holds the current row's Procesado column as an integer. Only a
                    ' value of 0 lets the row be built into a receipt.
                    Dim Procesado As Integer = 0
                    ' These two are declared once for the whole run, not once per key. A value can
                    ' therefore carry over from the last row of one key into the first row of the
                    ' next key when that row's column is blank.
                    Dim StrTipoMovimiento As String = ""
                    ' strLaborSemestre receives the row's ClaveNomina text. It is the value passed
                    ' to IsValid2Continue in the acceptance test.
                    Dim strLaborSemestre As String = ""
                    ' The id is passed to GetentityObject. When it is greater than 0, it also
                    ' allows the closing log update after all keys are done.
                    Dim intIdBitacora As Integer = 0
                    ' recibosCount grows by one for every selected row visited, across all keys,
                    ' whether the row is accepted or rejected.
                    Dim recibosCount As Integer = 0
                    ' recibosNoCompletados counts keys whose stamping call threw. Its only use is
                    ' as an argument to SetTiempoRestante, and it does not affect the return value
                    ' or the log.
                    Dim recibosNoCompletados As Integer = 0

                    ' When IdBitacora is missing or blank, intIdBitacora stays 0 and the closing
                    ' log update at the end is skipped.
                    If IsDBNull(BookDataSet.HeaderTable.Rows(0)("IdBitacora")) = False AndAlso
                         String.IsNullOrWhiteSpace(CType(BookDataSet.HeaderTable.Rows(0)("IdBitacora"), String)) = False Then
                        ' CInt converts the column value, and text that is not a number makes it
                        ' throw, which the outer Catch then rethrows. Only the first header row is
                        ' read for the id. Ids in later rows are ignored.
                        intIdBitacora = CInt(BookDataSet.HeaderTable.Rows(0)("IdBitacora"))
                    End If

                    ' The log entity is fetched even when intIdBitacora is 0. It is then changed
                    ' in memory and saved after each key that reaches the stamping block, and
                    ' saved once more at the end of a complete run.
                    gBitacoraInfo = gBitacoraBal.GetentityObject(intIdBitacora)

                    ' Each element of claves drives one Select over HeaderTable, so the table is
                    ' scanned once per key. The order of the keys sets the order in which
                    ' submissions are built and stamped.
                    Dim claves As String() = GetClaveNomina(BookDataSet.HeaderTable)
                    Dim StrClaveNomina As String

                    ' opInfo carries the data handed to the stamping call together with the
                    ' receipt list. GetOperationInfo rebuilds it from the row whenever the RFC
                    ' changes, so the call at the end of a key uses the data of the last RFC seen
                    ' in that key.
                    Dim opInfo As Facturak.CLS_OperacionInfo

                    ' Each pass handles one payroll key from start to finish: its rows are built,
                    ' stamped together and given the same status. The key may be Nothing, which
                    ' the Select below matches as an empty key.
                    For Each StrClaveNomina In claves
                        ' Because opInfo is replaced at the start of each key, the RFC test below
                        ' compares the key's first accepted row with a fresh object and not with
                        ' the previous key's receiver.
                        opInfo = New Facturak.CLS_OperacionInfo


                        ' Single quotes in the key are doubled so that DataTable.Select keeps them
                        ' inside the string literal. A Nothing key is matched as an empty string.
                        Dim dtOnlySelectByClaveNomina As DataRow() = BookDataSet.HeaderTable.Select(String.Format("{0} = '{1}' ", "ClaveNomina", If(StrClaveNomina, "").Replace("'", "''")), "ClaveNomina", DataViewRowState.CurrentRows)
                        ' cfds is rebuilt for each key and holds at most two entries, Cfd and
                        ' cfdComplement.
                        Dim cfds As New List(Of CFDLib.Entities.Complementos.Nomina12.NominaEntity)
                        ' The current selected row. When the stamping call fails, this is also the
                        ' row that first receives the error text in the Catch below.
                        Dim dtDeduccionesPercepcionesRow As DataRow

                        ' Cfd is the main receipt for the current RFC. cfdComplement takes the 014
                        ' or 006 concept that cannot share a receipt with its counterpart. Both
                        ' are replaced when the RFC changes.
                        Dim Cfd As CFDLib.Entities.Complementos.Nomina12.NominaEntity
                        Dim cfdComplement As CFDLib.Entities.Complementos.Nomina12.NominaEntity

                        ' These Doubles are used only for the zero-amount test on P and S rows.
                        ' They are reset for each perception row, so no amount carries over from
                        ' one row to the next.
                        Dim ImporteExento, ImporteGravado As Double
                        ImporteExento = 0
                        ImporteGravado = 0
                        ' i counts only the rows of this key that pass the check below. See the
                        ' finishing test further down.
                        Dim i As Integer = 0

                        ' These first instances mean Cfd and cfdComplement are never Nothing when
                        ' a concept handler or the finishing test reads them, even before any RFC
                        ' change has replaced them.
                        Cfd = New CFDLib.Entities.Complementos.Nomina12.NominaEntity
                        cfdComplement = New CFDLib.Entities.Complementos.Nomina12.NominaEntity
                        ' The sort column of the Select is ClaveNomina, which is the same in every
                        ' selected row, so it does not group rows by RFC. Rows of one RFC land in
                        ' the same receipt only when they come back next to each other.
                        For Each dtDeduccionesPercepcionesRow In dtOnlySelectByClaveNomina

                            ' Keeps the form responsive while the long row loop runs.
                            System.Windows.Forms.Application.DoEvents()

                            ' This counts every row visited, processed or not. The total is
                            ' compared with the HeaderTable row count at the end.
                            recibosCount = recibosCount + 1

                            ' A DBNull Procesado counts as 0, that is, as not yet processed.
                            If IsDBNull(dtDeduccionesPercepcionesRow("Procesado")) Then
                                Procesado = 0
                            Else
                                ' CInt accepts a number or numeric text. Any other text throws and
                                ' ends the whole run through the outer Catch.
                                Procesado = CInt(dtDeduccionesPercepcionesRow("Procesado"))
                            End If

                            ' StrTipoMovimiento and strLaborSemestre are declared outside the row
                            ' loop. A row whose column is blank therefore keeps the previous row's
                            ' value.
                            If IsDBNull(dtDeduccionesPercepcionesRow("TipoMovimiento")) = False AndAlso
                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoMovimiento"), String)) = False Then
                                ' The raw text is kept untrimmed. Trimming and upper-casing happen
                                ' only in the Select Case that dispatches the row, so the
                                ' acceptance test sees the untrimmed value.
                                StrTipoMovimiento = CType(dtDeduccionesPercepcionesRow("TipoMovimiento"), String)
                            End If

                            If IsDBNull(dtDeduccionesPercepcionesRow("ClaveNomina")) = False AndAlso
                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ClaveNomina"), String)) = False Then
                                ' The rows were selected by ClaveNomina, so this value normally
                                ' equals the current key. A key made only of spaces is the
                                ' exception: it leaves the earlier value in place.
                                strLaborSemestre = CType(dtDeduccionesPercepcionesRow("ClaveNomina"), String)
                            End If


                            ' Rows that fail this check fall through to the ElseIf below and are
                            ' not built into a receipt.
                            If Procesado = 0 AndAlso
                                String.IsNullOrWhiteSpace(StrTipoMovimiento) = False AndAlso
                                String.IsNullOrWhiteSpace(strLaborSemestre) = False AndAlso
                                CLS_ReciboBAL.IsValid2Continue(strLaborSemestre) Then

                                ' This is a working status for the row. It is overwritten with
                                ' "OK" or the error text when the key's stamping result is written
                                ' back.
                                dtDeduccionesPercepcionesRow("ErrorMessage") = "Procesando..."

                                ' Pending window messages are processed again right after the
                                ' working status is written and before the slower receipt building
                                ' starts.
                                System.Windows.Forms.Application.DoEvents()


                                ' Progress is reported once for each accepted row, before that
                                ' row's concepts are added.
                                If ShowSplashScreen Then
                                    ' cont is passed as text, together with the full key list and
                                    ' the count of failed keys, and SplashScreen is passed through
                                    ' as the caller gave it.
                                    CLS_ReciboBAL.SetTiempoRestante(SplashScreen, claves, CType(cont, String), recibosNoCompletados)
                                End If

                                ' Consecutive rows with the same RFC add their concepts to the
                                ' same Cfd. A different RFC starts a fresh Cfd and cfdComplement
                                ' from this row's header columns, so header data is read only from
                                ' the first row of each run of equal RFCs.
                                If opInfo.Receptor.Rfc <> dtDeduccionesPercepcionesRow("RFC") Then

                                    'Nuevo Comprobante

                                    opInfo = GetOperationInfo(dtDeduccionesPercepcionesRow)

                                    ' From here on every concept of this key goes to these new
                                    ' entities, until the RFC changes again.
                                    Cfd = New CFDLib.Entities.Complementos.Nomina12.NominaEntity
                                    cfdComplement = New CFDLib.Entities.Complementos.Nomina12.NominaEntity

                                    ' Each header field below is set only from a non-blank column.
                                    ' A blank or DBNull column leaves the field at the value the
                                    ' new entity started with.
                                    With Cfd
                                        ' The version is fixed to "1.2" for every receipt built
                                        ' here, whatever the row contains.
                                        .Version = "1.2"

                                        If IsDBNull(dtDeduccionesPercepcionesRow("TipoNomina")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoNomina"), String)) = False Then
                                            ' TipoNomina is trimmed, so a column value of "E "
                                            ' still matches the "E" test that decides
                                            ' PeriodicidadPago further down.
                                            .TipoNomina = dtDeduccionesPercepcionesRow("TipoNomina").ToString.Trim
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("FechaPago")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("FechaPago"), String)) = False Then
                                            ' The column is turned into text before
                                            ' ParceDateNomina sees it. A DateTime column therefore
                                            ' arrives in the current culture's date format and not
                                            ' in a fixed one.
                                            .FechaPago = ParceDateNomina(dtDeduccionesPercepcionesRow("FechaPago").ToString)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("FechaInicialPago")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("FechaInicialPago"), String)) = False Then
                                            ' The start date follows the same text-then-parse path
                                            ' as FechaPago. The start and end dates are not
                                            ' compared with each other here.
                                            .FechaInicialPago = ParceDateNomina(dtDeduccionesPercepcionesRow("FechaInicialPago").ToString)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("FechaFinalPago")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("FechaFinalPago"), String)) = False Then
                                            .FechaFinalPago = ParceDateNomina(dtDeduccionesPercepcionesRow("FechaFinalPago").ToString)
                                        End If


                                        If IsDBNull(dtDeduccionesPercepcionesRow("NumDiasPagados")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("NumDiasPagados"), String)) = False Then
                                            ' CType to Decimal converts a numeric column directly
                                            ' and parses text with the current culture. Text such
                                            ' as "1,5" can therefore give a different number under
                                            ' different regional settings.
                                            .NumDiasPagados = CType(dtDeduccionesPercepcionesRow("NumDiasPagados"), Decimal)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("Total")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Total"), String)) = False Then
                                            ' Total is taken from the row as given.
                                            ' CalcularTotales runs on the entity later, when the
                                            ' key is finished.
                                            .Total = CType(dtDeduccionesPercepcionesRow("Total"), Decimal)
                                        End If

                                        ' Emisor is created for every new receipt, even when none
                                        ' of its columns has a value.
                                        .Emisor = New CFDLib.Entities.Complementos.Nomina12.EmisorEntity
                                        If IsDBNull(dtDeduccionesPercepcionesRow("EmisorCurp")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("EmisorCurp"), String)) = False Then
                                            .Emisor.Curp = dtDeduccionesPercepcionesRow("EmisorCurp").ToString.Trim
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("RegistroPatronal")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("RegistroPatronal"), String)) = False Then
                                            .Emisor.RegistroPatronal = dtDeduccionesPercepcionesRow("RegistroPatronal").ToString.Trim
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("RfcPatronOrigen")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("RfcPatronOrigen"), String)) = False Then
                                            .Emisor.RfcPatronOrigen = dtDeduccionesPercepcionesRow("RfcPatronOrigen").ToString.Trim
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("OrigenRecurso")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OrigenRecurso"), String)) = False Then

                                            ' The SNCF block is created only when OrigenRecurso is
                                            ' present. MontoRecursoPropio on its own is ignored.
                                            .Emisor.EntidadSNCF = New CFDLib.Entities.Complementos.Nomina12.EntidadSNCFEntity

                                            If IsDBNull(dtDeduccionesPercepcionesRow("OrigenRecurso")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OrigenRecurso"), String)) = False Then
                                                .Emisor.EntidadSNCF.OrigenRecurso = dtDeduccionesPercepcionesRow("OrigenRecurso").ToString.Trim
                                            End If

                                            If IsDBNull(dtDeduccionesPercepcionesRow("MontoRecursoPropio")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("MontoRecursoPropio"), String)) = False Then
                                                ' CType from String to Decimal follows the current
                                                ' culture's number format.
                                                .Emisor.EntidadSNCF.MontoRecursoPropio = CType(dtDeduccionesPercepcionesRow("MontoRecursoPropio").ToString.Trim, Decimal)
                                            End If
                                        End If

                                        ' Like Emisor, Receptor always exists on a new receipt.
                                        ' The fields below stay at their defaults when their
                                        ' columns are blank.
                                        .Receptor = New CFDLib.Entities.Complementos.Nomina12.ReceptorEntity
                                        If IsDBNull(dtDeduccionesPercepcionesRow("CURP")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("CURP"), String)) = False Then
                                            .Receptor.Curp = dtDeduccionesPercepcionesRow("CURP").ToString.Trim
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("NumSeguridadSocial")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("NumSeguridadSocial"), String)) = False Then
                                            .Receptor.NumSeguridadSocial = dtDeduccionesPercepcionesRow("NumSeguridadSocial").ToString.Trim
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("FechaInicioRelLaboral")) = False AndAlso
                                             String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("FechaInicioRelLaboral"), String)) = False Then
                                            ' IIf evaluates both branches. CLS_DateTime.ParseExact
                                            ' is therefore called with the column value even when
                                            ' it already holds a DateTime, and the parsed result
                                            ' is then discarded.
                                            .Receptor.FechaInicioRelLaboral = IIf(GetType(DateTime).Equals(dtDeduccionesPercepcionesRow("FechaInicioRelLaboral").GetType), dtDeduccionesPercepcionesRow("FechaInicioRelLaboral"), CLS_DateTime.ParseExact(dtDeduccionesPercepcionesRow("FechaInicioRelLaboral")))
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("Antiguedad")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Antiguedad"), String)) = False Then
                                            ' Antiguedad is copied as text, with no trimming and
                                            ' no reformatting.
                                            .Receptor.Antigüedad = CType(dtDeduccionesPercepcionesRow("Antiguedad"), String)
                                        End If


                                        If IsDBNull(dtDeduccionesPercepcionesRow("TipoContrato")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoContrato"), String)) = False Then
                                            ' TipoContrato and TipoJornada go to AjustaCaracteres
                                            ' untrimmed, with 2 as the second argument.
                                            ' TipoRegimen, RiesgoPuesto, PeriodicidadPago and
                                            ' Banco are trimmed first.
                                            .Receptor.TipoContrato = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoContrato").ToString, 2)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("Sindicalizado")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Sindicalizado"), String)) = False Then
                                            ' The text of Sindicalizado is passed to AjustaSiNo,
                                            ' and its result is stored as it comes back.
                                            .Receptor.Sindicalizado = CLS_ReciboBAL.AjustaSiNo(dtDeduccionesPercepcionesRow("Sindicalizado").ToString)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("TipoJornada")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoJornada"), String)) = False Then
                                            .Receptor.TipoJornada = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoJornada").ToString, 2)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("TipoRegimen")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoRegimen"), String)) = False Then
                                            .Receptor.TipoRegimen = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoRegimen").ToString.Trim, 2)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("NumEmpleado")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("NumEmpleado"), String)) = False Then
                                            .Receptor.NumEmpleado = dtDeduccionesPercepcionesRow("NumEmpleado").ToString.Trim
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("Departamento")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Departamento"), String)) = False Then
                                            ' Runs of whitespace collapse to one space, so "Area
                                            ' de  Ventas" becomes "Area de Ventas". Puesto and
                                            ' Concepto are treated the same way.
                                            .Receptor.Departamento = Regex.Replace(dtDeduccionesPercepcionesRow("Departamento").ToString.Trim, "\s+", " ")

                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("Puesto")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Puesto"), String)) = False Then
                                            .Receptor.Puesto = Regex.Replace(dtDeduccionesPercepcionesRow("Puesto").ToString.Trim, "\s+", " ")
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("RiesgoPuesto")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("RiesgoPuesto"), String)) = False Then
                                            ' RiesgoPuesto is passed with 1, unlike the 2 used for
                                            ' the other two-character catalogue fields and the 3
                                            ' used for Banco.
                                            .Receptor.RiesgoPuesto = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("RiesgoPuesto").ToString.Trim, 1)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("PeriodicidadPago")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("PeriodicidadPago"), String)) = False Then

                                            ' This must stay after .TipoNomina is assigned.
                                            ' Payroll type "E" always gets PeriodicidadPago "99",
                                            ' whatever the row holds.
                                            .Receptor.PeriodicidadPago = IIf(.TipoNomina <> "E", CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("PeriodicidadPago").ToString.Trim, 2), "99")

                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("Banco")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Banco"), String)) = False Then

                                            ' Banco is set here, but it may be cleared a few steps
                                            ' below when the account turns out to have 18
                                            ' characters.
                                            .Receptor.Banco = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("Banco").ToString.Trim, 3)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("CLABE")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("CLABE"), String)) = False Then
                                            ' The CLABE column is stored in CuentaBancaria,
                                            ' because there is no separate field for it on the
                                            ' receiver.
                                            .Receptor.CuentaBancaria = dtDeduccionesPercepcionesRow("CLABE").ToString.Trim

                                        End If

                                        ' When both columns are filled, CuentaBancaria overrides
                                        ' the CLABE value set above.
                                        If IsDBNull(dtDeduccionesPercepcionesRow("CuentaBancaria")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("CuentaBancaria"), String)) = False Then
                                            .Receptor.CuentaBancaria = dtDeduccionesPercepcionesRow("CuentaBancaria").ToString.Trim

                                        End If

                                        ' An 18-character account clears Banco, even a value taken
                                        ' from the Banco column. Shorter accounts keep it.
                                        If String.IsNullOrEmpty(.Receptor.CuentaBancaria) = False AndAlso
                                            .Receptor.CuentaBancaria.Length = 18 Then
                                            .Receptor.Banco = ""
                                        End If


                                        If IsDBNull(dtDeduccionesPercepcionesRow("SalarioBaseCotApor")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("SalarioBaseCotApor"), String)) = False Then
                                            .Receptor.SalarioBaseCotApor = CType(dtDeduccionesPercepcionesRow("SalarioBaseCotApor"), Decimal)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("SalarioDiarioIntegrado")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("SalarioDiarioIntegrado"), String)) = False Then

                                            .Receptor.SalarioDiarioIntegrado = CType(dtDeduccionesPercepcionesRow("SalarioDiarioIntegrado"), Decimal)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("ClaveEntFed")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ClaveEntFed"), String)) = False Then
                                            ' ClaveEntFed is converted to text but not trimmed,
                                            ' unlike most other receiver fields.
                                            .Receptor.ClaveEntFed = CType(dtDeduccionesPercepcionesRow("ClaveEntFed"), String)
                                        End If

                                        If IsDBNull(dtDeduccionesPercepcionesRow("SubRFCLabora")) = False AndAlso
                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("SubRFCLabora"), String)) = False Then

                                            ' The list is created only when SubRFCLabora has text.
                                            ' A receipt without that column keeps
                                            ' SubContrataciones at whatever value the new entity
                                            ' started with.
                                            .Receptor.SubContrataciones = New List(Of CFDLib.Entities.Complementos.Nomina12.SubContratacionEntity)

                                            ' Only the whole column is trimmed before the split.
                                            ' "AAA | BBB" therefore gives "AAA " and " BBB", each
                                            ' keeping its inner space.
                                            Dim SubRFCLabora = dtDeduccionesPercepcionesRow("SubRFCLabora").ToString.Trim().Split("|"c)
                                            ' SubRFCLabora and SubPorcentajeTiempo are parallel
                                            ' lists, split on "|" and paired by position. Entries
                                            ' past the end of the shorter list are dropped. A
                                            ' DBNull SubPorcentajeTiempo becomes a single empty
                                            ' entry, so only the first RFC is kept, with
                                            ' PorcentajeTiempo 0.
                                            Dim SubPorcentajeTiempo = dtDeduccionesPercepcionesRow("SubPorcentajeTiempo").ToString.Trim().Split("|"c)
                                            If SubRFCLabora IsNot Nothing Then
                                                If SubRFCLabora.Length > 0 Then
                                                    If SubPorcentajeTiempo IsNot Nothing Then
                                                        If SubPorcentajeTiempo.Length > 0 Then

                                                            For j = 0 To SubRFCLabora.Length - 1

                                                                Dim NewSubContratacion As New CFDLib.Entities.Complementos.Nomina12.SubContratacionEntity

                                                                If SubRFCLabora.Length > j AndAlso SubPorcentajeTiempo.Length > j Then
                                                                    ' Each RFC piece is stored exactly as the split
                                                                    ' produced it, with no further trimming.
                                                                    NewSubContratacion.RfcLabora = SubRFCLabora(j)
                                                                    ' Val reads the leading number and ignores the rest.
                                                                    ' "60" gives 60, "40%" gives 40, and a non-numeric
                                                                    ' entry gives 0.
                                                                    NewSubContratacion.PorcentajeTiempo = Val(SubPorcentajeTiempo(j))

                                                                    ' Only pairs that have both an RFC and a percentage
                                                                    ' reach this line. For example, three RFCs with two
                                                                    ' percentages give two subcontracting entries.
                                                                    .Receptor.SubContrataciones.Add(NewSubContratacion)
                                                                End If

                                                            Next
                                                        End If
                                                    End If
                                                End If
                                            End If

                                        End If


                                    End With

                                    ' cfdComplement is built from Cfd only after the header above
                                    ' is filled in, so a second receipt for the same employee
                                    ' starts with the same employer and employee data.
                                    cfdComplement = PROCNASA.BusinessLayer.CLS_Reflection.CopyPropertyValues(Cfd)

                                End If


                                ' Movement types are compared trimmed and upper-cased, so "p " and
                                ' "P" are handled alike. Types other than P, S, D, I, H, J and O
                                ' add nothing.
                                Select Case StrTipoMovimiento.Trim().ToUpper()

                                    ' P and S rows run exactly the same code. Nothing below tells
                                    ' them apart.
                                    Case "P", "S"

                                        If dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim = "014" Then

                                        Else
                                            ' The Percepciones block and its list are created on
                                            ' the receipt's first perception row and reused by
                                            ' later rows of the same receipt.
                                            If Cfd.Percepciones Is Nothing Then
                                                'But have not been created yet, add them to the array list  
                                                Cfd.Percepciones = New Nomina12.PercepcionesEntity
                                                Cfd.Percepciones.Percepciones = New List(Of Nomina12.PercepcionEntity)
                                            End If

                                            ' When the type is DBNull, no perception is built. The
                                            ' Select below still runs with an empty type, though,
                                            ' and an empty type falls into the severance case.
                                            If IsDBNull(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion")) = False Then
                                                ' The Double copies serve only the zero test. The
                                                ' entity itself takes the Decimal values read below.
                                                ImporteExento = 0
                                                ImporteGravado = 0
                                                If IsDBNull(dtDeduccionesPercepcionesRow("ImporteExento")) = False Then
                                                    ' CDbl parses text with the current culture, as the
                                                    ' Decimal conversions do.
                                                    ImporteExento = CDbl(dtDeduccionesPercepcionesRow("ImporteExento"))
                                                End If

                                                If IsDBNull(dtDeduccionesPercepcionesRow("ImporteGravado")) = False Then
                                                    ImporteGravado = CDbl(dtDeduccionesPercepcionesRow("ImporteGravado"))
                                                End If

                                                ' A perception is added only when at least one
                                                ' amount is non-zero. Deductions below have no such
                                                ' test.
                                                If ImporteExento <> 0 OrElse
                                                       ImporteGravado <> 0 Then
                                                    Dim Percepcion As New Nomina12.PercepcionEntity

                                                    With Percepcion
                                                        If IsDBNull(dtDeduccionesPercepcionesRow("Clave")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Clave"), String)) = False Then
                                                            ' Clave is taken with ToString only, with no
                                                            ' trimming, unlike Concepto, whose whitespace is
                                                            ' trimmed and collapsed.
                                                            .Clave = dtDeduccionesPercepcionesRow("Clave").ToString
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("Concepto")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Concepto"), String)) = False Then
                                                            .Concepto = Regex.Replace(dtDeduccionesPercepcionesRow("Concepto").ToString.Trim, "\s+", " ")
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("ImporteExento")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteExento"), String)) = False Then
                                                            ' The entity takes the Decimal conversion of the
                                                            ' same column that was read as a Double for the zero
                                                            ' test above.
                                                            .ImporteExento = CType(dtDeduccionesPercepcionesRow("ImporteExento"), Decimal)


                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("ImporteGravado")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteGravado"), String)) = False Then
                                                            .ImporteGravado = CType(dtDeduccionesPercepcionesRow("ImporteGravado"), Decimal)
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion"), String)) = False Then

                                                            ' The type is trimmed before it goes to
                                                            ' AjustaCaracteres with 3.
                                                            .TipoPercepcion = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim, 3)

                                                        End If

                                                    End With

                                                    ' P and S perceptions always go to the main receipt
                                                    ' and never to cfdComplement.
                                                    Cfd.Percepciones.Percepciones.Add(Percepcion)
                                                End If

                                            End If

                                            ' This second Select runs for every P or S row not
                                            ' typed 014, whether or not a perception was added
                                            ' above. A row with zero amounts can therefore still
                                            ' feed severance or pension data.
                                            Select Case dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim
                                                Case "022", "023", "025", ""

                                                    ' A null or zero SepTotalPagado skips the severance
                                                    ' block for this row. Types 022, 023, 025 and a
                                                    ' blank type all feed the same block.
                                                    If IsDBNull(dtDeduccionesPercepcionesRow("SepTotalPagado")) = False AndAlso
                                                        Not dtDeduccionesPercepcionesRow("SepTotalPagado") = 0 Then

                                                        ' There is one severance block per receipt.
                                                        ' TotalPagado, IngresoAcumulable and
                                                        ' IngresoNoAcumulable add up across rows, while
                                                        ' NumAñosServicio and UltimoSueldoMensOrd take the
                                                        ' last row's value. For example, two rows paying
                                                        ' 1000 and 500 give TotalPagado 1500.
                                                        If Cfd.Percepciones.SeparacionIndemnizacion Is Nothing Then
                                                            ' The severance block is created on the first
                                                            ' qualifying row and shared by every later
                                                            ' qualifying row of this receipt.
                                                            Cfd.Percepciones.SeparacionIndemnizacion = New Nomina12.SeparacionIndemnizacionEntity
                                                        End If

                                                        With Cfd.Percepciones.SeparacionIndemnizacion
                                                            If IsDBNull(dtDeduccionesPercepcionesRow("SepTotalPagado")) = False AndAlso
                                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("SepTotalPagado"), String)) = False Then
                                                                ' The column value is added late-bound, so it is
                                                                ' converted at run time from whatever type the
                                                                ' column holds before it is added to the running
                                                                ' total.
                                                                .TotalPagado += dtDeduccionesPercepcionesRow("SepTotalPagado")
                                                            End If

                                                            If IsDBNull(dtDeduccionesPercepcionesRow("SepNumAniosServicio")) = False AndAlso
                                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("SepNumAniosServicio"), String)) = False Then
                                                                ' CType to Integer rounds a fractional value to the
                                                                ' nearest even number, so 2.5 gives 2 and 3.5 gives
                                                                ' 4. The other Integer conversions in this method
                                                                ' behave the same way.
                                                                .NumAñosServicio = CType(dtDeduccionesPercepcionesRow("SepNumAniosServicio"), Integer)
                                                            End If

                                                            If IsDBNull(dtDeduccionesPercepcionesRow("SepUltimoSueldoMensOrd")) = False AndAlso
                                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("SepUltimoSueldoMensOrd"), String)) = False Then
                                                                .UltimoSueldoMensOrd = CType(dtDeduccionesPercepcionesRow("SepUltimoSueldoMensOrd"), Decimal)
                                                            End If

                                                            If IsDBNull(dtDeduccionesPercepcionesRow("SepIngresoAcumulable")) = False AndAlso
                                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("SepIngresoAcumulable"), String)) = False Then
                                                                ' Like TotalPagado, both income amounts are summed
                                                                ' across rows. Two rows with 800 and 200 give
                                                                ' IngresoAcumulable 1000.
                                                                .IngresoAcumulable += dtDeduccionesPercepcionesRow("SepIngresoAcumulable")
                                                            End If

                                                            If IsDBNull(dtDeduccionesPercepcionesRow("SepIngresoNoAcumulable")) = False AndAlso
                                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("SepIngresoNoAcumulable"), String)) = False Then
                                                                .IngresoNoAcumulable += dtDeduccionesPercepcionesRow("SepIngresoNoAcumulable")
                                                            End If
                                                        End With

                                                    End If

                                                ' A 039 row fills the pension block from the Jub
                                                ' columns, even when its perception was skipped for
                                                ' having zero amounts.
                                                Case "039"

                                                    If Cfd.Percepciones Is Nothing Then
                                                        Cfd.Percepciones = New Nomina12.PercepcionesEntity
                                                    End If

                                                    ' A new pension block replaces any earlier one, so
                                                    ' only the last 039 row of the receipt counts.
                                                    Cfd.Percepciones.JubilacionPensionRetiro = New Nomina12.JubilacionPensionRetiroEntity
                                                    ' JubTotalPagado maps to TotalUnaExhibicion. Because
                                                    ' the block was just created, any blank Jub column
                                                    ' leaves its field at the default and does not keep
                                                    ' a value from an earlier row.
                                                    With Cfd.Percepciones.JubilacionPensionRetiro

                                                        If Not IsDBNull(dtDeduccionesPercepcionesRow("JubTotalPagado")) AndAlso
                                                            Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubTotalPagado"), String)) Then
                                                            .TotalUnaExhibicion = CType(dtDeduccionesPercepcionesRow("JubTotalPagado"), Decimal)
                                                        End If

                                                        If Not IsDBNull(dtDeduccionesPercepcionesRow("JubTotalParcialidad")) AndAlso
                                                            Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubTotalParcialidad"), String)) Then
                                                            .TotalParcialidad = CType(dtDeduccionesPercepcionesRow("JubTotalParcialidad"), Decimal)
                                                        End If

                                                        If Not IsDBNull(dtDeduccionesPercepcionesRow("JubMontoDiario")) AndAlso
                                                            Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubMontoDiario"), String)) Then
                                                            .MontoDiario = CType(dtDeduccionesPercepcionesRow("JubMontoDiario"), Decimal)
                                                        End If

                                                        If Not IsDBNull(dtDeduccionesPercepcionesRow("JubIngresoAcumulable")) AndAlso
                                                            Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubIngresoAcumulable"), String)) Then
                                                            .IngresoAcumulable = CType(dtDeduccionesPercepcionesRow("JubIngresoAcumulable"), Decimal)
                                                        End If

                                                        If Not IsDBNull(dtDeduccionesPercepcionesRow("JubIngresoNoAcumulable")) AndAlso
                                                            Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubIngresoNoAcumulable"), String)) Then
                                                            .IngresoNoAcumulable = CType(dtDeduccionesPercepcionesRow("JubIngresoNoAcumulable"), Decimal)
                                                        End If

                                                    End With

                                            End Select

                                        End If

                                    ' Each D row becomes a separate deduction. Rows with the same
                                    ' Clave are not merged, and no zero-amount test applies.
                                    Case "D"

                                        If dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim = "006" Then
                                        Else

                                            If Cfd.Deducciones Is Nothing Then
                                                'But have not been created yet, add them to the array list  
                                                Cfd.Deducciones = New Nomina12.DeduccionesEntity
                                                Cfd.Deducciones.Deducciones = New List(Of Nomina12.DeduccionEntity)
                                            End If

                                            ' Importe starts at the new entity's default and then
                                            ' receives both amount columns below.
                                            Dim Deduccion As New Nomina12.DeduccionEntity


                                            With Deduccion

                                                If IsDBNull(dtDeduccionesPercepcionesRow("Clave")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Clave"), String)) = False Then
                                                    .Clave = dtDeduccionesPercepcionesRow("Clave").ToString
                                                End If

                                                If IsDBNull(dtDeduccionesPercepcionesRow("Concepto")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Concepto"), String)) = False Then
                                                    .Concepto = Regex.Replace(dtDeduccionesPercepcionesRow("Concepto").ToString.Trim, "\s+", " ")

                                                End If

                                                If IsDBNull(dtDeduccionesPercepcionesRow("ImporteExento")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteExento"), String)) = False Then
                                                    ' Importe is the sum of both columns. For example,
                                                    ' exempt 100 and taxed 50 give 150.
                                                    .Importe += dtDeduccionesPercepcionesRow("ImporteExento")
                                                End If

                                                If IsDBNull(dtDeduccionesPercepcionesRow("ImporteGravado")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteGravado"), String)) = False Then
                                                    .Importe += dtDeduccionesPercepcionesRow("ImporteGravado")
                                                End If

                                                If IsDBNull(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion"), String)) = False Then
                                                    .TipoDeduccion = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                                End If

                                            End With

                                            ' Regular deductions always go to the main receipt.
                                            Cfd.Deducciones.Deducciones.Add(Deduccion)

                                        End If

                                    Case "I"
                                        Select Case dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim
                                            Case "014"


                                                Dim NominaAux As CFDLib.Entities.Complementos.Nomina12.NominaEntity
                                                ' A 014 perception and a 006 deduction are never put
                                                ' in the same receipt. When ExisteConcepto finds a
                                                ' 006 deduction already on Cfd, this perception and
                                                ' its disability go to cfdComplement instead. The
                                                ' 006 case below mirrors this rule.
                                                NominaAux = IIf(ExisteConcepto(Cfd, "D", "006"), cfdComplement, Cfd)


                                                ' When the complement is chosen, its Percepciones
                                                ' block is created here the first time it is used.
                                                If NominaAux.Percepciones Is Nothing Then
                                                    'But have not been created yet, add them to the array list  
                                                    NominaAux.Percepciones = New Nomina12.PercepcionesEntity
                                                    NominaAux.Percepciones.Percepciones = New List(Of Nomina12.PercepcionEntity)
                                                End If

                                                Dim Percepcion As New Nomina12.PercepcionEntity

                                                With Percepcion
                                                    If IsDBNull(dtDeduccionesPercepcionesRow("Clave")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Clave"), String)) = False Then
                                                        .Clave = dtDeduccionesPercepcionesRow("Clave").ToString
                                                    End If

                                                    If IsDBNull(dtDeduccionesPercepcionesRow("Concepto")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Concepto"), String)) = False Then
                                                        .Concepto = Regex.Replace(dtDeduccionesPercepcionesRow("Concepto").ToString.Trim, "\s+", " ")
                                                    End If

                                                    If IsDBNull(dtDeduccionesPercepcionesRow("ImporteExento")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteExento"), String)) = False Then
                                                        .ImporteExento = CType(dtDeduccionesPercepcionesRow("ImporteExento"), Decimal)
                                                    End If

                                                    If IsDBNull(dtDeduccionesPercepcionesRow("ImporteGravado")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteGravado"), String)) = False Then
                                                        .ImporteGravado = CType(dtDeduccionesPercepcionesRow("ImporteGravado"), Decimal)
                                                    End If

                                                    If IsDBNull(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion"), String)) = False Then
                                                        .TipoPercepcion = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                                    End If

                                                End With


                                                ' The perception goes to whichever receipt was
                                                ' chosen, with no zero-amount test.
                                                NominaAux.Percepciones.Percepciones.Add(Percepcion)


                                                If NominaAux.Incapacidades Is Nothing Then
                                                    'But have not been created yet, add them to the array list  
                                                    NominaAux.Incapacidades = New List(Of Nomina12.IncapacidadEntity)
                                                End If

                                                ' Each receipt keeps a single disability entry. The
                                                ' first row sets its type, days and amount. Later
                                                ' rows only add their DescuentoIncapacidad to
                                                ' ImporteMonetario, and their TipoIncapacidad and
                                                ' DiasIncapacidad are ignored. For example, rows
                                                ' with 300 and then 200 give one entry with
                                                ' ImporteMonetario 500.
                                                If NominaAux.Incapacidades.Count = 0 Then
                                                    Dim Incapacidad As New Nomina12.IncapacidadEntity

                                                    With Incapacidad
                                                        If IsDBNull(dtDeduccionesPercepcionesRow("DescuentoIncapacidad")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("DescuentoIncapacidad"), String)) = False Then
                                                            .ImporteMonetario = CType(dtDeduccionesPercepcionesRow("DescuentoIncapacidad"), Decimal)
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("TipoIncapacidad")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoIncapacidad"), String)) = False Then
                                                            ' TipoIncapacidad goes to AjustaCaracteres
                                                            ' untrimmed, with 2.
                                                            .TipoIncapacidad = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoIncapacidad").ToString, 2)
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("DiasIncapacidad")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("DiasIncapacidad"), String)) = False Then
                                                            .DiasIncapacidad = CType(dtDeduccionesPercepcionesRow("DiasIncapacidad"), Integer)
                                                        End If
                                                    End With

                                                    NominaAux.Incapacidades.Add(Incapacidad)

                                                ElseIf IsDBNull(dtDeduccionesPercepcionesRow("DescuentoIncapacidad")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("DescuentoIncapacidad"), String)) = False Then

                                                    Dim Incapacidad As Nomina12.IncapacidadEntity = NominaAux.Incapacidades(0)
                                                    ' The addition is late-bound: the column value is
                                                    ' converted at run time and added to the amount the
                                                    ' existing entry already holds.
                                                    Incapacidad.ImporteMonetario += dtDeduccionesPercepcionesRow("DescuentoIncapacidad")

                                                End If

                                                ' Only an exact "002", with no trimming, adds an
                                                ' other-payment here. It goes to the same receipt as
                                                ' the 014 perception.
                                                If IsDBNull(dtDeduccionesPercepcionesRow("TipoOtroPago")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoOtroPago"), String)) = False AndAlso
                                                    dtDeduccionesPercepcionesRow("TipoOtroPago").ToString.Equals("002") Then


                                                    If NominaAux.OtrosPagos Is Nothing Then
                                                        'But have not been created yet, add them to the array list  
                                                        NominaAux.OtrosPagos = New List(Of Nomina12.OtroPagoEntity)
                                                    End If

                                                    Dim OtroPago As New CFDLib.Entities.Complementos.Nomina12.OtroPagoEntity
                                                    With OtroPago
                                                        If IsDBNull(dtDeduccionesPercepcionesRow("TipoOtroPago")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoOtroPago"), String)) = False Then
                                                            ' In this branch the column holds exactly "002", so
                                                            ' the subsidy test further down finds that value.
                                                            .TipoOtroPago = CType(dtDeduccionesPercepcionesRow("TipoOtroPago"), String)
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("OtroPagoClave")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OtroPagoClave"), String)) = False Then
                                                            .Clave = CType(dtDeduccionesPercepcionesRow("OtroPagoClave"), String)
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("OtroPagoConcepto")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OtroPagoConcepto"), String)) = False Then
                                                            ' OtroPagoConcepto is stored as given, without the
                                                            ' whitespace collapsing that perception and
                                                            ' deduction concepts receive.
                                                            .Concepto = CType(dtDeduccionesPercepcionesRow("OtroPagoConcepto"), String)
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("OtroPagoImporte")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OtroPagoImporte"), String)) = False Then
                                                            .Importe = CType(dtDeduccionesPercepcionesRow("OtroPagoImporte"), Decimal)
                                                        End If

                                                        ' The employment subsidy node is built only for
                                                        ' other-payment type 002.
                                                        If IsDBNull(dtDeduccionesPercepcionesRow("OtroPagoSubsidioCausado")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OtroPagoSubsidioCausado"), String)) = False AndAlso
                                                            .TipoOtroPago = "002" Then
                                                            .SubsidioAlEmpleo = New CFDLib.Entities.Complementos.Nomina12.SubsidioAlEmpleoEntity
                                                            .SubsidioAlEmpleo.SubsidioCausado = CType(dtDeduccionesPercepcionesRow("OtroPagoSubsidioCausado"), Decimal)
                                                        End If

                                                    End With

                                                    ' The other-payment joins the same receipt as this
                                                    ' row's 014 perception, which may be cfdComplement.
                                                    NominaAux.OtrosPagos.Add(OtroPago)
                                                End If

                                            ' A 006 row adds a deduction and disability data. Its
                                            ' amount is ImporteExento plus ImporteGravado, as for
                                            ' regular deductions.
                                            Case "006"


                                                Dim NominaAux As CFDLib.Entities.Complementos.Nomina12.NominaEntity
                                                ' This mirrors the 014 case. When Cfd already holds
                                                ' a 014 perception, this deduction and its
                                                ' disability go to cfdComplement.
                                                NominaAux = IIf(ExisteConcepto(Cfd, "P", "014"), cfdComplement, Cfd)


                                                ' When the complement is chosen, its Deducciones
                                                ' block is created here the first time it is used.
                                                If NominaAux.Deducciones Is Nothing Then
                                                    'But have not been created yet, add them to the array list  
                                                    NominaAux.Deducciones = New Nomina12.DeduccionesEntity
                                                    NominaAux.Deducciones.Deducciones = New List(Of Nomina12.DeduccionEntity)
                                                End If

                                                Dim Deduccion As New CFDLib.Entities.Complementos.Nomina12.DeduccionEntity

                                                With Deduccion
                                                    If IsDBNull(dtDeduccionesPercepcionesRow("Clave")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Clave"), String)) = False Then
                                                        .Clave = dtDeduccionesPercepcionesRow("Clave").ToString
                                                    End If

                                                    If IsDBNull(dtDeduccionesPercepcionesRow("Concepto")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Concepto"), String)) = False Then
                                                        .Concepto = Regex.Replace(dtDeduccionesPercepcionesRow("Concepto").ToString.Trim, "\s+", " ")

                                                    End If

                                                    If IsDBNull(dtDeduccionesPercepcionesRow("ImporteExento")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteExento"), String)) = False Then
                                                        .Importe += dtDeduccionesPercepcionesRow("ImporteExento")
                                                    End If

                                                    If IsDBNull(dtDeduccionesPercepcionesRow("ImporteGravado")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteGravado"), String)) = False Then
                                                        .Importe += dtDeduccionesPercepcionesRow("ImporteGravado")
                                                    End If

                                                    If IsDBNull(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion")) = False AndAlso
                                                        String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion"), String)) = False Then
                                                        .TipoDeduccion = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                                    End If

                                                End With

                                                ' The deduction is added to the chosen receipt
                                                ' without any amount test, like the 014 perception.
                                                NominaAux.Deducciones.Deducciones.Add(Deduccion)


                                                If NominaAux.Incapacidades Is Nothing Then
                                                    'But have not been created yet, add them to the array list  
                                                    NominaAux.Incapacidades = New List(Of Nomina12.IncapacidadEntity)
                                                End If

                                                ' This is the same single-entry rule as in the 014
                                                ' case: later rows only add to ImporteMonetario.
                                                If NominaAux.Incapacidades.Count = 0 Then
                                                    Dim Incapacidad As New Nomina12.IncapacidadEntity

                                                    With Incapacidad
                                                        If IsDBNull(dtDeduccionesPercepcionesRow("DescuentoIncapacidad")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("DescuentoIncapacidad"), String)) = False Then
                                                            .ImporteMonetario = CType(dtDeduccionesPercepcionesRow("DescuentoIncapacidad"), Decimal)
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("TipoIncapacidad")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoIncapacidad"), String)) = False Then
                                                            .TipoIncapacidad = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoIncapacidad").ToString, 2)
                                                        End If

                                                        If IsDBNull(dtDeduccionesPercepcionesRow("DiasIncapacidad")) = False AndAlso
                                                            String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("DiasIncapacidad"), String)) = False Then
                                                            .DiasIncapacidad = CType(dtDeduccionesPercepcionesRow("DiasIncapacidad"), Integer)
                                                        End If
                                                    End With

                                                    NominaAux.Incapacidades.Add(Incapacidad)

                                                ElseIf IsDBNull(dtDeduccionesPercepcionesRow("DescuentoIncapacidad")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("DescuentoIncapacidad"), String)) = False Then

                                                    Dim Incapacidad As Nomina12.IncapacidadEntity = NominaAux.Incapacidades(0)
                                                    ' Rows after the first only add their amount here.
                                                    ' An entry holding 300 followed by a row with 150
                                                    ' ends at 450.
                                                    Incapacidad.ImporteMonetario += dtDeduccionesPercepcionesRow("DescuentoIncapacidad")

                                                End If

                                        End Select

                                    ' Each H row adds a perception with no zero-amount test,
                                    ' unlike P and S rows, and always to the main receipt.
                                    Case "H"

                                        If Cfd.Percepciones Is Nothing Then
                                            'But have not been created yet, add them to the array list  
                                            Cfd.Percepciones = New Nomina12.PercepcionesEntity
                                            Cfd.Percepciones.Percepciones = New List(Of Nomina12.PercepcionEntity)
                                        End If

                                        Dim Percepcion As New Nomina12.PercepcionEntity

                                        With Percepcion
                                            If IsDBNull(dtDeduccionesPercepcionesRow("Clave")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Clave"), String)) = False Then
                                                .Clave = dtDeduccionesPercepcionesRow("Clave").ToString
                                            End If

                                            If IsDBNull(dtDeduccionesPercepcionesRow("Concepto")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("Concepto"), String)) = False Then
                                                .Concepto = Regex.Replace(dtDeduccionesPercepcionesRow("Concepto").ToString.Trim, "\s+", " ")
                                            End If

                                            If IsDBNull(dtDeduccionesPercepcionesRow("ImporteExento")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteExento"), String)) = False Then
                                                .ImporteExento = CType(dtDeduccionesPercepcionesRow("ImporteExento"), Decimal)
                                            End If

                                            If IsDBNull(dtDeduccionesPercepcionesRow("ImporteGravado")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImporteGravado"), String)) = False Then
                                                .ImporteGravado = CType(dtDeduccionesPercepcionesRow("ImporteGravado"), Decimal)
                                            End If

                                            If IsDBNull(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion"), String)) = False Then
                                                .TipoPercepcion = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoPercepcion_Deduccion").ToString.Trim, 3)
                                            End If

                                        End With

                                        Cfd.Percepciones.Percepciones.Add(Percepcion)

                                        ' Each H row becomes its own perception holding one
                                        ' overtime entry. Overtime from separate rows is not
                                        ' merged.
                                        Percepcion.HorasExtra = New List(Of Nomina12.HorasExtraEntity)

                                        ' One overtime entry is built for each row, from
                                        ' DiasHorasExtra, HorasExtra, ImportePagadoHorasExtra and
                                        ' TipoHorasExtra.
                                        Dim horasExtraEntity As New CFDLib.Entities.Complementos.Nomina12.HorasExtraEntity

                                        With horasExtraEntity
                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("DiasHorasExtra")) AndAlso
                                                Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("DiasHorasExtra"), String)) Then
                                                ' Days and hours are converted to Integer, with the
                                                ' same rounding of fractions as the other Integer
                                                ' conversions.
                                                .Dias = CType(dtDeduccionesPercepcionesRow("DiasHorasExtra"), Integer)
                                            End If

                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("HorasExtra")) AndAlso
                                                Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("HorasExtra"), String)) Then
                                                .HorasExtra = CType(dtDeduccionesPercepcionesRow("HorasExtra"), Integer)
                                            End If

                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("ImportePagadoHorasExtra")) AndAlso
                                                Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("ImportePagadoHorasExtra"), String)) Then
                                                .ImportePagado = CType(dtDeduccionesPercepcionesRow("ImportePagadoHorasExtra"), Decimal)
                                            End If

                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("TipoHorasExtra")) AndAlso
                                                Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoHorasExtra"), String)) Then
                                                .TipoHoras = CLS_ReciboBAL.AjustaCaracteres(dtDeduccionesPercepcionesRow("TipoHorasExtra").ToString.Trim, 2)
                                            End If

                                        End With

                                        Percepcion.HorasExtra.Add(horasExtraEntity)

                                    ' J rows add no perception entry. They only set the pension
                                    ' block, and they create Percepciones with an empty list if
                                    ' the receipt has none yet.
                                    Case "J"
                                        If Cfd.Percepciones Is Nothing Then
                                            'But have not been created yet, add them to the array list  
                                            Cfd.Percepciones = New Nomina12.PercepcionesEntity
                                            Cfd.Percepciones.Percepciones = New List(Of Nomina12.PercepcionEntity)
                                        End If

                                        ' As in the 039 case, each J row replaces the pension
                                        ' block, so the last one wins.
                                        Cfd.Percepciones.JubilacionPensionRetiro = New Nomina12.JubilacionPensionRetiroEntity
                                        With Cfd.Percepciones.JubilacionPensionRetiro

                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("JubTotalPagado")) AndAlso
                                                Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubTotalPagado"), String)) Then
                                                .TotalUnaExhibicion = CType(dtDeduccionesPercepcionesRow("JubTotalPagado"), Decimal)
                                            End If

                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("JubTotalParcialidad")) AndAlso
                                                    Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubTotalParcialidad"), String)) Then
                                                .TotalParcialidad = CType(dtDeduccionesPercepcionesRow("JubTotalParcialidad"), Decimal)
                                            End If

                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("JubMontoDiario")) AndAlso
                                                    Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubMontoDiario"), String)) Then
                                                .MontoDiario = CType(dtDeduccionesPercepcionesRow("JubMontoDiario"), Decimal)
                                            End If

                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("JubIngresoAcumulable")) AndAlso
                                                Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubIngresoAcumulable"), String)) Then
                                                .IngresoAcumulable = CType(dtDeduccionesPercepcionesRow("JubIngresoAcumulable"), Decimal)
                                            End If

                                            If Not IsDBNull(dtDeduccionesPercepcionesRow("JubIngresoNoAcumulable")) AndAlso
                                                Not String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("JubIngresoNoAcumulable"), String)) Then
                                                .IngresoNoAcumulable = CType(dtDeduccionesPercepcionesRow("JubIngresoNoAcumulable"), Decimal)
                                            End If

                                        End With

                                    Case "O"

                                        ' Every O row adds an other-payment, even when all its
                                        ' columns are blank.
                                        If Cfd.OtrosPagos Is Nothing Then
                                            'But have not been created yet, add them to the array list  
                                            Cfd.OtrosPagos = New List(Of Nomina12.OtroPagoEntity)
                                        End If

                                        Dim OtroPago As New CFDLib.Entities.Complementos.Nomina12.OtroPagoEntity
                                        With OtroPago
                                            If IsDBNull(dtDeduccionesPercepcionesRow("TipoOtroPago")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("TipoOtroPago"), String)) = False Then
                                                ' TipoOtroPago is stored untrimmed, so a value of
                                                ' "002 " would not pass the subsidy test below.
                                                .TipoOtroPago = CType(dtDeduccionesPercepcionesRow("TipoOtroPago"), String)
                                            End If

                                            If IsDBNull(dtDeduccionesPercepcionesRow("OtroPagoClave")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OtroPagoClave"), String)) = False Then
                                                .Clave = CType(dtDeduccionesPercepcionesRow("OtroPagoClave"), String)
                                            End If

                                            If IsDBNull(dtDeduccionesPercepcionesRow("OtroPagoConcepto")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OtroPagoConcepto"), String)) = False Then
                                                .Concepto = CType(dtDeduccionesPercepcionesRow("OtroPagoConcepto"), String)
                                            End If

                                            If IsDBNull(dtDeduccionesPercepcionesRow("OtroPagoImporte")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OtroPagoImporte"), String)) = False Then
                                                .Importe = CType(dtDeduccionesPercepcionesRow("OtroPagoImporte"), Decimal)
                                            End If

                                            ' The employment subsidy node is built only for
                                            ' other-payment type 002.
                                            If IsDBNull(dtDeduccionesPercepcionesRow("OtroPagoSubsidioCausado")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("OtroPagoSubsidioCausado"), String)) = False AndAlso
                                                .TipoOtroPago = "002" Then
                                                .SubsidioAlEmpleo = New CFDLib.Entities.Complementos.Nomina12.SubsidioAlEmpleoEntity
                                                .SubsidioAlEmpleo.SubsidioCausado = CType(dtDeduccionesPercepcionesRow("OtroPagoSubsidioCausado"), Decimal)
                                            End If

                                            ' Type 004 carries the balance-compensation data. The
                                            ' comparison uses the raw column value, without
                                            ' trimming.
                                            If IsDBNull(dtDeduccionesPercepcionesRow("TipoOtroPago")) = False AndAlso dtDeduccionesPercepcionesRow("TipoOtroPago") = "004" Then
                                                ' The compensation block is created whenever the
                                                ' type is "004", even when all three compensation
                                                ' columns are blank.
                                                .CompensacionSaldosAFavor = New CFDLib.Entities.Complementos.Nomina12.CompensacionSaldosAFavorEntity

                                                If IsDBNull(dtDeduccionesPercepcionesRow("CompensacionSaldoAFavor")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("CompensacionSaldoAFavor"), String)) = False Then
                                                    .CompensacionSaldosAFavor.SaldoAFavor = CType(dtDeduccionesPercepcionesRow("CompensacionSaldoAFavor"), Decimal)
                                                End If


                                                If IsDBNull(dtDeduccionesPercepcionesRow("CompensacionAnio")) = False AndAlso
                                                String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("CompensacionAnio"), String)) = False Then
                                                    .CompensacionSaldosAFavor.Año = CType(dtDeduccionesPercepcionesRow("CompensacionAnio"), Integer)
                                                End If

                                                If IsDBNull(dtDeduccionesPercepcionesRow("CompensacionRemanenteSalFav")) = False AndAlso
                                                    String.IsNullOrWhiteSpace(CType(dtDeduccionesPercepcionesRow("CompensacionRemanenteSalFav"), String)) = False Then

                                                    .CompensacionSaldosAFavor.RemanenteSalFav = CType(dtDeduccionesPercepcionesRow("CompensacionRemanenteSalFav"), Decimal)
                                                End If

                                            End If

                                        End With

                                        ' Other-payments from O rows always go to the main
                                        ' receipt.
                                        Cfd.OtrosPagos.Add(OtroPago)


                                End Select

                                ' i grows once for each accepted row, whatever its movement type
                                ' did. With three selected rows that all pass, i reads 1, 2 and 3,
                                ' and the key is finished during the third row's pass.
                                i = i + 1

                                ' The group for this key is finished only when i reaches the
                                ' number of rows selected for it. Because i grows only for rows
                                ' that pass the check above, one rejected row in the group means
                                ' nothing for that key is stamped, saved or marked OK.
                                If dtOnlySelectByClaveNomina.Length = i Then
                                    ' A receipt with no perceptions, deductions or other payments
                                    ' is not sent. Totals are computed only for receipts that are.
                                    If Cfd.Percepciones IsNot Nothing OrElse Cfd.Deducciones IsNot Nothing OrElse Cfd.OtrosPagos IsNot Nothing Then
                                        ' CalcularTotales runs on each entity just before it is
                                        ' queued, after every concept of the key has been added.
                                        CalcularTotales(Cfd)
                                        ' Cfd is queued before cfdComplement, so the main receipt
                                        ' comes first in the list handed to the stamping call.
                                        cfds.Add(Cfd)

                                    End If

                                    ' The complement joins the same submission only when a 014 or
                                    ' 006 concept was routed to it.
                                    If cfdComplement.Percepciones IsNot Nothing OrElse cfdComplement.Deducciones IsNot Nothing OrElse cfdComplement.OtrosPagos IsNot Nothing Then

                                        CalcularTotales(cfdComplement)

                                        cfds.Add(cfdComplement)

                                    End If

                                    'aqui se inserta el CFD en la base de datos
                                    If Not opInfo Is Nothing AndAlso
                                            Not opInfo.EntregarA Is Nothing AndAlso (Not Cfd Is Nothing Or Not cfdComplement Is Nothing) Then



                                        ' IsError and StrErrorMessage hold the outcome for the
                                        ' key. They decide what every row of the key receives and
                                        ' which m_ReciboDAL.Update is called.
                                        Dim IsError As Boolean = False
                                        Dim StrErrorMessage As String = String.Empty

                                        ' Comprobante stays Nothing on failure. It is read only in
                                        ' the success branch below.
                                        Dim Comprobante As Facturak.CLS_ComprobanteInfo = Nothing

                                        Try
                                            ' The main receipt and the complement, if there is
                                            ' one, go into a single call for the whole key.
                                            Comprobante = CreateCfdWithLorvavexLibrary2(opInfo, cfds)
                                            ' A Nothing result is turned into an exception so that
                                            ' it takes the same Catch path as any other failure.
                                            ' It then counts as not completed, and its message
                                            ' reaches the rows.
                                            If Comprobante Is Nothing Then Throw New Exception("No se pudo generar [CFD] en este momento. Intente nuevamente.")


                                            If Not Comprobante Is Nothing AndAlso
                                                Not String.IsNullOrEmpty(Comprobante.UUID) Then

                                                ' The receipt is sent on only when a UUID came back
                                                ' from CreateCfdWithLorvavexLibrary2.
                                                SendRecibo2Guardata(Comprobante.UUID)

                                            End If

                                            ' cont counts each key whose stamping call returned
                                            ' without an exception. This includes keys where no
                                            ' UUID came back and nothing was sent on.
                                            cont = cont + 1

                                        Catch exc As Exception
                                            ' The failure count goes only to the progress call for
                                            ' later rows.
                                            recibosNoCompletados = recibosNoCompletados + 1
                                            StrErrorMessage = exc.Message
                                            ' Long messages are cut to their first 3999 characters
                                            ' before being stored in ErrorMessage and in the
                                            ' receipt table.
                                            If StrErrorMessage.Length > 3999 Then
                                                StrErrorMessage = StrErrorMessage.Substring(0, 3999)
                                            End If
                                            ' Only the current row gets the message here. The loop
                                            ' below then writes the same text to every row of the
                                            ' key.
                                            dtDeduccionesPercepcionesRow("ErrorMessage") = StrErrorMessage
                                            IsError = True

                                        End Try

                                        Dim Num_Doc_Msg As String = ""

                                        ' Every row of the key gets the same outcome. On failure
                                        ' Procesado goes back to 0 so the rows can be picked up
                                        ' again. Num_Doc values are joined with ", ", so 101 and
                                        ' 102 give "101, 102".
                                        For Each Rowx As DataRow In dtOnlySelectByClaveNomina
                                            Num_Doc_Msg = Num_Doc_Msg & IIf(String.IsNullOrEmpty(Num_Doc_Msg), Rowx("Num_Doc"), ", " & Rowx("Num_Doc"))
                                            Rowx("ErrorMessage") = IIf(IsError, StrErrorMessage, "OK")
                                            Rowx("Procesado") = IIf(IsError, 0, 1)
                                        Next

                                        ' On success, the receipt's id, its book id, the joined
                                        ' Num_Doc list, the combined folio text, the series and
                                        ' the number are stored together.
                                        If IsError = False Then
                                            ' The folio text is FolioSeries followed by
                                            ' FolioNumber. For example, series "A" and number 15
                                            ' give "A15".
                                            m_ReciboDAL.Update(Comprobante.Id, Comprobante.ComprobanteBookId, Num_Doc_Msg, String.Format("{0}{1}", Comprobante.FolioSeries, Comprobante.FolioNumber), Comprobante.FolioSeries, Comprobante.FolioNumber)
                                        Else
                                            ' On failure, only the error text and the joined
                                            ' Num_Doc list are stored.
                                            m_ReciboDAL.Update(StrErrorMessage, Num_Doc_Msg)
                                        End If

                                        ' The log is saved after each key, so NumRecinosGenerados
                                        ' reflects progress even if the run stops midway.
                                        gBitacoraInfo.NumRecinosGenerados = cont
                                        ' gBitacoraInfo is saved with the running count after each
                                        ' key that reaches the stamping block, whether that key
                                        ' succeeded or failed.
                                        gBitacoraBal.Save(gBitacoraInfo)

                                        System.Windows.Forms.Application.DoEvents()

                                    End If


                                End If

                            ElseIf IsDBNull(dtDeduccionesPercepcionesRow("Procesado")) OrElse dtDeduccionesPercepcionesRow("Procesado") <> 1 Then
                                ' This runs when a row is rejected and its Procesado is not 1.
                                ' Only a key that already has a receipt marks every row of the key
                                ' processed; a blank movement type or key leaves them open.
                                Dim SinDatos As Boolean = String.IsNullOrWhiteSpace(StrTipoMovimiento) OrElse String.IsNullOrWhiteSpace(strLaborSemestre)
                                ' The loop runs once for each rejected row. A key with three
                                ' rejected rows therefore rewrites all of its rows three times,
                                ' with the same values each time.
                                For Each drDeduccionesPercepcionesRow As DataRow In dtOnlySelectByClaveNomina
                                    drDeduccionesPercepcionesRow("ErrorMessage") = IIf(SinDatos, "Tipo de movimiento o clave de nómina vacíos.", "Este recibo ya fue procesado.")
                                    If Not SinDatos Then drDeduccionesPercepcionesRow("Procesado") = 1
                                Next

                            End If

                        Next

                    Next

                    ' The closing log update runs only when every HeaderTable row was visited and
                    ' the first row carried a log id. recibosCount matches the row count only when
                    ' each row's ClaveNomina appears exactly once in claves.
                    If recibosCount = BookDataSet.HeaderTable.Rows.Count AndAlso
                        intIdBitacora > 0 Then

                        ' A failure while saving the closing log is swallowed, and the method
                        ' still returns 1.
                        Try
                            ' The date is built from Now field by field, so the stored time keeps
                            ' no fraction of a second.
                            Dim Ahora As Date = Now
                            gBitacoraInfo.FechaGeneracion = New Date(Ahora.Year, Ahora.Month, Ahora.Day, Ahora.Hour, Ahora.Minute, Ahora.Second)
                            ' Completo is set only when every key produced a stamped receipt. For
                            ' example, 10 keys with 9 stamped leaves it False.
                            If cont = claves.Length Then
                                gBitacoraInfo.Completo = True
                            Else
                                gBitacoraInfo.Completo = False
                            End If
                            ' The closing save stores FechaGeneracion and Completo together with
                            ' the final count set during the last key.
                            gBitacoraBal.Save(gBitacoraInfo)
                        Catch ex As Exception

                        End Try


                        ' 1 is returned here whether or not every key was stamped. The Completo
                        ' flag in the log records that detail instead.
                        Return 1
                    End If
                End If

            Catch ex As Exception
                ' Only the message is kept. Callers lose the original exception type and stack
                ' trace.
                Throw New Exception(ex.Message)
            End Try

            ' A return of 0 means one of three things: there were no header rows, not every row
            ' was visited, or there was no log id in the first row.
            Return 0

        End Function

    End Class


End Namespace
