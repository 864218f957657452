' Computes payroll concept totals for one worker in one period: day counts (DVIG, SEPD, DAUS, DPE,
' DDESC, DINCAP), employer provisions (PIMSP, PINFP, PROAG, AGUI, PVAC, PROPV, SAR), a fixed AYDE
' amount, and the PERC and NOGR sums. The functions store their results in the Total (and
' sometimes Cap1) of items in the shared concept collection rather than returning values. Later
' functions read what earlier ones stored, so the caller's order of calls decides the results:
' PIMSP reads DAUS and DINCAP, the provisions read DNOM and DPEND, and PERC sums whatever the
' collection holds when it runs. Global parameters (gPARAMS02) and global tables (dbPORCIMSS,
' gdtREgPATRONALES, dbTIPOSINTEGRACION) supply rates and per-seniority day counts. Each function
' catches its own exceptions and shows them in a message box, leaving any totals it had already
' written in place.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Data.OleDb
Imports System.Data
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets DVIG.Total. A captured DVIG takes its Cap1 as is. Otherwise DVIG is worked days minus
    ''' the rest-type days (DVAC + DIASC + DPXP), clamped at zero. Example: 15 worked days with DVAC
    ''' 3, DIASC 0 and DPXP 1 gives 15 - 4 = 11. It reads those concepts' Totals, so they must
    ''' already hold this period's values.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Descanso As Double
        Dim Ausentismos As Double

        Descanso = 0
        Ausentismos = 0


        Try

            'LAS ENTRADAS DE DATOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS

            ' A captured value is taken verbatim; the zero clamp further down applies only in the
            ' computed branch.
            If cCONCEPTOS.Item("DVIG").Capturado = True Then
                cCONCEPTOS.Item("DVIG").Total = cCONCEPTOS.Item("DVIG").Cap1

            Else

                Descanso = cCONCEPTOS.Item("DVAC").Total + cCONCEPTOS.Item("DIASC").Total + cCONCEPTOS.Item("DPXP").Total
                ' The absence sum is used only by the PagoVigencia test below; it never reduces
                ' DVIG directly.
                Ausentismos = cCONCEPTOS.Item("DIASF").Total + cCONCEPTOS.Item("DIASO").Total + cCONCEPTOS.Item("DIASP").Total + cCONCEPTOS.Item("DIASR").Total + cCONCEPTOS.Item("DIASS").Total


                cCONCEPTOS.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados - Descanso

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Example: with a category starting with "Q", 15 worked days and absences
                    ' DIASF 10 + DIASO 6 = 16 > 15, DVIG is reset to the full 15 worked days. This
                    ' discards the rest days subtracted above. And does not short-circuit, so both
                    ' sides are evaluated.
                    If Mid(cPERIODO.Categoria, 1, 1) = "Q" And Ausentismos > cTRABAJADOR.DiasTrabajados Then
                        cCONCEPTOS.Item("DVIG").Total = cTRABAJADOR.DiasTrabajados
                    End If

                End If


                ' Keeps the computed DVIG non-negative when rest days exceed worked days, e.g. 5 -
                ' 7 = -2 becomes 0.
                If cCONCEPTOS.Item("DVIG").Total < 0 Then
                    cCONCEPTOS.Item("DVIG").Total = 0
                End If


            End If

        Catch ex As Exception
            ' The error is reported and swallowed; DVIG keeps whatever value was last written
            ' before the failure.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Stores one sixth of DNOM in SEPD.Cap1 and one sixth of DVIG in SEPD.Total, both zeroed for
    ''' 7-day periods, then rewrites DAUS.Total. Example: DNOM 12 and DVIG 9 give Cap1 2 and Total
    ''' 1.5. Because it reads DVIG, the DVIG function has to run first.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasSemana As Integer
        Dim DiasGlobal As Integer = 0

        Dim SueldoDiario As Object

        Try

            'LAS ENTRADAS DE DATOS
            cTRABAJADOR = mTRABAJADOR
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS


            If gPARAMS02.PagoVigencia = "NO" Then
                SueldoDiario = cCONCEPTOS.Item("DNOM").Total / 6
            Else
                SueldoDiario = cCONCEPTOS.Item("DVIG").Total / 6
            End If


            ' SEPD.Cap1 is based on DNOM and SEPD.Total on DVIG whatever the PagoVigencia setting.
            cCONCEPTOS.Item("SEPD").Cap1 = cCONCEPTOS.Item("DNOM").Total / 6
            cCONCEPTOS.Item("SEPD").Total = cCONCEPTOS.Item("DVIG").Total / 6


            ' A 7-day period gets no SEPD at all, overriding the sixths just computed.
            If cPERIODO.Dias = 7 Then
                cCONCEPTOS.Item("SEPD").Cap1 = 0
                cCONCEPTOS.Item("SEPD").Total = 0
            End If


            ' DAUS is overwritten here. With PagoVigencia "NO" it is the sum of eight absence-type
            ' day concepts; otherwise it is a flat 7. Any DAUS set earlier, including by
            ' c_DAUS_DiasAusentismos, is lost if this function runs later.
            If gPARAMS02.PagoVigencia = "NO" Then

                ' The sum includes DINCAP, which c_PIMSP_PROVISION_IMSS_ subtracts back out when
                ' it derives its own absence count.
                cCONCEPTOS.Item("DAUS").Total = cCONCEPTOS.Item("DIASF").Total + cCONCEPTOS.Item("DINCAP").Total + cCONCEPTOS.Item("DIASM").Total + cCONCEPTOS.Item("DIAST").Total + cCONCEPTOS.Item("DIASO").Total + cCONCEPTOS.Item("DIASP").Total + cCONCEPTOS.Item("DIASR").Total + cCONCEPTOS.Item("DIASS").Total

            Else
                cCONCEPTOS.Item("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DAUS takes its Cap1 when Cap1 is non-zero or the concept is marked captured; otherwise it
    ''' takes the worker's DiasAusentismo. Example: Cap1 3 gives 3, while Cap1 0 on an uncaptured
    ''' concept with a worker value of 2 gives 2.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Or evaluates both sides, and either condition selects Cap1, so a captured concept
            ' with Cap1 0 forces DAUS to 0.
            If cCONCEPTOS.Item("DAUS").Cap1 <> 0 Or cCONCEPTOS.Item("DAUS").Capturado = True Then
                cCONCEPTOS.Item("DAUS").Total = cCONCEPTOS.Item("DAUS").Cap1
            Else
                cCONCEPTOS.Item("DAUS").Total = cTRABAJADOR.DiasAusentismo

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose fecha_ausentismo lies between the
    ''' period's start and end dates, both ends included, and stores the count in DPE. Each matching
    ''' row counts as one day, so two rows for the same date count twice.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim DatosAusentismo As DataTable
            Dim fErrores() As DataRow, fFilter As String
            Dim cPERIODO As CLS_PERIODO
            Dim DiasPermisoEspecial As Integer

            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO


            DatosAusentismo = cTRABAJADOR.GetAusentismos

            If DatosAusentismo IsNot Nothing Then

                ' DataTable.Select reads date literals between # signs in month/day/year order, so
                ' both bounds are formatted MM/dd/yyyy whatever the local culture. A stored value
                ' with a time of day after midnight on the final date compares greater than the
                ' bound and is not counted.
                fFilter = "(fecha_ausentismo>=#" & Format(cPERIODO.FechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" & Format(cPERIODO.FechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('PE'))"
                fErrores = DatosAusentismo.Select(fFilter)

                DiasPermisoEspecial = fErrores.Length

            End If

            ' This line runs even when the absence table is Nothing; DiasPermisoEspecial then
            ' keeps its default, so DPE is set to 0.
            cCONCEPTOS.Item("DPE").Total = DiasPermisoEspecial

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC.Total unconditionally; unlike DAUS and DINCAP, a
    ''' captured value cannot override it.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS

            cCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same rule as DAUS: a non-zero Cap1 or the Capturado flag wins, otherwise the
    ''' worker's DiasIncapacidad applies. Its result is read by c_PIMSP_PROVISION_IMSS_ and by the
    ''' DAUS sum in c_SEPD_SeptimoDia, so it has to be computed before them.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            cCONCEPTOS = mCONCEPTOS

            If cCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or cCONCEPTOS.Item("DINCAP").Capturado = True Then
                cCONCEPTOS.Item("DINCAP").Total = cCONCEPTOS.Item("DINCAP").Cap1
            Else
                cCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad

            End If


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds PIMSP as the sum of eight employer components, each a daily base times a day count
    ''' times a percentage rate. The rates come from the newest applicable dbPORCIMSS row, and the
    ''' risk rate from the worker's row in gdtREgPATRONALES. The first four components use period
    ''' days minus incapacity days; the rest also subtract the other absences. PROIV and PROCV
    ''' receive the invalidity and cvp components separately.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cPERIODO As CLS_PERIODO
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim fErrores() As DataRow, dRow As DataRow
        Dim SalarioMinimoDF As Double, Tope_Exedente As Double, Tope25Veces As Double
        Dim cfp As Double, cpp As Double, pdp As Double, crpp As Double
        Dim ivp As Double, guard As Double, ivst As Double
        Dim cSBC As Double, retiro As Double, cvp As Double, APINF As Double
        Dim Cuota_Fija As Double, CuotaExc As Double
        Dim PrimaTR As Double, Dias_Mes As Integer, DiasISR As Integer
        Dim IMSS_Admon As Double
        Dim Provision_Guarderias As Double, Provision_Invalidez As Double
        Dim GT_Imss_Admon As Double
        Dim cRiesgos As Double
        Dim Ajuste_Dias_Mes As Integer, DiasAusentismos As Integer

        Try

            'LAS ENTRADAS DE DATOS
            cPERIODO = mPERIODO
            cCONCEPTOS = mCONCEPTOS
            cTRABAJADOR = mTRABAJADOR


            ' The daily base is UMA_Diario when PIMSP is flagged AplicaUma "SI", else
            ' SalarioMinimoDf. IIf evaluates both arguments either way.
            SalarioMinimoDF = CType(IIf(cCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)

            ' Tope_Exedente is 25 times the base and Tope25Veces is 3 times the base. Example: a
            ' base of 100 gives 2500 and 300. The excess quota compares against the 3x value; the
            ' invalidity and cvp parts compare against the 25x value.
            Tope_Exedente = SalarioMinimoDF * 25
            Tope25Veces = SalarioMinimoDF * 3

            Dim RetiroNew As Double, RetiroNew30 As Double

            Dias_Mes = System.DateTime.DaysInMonth(DateAndTime.Year(cPERIODO.FechaInicial), DateAndTime.Month(cPERIODO.FechaInicial))
            ' Unlike the provision functions below, this function never sets the adjustment to 1,
            ' so it adds nothing to any day count.
            Ajuste_Dias_Mes = 0
            ' Selects rows dated no later than now, newest first, so row 0 holds the rates
            ' currently in force; the comparison string is built from Now in the current culture's
            ' format. With no match every dbPORCIMSS rate stays 0, and only the risk component can
            ' be non-zero.
            fErrores = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            If fErrores.Length > 0 Then
                dRow = fErrores(0)
                cfp = CType(dRow.Item("cfp"), Double) 'PORCENTAJE CUOTA FIJA PATRONAL
                cpp = CType(dRow.Item("cpp"), Double) 'PORCENTAJE EXCEDENTE PATRONAL
                pdp = CType(dRow.Item("pdp"), Double) 'PORCENTAJE PRESTACIONES EN DINERO PATRONAL
                crpp = CType(dRow.Item("crpp"), Double) 'PORCENTAJE GS y P PATRONAL
                ivp = CType(dRow.Item("ivp"), Double) 'PORCENTAJE INVALIDEZ 
                guard = CType(dRow.Item("guard"), Double)  'GUARDERIAS
                ivst = CType(dRow.Item("ivst"), Double) 'SALARIO DE INVALIDEZ TRANSMISION
                ' These three columns may be null, which is read as 0. The earlier columns have no
                ' such guard: a null there throws, and the catch leaves PIMSP, PROIV and PROCV
                ' with their previous values.
                retiro = CType(IIf(Not IsDBNull(dRow.Item("retiro")), dRow.Item("retiro"), 0), Double) 'PORCENTAJE RETIRO PATRONAL
                cvp = CType(IIf(Not IsDBNull(dRow.Item("cvp")), dRow.Item("cvp"), 0), Double) 'PORCENTAJE CUOTA VEJEZ EMPLEADO
                APINF = CType(IIf(Not IsDBNull(dRow.Item("APINF")), dRow.Item("APINF"), 0), Double) 'PORCENTAJE APORTACION ADICONAL PATRONAL
            End If

            ' Absences other than incapacity are DAUS minus DINCAP; e.g. DAUS 4 and DINCAP 1 give
            ' 3. Assigning Double totals to Integer rounds them half to even under Option Strict
            ' Off.
            DiasAusentismos = cCONCEPTOS.Item("DAUS").Total - cCONCEPTOS.Item("DINCAP").Total
            ' The incapacity days are subtracted from the day count of every component below.
            DiasISR = cCONCEPTOS.Item("DINCAP").Total

            ' Only the first row for the worker's key is used; with no row the risk rate is 0.
            fErrores = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If fErrores.Length > 0 Then
                dRow = fErrores(0)
                cRiesgos = CType(dRow.Item("RIESGO_TRABAJO"), Double) 'PORCENTAJE RIESGOS
            Else
                cRiesgos = 0
            End If

            '**** CALCULOS DESGLOSADOS ****

            'CUOTA FIJA PATRONAL (cfp).
            Cuota_Fija = SalarioMinimoDF * (cPERIODO.Dias + Ajuste_Dias_Mes - DiasISR) * (cfp / 100)

            'DESCONTAR CUOTA EXEDENTE PATRONAL (cpp).

            'CUOTA EXEDENTE PATRONAL
            If mTRABAJADOR.SueldoIntegrado > Tope25Veces Then
                ' Example: with a base of 100 (3x cap 300), SueldoIntegrado 400, 15 period days, 1
                ' incapacity day and cpp 1.1, the result is (400 - 300) * 14 * 0.011 = 15.4. Only
                ' the salary above the cap is charged; at or below the cap this part is 0.
                CuotaExc = (mTRABAJADOR.SueldoIntegrado - Tope25Veces) * (cPERIODO.Dias + Ajuste_Dias_Mes - DiasISR) * (cpp / 100)
            Else
                CuotaExc = 0
            End If

            'PRESTACIONES EN DINERO PATRONAL (pdp)
            PrimaTR = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + Ajuste_Dias_Mes - DiasISR) * (pdp / 100)

            'PROVISION DE IMSS GS y P PATRONAL (crpp)
            IMSS_Admon = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + Ajuste_Dias_Mes - DiasISR) * (crpp / 100)


            'PROVISION DE RIESGOS
            GT_Imss_Admon = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + Ajuste_Dias_Mes - (DiasISR + DiasAusentismos)) * (cRiesgos / 100)


            'PROVISION DE INVALIDEZ (ivp)
            If mTRABAJADOR.SueldoIntegrado >= Tope_Exedente Then
                ' At or above 25 times the base, the salary is replaced by base * ivst, which caps
                ' the amount. Example: base 100, 15 days, 1 incapacity day and 2 absences give 100
                ' * ivst * 12 * ivp / 100.
                Provision_Invalidez = SalarioMinimoDF * ivst * (cPERIODO.Dias - (DiasISR + DiasAusentismos)) * (ivp / 100)
            Else
                ' Below the cap the full integrated salary is used, e.g. 400 * (15 - 3) * ivp /
                ' 100.
                Provision_Invalidez = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + Ajuste_Dias_Mes - (DiasISR + DiasAusentismos)) * (ivp / 100)
            End If

            'PROVISION DE GUARDERIAS (guard)
            Provision_Guarderias = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + Ajuste_Dias_Mes - (DiasISR + DiasAusentismos)) * (guard / 100)


            ' Uses the same 25x cap as the invalidity part. RetiroNew counts period days less
            ' incapacity and absences with the cvp rate, while RetiroNew30 counts DNOM + DPEND
            ' days with the APINF rate.
            If mTRABAJADOR.SueldoIntegrado >= Tope_Exedente Then

                RetiroNew = SalarioMinimoDF * ivst * (cPERIODO.Dias + Ajuste_Dias_Mes - (DiasISR + DiasAusentismos)) * (cvp / 100)
                RetiroNew30 = SalarioMinimoDF * ivst * (cCONCEPTOS.Item("DNOM").Total + cCONCEPTOS.Item("DPEND").Total + Ajuste_Dias_Mes) * (APINF / 100)

            Else

                RetiroNew = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + Ajuste_Dias_Mes - (DiasISR + DiasAusentismos)) * (cvp / 100)
                RetiroNew30 = mTRABAJADOR.SueldoIntegrado * (cCONCEPTOS.Item("DNOM").Total + cCONCEPTOS.Item("DPEND").Total + Ajuste_Dias_Mes) * (APINF / 100)

            End If

            ' Two of the components are exposed on their own; they are also included in the PIMSP
            ' total below.
            cCONCEPTOS.Item("PROIV").Total = Provision_Invalidez
            cCONCEPTOS.Item("PROCV").Total = RetiroNew

            ' Written after PROIV and PROCV; an exception earlier in the function leaves all three
            ' with their previous values.
            cCONCEPTOS.Item("PIMSP").Total = Cuota_Fija + CuotaExc + PrimaTR + IMSS_Admon + GT_Imss_Admon + Provision_Invalidez + Provision_Guarderias + RetiroNew


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PINFP is 5% of the integrated salary times (period days + month-end adjustment - DAUS).
    ''' Example: salary 400, 15 days, adjustment 1 and DAUS 2 give 400 * 14 * 0.05 = 280. DAUS is
    ''' used whole here, incapacity days included, unlike PIMSP, which splits them out.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim Ajuste_Dias_Mes As Integer
            Dim DiasAusentismos As Integer
            Dim Dias_Mes As Integer

            Dias_Mes = System.DateTime.DaysInMonth(DateAndTime.Year(cPERIODO.FechaInicial), DateAndTime.Month(cPERIODO.FechaInicial))

            Ajuste_Dias_Mes = 0

            ' Adds one day only when all five conditions hold: the period starts in a 31-day
            ' month, its category begins with "Q", it is flagged as closing the month, the worker
            ' type begins with "C", and PagoConfianza is on. And evaluates every condition each
            ' time.
            If Dias_Mes = 31 And _
               Mid(cPERIODO.Categoria, 1, 1) = "Q" And _
               cPERIODO.IsMesFin = True And _
               Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And _
               gPARAMS02.PagoConfianza = True Then
                Ajuste_Dias_Mes = 1
            End If

            ' A fractional DAUS is rounded half to even on assignment to Integer, e.g. 2.5 becomes
            ' 2.
            DiasAusentismos = cCONCEPTOS.Item("DAUS").Total

            cCONCEPTOS.Item("PINFP").Total = cTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + Ajuste_Dias_Mes - DiasAusentismos) * 0.05


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prorates the seniority year's aguinaldo days over the days paid: dias_aguinaldo / 365 *
    ''' (DNOM + DPEND) * daily salary, with no month-end adjustment. Example: 15 days, DNOM 14,
    ''' DPEND 1 and salary 300 give 15/365 * 15 * 300 ≈ 184.93. With no matching row the amount is
    ''' 0, which still overwrites PROAG.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Row() As DataRow
            Dim DiasAguinaldo As Integer
            Dim Antiguedad As Integer
            Dim IMPORTE_AGUINALDO As Double

            ' Years are counted by anniversaries, not calendar-year boundaries. A hire in
            ' December with a period ending the next January has 0 full years, so Antiguedad is 1.
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The key is the trimmed worker type plus the seniority year, with antiguedad compared
            ' as a quoted string; only the first matching row is used.
            Row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            If Row.Length > 0 Then

                DiasAguinaldo = CType(Row(0)("dias_aguinaldo"), Integer)
                IMPORTE_AGUINALDO = (DiasAguinaldo / 365) * (cCONCEPTOS.Item("DNOM").Total + cCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            cCONCEPTOS.Item("PROAG").Total = IMPORTE_AGUINALDO


        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same proration as c_PROAG_PROVISION_AGUINALDO_ but adds the month-end adjustment
    ''' day to DNOM + DPEND and writes the result to AGUI. With the PROAG example and an adjustment
    ''' of 1 it gives 15/365 * 16 * 300 ≈ 197.26.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim Ajuste_Dias_Mes As Integer
            Dim Dias_Mes As Integer
            Dim Row() As DataRow
            Dim DiasAguinaldo As Integer
            Dim Antiguedad As Integer
            Dim IMPORTE_AGUINALDO As Double


            Dias_Mes = System.DateTime.DaysInMonth(DateAndTime.Year(cPERIODO.FechaInicial), DateAndTime.Month(cPERIODO.FechaInicial))

            Ajuste_Dias_Mes = 0

            ' Same five-condition month-end adjustment as in c_PINFP_PROVISION_INFONAVIT_.
            If Dias_Mes = 31 And _
               Mid(cPERIODO.Categoria, 1, 1) = "Q" And _
               cPERIODO.IsMesFin = True And _
               Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And _
               gPARAMS02.PagoConfianza = True Then
                Ajuste_Dias_Mes = 1
            End If


            ' Seniority is completed anniversaries plus one, so a worker in the first year of
            ' service looks up antiguedad 1.
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Row.Length > 0 Then
                DiasAguinaldo = CType(Row(0)("dias_aguinaldo"), Integer)
                IMPORTE_AGUINALDO = (DiasAguinaldo / 365) * (cCONCEPTOS.Item("DNOM").Total + cCONCEPTOS.Item("DPEND").Total + Ajuste_Dias_Mes) * mTRABAJADOR.SueldoDiario
            End If

            cCONCEPTOS.Item("AGUI").Total = IMPORTE_AGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prorates the seniority year's dias_vacaciones: days / 365 * (DNOM + DPEND + adjustment) *
    ''' daily salary. Example: 12 days, 15 paid days, no adjustment and salary 300 give 12/365 * 15
    ''' * 300 ≈ 147.95. With no matching row PVAC becomes 0.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim Ajuste_Dias_Mes As Integer
            Dim Dias_Mes As Integer
            Dim Row() As DataRow
            Dim DiasVacaciones As Integer
            Dim Antiguedad As Integer
            Dim IMPORTE_VACACIONES As Double

            Dias_Mes = System.DateTime.DaysInMonth(DateAndTime.Year(cPERIODO.FechaInicial), DateAndTime.Month(cPERIODO.FechaInicial))

            Ajuste_Dias_Mes = 0

            ' Same five-condition month-end adjustment as in c_PINFP_PROVISION_INFONAVIT_.
            If Dias_Mes = 31 And _
               Mid(cPERIODO.Categoria, 1, 1) = "Q" And _
               cPERIODO.IsMesFin = True And _
               Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And _
               gPARAMS02.PagoConfianza = True Then
                Ajuste_Dias_Mes = 1
            End If


            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Row.Length > 0 Then
                DiasVacaciones = CType(Row(0)("dias_vacaciones"), Integer)
                IMPORTE_VACACIONES = (DiasVacaciones / 365) * (cCONCEPTOS.Item("DNOM").Total + cCONCEPTOS.Item("DPEND").Total + Ajuste_Dias_Mes) * mTRABAJADOR.SueldoDiario
            End If

            cCONCEPTOS.Item("PVAC").Total = IMPORTE_VACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the row's porcentaje_prima to the prorated vacation amount, without the month-end
    ''' adjustment. Example: 12 days, 15 paid days, salary 300 and 25 percent give about 147.95 *
    ''' 0.25 ≈ 36.99. Both values come from the same seniority row.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Row() As DataRow
            Dim DiasVacaciones As Integer
            Dim Antiguedad As Integer
            Dim PorcentajePrimaVacacional As Double
            Dim IMPORTE_VACACIONES As Double

            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Row.Length > 0 Then
                DiasVacaciones = CType(Row(0)("dias_vacaciones"), Integer)
                PorcentajePrimaVacacional = CType(Row(0)("porcentaje_prima"), Double)
                IMPORTE_VACACIONES = (DiasVacaciones / 365) * (cCONCEPTOS.Item("DNOM").Total + cCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcentajePrimaVacacional / 100)
            End If

            cCONCEPTOS.Item("PROPV").Total = IMPORTE_VACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' SAR is 2% of the integrated salary times (period days + month-end adjustment - DAUS).
    ''' Example: salary 400, 15 days, adjustment 0 and DAUS 1 give 400 * 14 * 0.02 = 112. A DAUS
    ''' larger than the day count makes the amount negative, since nothing clamps it at zero.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim Ajuste_Dias_Mes As Integer
            Dim Dias_Mes As Integer
            Dim DiasAusentismos As Integer
            Dim IMPORTE_SAR As Double

            Dias_Mes = System.DateTime.DaysInMonth(DateAndTime.Year(cPERIODO.FechaInicial), DateAndTime.Month(cPERIODO.FechaInicial))

            Ajuste_Dias_Mes = 0

            ' Same five-condition month-end adjustment as in c_PINFP_PROVISION_INFONAVIT_.
            If Dias_Mes = 31 And _
               Mid(cPERIODO.Categoria, 1, 1) = "Q" And _
               cPERIODO.IsMesFin = True And _
               Mid(cTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And _
               gPARAMS02.PagoConfianza = True Then
                Ajuste_Dias_Mes = 1
            End If

            DiasAusentismos = cCONCEPTOS.Item("DAUS").Total

            IMPORTE_SAR = mTRABAJADOR.SueldoIntegrado * (cPERIODO.Dias + Ajuste_Dias_Mes - DiasAusentismos) * 0.02

            cCONCEPTOS.Item("SAR").Total = IMPORTE_SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker whose trimmed type is "SAB", in company
    ''' "003" and branch "043". In every other case AYDE is left as it was, not reset, so an earlier
    ''' or captured value stays.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim Abono As Double

            If cTRABAJADOR.Activo = True Then

                If cTRABAJADOR.TipoTrabajador.Trim = "SAB" Then

                    If cTRABAJADOR.ClaveCompania.Trim = "003" And cTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        cCONCEPTOS.Item("AYDE").Total = 210
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Recomputes PERC and NOGR over every concept in the collection. PERC adds each P-type concept
    ''' flagged Totaliza, and NOGR adds each P-type concept of class AJUSTE; a concept meeting both
    ''' conditions adds to both. It reads Totals as they stand, so it belongs after the functions
    ''' that set the P-type concepts.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim Concepto As CLS_CONCEPTO

            ' Both totals are zeroed first so that repeated calls do not accumulate.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += Concepto.Total
                End If
                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += Concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function


End Class
