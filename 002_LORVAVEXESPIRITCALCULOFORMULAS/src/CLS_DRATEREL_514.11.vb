' Payroll formulas that each compute one concept for one worker and period, writing the result
' into that concept's Total in the shared concept collection rather than returning it. Day counts
' (DPE, DDESC, DINCAP) come from absence rows or worker properties. Provisions (PIMSP, PINFP,
' PROAG, AGUI, PVAC, PROPV, SAR) combine salary, day-count concepts, a rate table and a seniority
' table. The sums (PERC, DEDU) and then the payment routing (CHEQ variants) read Totals written
' earlier, so the caller must run them in that order. Every formula catches its own exceptions and
' shows them in a message box, so a failure leaves the target Total unchanged instead of stopping
' the run.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose fecha_ausentismo falls inside the
    ''' period, both ends inclusive, and stores the count in DPE. Only the row count matters, so two
    ''' rows on the same date count twice.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception is shown in a message box and swallowed, so the function returns Nothing
        ' and DPE keeps whatever Total it had before.
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO

            Dim tblAUSENTISMOS As DataTable = mTRAB.GetAusentismos()
            Dim lsbexpression As String
            Dim rowAUSENTISMOS() As DataRow
            Dim iDiasPE As Integer

            ' When the worker has no absence table, iDiasPE keeps its default of 0 and DPE is set
            ' to 0.
            If Not tblAUSENTISMOS Is Nothing Then
                ' Dates go into the filter as DataTable expression literals between # signs, so
                ' the comparison is a date comparison and not a text comparison.
                lsbexpression = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                rowAUSENTISMOS = tblAUSENTISMOS.Select(lsbexpression)
                iDiasPE = rowAUSENTISMOS.Length
            End If
            mCON.Item("DPE").Total = iDiasPE
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest-day count into DDESC with no period filtering.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            mCON.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value takes priority: if Cap1 is nonzero or the Capturado flag is set, Cap1
    ''' becomes the Total, so a captured 0 still overrides the worker's own figure. Example: Cap1 =
    ''' 0 and Capturado = False gives Total = DiasIncapacidad, while Cap1 = 0 and Capturado = True
    ''' gives Total = 0.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            If mCON.Item("DINCAP").Cap1 <> 0 Or mCON.Item("DINCAP").Capturado Then
                mCON.Item("DINCAP").Total = mCON.Item("DINCAP").Cap1
            Else
                mCON.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the PIMSP provision from the most recent rate row, the worker's risk percentage and
    ''' the day concepts DAUS, DINCAP, DNOM and DPEND. Those Totals must already be set when this
    ''' runs. The method also writes two of its parts separately, to PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            mPER = mPERIODO
            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR

            Dim dSalarioMin As Double
            ' The concept's AplicaUma flag chooses the daily base: the UMA value when it is "SI",
            ' otherwise the minimum-wage parameter. Both thresholds below scale from this base.
            dSalarioMin = IIf(mCON.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' With a base of 100, dTres is 2500 and dExcedente is 300. These thresholds pick the
            ' formula for the employee part of the fixed fee and for the invalidez and retiro
            ' parts.
            Dim dTres As Double = dSalarioMin * 25
            Dim dExcedente As Double = dSalarioMin * 3

            Dim iDiasCalendario As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim iDiasPEI As Integer
            Dim iDiasINC As Integer
            Dim iDiasAUSACUMULADAS = 0

            Dim pCuotaFijaPatro As Double = 0
            Dim pCuotaFijaObrero As Double = 0
            Dim pPrestacionesDineroPatronales As Double = 0
            Dim pCasesPensionadosPatronales As Double = 0
            Dim pInvalidezPatronales As Double = 0
            Dim pGuarderiasPatronales As Double = 0
            Dim pInvalidezSeguroTrabajo As Double = 0
            Dim pRetiroPatronales As Double = 0
            Dim pCesantiaVejezPatronales As Double = 0
            Dim pAportacionInfonavit As Double = 0
            Dim pRiesgosPatronales As Double

            Dim tblPORCIMSS As DataTable
            Dim rowPORCIMSS() As DataRow

            tblPORCIMSS = MOD_TABLAS.dbPORCIMSS
            ' Takes rate rows dated on or before now, newest first, and uses only the first one.
            ' If there is no such row, every rate stays 0 and every part below comes out 0.
            rowPORCIMSS = tblPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            If rowPORCIMSS.Length > 0 Then
                Dim pLINE As DataRow = rowPORCIMSS(0)
                pCuotaFijaPatro = pLINE("cfp")
                pCuotaFijaObrero = pLINE("cpp")
                pPrestacionesDineroPatronales = pLINE("pdp")
                pCasesPensionadosPatronales = pLINE("crpp")
                pInvalidezPatronales = pLINE("ivp")
                pGuarderiasPatronales = pLINE("guard")
                pInvalidezSeguroTrabajo = pLINE("ivst")
                ' retiro, cvp and APINF may be null and then default to 0. The other columns are
                ' assigned directly, so a null in them raises an error and is caught below.
                pRetiroPatronales = IIf(Not IsDBNull(pLINE("retiro")), pLINE("retiro"), 0)
                pCesantiaVejezPatronales = IIf(Not IsDBNull(pLINE("cvp")), pLINE("cvp"), 0)
                pAportacionInfonavit = IIf(Not IsDBNull(pLINE("APINF")), pLINE("APINF"), 0)
            End If

            ' Absence days other than sickness days. Example: DAUS 5 and DINCAP 2 give iDiasPEI =
            ' 3 and iDiasINC = 2.
            iDiasPEI = mCON.Item("DAUS").Total - mCON.Item("DINCAP").Total
            iDiasINC = mCON.Item("DINCAP").Total

            'BUSCANDO EN TABLA TRABAJADOR/REGISTROPATRONOS EL PORCENTAJE DE RIESGO
            Dim tblREGPATRONALES As DataTable
            Dim rowREGPATRONALES() As DataRow

            tblREGPATRONALES = MOD_TABLAS.gdtREgPATRONALES
            ' The risk percentage comes from the first registro-patronal row matching the worker's
            ' key. With no match, the risk part is 0.
            rowREGPATRONALES = tblREGPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            Dim pREG As DataRow
            If rowREGPATRONALES.Length > 0 Then
                pREG = rowREGPATRONALES(0)
                pRiesgosPatronales = pREG("RIESGO_TRABAJO")
            Else
                pRiesgosPatronales = 0
            End If

            Dim pCuotaFijaPlan As Double
            ' The fixed fee, the employee excess, cash benefits and pensioner parts subtract only
            ' sickness days. The risk, invalidez, guarderías and retiro parts also subtract the
            ' other absence days. Example: Dias 15, DINCAP 2, DAUS 5 gives 13 days here and 10
            ' days for the latter group.
            pCuotaFijaPlan = (dSalarioMin * (mPERIODO.Dias + iDiasAUSACUMULADAS - iDiasINC)) * (pCuotaFijaPatro / 100)

            Dim dCuotaFijaObrero As Double
            ' The employee fee is charged only on the part of the integrated salary above three
            ' times the base. Example: salary 500 and base 100 give (500 - 300) × 13 days × cpp%.
            If mTRABAJADOR.SueldoIntegrado > dExcedente Then
                dCuotaFijaObrero = ((mTRABAJADOR.SueldoIntegrado - dExcedente) * (mPERIODO.Dias + iDiasAUSACUMULADAS - iDiasINC)) * (pCuotaFijaObrero / 100)
            Else
                dCuotaFijaObrero = 0
            End If

            Dim dPrestacionesDineroPatronales As Double
            dPrestacionesDineroPatronales = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasAUSACUMULADAS - iDiasINC)) * (pPrestacionesDineroPatronales / 100)

            Dim dCasesPensionadosPatronales As Double
            dCasesPensionadosPatronales = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasAUSACUMULADAS - iDiasINC)) * (pCasesPensionadosPatronales / 100)

            Dim dRiesgosPatronales As Double
            dRiesgosPatronales = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasAUSACUMULADAS - (iDiasINC + iDiasPEI))) * (pRiesgosPatronales / 100)

            Dim dInvalidezPatronales As Double
            ' At or above 25 times the base, the daily amount becomes base × ivst instead of the
            ' integrated salary. In this branch the day count also leaves out iDiasAUSACUMULADAS.
            If mTRABAJADOR.SueldoIntegrado >= dTres Then
                dInvalidezPatronales = (dSalarioMin * pInvalidezSeguroTrabajo * (mPERIODO.Dias - (iDiasINC + iDiasPEI))) * (pInvalidezPatronales / 100)
            Else
                dInvalidezPatronales = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasAUSACUMULADAS - ((iDiasINC) + iDiasPEI))) * (pInvalidezPatronales / 100)
            End If

            Dim dGuarderiasPatronales As Double
            dGuarderiasPatronales = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasAUSACUMULADAS - ((iDiasINC) + iDiasPEI))) * (pGuarderiasPatronales / 100)

            Dim dRetiroPatronales As Double
            Dim dCesantiaVejezPatronales As Double
            ' Same 25-times-base switch for retiro, which uses the cvp rate. The second value uses
            ' the APINF rate over DNOM + DPEND days.
            If mTRABAJADOR.SueldoIntegrado >= dTres Then
                dRetiroPatronales = (dSalarioMin * pInvalidezSeguroTrabajo * (mPERIODO.Dias + iDiasAUSACUMULADAS - ((iDiasINC) + iDiasPEI))) * (pCesantiaVejezPatronales / 100)
                dCesantiaVejezPatronales = (dSalarioMin * pInvalidezSeguroTrabajo * ((mCON.Item("DNOM").Total + mCON.Item("DPEND").Total) + iDiasAUSACUMULADAS)) * (pAportacionInfonavit / 100)
            Else
                dRetiroPatronales = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + iDiasAUSACUMULADAS - ((iDiasINC) + iDiasPEI))) * (pCesantiaVejezPatronales / 100)
                dCesantiaVejezPatronales = (mTRABAJADOR.SueldoIntegrado * ((mCON.Item("DNOM").Total + mCON.Item("DPEND").Total) + iDiasAUSACUMULADAS)) * (pAportacionInfonavit / 100)
            End If


            'ASIGNANDO DATOS A CONCEPTOS
            mCON.Item("PROIV").Total = dInvalidezPatronales
            mCON.Item("PROCV").Total = dRetiroPatronales
            ' The PIMSP total adds eight parts: both fixed-fee parts, cash benefits, pensioners,
            ' risk, invalidez, guarderías and retiro. All three concepts are written only after
            ' every part is computed, so an exception earlier leaves them all unchanged.
            mCON.Item("PIMSP").Total = pCuotaFijaPlan + dCuotaFijaObrero + dPrestacionesDineroPatronales + dCasesPensionadosPatronales + dRiesgosPatronales + dInvalidezPatronales + dGuarderiasPatronales + dRetiroPatronales

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is the integrated salary × (period days + increment − DAUS days) × 0.05. Example:
    ''' salary 500, Dias 15, increment 1, DAUS 2 gives 500 × 14 × 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            mTRAB = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO

            Dim iDiasAUS As Integer
            Dim iDiasCalendario As Integer
            Dim iDiasIncremento As Integer

            iDiasCalendario = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            iDiasIncremento = 0
            ' One extra day is added only when all five conditions hold: FechaInicial's month has
            ' 31 days, Categoria starts with "Q", the period closes the month, TipoTrabajador
            ' starts with "C", and PagoConfianza is on. VB's And evaluates every operand, so a
            ' null Categoria or TipoTrabajador can still raise an error here.
            If iDiasCalendario = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then iDiasIncremento = 1

            iDiasAUS = mCON.Item("DAUS").Total
            ' DAUS must be computed before this runs. A DAUS larger than the days makes the
            ' provision negative.
            mCON.Item("PINFP").Total = mTRAB.SueldoIntegrado * (mPER.Dias + iDiasIncremento - iDiasAUS) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Aguinaldo provision without the month-end extra day. Seniority and worker type pick a row in
    ''' dbTIPOSINTEGRACION that gives the yearly aguinaldo days.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS

            Dim iAntiguedad As Integer
            Dim rowTIPOSINTEGRACION() As DataRow
            Dim iDiasAguinaldo As Integer
            Dim dAguinaldo As Double

            ' DateDiff by year counts calendar-year boundaries crossed, not full years. Someone
            ' hired in December with a period ending the next January gets 1 + 1 = 2.
            iAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            rowTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(iAntiguedad) & "'")

            ' If no row matches the worker type and seniority, dAguinaldo stays 0 and PROAG is set
            ' to 0.
            If rowTIPOSINTEGRACION.Length > 0 Then
                iDiasAguinaldo = rowTIPOSINTEGRACION(0)("dias_aguinaldo")
                ' The yearly days are prorated over 365 by the paid days DNOM + DPEND. Example: 15
                ' days, 15 paid days and daily salary 400 give 15/365 × 15 × 400 ≈ 246.58.
                dAguinaldo = (iDiasAguinaldo / 365) * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            mCON.Item("PROAG").Total = dAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as PROAG, but it writes to AGUI and adds the month-end extra day to the
    ''' paid days.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            Dim iDiasCalendario As Integer
            Dim iDiasIncremento As Integer

            iDiasCalendario = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            iDiasIncremento = 0
            ' Same five-condition rule as in PINFP for adding one day in 31-day months.
            If iDiasCalendario = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then iDiasIncremento = 1

            Dim iAntiguedad As Integer
            Dim rowTIPOSINTEGRACION() As DataRow
            Dim iDiasAguinaldo As Integer
            Dim dAguinaldo As Double

            iAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            rowTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(iAntiguedad) & "'")

            If rowTIPOSINTEGRACION.Length > 0 Then
                iDiasAguinaldo = rowTIPOSINTEGRACION(0)("dias_aguinaldo")
                ' Example: 15 aguinaldo days, 15 paid days plus 1 extra and salary 400 give 15/365
                ' × 16 × 400 ≈ 263.01.
                dAguinaldo = (iDiasAguinaldo / 365) * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total + iDiasIncremento) * mTRABAJADOR.SueldoDiario
            End If

            mCON.Item("AGUI").Total = dAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: dias_vacaciones from the same seniority row, prorated over 365 by paid
    ''' days plus the month-end extra day, times the daily salary. If no row matches, PVAC is set to
    ''' 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            Dim iDiasCalendario As Integer
            Dim iDiasIncremento As Integer

            iDiasCalendario = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            iDiasIncremento = 0
            If iDiasCalendario = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then iDiasIncremento = 1

            Dim iAntiguedad As Integer
            Dim rowTIPOSINTEGRACION() As DataRow
            Dim iDiasVacaciones As Integer
            Dim dVacaciones As Double

            iAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            rowTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(iAntiguedad) & "'")

            If rowTIPOSINTEGRACION.Length > 0 Then
                iDiasVacaciones = rowTIPOSINTEGRACION(0)("dias_vacaciones")
                ' Example: 12 vacation days, 15 paid days, no extra day and salary 400 give 12/365
                ' × 15 × 400 ≈ 197.26.
                dVacaciones = (iDiasVacaciones / 365) * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total + iDiasIncremento) * mTRABAJADOR.SueldoDiario
            End If

            mCON.Item("PVAC").Total = dVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium: the same prorated vacation amount without the extra day, scaled by
    ''' porcentaje_prima from the seniority row.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS

            Dim iAntiguedad As Integer
            Dim rowTIPOSINTEGRACION() As DataRow
            Dim iDiasVacaciones As Integer
            Dim dPrima As Double


            iAntiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
            rowTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(iAntiguedad) & "'")

            If rowTIPOSINTEGRACION.Length > 0 Then
                iDiasVacaciones = rowTIPOSINTEGRACION(0)("dias_vacaciones")
                Dim iPrima As Double
                iPrima = rowTIPOSINTEGRACION(0)("porcentaje_prima")
                ' porcentaje_prima is a percentage, so it is divided by 100. Example: 12 days, 15
                ' paid days, salary 400 and 25 percent give ≈ 197.26 × 0.25 ≈ 49.32.
                dPrima = (iDiasVacaciones / 365) * (mCON.Item("DNOM").Total + mCON.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (iPrima / 100)
            End If

            mCON.Item("PROPV").Total = dPrima
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR uses the same day count as PINFP, with the extra day minus the DAUS days, at the rate
    ''' 0.02.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            Dim iDiasCalendario As Integer
            Dim iDiasIncremento As Integer

            iDiasCalendario = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            iDiasIncremento = 0

            If iDiasCalendario = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then iDiasIncremento = 1

            Dim iDiasAus As Integer
            iDiasAus = mCON.Item("DAUS").Total
            Dim dSAR As Double
            ' Example: salary 500, Dias 15, increment 1, DAUS 2 gives 500 × 14 × 0.02 = 140.
            dSAR = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + iDiasIncremento - iDiasAus) * 0.02
            mCON.Item("SAR").Total = dSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to the fixed amount 210 only for active workers of type "SAB" in company "003" and
    ''' branch "043". For anyone else AYDE is not reset, so any earlier Total stays.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mcon As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            mcon = mCONCEPTOS
            mTRAB = mTRABAJADOR

            ' The checks are nested, so TipoTrabajador and the company keys are read only for
            ' active workers.
            If mTRAB.Activo = True Then
                If mTRAB.TipoTrabajador.Trim = "SAB" Then
                    If mTRAB.ClaveCompania.Trim = "003" And mTRAB.ClaveSucursal.Trim = "043" Then
                        mcon.Item("AYDE").Total = 210
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes PERC and NOGR from scratch by walking every concept. Both are zeroed first so
    ''' repeated runs do not add on top of an earlier sum.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            Dim mCON As CLS_CONCEPTO
            For Each mCON In mCONCEPTOS
                ' PERC gathers only perception concepts marked Totaliza.
                If mCON.TipoConcepto.Trim = "P" And mCON.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += mCON.Total
                End If
                ' NOGR gathers perception concepts of class "AJUSTE" whether or not they are
                ' marked Totaliza, so one concept can count in both sums.
                If mCON.TipoConcepto.Trim = "P" And mCON.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCON.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Recomputes DEDU as the sum of deduction concepts marked Totaliza, zeroing it first so
    ''' repeated runs stay correct.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            Dim mCON As CLS_CONCEPTO
            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim = "D" And mCON.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += mCON.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes the net pay PERC − DEDU into exactly one payment concept chosen by the worker's
    ''' payment type. PERC and DEDU must already be summed when this runs.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim dNeto As Double
            ' A net pay below zero is routed as a negative amount, because this variant does not
            ' clamp it.
            dNeto = mCON.Item("PERC").Total - mCON.Item("DEDU").Total

            mCON.Item("CHEQ").Total = 0
            mCON.Item("TOTA").Total = 0
            mCON.Item("TARJ").Total = 0

            ' The payment type is trimmed and compared without regard to case. Any other value
            ' leaves TARJ, CHEQ and TOTA all at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCON.Item("TARJ").Total = dNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCON.Item("CHEQ").Total = dNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCON.Item("TOTA").Total = dNeto
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, plus an overdraft step when there are
    ''' deductions: CreaSobreGiro is called with the worker key, current sequence, net pay and
    ''' period key, and SGIRO records the shortfall.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc
            Dim mPER As CLS_PERIODO
            mCON = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            Dim dNeto As Double
            dNeto = mCON.Item("PERC").Total - mCON.Item("DEDU").Total

            Dim iReturn As Integer

            ' When DEDU is 0 the overdraft step is skipped entirely and SGIRO keeps its previous
            ' Total.
            If mCON.Item("DEDU").Total <> 0 Then
                iReturn = CLS_CONCEPTO.CreaSobreGiro(mTRAB.Clave.Trim, mPER.SecuenciaActual, dNeto, mPER.Clave.Trim)
                ' SGIRO holds the shortfall as a positive number. Example: PERC 1000 and DEDU 1200
                ' give a net of −200, so SGIRO = 200.
                If dNeto < 0 Then
                    Dim nt2 As Double
                    nt2 = dNeto * -1
                    mCON.Item("SGIRO").Total = nt2
                Else
                    mCON.Item("SGIRO").Total = 0
                End If

            End If

            mCON.Item("CHEQ").Total = 0
            mCON.Item("TOTA").Total = 0
            mCON.Item("TARJ").Total = 0

            ' The payment concept still receives the unclamped net, so in the example above it
            ' gets −200 while SGIRO shows 200.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCON.Item("TARJ").Total = dNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCON.Item("CHEQ").Total = dNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCON.Item("TOTA").Total = dNeto
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

End Class
