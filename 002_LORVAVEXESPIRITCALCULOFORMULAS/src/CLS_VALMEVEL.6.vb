' Computes per-worker payroll concepts and writes them into a concept collection keyed by short
' codes such as "DIASF", "TOTA" and "DEDU". Most methods count the worker's rows of one type
' letter in a global DataTable (gdtFALTAS, gdtINCAPACIDADES or gdtAUSENTISMOSc). The date window
' comes from gPARAMS02 and the period, and starts later when the worker's last movement falls
' inside it. The count is stored in Cap1 and Total, unless the concept was captured by hand, in
' which case the captured Cap1 wins. c_DAUS_DiasDeAusentismos sums five of those counts, so it
' must run after them, and d_REDO_REDONDEO_ needs TOTA and DEDU already filled. Every method shows
' any exception in a message box and swallows it, so the run continues with whatever was written
' before the failure.
Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' For cash-paid workers only, rounds TOTA to a whole number and moves the removed fraction
    ''' into REDO and DEDU. Math.Round without a mode rounds halves to even. Example: TOTA 1234.56
    ''' becomes 1235, REDO is -0.44 and DEDU drops by 0.44. TOTA 1234.50 becomes 1234, with REDO
    ''' 0.50. The result lives only in the collection; the function returns no value.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Total As Double
        Dim Redondeo As Double
        Try
            oCONCEPTOS = mCONCEPTOS

            ' UCase after Trim makes " efectivo " match as well. Any other payment type leaves
            ' TOTA, REDO and DEDU exactly as they were.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Total = Math.Round(oCONCEPTOS("TOTA").Total, 0)
                Redondeo = oCONCEPTOS("TOTA").Total - Total
                ' Rounding to two decimals removes binary floating residue, so 1234.56 - 1235 is
                ' stored as -0.44 and not as a long tail of digits.
                Redondeo = Math.Round(Redondeo, 2)
                oCONCEPTOS("REDO").Total = Redondeo
                oCONCEPTOS("TOTA").Total = Total
                ' Adding REDO into DEDU keeps deductions in step with the rounded total, so the
                ' old TOTA equals the new TOTA plus REDO.
                oCONCEPTOS("DEDU").Total += oCONCEPTOS("REDO").Total

            End If


        Catch exc As Exception
            ' The message names the method, but the error is swallowed, so any assignments that
            ' already ran stay in the collection.
            MessageBox.Show("d_REDO_REDONDEO_ : " + exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified-absence days: counts type 'F' rows for the worker in gdtFALTAS and stores the
    ''' count in DIASF. The window comes from the absence cut-off setting.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasFalta As Integer
        Dim gRowsDiasFalta() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasFalta = 0

            ' A hand-captured value takes precedence: Total just mirrors Cap1 and no table is
            ' read.
            If oCONCEPTOS("DIASF").Capturado Then
                oCONCEPTOS("DIASF").Total = oCONCEPTOS("DIASF").Cap1
            Else
                ' The comparison is exact and case-sensitive. For any value other than "NO",
                ' nothing is computed and DIASF keeps whatever Cap1 and Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' "A" selects the period's cut-off dates. Any other value selects the period's
                    ' own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    ' Both ends are inclusive. Example: with a window from 01/03 to 15/03 and a
                    ' last movement on 10/03, only rows from 10/03 to 15/03 are counted. A
                    ' movement outside the window leaves the start unchanged.
                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' The key is trimmed and each apostrophe is doubled so it cannot end the
                    ' quoted literal in the DataTable filter expression. Dates are written
                    ' day/month/year. The final term picks the absence kind by its type letter.
                    wFiltro = "(cve146='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (fha194>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='F')"

                    gRowsDiasFalta = gdtFALTAS.Select(wFiltro)

                    ' The day count is simply the number of matching rows. No rows gives zero.
                    wDiasFalta = gRowsDiasFalta.Length

                    ' For payroll type "1" the count is capped at 6. Example: 9 rows give 6, while
                    ' 6 or fewer pass through unchanged.
                    If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (wDiasFalta > 6) Then
                        wDiasFalta = 6
                    End If

                    ' Writing Cap1 as well as Total keeps both in step, which matters because
                    ' c_DAUS_DiasDeAusentismos sums Cap1 and Total separately.
                    oCONCEPTOS("DIASF").Cap1 = wDiasFalta
                    oCONCEPTOS("DIASF").Total = wDiasFalta

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' General-illness incapacity days: counts type 'I' rows in gdtINCAPACIDADES, matched on the
    ''' CLAVE_TRABAJADOR and FECHA columns, and stores the count in DINCAP.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasIncapacidadEG As Integer
        Dim gRowsDiasIncapacidadEG() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasIncapacidadEG = 0

            If oCONCEPTOS("DINCAP").Capturado Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Incapacity methods take their window choice from TipoCorteIncapacidades, not
                    ' from the absence setting, so the two can differ.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' This filter uses the incapacity table's column names but follows the same
                    ' quoting and date format as the absence filters.
                    wFiltro = "(CLAVE_TRABAJADOR='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (FECHA>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and FECHA<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='I')"

                    gRowsDiasIncapacidadEG = gdtINCAPACIDADES.Select(wFiltro)

                    wDiasIncapacidadEG = gRowsDiasIncapacidadEG.Length

                    ' The rule here differs from the sibling methods. For payroll type "1", a
                    ' count of 6 or more becomes 7. Example: 5 rows stay 5, and 6 or 9 rows both
                    ' give 7.
                    If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (wDiasIncapacidadEG >= 6) Then
                        wDiasIncapacidadEG = 7
                    End If

                    oCONCEPTOS("DINCAP").Cap1 = wDiasIncapacidadEG
                    oCONCEPTOS("DINCAP").Total = wDiasIncapacidadEG

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Maternity incapacity days: counts type 'M' rows in gdtINCAPACIDADES and stores the count in
    ''' DIASM. Capture precedence and window rules match DINCAP.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasIncapacidadMaternidad As Integer
        Dim gRowsDiasIncapacidadMaternidad() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasIncapacidadMaternidad = 0

            If oCONCEPTOS("DIASM").Capturado Then
                oCONCEPTOS("DIASM").Total = oCONCEPTOS("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    wFiltro = "(CLAVE_TRABAJADOR='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (FECHA>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and FECHA<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='M')"

                    gRowsDiasIncapacidadMaternidad = gdtINCAPACIDADES.Select(wFiltro)

                    wDiasIncapacidadMaternidad = gRowsDiasIncapacidadMaternidad.Length

                    ' Unlike DINCAP, the cap is 6 and applies only above 6. Example: 8 rows give
                    ' 6.
                    If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (wDiasIncapacidadMaternidad > 6) Then
                        wDiasIncapacidadMaternidad = 6
                    End If

                    oCONCEPTOS("DIASM").Cap1 = wDiasIncapacidadMaternidad
                    oCONCEPTOS("DIASM").Total = wDiasIncapacidadMaternidad

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Work-risk incapacity days: counts type 'T' rows in gdtINCAPACIDADES and stores the count in
    ''' DIAST, with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasIncapacidadRT As Integer
        Dim gRowsDiasIncapacidadRT() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasIncapacidadRT = 0


            If oCONCEPTOS("DIAST").Capturado Then
                oCONCEPTOS("DIAST").Total = oCONCEPTOS("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Shares the incapacity cut-off setting with DINCAP and DIASM, so changing it
                    ' moves all three windows together.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    wFiltro = "(CLAVE_TRABAJADOR='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (FECHA>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and FECHA<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='T')"

                    gRowsDiasIncapacidadRT = gdtINCAPACIDADES.Select(wFiltro)

                    wDiasIncapacidadRT = gRowsDiasIncapacidadRT.Length

                    If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (wDiasIncapacidadRT > 6) Then
                        wDiasIncapacidadRT = 6
                    End If

                    oCONCEPTOS("DIAST").Cap1 = wDiasIncapacidadRT
                    oCONCEPTOS("DIAST").Total = wDiasIncapacidadRT

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts type 'O' rows in gdtFALTAS for DIASO. Its result is one of the five terms summed into
    ''' DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasPermisoSolidario As Integer
        Dim gRowsDiasPermisoSolidario() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasPermisoSolidario = 0

            If oCONCEPTOS("DIASO").Capturado Then
                oCONCEPTOS("DIASO").Total = oCONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Uses the absence cut-off setting, like DIASF, so both counts cover the same
                    ' dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    wFiltro = "(cve146='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (fha194>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='O')"

                    gRowsDiasPermisoSolidario = gdtFALTAS.Select(wFiltro)

                    wDiasPermisoSolidario = gRowsDiasPermisoSolidario.Length

                    If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (wDiasPermisoSolidario > 6) Then
                        wDiasPermisoSolidario = 6
                    End If


                    oCONCEPTOS("DIASO").Cap1 = wDiasPermisoSolidario
                    oCONCEPTOS("DIASO").Total = wDiasPermisoSolidario

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Unpaid-leave days: counts type 'P' rows in gdtFALTAS for DIASP. It is another DAUS term.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasPermisoSinSueldo As Integer
        Dim gRowsDiasPermisoSinSueldo() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasPermisoSinSueldo = 0

            If oCONCEPTOS("DIASP").Capturado Then
                oCONCEPTOS("DIASP").Total = oCONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    wFiltro = "(cve146='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (fha194>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='P')"

                    gRowsDiasPermisoSinSueldo = gdtFALTAS.Select(wFiltro)

                    wDiasPermisoSinSueldo = gRowsDiasPermisoSinSueldo.Length

                    ' Same cap as the other absence counts: above 6 becomes 6 for payroll type "1"
                    ' only.
                    If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (wDiasPermisoSinSueldo > 6) Then
                        wDiasPermisoSinSueldo = 6
                    End If


                    oCONCEPTOS("DIASP").Cap1 = wDiasPermisoSinSueldo
                    oCONCEPTOS("DIASP").Total = wDiasPermisoSinSueldo

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Late-arrival days: counts type 'R' rows in gdtFALTAS for DIASR. It is another DAUS term.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasRetardo As Integer
        Dim gRowsDiasRetardo() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasRetardo = 0

            If oCONCEPTOS("DIASR").Capturado Then
                oCONCEPTOS("DIASR").Total = oCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If


                    wFiltro = "(cve146='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (fha194>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='R')"

                    gRowsDiasRetardo = gdtFALTAS.Select(wFiltro)

                    wDiasRetardo = gRowsDiasRetardo.Length

                    If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (wDiasRetardo > 6) Then
                        wDiasRetardo = 6
                    End If

                    oCONCEPTOS("DIASR").Cap1 = wDiasRetardo
                    oCONCEPTOS("DIASR").Total = wDiasRetardo

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Suspension days: counts type 'S' rows in gdtFALTAS for DIASS. It is the last of the five
    ''' DAUS terms.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasSuspendido As Integer
        Dim gRowsDiasSuspendido() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasSuspendido = 0

            If oCONCEPTOS("DIASS").Capturado Then
                oCONCEPTOS("DIASS").Total = oCONCEPTOS("DIASS").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    wFiltro = "(cve146='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (fha194>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='S')"

                    gRowsDiasSuspendido = gdtFALTAS.Select(wFiltro)

                    wDiasSuspendido = gRowsDiasSuspendido.Length

                    If (oTRABAJADOR.ClaveTipoNomina.Trim = "1") And (wDiasSuspendido > 6) Then
                        wDiasSuspendido = 6
                    End If

                    oCONCEPTOS("DIASS").Cap1 = wDiasSuspendido
                    oCONCEPTOS("DIASS").Total = wDiasSuspendido

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Total absence days: sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS. Those five methods
    ''' must therefore run first, or stale values are summed.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasAusentismos As Integer
        Dim gRowsDiasAusentismos() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasAusentismos = 0

            ' DAUS has no capture check. When the setting is "NO" it is always recomputed,
            ' overwriting any hand-entered DAUS value.
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    wFechaInicial = oPERIODO.FechaCorteInicial
                    wFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    wFechaInicial = oPERIODO.FechaInicial
                    wFechaFinal = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                    wFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If

                ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give DAUS 6. The cap of
                ' 6 applies to each term on its own, not to this sum.
                oCONCEPTOS("DAUS").Cap1 = (oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1)
                ' Total is summed from the terms' Totals rather than copied from Cap1, so each
                ' side follows its own inputs.
                oCONCEPTOS("DAUS").Total = (oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total)

            End If

        Catch exc As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Paid-leave days: counts type 'C' rows in gdtAUSENTISMOSc and stores the count in DIASC. No
    ''' cap is applied for any payroll type.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasPermisoConSueldo As Integer
        Dim gRowsDiasPermisoConSueldo() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasPermisoConSueldo = 0

            If oCONCEPTOS("DIASC").Capturado Then
                oCONCEPTOS("DIASC").Total = oCONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If


                    wFiltro = "(cve146='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (fha194>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='C')"

                    ' This reads a different table from the unpaid-absence counts, using the same
                    ' cve146 and fha194 filter form.
                    gRowsDiasPermisoConSueldo = gdtAUSENTISMOSc.Select(wFiltro)

                    wDiasPermisoConSueldo = gRowsDiasPermisoConSueldo.Length

                    ' Only Total is written, so a computed DIASC leaves Cap1 at its previous
                    ' value.
                    oCONCEPTOS("DIASC").Total = wDiasPermisoConSueldo

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + exc.Message)
        End Try


    End Function

    ''' <summary>
    ''' Rest days: counts type 'D' rows in gdtAUSENTISMOSc and stores the count in DDESC. It uses
    ''' the absence window, with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim wFechaInicial As Date
        Dim wFechaFinal As Date
        Dim wDiasDeDescanso As Integer
        Dim gRowsDiasDeDescanso() As DataRow

        Dim wFiltro As String
        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            wDiasDeDescanso = 0

            If oCONCEPTOS("DDESC").Capturado Then
                oCONCEPTOS("DDESC").Total = oCONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        wFechaInicial = oPERIODO.FechaCorteInicial
                        wFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        wFechaInicial = oPERIODO.FechaInicial
                        wFechaFinal = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= wFechaInicial And oTRABAJADOR.FechaUltimoMov <= wFechaFinal Then
                        wFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    wFiltro = "(cve146='" + Replace(oTRABAJADOR.Clave.Trim, "'", "''") + "') and (fha194>='" + Format(wFechaInicial, "dd/MM/yyyy") + "' and fha194<='" + Format(wFechaFinal, "dd/MM/yyyy") + "') and (tipo ='D')"

                    gRowsDiasDeDescanso = gdtAUSENTISMOSc.Select(wFiltro)

                    wDiasDeDescanso = gRowsDiasDeDescanso.Length

                    ' As with DIASC, only Total changes. The count is not part of the DAUS sum.
                    oCONCEPTOS("DDESC").Total = wDiasDeDescanso

                End If
            End If

        Catch exc As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + exc.Message)
        End Try


    End Function

End Class
