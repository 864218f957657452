' Computes payroll concept totals for one worker in one period and writes each result into the
' shared concept collection by its key. Many methods read totals that other methods write: DVIG,
' DAUS, DINCAP, DNOM and DPEND feed the day counts and the provision formulas, so callers have to
' fill those first. c_SEPD_SeptimoDia and c_DAUS_DiasAusentismos both write DAUS, so whichever
' runs later decides what the IMSS, INFONAVIT and SAR provisions subtract. Rates and day
' entitlements come from the global parameters object and the shared DataTables dbPORCIMSS,
' dbTIPOSINTEGRACION and gdtREgPATRONALES. Each method catches its own exceptions and shows them
' in a message box, so totals written before a failure stay in place.
Imports LORVAVEX.DATOS.MOD_ENGINE
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    ''' <summary>
    ''' A typed value wins when DVIG was captured. Otherwise DVIG is the worker's worked days minus
    ''' DVAC, DIASC and DPXP; for example, 15 worked days with DVAC 2 and DIASC 1 gives 12. The
    ''' function has no return type and no Return statement, so it yields Nothing, and its only
    ''' effect is the write into the collection.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ObjTrabajador As CLS_TRABAJADORc
        Dim ObjPeriodo As CLS_PERIODO
        Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS
        ' ldiasEnCeroQ is never subtracted; it only feeds the quincena override below.
        Dim ldiasEnCero, ldiasEnCeroQ As Double

        ldiasEnCero = 0
        ldiasEnCeroQ = 0
        Try
            ObjTrabajador = mTRABAJADOR
            ObjPeriodo = mPERIODO
            ObjConceptos = mCONCEPTOS
            If ObjConceptos("DVIG").Capturado Then
                ObjConceptos("DVIG").Total = ObjConceptos("DVIG").Cap1
            Else
                'TOTALIZAR LOS DIAS EN CERO
                ldiasEnCero = ObjConceptos("DVAC").Total + ObjConceptos("DIASC").Total + ObjConceptos("DPXP").Total
                'TOTALIZAR LOS DIAS EN CERO PARA QUINCENAS SOLA EN DIAS DE INCAPACIDAD
                ldiasEnCeroQ = ObjConceptos("DIASF").Total + ObjConceptos("DIASO").Total + ObjConceptos("DIASP").Total + ObjConceptos("DIASR").Total + ObjConceptos("DIASS").Total
                ObjConceptos("DVIG").Total = ObjTrabajador.DiasTrabajados - ldiasEnCero

                ' With PagoVigencia "NO" and a period category starting with Q, a sum of the F, O,
                ' P, R and S day concepts above the worked days resets DVIG to the full worked
                ' days. For example, 15 worked days with that sum at 16 gives 15, even when DVAC
                ' was 2.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(ObjPeriodo.Categoria, 1, 1) = "Q" And ldiasEnCeroQ > ObjTrabajador.DiasTrabajados Then ObjConceptos("DVIG").Total = ObjTrabajador.DiasTrabajados
                End If
                ' The clamp keeps DVIG from going negative, for example when 15 worked days have
                ' 17 days subtracted from them.
                If ObjConceptos("DVIG").Total < 0 Then ObjConceptos("DVIG").Total = 0

            End If


        Catch ex As Exception
            ' The message carries the worker key so the failing employee can be identified; DVIG
            ' keeps whatever value was written before the exception.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & ObjTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Stores a sixth of DNOM in SEPD.Cap1 and a sixth of DVIG in SEPD.Total, so a DVIG of 12 gives
    ''' 2. DVIG must already come from c_DVIG_DiasTrabajados. The method also overwrites DAUS, which
    ''' changes what the provision methods subtract.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ObjTrabajador As CLS_TRABAJADORc
        Dim ObjPeriodo As CLS_PERIODO, ObjConceptos As CLS_COLLECTION_CONCEPTOS, mMonto

        Try
            ObjTrabajador = mTRABAJADOR
            ObjPeriodo = mPERIODO
            ObjConceptos = mCONCEPTOS


            If gPARAMS02.PagoVigencia = "NO" Then
                mMonto = ObjConceptos("DNOM").Total / 6
            Else
                mMonto = ObjConceptos("DVIG").Total / 6
            End If

            ObjConceptos("SEPD").Cap1 = ObjConceptos("DNOM").Total / 6
            ObjConceptos("SEPD").Total = ObjConceptos("DVIG").Total / 6

            ' A 7-day period gets no separate seventh-day share, so both values are zeroed after
            ' being computed.
            If ObjPeriodo.Dias = 7 Then
                ObjConceptos("SEPD").Cap1 = 0
                ObjConceptos("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS becomes the sum of the absence and incapacity day
            ' concepts. Otherwise it is fixed at 7 regardless of the period.
            If gPARAMS02.PagoVigencia = "NO" Then
                ObjConceptos("DAUS").Total = ObjConceptos("DIASF").Total + ObjConceptos("DINCAP").Total + ObjConceptos("DIASM").Total + ObjConceptos("DIAST").Total + ObjConceptos("DIASO").Total + ObjConceptos("DIASP").Total + ObjConceptos("DIASR").Total + ObjConceptos("DIASS").Total
            Else
                ObjConceptos("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & ObjTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured DAUS, or any nonzero Cap1 even if it was not flagged as captured, takes priority
    ''' over the worker's own DiasAusentismo count.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ObjTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("DAUS").Cap1 <> 0 Or Conceptos("DAUS").Capturado Then
                Conceptos("DAUS").Total = Conceptos("DAUS").Cap1
            Else
                Conceptos("DAUS").Total = ObjTrabajador.DiasAusentismo
            End If


        Catch er As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type PE whose date falls within the period, inclusive at
    ''' both ends, and stores that count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim ObjTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ObjPeriodo As CLS_PERIODO = mPERIODO
            Dim mTablaAusentismos As DataTable
            Dim mRows() As DataRow
            Dim mWhere As String
            Dim mDias_PE As Integer


            mTablaAusentismos = ObjTrabajador.GetAusentismos()

            ' When the worker has no absence table, mDias_PE keeps its default of 0, so DPE is
            ' still written as zero.
            If Not mTablaAusentismos Is Nothing Then
                ' DataTable filter expressions take dates between # signs in month/day/year order,
                ' so the format keeps the filter working under any regional setting.
                mWhere = "(fecha_ausentismo>=#" & Format(ObjPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND " & "(fecha_ausentismo<=#" & Format(ObjPeriodo.FechaFinal, "MM/dd/yyyy") & "#) AND " & "(tipo_ausentismo IN ('PE'))"
                mRows = mTablaAusentismos.Select(mWhere)
                mDias_PE = mRows.Length
            End If
            Conceptos("DPE").Total = mDias_PE


        Catch er As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the worker's rest days into DDESC without checking for a captured override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Conceptos("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch er As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same priority as DAUS: a captured or nonzero Cap1 wins; otherwise the worker's
    ''' DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("DINCAP").Cap1 <> 0 Or Conceptos("DINCAP").Capturado Then
                Conceptos("DINCAP").Total = Conceptos("DINCAP").Cap1
            Else
                Conceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch er As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Adds eight employer contribution bases into PIMSP, each the product of a salary base, a day
    ''' count and a percentage rate. The IV and CV parts are also stored on their own in PROIV and
    ''' PROCV. DAUS and DINCAP must be final before this runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ObjPeriodo As CLS_PERIODO = mPERIODO
            Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ObjTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mBaseUmaDiario, mBaseUmaMensual, mTopeEc As Double
            Dim dr() As DataRow, row As DataRow
            Dim mCfP, mCpP, mPdP, mCrPP, mRiesgoTrabajo, mIvP, mIvST, mGuardP As Double
            Dim mRetiro, mCvP, mApInf As Double
            Dim mBaseCrP, mBaseCpP, mBasePdP, mBaseGmP, mBaseCrPP, mBaseInfP, mBaseGuardP As Double
            Dim mBaseCvP, mBaseApInf As Double
            'Se anexo 17-ene-2013
            Dim res As Integer
            Dim dIncapSinSueldo As Integer = 0


            ' The concept's AplicaUma flag picks the daily base: the UMA daily value when it is
            ' "SI", otherwise the minimum wage.
            mBaseUmaDiario = IIf(ObjConceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Both limits scale the daily base. With a base of 100, the monthly cap used below is
            ' 2500 and the excess threshold is 300.
            mBaseUmaMensual = mBaseUmaDiario * 25
            mTopeEc = mBaseUmaDiario * 3



            Dim mDay As Integer = DateTime.DaysInMonth(DateAndTime.Year(ObjPeriodo.FechaInicial), DateAndTime.Month(ObjPeriodo.FechaInicial))
            ' MasK stays 0 in this method, so every day count here is just the period days minus
            ' absences.
            Dim MasK As Integer = 0


            ' Takes the newest rate row dated no later than now. If no row matches, every rate
            ' stays 0 and every contribution base comes out as 0.
            dr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If dr.Length > 0 Then
                row = dr(0)
                mCfP = row("cfp")
                mCpP = row("cpp")
                mPdP = row("pdp")
                mCrPP = row("crpp")
                mIvP = row("ivp")
                mGuardP = row("guard")
                mIvST = row("ivst")
                ' Only retiro, cvp and APINF tolerate null columns; the other rate columns are
                ' assigned directly.
                mRetiro = IIf(Not IsDBNull(row("retiro")), row("retiro"), 0)
                mCvP = IIf(Not IsDBNull(row("cvp")), row("cvp"), 0)
                mApInf = IIf(Not IsDBNull(row("APINF")), row("APINF"), 0)
            End If

            'Aqui ponemos los dias que tuvo de incapacidad
            dIncapSinSueldo = ObjConceptos("DAUS").Total - ObjConceptos("DINCAP").Total

            ' Assigning to an Integer rounds a fractional DINCAP total.
            res = ObjConceptos("DINCAP").Total


            ' The work-risk rate comes from the first employer-registration row for this worker
            ' key, or 0 when the worker has none.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dr.Length > 0 Then
                row = dr(0)
                mRiesgoTrabajo = row("RIESGO_TRABAJO")
            Else
                mRiesgoTrabajo = 0
            End If


            'APORTACION FIJA CF USANDO UMA
            mBaseCrP = mBaseUmaDiario * ((ObjPeriodo.Dias + MasK) - res) * (mCfP / 100)
            'EXCENDENTE DE 3 UMAS USANDO UMA
            If ObjTrabajador.SueldoIntegrado > mTopeEc Then
                ' Only the salary above the threshold pays this part. For example, SueldoIntegrado
                ' 400, threshold 300, 15 days and DINCAP 2 gives 100 × 13 × the cpP rate.
                mBaseCpP = (ObjTrabajador.SueldoIntegrado - mTopeEc) * ((ObjPeriodo.Dias + MasK) - res) * (mCpP / 100)
            Else
                mBaseCpP = 0
            End If
            'PRESTACIONES EN DINERO
            mBasePdP = ObjTrabajador.SueldoIntegrado * ((ObjPeriodo.Dias + MasK) - res) * (mPdP / 100)
            'GASTOS MEDICOS PENSIONADOS
            mBaseGmP = ObjTrabajador.SueldoIntegrado * ((ObjPeriodo.Dias + MasK) - res) * (mCrPP / 100)
            'RIESGOS DE TRABAJO 
            mBaseCrPP = ObjTrabajador.SueldoIntegrado * ((ObjPeriodo.Dias + MasK) - (res + dIncapSinSueldo)) * (mRiesgoTrabajo / 100)

            'SEGURO DE INVALIDEZ VIDA Y PENSIONES 
            If ObjTrabajador.SueldoIntegrado >= mBaseUmaMensual Then
                ' At or above the monthly cap, the base switches from the worker's salary to the
                ' daily base times the mIvST multiplier. The days deducted here are all of DAUS,
                ' not just DINCAP.
                mBaseInfP = mBaseUmaDiario * mIvST * ((ObjPeriodo.Dias - (res + dIncapSinSueldo))) * (mIvP / 100)
            Else
                ' Below the cap, the integrated salary is used. For example, 400 × (15 − 3) × the
                ' ivp rate.
                mBaseInfP = ObjTrabajador.SueldoIntegrado * ((ObjPeriodo.Dias + MasK) - (res + dIncapSinSueldo)) * (mIvP / 100)
            End If


            'GUARDERIAS Y PRESTACIONES SOCIALES
            mBaseGuardP = ObjTrabajador.SueldoIntegrado * ((ObjPeriodo.Dias + MasK) - (res + dIncapSinSueldo)) * (mGuardP / 100)

            ' The same cap test decides whether CV and the social quota use the capped base or the
            ' integrated salary.
            If ObjTrabajador.SueldoIntegrado >= mBaseUmaMensual Then
                mBaseCvP = mBaseUmaDiario * mIvST * ((ObjPeriodo.Dias + MasK) - (res + dIncapSinSueldo)) * (mCvP / 100)
                'Cuota social
                mBaseApInf = (mBaseUmaDiario * mIvST) * (ObjConceptos("DNOM").Total + ObjConceptos("DPEND").Total + MasK) * (mApInf / 100)
            Else
                mBaseCvP = ObjTrabajador.SueldoIntegrado * ((ObjPeriodo.Dias + MasK) - (res + dIncapSinSueldo)) * (mCvP / 100)
                'Cuota social
                mBaseApInf = (ObjTrabajador.SueldoIntegrado) * (ObjConceptos("DNOM").Total + ObjConceptos("DPEND").Total + MasK) * (mApInf / 100)
            End If

            'PROVISION SUPERVISION IVST
            ObjConceptos("PROIV").Total = mBaseInfP

            'PROVISION CV
            ObjConceptos("PROCV").Total = mBaseCvP

            ' This total includes the PROIV and PROCV amounts, so adding those concepts again
            ' elsewhere would count them twice.
            ObjConceptos("PIMSP").Total = mBaseCrP + mBaseCpP + mBasePdP + mBaseGmP + mBaseCrPP + mBaseInfP + mBaseGuardP + mBaseCvP

        Catch er As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' INFONAVIT provision: integrated salary × (period days + MasK − DAUS) × 0.05. For example,
    ''' 400 × (15 + 1 − 2) × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ObjTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ObjPeriodo As CLS_PERIODO = mPERIODO
            Dim res, MasK As Integer

            Dim mDay As Integer = DateTime.DaysInMonth(DateAndTime.Year(ObjPeriodo.FechaInicial), DateAndTime.Month(ObjPeriodo.FechaInicial))
            MasK = 0
            ' MasK adds one day only when all of these hold: the month of the period start has 31
            ' days, the category starts with Q, IsMesFin is set, the worker type starts with C,
            ' and PagoConfianza is on.
            If mDay = 31 And Mid(ObjPeriodo.Categoria, 1, 1) = "Q" And ObjPeriodo.IsMesFin = True And Mid(ObjTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                MasK = 1
            End If

            ' DAUS is read as written by whichever of c_SEPD_SeptimoDia or c_DAUS_DiasAusentismos
            ' ran last, then rounded to an Integer.
            res = ObjConceptos("DAUS").Total

            ObjConceptos("PINFP").Total = (ObjTrabajador.SueldoIntegrado) * ((ObjPeriodo.Dias + MasK) - res) * (0.05)


        Catch er As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & er.Message)
        End Try

    End Function
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dr() As DataRow
            Dim dAguinaldo As Integer
            Dim mMonto As Double

            ' Seniority counts full anniversaries reached by the period end, and adding 1 makes
            ' the first year 1. Someone hired in December stays at 1 in the following January.
            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")

            ' Entitlement comes from the row matching the worker type and seniority. Without one,
            ' mMonto stays 0 and PROAG is written as zero.
            If dr.Length > 0 Then
                dAguinaldo = dr(0)("dias_aguinaldo")
                ' For example, 15 bonus days with DNOM + DPEND of 15 and a daily salary of 200
                ' gives 15/365 × 15 × 200 ≈ 123.29.
                mMonto = (dAguinaldo / 365) * (ObjConceptos("DNOM").Total + ObjConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            ObjConceptos("PROAG").Total = mMonto

        Catch er As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same bonus formula as c_PROAG_PROVISION_AGUINALDO_, but it writes AGUI and adds the MasK day
    ''' to the paid days.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS
        Dim ObjTrabajador As CLS_TRABAJADORc
        Dim ObjPeriodo As CLS_PERIODO
        Dim dr() As DataRow
        Dim dAguinaldo As Integer
        Dim mMonto As Double

        Try
            ObjConceptos = mCONCEPTOS
            ObjTrabajador = mTRABAJADOR
            ObjPeriodo = mPERIODO

            'Correcion para el pago del aguinaldo 18-dic-2012.
            Dim mDay As Integer = DateTime.DaysInMonth(DateAndTime.Year(ObjPeriodo.FechaInicial), DateAndTime.Month(ObjPeriodo.FechaInicial))
            Dim MasK As Integer = 0
            ' Same one-day rule as in c_PINFP_PROVISION_INFONAVIT_; a 31-day month-end quincena
            ' for a C-type worker counts 16 days instead of 15.
            If mDay = 31 And Mid(ObjPeriodo.Categoria, 1, 1) = "Q" And ObjPeriodo.IsMesFin = True And Mid(ObjTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                MasK = 1
            End If
            'end 18-dic-2012
            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")

            If dr.Length > 0 Then
                dAguinaldo = dr(0)("dias_aguinaldo")
                ' For example, 15 bonus days, DNOM 15 + DPEND 0 + MasK 1 and a daily salary of 200
                ' gives 15/365 × 16 × 200 ≈ 131.51.
                mMonto = (dAguinaldo / 365) * (ObjConceptos("DNOM").Total + ObjConceptos("DPEND").Total + MasK) * mTRABAJADOR.SueldoDiario
            End If

            ObjConceptos("AGUI").Total = mMonto

        Catch er As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation provision, using the dias_vacaciones column of the seniority row and the same MasK
    ''' extra day as AGUI. PVAC is written as 0 when no row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS
        Dim ObjTrabajador As CLS_TRABAJADORc
        Dim ObjPeriodo As CLS_PERIODO
        Dim dr() As DataRow
        Dim dVacaciones As Integer
        Dim mMonto As Double

        Try
            ObjConceptos = mCONCEPTOS
            ObjTrabajador = mTRABAJADOR
            ObjPeriodo = mPERIODO

            'Correcion para el pago del aguinaldo 18-dic-2012.
            Dim mDay As Integer = DateTime.DaysInMonth(DateAndTime.Year(ObjPeriodo.FechaInicial), DateAndTime.Month(ObjPeriodo.FechaInicial))
            Dim MasK As Integer = 0
            If mDay = 31 And Mid(ObjPeriodo.Categoria, 1, 1) = "Q" And ObjPeriodo.IsMesFin = True And Mid(ObjTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                MasK = 1
            End If
            'end 18-dic-2012
            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")

            If dr.Length > 0 Then
                dVacaciones = dr(0)("dias_vacaciones")
                ' For example, 12 vacation days, 16 paid days and a daily salary of 200 give
                ' 12/365 × 16 × 200 ≈ 105.21.
                mMonto = (dVacaciones / 365) * (ObjConceptos("DNOM").Total + ObjConceptos("DPEND").Total + MasK) * mTRABAJADOR.SueldoDiario


            End If

            ObjConceptos("PVAC").Total = mMonto

        Catch er As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation premium provision: the vacation share of paid days times the row's
    ''' porcentaje_prima. Unlike PVAC, there is no MasK day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dr() As DataRow
            Dim mMonto As Double
            Dim mAntiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")

            If dr.Length > 0 Then
                Dim dVacaciones As Integer = dr(0)("dias_vacaciones")
                Dim mPrima As Double = dr(0)("porcentaje_prima")
                ' For example, 12 days, 15 paid days, a daily salary of 200 and a 25 percent
                ' premium give 12/365 × 15 × 200 × 0.25 ≈ 24.66.
                mMonto = (dVacaciones / 365) * (ObjConceptos("DNOM").Total + ObjConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPrima / 100)

            End If

            ObjConceptos("PROPV").Total = mMonto

        Catch er As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' SAR provision: integrated salary × (period days + MasK − DAUS) × 0.02.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ObjTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim ObjPeriodo As CLS_PERIODO = mPERIODO
            Dim dAguinaldo As Integer
            Dim mMonto As Double
            'Correcion para el pago del aguinaldo 18-dic-2012.
            Dim mDay As Integer = DateTime.DaysInMonth(DateAndTime.Year(ObjPeriodo.FechaInicial), DateAndTime.Month(ObjPeriodo.FechaInicial))
            Dim MasK As Integer = 0
            ' Same one-day rule as the other provisions, based on the month of the period's start
            ' date.
            If mDay = 31 And Mid(ObjPeriodo.Categoria, 1, 1) = "Q" And ObjPeriodo.IsMesFin = True And Mid(ObjTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                MasK = 1
            End If
            'end 18-dic-2012

            'Aqui ponemos los dias que tuvo de incapacidad
            dAguinaldo = ObjConceptos("DAUS").Total

            ' dAguinaldo holds the DAUS day count here, not bonus days. For example, 400 × (15 + 0
            ' − 3) × 0.02 = 96.
            mMonto = (mTRABAJADOR.SueldoIntegrado * ((ObjPeriodo.Dias + MasK) - dAguinaldo) * (0.02))
            ObjConceptos("SAR").Total = mMonto

        Catch er As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets AYDE only for active workers of type SAB in company 003, branch 043. For everyone else,
    ''' AYDE keeps whatever total it already had rather than being reset to zero.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ObjConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ObjTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            'verificamos si el trabajador esta activo
            If ObjTrabajador.Activo = True Then
                'verificamos si es solo cedula de aplicacion
                If ObjTrabajador.TipoTrabajador.Trim = "SAB" Then
                    'verificamos la compania y la sucursal
                    If ObjTrabajador.ClaveCompania.Trim = "003" And ObjTrabajador.ClaveSucursal.Trim = "043" Then
                        ObjConceptos("AYDE").Total = 210
                    End If
                End If
            End If

        Catch er As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & er.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rebuilds PERC and NOGR from scratch by scanning every concept in the collection, so it has
    ''' to run after all perception totals are final.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim C As CLS_CONCEPTO
            ' Both totals are reset to zero first, so running the method twice gives the same
            ' result instead of doubling the sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each C In mCONCEPTOS
                ' A trimmed type of "P" with Totaliza set adds to PERC.
                If C.TipoConcepto.Trim = "P" And C.Totaliza Then mCONCEPTOS("PERC").Total += C.Total
                ' Type "P" concepts of class AJUSTE add to NOGR whether or not Totaliza is set, so
                ' a concept can count toward both totals.
                If C.TipoConcepto.Trim = "P" And C.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += C.Total
            Next


        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

End Class
