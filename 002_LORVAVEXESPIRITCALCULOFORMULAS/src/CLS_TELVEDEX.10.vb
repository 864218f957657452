' Computes payroll day counts and day-based amounts for one worker and period, writing every
' result into the concepts collection, which is keyed by concept code; the functions themselves
' return nothing. Most methods honour a captured concept by copying Cap1 into Total. Otherwise
' they count rows in global absence and vacation DataTables, filtered by worker key and by a date
' window that gPARAMS02 selects. The methods read each other's outputs through the shared
' concepts: DNOM uses DVAC.Cap1, SEPD and the absence totals, DVIG uses DVAC.Cap1, SEPD uses DNOM
' or DVIG and DAUS, and 49 uses DNOM. The calling order therefore decides the figures. Each method
' catches any exception, shows it in a message box and carries on, leaving the concepts as far as
' they were updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets DDESC to the number of rest-day rows (tipo 'D') in gdtAUSENTISMOSc for the worker
    ''' inside the absence window, unless DDESC is captured. When PagoVigencia is anything other
    ''' than "NO" and nothing is captured, DDESC.Total keeps whatever value it already had.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim dr As DataRow()
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cDESC As Integer
        Dim vFILTRO As String
        Dim vFecha_Inicial As Date
        Dim vFecha_Final As Date

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            '--- Inicializo contador
            cDESC = 0

            If oCONCEPTOS("DDESC").Capturado = True Then
                oCONCEPTOS("DDESC").Total = oCONCEPTOS("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The absence window comes from TipoCorteAusentismo: "A" uses the period's
                    ' cut-off dates, and any other value uses the period's own start and end.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFecha_Inicial = oPERIODO.FechaCorteInicial
                        vFecha_Final = oPERIODO.FechaCorteFinal
                    Else
                        vFecha_Inicial = oPERIODO.FechaInicial
                        vFecha_Final = oPERIODO.FechaFinal
                    End If

                    ' A worker whose last movement falls inside the window is counted only from
                    ' that date. For example, a window of 01/03 to 15/03 with a movement on 10/03
                    ' counts 10/03 to 15/03; a movement outside the window leaves it whole.
                    If oTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And oTRABAJADOR.FechaUltimoMov <= vFecha_Final Then
                        vFecha_Inicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' Single quotes in the worker key are doubled so the key stays one literal in
                    ' the DataTable.Select expression; both window ends are inclusive.
                    vFILTRO = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (tipo ='D')"

                    dr = gdtAUSENTISMOSc.Select(vFILTRO)
                    ' Each matching row counts as one day, so two rows for the same date count as
                    ' two.
                    cDESC = dr.Length
                    oCONCEPTOS("DDESC").Total = cDESC
                End If
            End If


        Catch ex As Exception
            ' The error is only shown, and DDESC keeps whatever value it had when the exception
            ' was raised.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Sets DIASX to the count of rows with absence key 'X' for the worker in gdtDESCANSOSANTI,
    ''' unless DIASX is captured. Like DDESC, it computes nothing when PagoVigencia is not "NO".
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim dr As DataRow()
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cDESC As Integer
        Dim vFILTRO As String
        Dim vFecha_Inicial As Date
        Dim vFecha_Final As Date

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            '--- Inicializo contador
            cDESC = 0

            If oCONCEPTOS("DIASX").Capturado = True Then
                oCONCEPTOS("DIASX").Total = oCONCEPTOS("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFecha_Inicial = oPERIODO.FechaCorteInicial
                        vFecha_Final = oPERIODO.FechaCorteFinal
                    Else
                        vFecha_Inicial = oPERIODO.FechaInicial
                        vFecha_Final = oPERIODO.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And oTRABAJADOR.FechaUltimoMov <= vFecha_Final Then
                        vFecha_Inicial = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter holds only the worker key and the absence key, so every such row
                    ' in the table counts whatever its date.
                    vFILTRO = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (CLAVE_AUSENTISMO ='X')"

                    dr = gdtDESCANSOSANTI.Select(vFILTRO)
                    cDESC = dr.Length
                    oCONCEPTOS("DIASX").Total = cDESC
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds DVAC from two sources and keeps them apart: Cap1 holds the vacation days inside the
    ''' window from gdtVACACIONES, Cap2 the worker's rows in gdtVACACIONESANTI, and Total their sum.
    ''' Unlike DDESC, it runs whatever PagoVigencia says.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim dr As DataRow()
        Dim dr2 As DataRow()
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cVAC As Integer
        Dim cVAC2 As Integer
        Dim vFILTRO, vFILTRO2 As String
        Dim vFecha_Inicial As Date
        Dim vFecha_Final As Date

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            '--- Inicializo contador
            cVAC = 0
            cVAC2 = 0

            ' When DVAC is captured only Total is set, so Cap1 and Cap2 keep the values that
            ' c_DNOM_DiasDeNomina and c_DVIG_DiasTrabajados later read.
            If oCONCEPTOS("DVAC").Capturado = True Then
                oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
            Else
                ' The window follows TipoCorteVacaciones rather than TipoCorteAusentismo, so
                ' vacation and absence counts can cover different dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    vFecha_Inicial = oPERIODO.FechaCorteInicial
                    vFecha_Final = oPERIODO.FechaCorteFinal
                Else
                    vFecha_Inicial = oPERIODO.FechaInicial
                    vFecha_Final = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And oTRABAJADOR.FechaUltimoMov <= vFecha_Final Then
                    vFecha_Inicial = oTRABAJADOR.FechaUltimoMov
                End If

                '/////// Dias de Vacaciones Actual
                vFILTRO = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and fecha <='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                dr = gdtVACACIONES.Select(vFILTRO)
                cVAC = dr.Length

                '/////// Dias de Vacaciones Anterior
                vFILTRO2 = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (CLAVE_AUSENTISMO ='V')"
                ' Cap2's rows are filtered with no date condition, so every row for the worker
                ' with absence key 'V' in gdtVACACIONESANTI counts.
                dr2 = gdtVACACIONESANTI.Select(vFILTRO2)
                cVAC2 = dr2.Length

                ' Cap1 is overwritten with the in-window count because DNOM and DVIG subtract
                ' DVAC.Cap1, not Total. For example, 3 days in the window and 2 earlier rows give
                ' Cap1 3, Cap2 2 and Total 5.
                oCONCEPTOS("DVAC").Cap1 = cVAC
                oCONCEPTOS("DVAC").Cap2 = cVAC2
                oCONCEPTOS("DVAC").Total = cVAC + cVAC2
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes DNOM, the days to pay, from DiasTrabajados, DVAC.Cap1, SEPD.Total, DIASC,
    ''' DVIG.Total and the absence totals as they stand when it runs. On the path that is not "SI"
    ''' it also rewrites each absence Cap1, sets DAUS and may sync DVIG.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cVAC_Ant As Integer
        Dim dr As DataRow()
        Dim vFILTRO As String
        Dim vFecha_Inicial As Date
        Dim vFecha_Final As Date
        Dim vDiasVacaciones As Double
        Dim vOtrasAusencias As Double
        Dim vDiasBase As Double

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            cVAC_Ant = 0

            ' cVAC_Ant uses the vacation window rule whatever PagoVigencia holds.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                vFecha_Inicial = oPERIODO.FechaCorteInicial
                vFecha_Final = oPERIODO.FechaCorteFinal
            Else
                vFecha_Inicial = oPERIODO.FechaInicial
                vFecha_Final = oPERIODO.FechaFinal
            End If

            If oTRABAJADOR.FechaUltimoMov >= vFecha_Inicial And oTRABAJADOR.FechaUltimoMov <= vFecha_Final Then
                vFecha_Inicial = oTRABAJADOR.FechaUltimoMov
            End If

            '--- Se obtienen los dias de vacaciones
            vFILTRO = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(vFecha_Inicial, "dd/MM/yyyy") & "' and fecha <='" & Format(vFecha_Final, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

            ' cVAC_Ant counts vacation rows in gdtVACACIONESPERANT inside the window. It is worked
            ' out even when DNOM is captured, but it is only subtracted on the computed paths.
            dr = gdtVACACIONESPERANT.Select(vFILTRO)
            cVAC_Ant = dr.Length

            ' A captured DNOM is copied into both DNOM and DVIG, so the two end up equal.
            If oCONCEPTOS("DNOM").Capturado = True Then
                oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Cap1
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DNOM").Cap1
            Else
                ' Only the exact text "SI" takes this path; every other value, not just "NO", goes
                ' to the Else branch.
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' Dias a pagar
                    oCONCEPTOS("DNOM").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS("DVAC").Cap1
                    vDiasBase = oCONCEPTOS("DNOM").Total
                    ' vDiasVacaciones and vOtrasAusencias are still 0 here because only the Else
                    ' branch assigns them, so this step just adds SEPD.Total. Example: 15 days
                    ' worked, DVAC.Cap1 of 2, SEPD of 0 and cVAC_Ant of 1 give 15 − 2 = 13 here,
                    ' then 12 after the next line.
                    oCONCEPTOS("DNOM").Total = vDiasBase - (vDiasVacaciones + vOtrasAusencias) + oCONCEPTOS("SEPD").Total
                    oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Total - cVAC_Ant
                Else
                    ' A category starting with "S" whose DVIG is already above 6 gets a base of 6
                    ' plus SEPD; every other case gets DiasTrabajados plus SEPD. DVIG.Total is
                    ' read as it stands at this point.
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And oCONCEPTOS("DVIG").Total > 6 Then
                        vDiasBase = 6 + oCONCEPTOS("SEPD").Total
                    Else
                        vDiasBase = oTRABAJADOR.DiasTrabajados + oCONCEPTOS("SEPD").Total
                    End If

                    ' Dias de vacaciones
                    vDiasVacaciones = oCONCEPTOS("DVAC").Cap1 + oCONCEPTOS("DIASC").Total
                    ' Otras ausencias
                    vOtrasAusencias = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                    ' Dias a pagar
                    oCONCEPTOS("DNOM").Total = vDiasBase - vDiasVacaciones

                    ' An "S" category is capped at 6 days, then the result is floored at 0.
                    ' Example: category S, 7 days worked, DVIG 6, SEPD 0, DVAC.Cap1 1 and DIASC 0
                    ' give a base of 7 and DNOM of 6, and neither check changes it.
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" And oCONCEPTOS("DNOM").Total > 6 Then
                        oCONCEPTOS("DNOM").Total = 6
                    End If

                    If oCONCEPTOS("DNOM").Total < 0 Then
                        oCONCEPTOS("DNOM").Total = 0
                    End If

                    ' Each absence's Cap1 is overwritten with its Total, which replaces any
                    ' captured quantity.
                    oCONCEPTOS("DIASF").Cap1 = oCONCEPTOS("DIASF").Total
                    oCONCEPTOS("DINCAP").Cap1 = oCONCEPTOS("DINCAP").Total
                    oCONCEPTOS("DIASM").Cap1 = oCONCEPTOS("DIASM").Total
                    oCONCEPTOS("DIAST").Cap1 = oCONCEPTOS("DIAST").Total
                    oCONCEPTOS("DIASO").Cap1 = oCONCEPTOS("DIASO").Total
                    oCONCEPTOS("DIASP").Cap1 = oCONCEPTOS("DIASP").Total
                    oCONCEPTOS("DIASR").Cap1 = oCONCEPTOS("DIASR").Total
                    oCONCEPTOS("DIASS").Cap1 = oCONCEPTOS("DIASS").Total
                    ' DAUS here sums six types: DIASF, DIASO, DIASP, DIASR, DIASS and DIASJ.
                    ' c_SEPD_SeptimoDia may later replace DAUS.Total with a nine-type sum that
                    ' also adds DINCAP, DIASM and DIAST.
                    oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 _
                                            + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 _
                                            + oCONCEPTOS("DIASS").Cap1 + oCONCEPTOS("DIASJ").Cap1
                    oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total _
                                             + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total _
                                             + oCONCEPTOS("DIASS").Total + oCONCEPTOS("DIASJ").Total
                    ' With PagoVigencia "NO", a captured DVIG overrides DNOM; otherwise DVIG takes
                    ' DNOM's value. This happens before cVAC_Ant is subtracted, so DVIG does not
                    ' include that reduction.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If oCONCEPTOS("DVIG").Capturado = True Then
                            oCONCEPTOS("DNOM").Total = oCONCEPTOS("DVIG").Total
                        Else
                            oCONCEPTOS("DVIG").Total = oCONCEPTOS("DNOM").Total
                        End If
                    End If

                    oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Total - cVAC_Ant
                End If

                ' This floor is shared by both computed paths, since subtracting cVAC_Ant can push
                ' DNOM below 0.
                If oCONCEPTOS("DNOM").Total < 0 Then
                    oCONCEPTOS("DNOM").Total = 0
                End If
            End If


        Catch ex As Exception
            ' The message carries the worker key so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Adds to concept 49 the Total of every perception listed in
    ''' gPARAMS02.ConceptosPrevisionSocial, then sets EX49 to 49 plus the exempt part of concept 45.
    ''' Concept 49 is not cleared first, so the sum builds on whatever 49.Total holds when this
    ''' runs.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CDNOM As Integer
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim vConceptoPS As String
        Dim vValorUMA As Double
        Dim vTopado As Double
        Dim vUMA_Diario As Double

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' CInt rounds the day sum to the nearest whole number, with halves going to even: 6.5
            ' gives 6 and 7.5 gives 8.
            CDNOM = CInt(oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)
            vValorUMA = gPARAMS02.UMA_Diario
            ' vTopado is the daily UMA times those days, with the fraction cut off by
            ' Decimal.Truncate; for example, 100.5 × 7 = 703.5 becomes 703.
            vTopado = vValorUMA * CDNOM
            vTopado = CDbl(Decimal.Truncate(CDec(vTopado)))

            For Each oCONCEPTO In mCONCEPTOS
                vConceptoPS = oCONCEPTO.Clave.Trim() & ","
                ' A concept qualifies when its key appears as a whole comma-separated entry in
                ' ConceptosPrevisionSocial (blanks removed and a comma at both ends, so the last key
                ' needs no trailing comma) and it is a perception ("P"). InStr returns a position,
                ' and any position above 0 counts as a match.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & vConceptoPS) > 0 And oCONCEPTO.TipoConcepto.Trim() = "P" Then
                    oCONCEPTOS("49").Total += oCONCEPTO.Total
                End If
            Next

            ' EX49 is recomputed on each call from the current 49 total and 45.Exento.
            oCONCEPTOS("EX49").Total = oCONCEPTOS("49").Total + oCONCEPTOS("45").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC.Total from the captured Cap1 when that is nonzero, or else from the worker's
    ''' DiasVacaciones when that is positive. A 0 leaves the earlier Total in place, such as one set
    ''' by c_DVAC_DiasDeVacaciones. The annual, balance and overtime parameters are not read.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Integer = 0
        Dim vDiasVacaciones As Integer

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("DVAC").Capturado = True Then
                If oCONCEPTOS("DVAC").Cap1 <> 0 Then
                    oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                End If
            Else
                vDiasVacaciones = oTRABAJADOR.DiasVacaciones

                If vDiasVacaciones > 0 Then
                    oCONCEPTOS("DVAC").Total = vDiasVacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes DVIG in three steps: DiasTrabajados less the vacation-type days, then less absences
    ''' under PagoVigencia "NO", then less any window vacation rows beyond DVAC.Cap1. A captured
    ''' DVIG skips all of this.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CVAC As Double = 0
        Dim CAUS As Double = 0
        Dim DR As DataRow()
        Dim vFECHA_INICIAL As Date
        Dim vFECHA_FINAL As Date
        Dim vFILTRO As String
        Dim nVACPeriodo As Integer

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("DVIG").Capturado = True Then
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DVIG").Cap1
            Else
                ' CVAC adds DVAC.Cap1, DIASC, DIASX and DPXP, so DIASX and DPXP must already hold
                ' their totals.
                CVAC = oCONCEPTOS("DVAC").Cap1 + oCONCEPTOS("DIASC").Total + oCONCEPTOS("DIASX").Total + oCONCEPTOS("DPXP").Total
                ' CAUS covers eight absence types, and DIASJ is not among them.
                CAUS = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                ' Example: category Q, 15 days worked, DVAC.Cap1 of 2 and no other vacation-type
                ' days give 13.
                oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados - CVAC

                ' An "S" category is capped at 6 days before absences are applied.
                If Mid(oPERIODO.Categoria.Trim(), 1, 1) = "S" And oCONCEPTOS("DVIG").Total > 6 Then
                    oCONCEPTOS("DVIG").Total = 6
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When absences reach the category limit (6 for "S", 15 for "Q"), DVIG is set
                    ' to that limit instead of being reduced; below it, CAUS is subtracted.
                    ' Continuing the example, 3 absences give 13 − 3 = 10.
                    If Mid(oPERIODO.Categoria.Trim(), 1, 1) = "S" And CAUS >= 6 Then
                        oCONCEPTOS("DVIG").Total = 6
                    Else

                        If Mid(oPERIODO.Categoria.Trim(), 1, 1) = "Q" And CAUS >= 15 Then
                            oCONCEPTOS("DVIG").Total = 15
                        Else
                            oCONCEPTOS("DVIG").Total -= CAUS
                        End If

                    End If
                End If

                nVACPeriodo = 0


                ' The window rule matches c_DVAC_DiasDeVacaciones, so this gdtVACACIONES count
                ' equals DVAC.Cap1 when DVAC was computed rather than captured.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    vFECHA_INICIAL = oPERIODO.FechaCorteInicial
                    vFECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    vFECHA_INICIAL = oPERIODO.FechaInicial
                    vFECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= vFECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= vFECHA_FINAL Then
                    vFECHA_INICIAL = oTRABAJADOR.FechaUltimoMov
                End If

                vFILTRO = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(vFECHA_INICIAL, "dd/MM/yyyy") & "' and fecha <='" & Format(vFECHA_FINAL, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                ' Vacation rows in gdtVACACIONES within the window not already counted in DVAC.Cap1
                ' are subtracted here, and the result is clamped at 0.
                DR = gdtVACACIONES.Select(vFILTRO)
                nVACPeriodo = DR.Length
                ' Continuing the example, 3 window rows against a DVAC.Cap1 of 2 subtract 1,
                ' leaving 9; a Cap1 of 3 or more subtracts nothing.
                oCONCEPTOS("DVIG").Total -= Math.Max(0, nVACPeriodo - oCONCEPTOS("DVAC").Cap1)

                If oCONCEPTOS("DVIG").Total < 0 Then
                    oCONCEPTOS("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges or pays each absence type through concepts 02A to 02L and resets SEPD to 0. It
    ''' prices anything only when PagoVigencia is "NO" and DAUS.Total is below 7; otherwise every
    ''' 02x concept keeps its previous values.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nPagoCF As Double
        Dim vFactor As Double
        Dim NValor_Vig As Object
        Dim nDias As Integer = 0
        Dim nMultFactor As Integer

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            ' Most absence days are weighted by 1.16 before pricing; DIASO (02E) is priced without
            ' it.
            vFactor = 1.16

            ' Any SEPD value from an earlier step is dropped here, whichever branch follows.
            oCONCEPTOS("SEPD").Total = 0
            If gPARAMS02.PagoVigencia = "NO" Then
                NValor_Vig = oCONCEPTOS("DNOM").Total / 6
            Else
                NValor_Vig = oCONCEPTOS("DVIG").Total / 6
            End If

            oCONCEPTOS("SEPD").Cap1 = 0
            oCONCEPTOS("SEPD").Total = 0

            If gPARAMS02.PagoVigencia = "NO" And oCONCEPTOS("DAUS").Total < 7 Then

                ' Faltas
                If oCONCEPTOS("DIASF").Total >= 1 Then
                    ' The blocks below share one pattern: days × 1.16 go through
                    ' TruncaDecimalesDos with 2, Cap1 keeps the raw days, Exento is 0, and Total
                    ' and Gravado get the negated product with SueldoDiario. Example: 2 days give
                    ' 2.32 before that call, and if it returns 2.32 with a SueldoDiario of 300,
                    ' Total and Gravado are −696. A type with fewer than 1 day is skipped.
                    nPagoCF = oCONCEPTOS("DIASF").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02A").Cap1 = oCONCEPTOS("DIASF").Total
                    oCONCEPTOS("02A").Total = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                    oCONCEPTOS("02A").Exento = 0
                    oCONCEPTOS("02A").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                End If

                ' Dias de Justificantes
                If oCONCEPTOS("DIASJ").Total >= 1 Then
                    nPagoCF = oCONCEPTOS("DIASJ").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02L").Cap1 = oCONCEPTOS("DIASJ").Total
                    oCONCEPTOS("02L").Total = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                    oCONCEPTOS("02L").Exento = 0
                    oCONCEPTOS("02L").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                End If

                ' Medio Dia De Incapacidad de Accidente
                If oCONCEPTOS("DIASM").Total >= 1 Then
                    nPagoCF = oCONCEPTOS("DIASM").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02C").Cap1 = oCONCEPTOS("DIASM").Total
                    oCONCEPTOS("02C").Total = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                    oCONCEPTOS("02C").Exento = 0
                    oCONCEPTOS("02C").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                End If


                ' Dia De Incapacidad de Trabajo de Incapacidad
                If oCONCEPTOS("DIAST").Total >= 1 Then
                    nPagoCF = oCONCEPTOS("DIAST").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02D").Cap1 = oCONCEPTOS("DIAST").Total
                    oCONCEPTOS("02D").Total = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                    oCONCEPTOS("02D").Exento = 0
                    oCONCEPTOS("02D").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                End If

                'Dias Otras Ausencias
                If oCONCEPTOS("DIASO").Total >= 1 Then
                    ' DIASO days are neither weighted nor passed through TruncaDecimalesDos, so 1
                    ' day at a SueldoDiario of 300 gives −300.
                    nPagoCF = oCONCEPTOS("DIASO").Total
                    oCONCEPTOS("02E").Cap1 = oCONCEPTOS("DIASO").Total
                    oCONCEPTOS("02E").Total = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                    oCONCEPTOS("02E").Exento = 0
                    oCONCEPTOS("02E").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                End If

                ' Dias de Permiso por Paternidad
                If oCONCEPTOS("DIASP").Total >= 1 Then
                    nPagoCF = oCONCEPTOS("DIASP").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02F").Cap1 = oCONCEPTOS("DIASP").Total
                    oCONCEPTOS("02F").Total = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                    oCONCEPTOS("02F").Exento = 0
                    oCONCEPTOS("02F").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                End If

                'Dias de Permiso por Luto
                If oCONCEPTOS("DIASR").Total >= 1 Then
                    nPagoCF = oCONCEPTOS("DIASR").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02G").Cap1 = oCONCEPTOS("DIASR").Total
                    oCONCEPTOS("02G").Total = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                    oCONCEPTOS("02G").Exento = 0
                    oCONCEPTOS("02G").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                End If

                'Dias de Permiso por Suspension
                If oCONCEPTOS("DIASS").Total >= 1 Then
                    nPagoCF = oCONCEPTOS("DIASS").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02H").Cap1 = oCONCEPTOS("DIASS").Total
                    oCONCEPTOS("02H").Total = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                    oCONCEPTOS("02H").Exento = 0
                    oCONCEPTOS("02H").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario) * -1
                End If

                ' Paid leave (02I) and vacation rest days (02J) are paid, not deducted, so their
                ' Total and Gravado stay positive.
                If oCONCEPTOS("DIASC").Total >= 1 Then
                    ' Example: 1 DIASC day gives 1.16 before TruncaDecimalesDos; at a SueldoDiario
                    ' of 300 that comes to about 348 paid.
                    nPagoCF = oCONCEPTOS("DIASC").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02I").Cap1 = oCONCEPTOS("DIASC").Total
                    oCONCEPTOS("02I").Total = (nPagoCF * mTRABAJADOR.SueldoDiario)
                    oCONCEPTOS("02I").Exento = 0
                    oCONCEPTOS("02I").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario)
                End If

                ' Dias De Descanso
                If oCONCEPTOS("DIASX").Total >= 1 Then
                    nPagoCF = oCONCEPTOS("DIASX").Total * vFactor
                    nPagoCF = CLS_TRABAJADORc.TruncaDecimalesDos(nPagoCF, 2)
                    oCONCEPTOS("02J").Cap1 = oCONCEPTOS("DIASX").Total
                    oCONCEPTOS("02J").Total = (nPagoCF * mTRABAJADOR.SueldoDiario)
                    oCONCEPTOS("02J").Exento = 0
                    oCONCEPTOS("02J").Gravado = (nPagoCF * mTRABAJADOR.SueldoDiario)
                End If


                ' DAUS.Total is replaced by the sum of nine absence types, including DINCAP,
                ' DIASM, DIAST and DIASJ, so it can differ from the six-type value that DNOM
                ' wrote.
                If gPARAMS02.PagoVigencia = "NO" And oCONCEPTOS("DAUS").Total < 7 Then
                    oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total _
                                             + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total _
                                             + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total _
                                             + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total _
                                             + oCONCEPTOS("DIASJ").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DAUS.Total to Cap1 when DAUS is captured or Cap1 is nonzero, and otherwise to the
    ''' worker's DiasAusentismo. The annual, balance and overtime parameters are not read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 wins even when Capturado is False, so a Cap1 left by
            ' c_DNOM_DiasDeNomina on the same collection also takes this branch.
            If oCONCEPTOS("DAUS").Cap1 <> 0 Or oCONCEPTOS("DAUS").Capturado = True Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
            Else
                oCONCEPTOS("DAUS").Total = oTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
End Class
