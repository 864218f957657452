' Computes payroll deductions (IMSS, pantry vouchers, savings fund, alimony, housing credit and
' its insurance) for one worker in one period. Each method reads and writes the Total of entries
' in the shared concept collection, keyed by concept code, and returns no value. A captured
' concept (Capturado with Cap1, Cap2 or Cap3) generally overrides the computed amount. Several
' methods read totals set by others, such as 45, 42 and PERC; d_55 reads 52's total and d_56B
' depends on 56's total, so IMSS must run before alimony and the credit before its insurance.
' Every method catches its own errors and shows them in a message box, keeping any totals already
' written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_PRC_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.MOD_ESQUEMA
Imports LORVAVEX.ESPIRIT.MOD_CLASES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02

#Region "DEDUCCIONES"


Partial Public Class CLS_VELNENEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "PROPIEDADES FORMULARIO"
#End Region

    ''' <summary>
    ''' Fills concept 52 with the worker's IMSS quota and clears 52A. There are three paths: a
    ''' captured amount, a split calculation when the worker had a movement in the period (old SDI
    ''' for days before it, current SDI after it), or a single segment at the current SDI. A final
    ''' wage floor can zero the result on any path.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mP As CLS_PERIODO
        Dim mT As CLS_TRABAJADORc
        Dim vTOTAL As Double
        Dim PrimaDominical As Double
        Dim mDiasHidden As Double
        Dim mDR As DataRow
        Dim SDIVigente As Double
        Dim CapPatDif1, CapPatDif2, CapPatDif3, CapPatDif4, CapPatDif5 As Double
        Dim mAguinaldoDias As Integer
        Dim mAguinaldoI As Integer

        Try
            mC = mCONCEPTOS : mP = mPERIODO : mT = mTRABAJADOR

            'calcula IMSS
            Dim mNumDias As Integer
            Dim mSMDF As Double
            Dim mPrimaDominical As Double, mAguinaldo As Double, mVacaciones As Double

            Dim gdrPorcImss As DataRow()
            Dim mTABLA As String
            Dim IVTST As Integer
            Dim CVTST As Integer
            Dim cpt As Double
            Dim ivt As Double, pdt As Double, crpt As Double, cvt As Double

            ' UMA_Diario is the unit for the 3-times threshold of the cpt part and for the caps of
            ' the ivt and cvt parts.
            mSMDF = gPARAMS02.UMA_Diario
            Dim mSalarioMaximo As Double = gPARAMS02.UMA_Diario
            ' Base days: if concept 50 was captured, days worked minus vacation and DPXP days;
            ' otherwise the DVIG total.
            If mC("50").Capturado = True Then
                mDiasHidden = (mT.DiasTrabajados - (mC("DVAC").Total + mC("DPXP").Total))
            Else
                mDiasHidden = mC("DVIG").Total
            End If

            ' The first nonzero of Cap1, Cap2 and Cap3 wins, and all three zero gives 0. The wage
            ' floor at the end can still zero a captured amount.
            If mC("52").Capturado = True Then
                If mC("52").Cap1 <> 0 Then
                    mC("52").Total = mC("52").Cap1
                ElseIf mC("52").Cap2 <> 0 Then
                    mC("52").Total = mC("52").Cap2
                ElseIf mC("52").Cap3 <> 0 Then
                    mC("52").Total = mC("52").Cap3
                Else
                    mC("52").Total = 0
                End If
            ElseIf mT.MovimientoEnPeriodoActual(mT, mP.FechaInicial, mP.FechaFinal) = True Then
                ' Alternativo Min / no vigente Completo Dias movimiento SDI anterior
                Dim mNoVigDias As Double
                Dim mVigenteDias As Double
                Dim SDIAnterior As Double

                ' Days before the movement are charged at SalarioIntegradoAnterior and
                ' DiasMovimiento days at SueldoIntegrado. For example, 15 base days with
                ' DiasMovimiento 5 give 10 days at the old SDI and 5 at the current one.
                mNoVigDias = mDiasHidden - mT.DiasMovimiento
                mVigenteDias = mT.DiasMovimiento

                mAguinaldo = (mC("DVAC").Total * mC("21").Total + mC("30").Total) / 365
                mPrimaDominical = (mC("10").Total + mC("19").Total _
                + mC("18").Total + mC("17").Total + mC("45").Total) / mT.DiasTrabajados

                'calcula la cuota a pagar de IMSS

                'primero el neto
                Dim MaxCapPatDif As Double

                SDIAnterior = mT.SalarioIntegradoAnterior

                ' Takes the newest rate row dated on or before the period's start. If no row
                ' qualifies, the rates keep their earlier values, which are zero on the first
                ' lookup, so every part becomes zero.
                gdrPorcImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mP.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If gdrPorcImss.Length > 0 Then
                    mDR = gdrPorcImss(0)
                    ' IIf evaluates both branches and turns a DBNull field into 0. CVTST and IVTST
                    ' are Integers, so a fractional cvst or ivst value is rounded on assignment.
                    cpt = IIf(IsDBNull(mDR("cpt")) = False, mDR("cpt"), 0)
                    pdt = IIf(IsDBNull(mDR("pdt")) = False, mDR("pdt"), 0)
                    crpt = IIf(IsDBNull(mDR("crpt")) = False, mDR("crpt"), 0)
                    ivt = IIf(IsDBNull(mDR("ivt")) = False, mDR("ivt"), 0)
                    cvt = IIf(IsDBNull(mDR("cvt")) = False, mDR("cvt"), 0)
                    CVTST = IIf(IsDBNull(mDR("cvst")) = False, mDR("cvst"), 0)
                    IVTST = IIf(IsDBNull(mDR("ivst")) = False, mDR("ivst"), 0)
                End If


                ' CType from Double to Integer rounds to the nearest integer, ties to even, so
                ' 10.5 days become 10 and 11.5 become 12.
                mNumDias = CType(mNoVigDias, Integer)
                mAguinaldoDias = CType(mC("DAUS").Total, Integer)
                mAguinaldoI = CType(mC("DINCAP").Total, Integer)

                ' The cpt part applies only to the SDI above three UMA, over worked plus absence
                ' (DAUS) days. With SDI 500, UMA 100 and cpt 1.1 it gives (500-300)*0.011 = 2.2 a
                ' day, or 22 over 10 days. An SDI below 300 goes negative and is clamped to 0.
                CapPatDif1 = ((SDIAnterior - (mSMDF * 3)) * (cpt / 100)) * (mNumDias + mAguinaldoDias)
                If CapPatDif1 < 0 Then CapPatDif1 = 0
                ' pdt and crpt use the full SDI with no cap, over the same days as cpt, absence
                ' days included.
                CapPatDif2 = (SDIAnterior * (pdt / 100)) * (mNumDias + mAguinaldoDias)
                CapPatDif3 = (SDIAnterior * (crpt / 100)) * (mNumDias + mAguinaldoDias)
                ' For the ivt part the salary base is capped at IVTST times UMA, and only mNumDias
                ' count, without absence days. With IVTST 25 and UMA 100 the cap is 2500, so an
                ' SDI of 3000 is charged as 2500.
                If mT.SalarioIntegradoAnterior >= (IVTST * mSMDF) Then
                    CapPatDif4 = ((mSMDF * IVTST) * (ivt / 100)) * mNumDias
                Else
                    CapPatDif4 = (mT.SalarioIntegradoAnterior * (ivt / 100)) * mNumDias
                End If

                ' Same cap rule for the cvt part, using CVTST.
                If mT.SalarioIntegradoAnterior >= (CVTST * mSMDF) Then
                    CapPatDif5 = ((mSMDF * CVTST) * (cvt / 100)) * mNumDias
                Else
                    CapPatDif5 = (mT.SalarioIntegradoAnterior * (cvt / 100)) * mNumDias
                End If

                'cpt(cuota patronal)
                'pdt(prestanciones en dinero)
                'crpt(cesantia y vejez patronal)
                'ivt(invalides y vida-trabajador)
                'cvt(cesantia y vejes-trabajador)

                If CapPatDif1 < 0 Then CapPatDif1 = 0
                ' Keeps the old-SDI segment sum, because the CapPatDif variables are reused for
                ' the current-SDI segment below.
                MaxCapPatDif = CapPatDif1 + CapPatDif2 + CapPatDif3 + CapPatDif4 + CapPatDif5
                mAguinaldo = (mC("DVAC").Total * mC("21").Total + mC("30").Total) / 365
                mPrimaDominical = (mC("10").Total + mC("19").Total _
                + mC("18").Total + mC("17").Total + mC("45").Total) / mT.DiasTrabajados

                ' Second segment: the same five parts at the current SDI over DiasMovimiento days.
                SDIVigente = mT.SueldoIntegrado


                mNumDias = CType(mVigenteDias, Integer)
                ' Absence days are already counted in the first segment.
                mAguinaldoDias = 0
                mAguinaldoI = CType(mC("DINCAP").Total, Integer)
                CapPatDif1 = ((SDIVigente - (mSMDF * 3)) * (cpt / 100)) * (mNumDias + mAguinaldoDias)
                If CapPatDif1 < 0 Then CapPatDif1 = 0
                CapPatDif2 = (SDIVigente * (pdt / 100)) * (mNumDias + mAguinaldoDias)
                CapPatDif3 = (SDIVigente * (crpt / 100)) * (mNumDias + mAguinaldoDias)
                If mT.SueldoIntegrado >= (IVTST * mSMDF) Then
                    CapPatDif4 = ((mSMDF * IVTST) * (ivt / 100)) * mNumDias
                Else
                    CapPatDif4 = (mT.SueldoIntegrado * (ivt / 100)) * mNumDias
                End If

                If mT.SueldoIntegrado >= (CVTST * mSMDF) Then
                    CapPatDif5 = ((mSMDF * CVTST) * (cvt / 100)) * mNumDias
                Else
                    CapPatDif5 = (mT.SueldoIntegrado * (cvt / 100)) * mNumDias
                End If

                'cpt(cuota patronal)
                'pdt(prestanciones en dinero)
                'crpt(cesantia y vejez patronal)
                'ivt(invalides y vida-trabajador)
                'cvt(cesantia y vejes-trabajador)


                If CapPatDif1 < 0 Then CapPatDif1 = 0
                ' The current-SDI segment sum, added to MaxCapPatDif to give the period quota.
                vTOTAL = CapPatDif1 + CapPatDif2 + CapPatDif3 + CapPatDif4 + CapPatDif5

                'IMSS

                mC("52A").Total = 0
                mC("52").Total = MaxCapPatDif + vTOTAL
            Else
                ' No movement in the period: a single segment at the current SDI covers every day.
                mAguinaldo = (mC("DVAC").Total * mC("21").Total + mC("30").Total) / 365
                mPrimaDominical = (mC("10").Total + mC("19").Total _
                + mC("18").Total + mC("17").Total + mC("45").Total) / mT.DiasTrabajados
                SDIVigente = mT.SueldoIntegrado

                gdrPorcImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mP.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If gdrPorcImss.Length > 0 Then
                    mDR = gdrPorcImss(0)
                    cpt = IIf(IsDBNull(mDR("cpt")) = False, mDR("cpt"), 0)
                    pdt = IIf(IsDBNull(mDR("pdt")) = False, mDR("pdt"), 0)
                    crpt = IIf(IsDBNull(mDR("crpt")) = False, mDR("crpt"), 0)
                    ivt = IIf(IsDBNull(mDR("ivt")) = False, mDR("ivt"), 0)
                    cvt = IIf(IsDBNull(mDR("cvt")) = False, mDR("cvt"), 0)
                    CVTST = IIf(IsDBNull(mDR("cvst")) = False, mDR("cvst"), 0)
                    IVTST = IIf(IsDBNull(mDR("ivst")) = False, mDR("ivst"), 0)
                End If


                ' On this path the day count adds pending (DPEND) and vacation (DVAC) days to the
                ' base days before rounding to Integer.
                mNumDias = CType(mDiasHidden + mC("DPEND").Total + mC("DVAC").Total, Integer)
                mAguinaldoDias = CType(mC("DAUS").Total, Integer)
                mAguinaldoI = CType(mC("DINCAP").Total, Integer)
                CapPatDif1 = ((SDIVigente - (mSMDF * 3)) * (cpt / 100)) * (mNumDias + mAguinaldoDias)
                If CapPatDif1 < 0 Then CapPatDif1 = 0
                CapPatDif2 = (SDIVigente * (pdt / 100)) * (mNumDias + mAguinaldoDias)
                CapPatDif3 = (SDIVigente * (crpt / 100)) * (mNumDias + mAguinaldoDias)
                If mT.SueldoIntegrado >= (IVTST * mSMDF) Then
                    CapPatDif4 = ((mSMDF * IVTST) * (ivt / 100)) * mNumDias
                Else
                    CapPatDif4 = (mT.SueldoIntegrado * (ivt / 100)) * mNumDias
                End If

                If mT.SueldoIntegrado >= (CVTST * mSMDF) Then
                    CapPatDif5 = ((mSMDF * CVTST) * (cvt / 100)) * mNumDias
                Else
                    CapPatDif5 = (mT.SueldoIntegrado * (cvt / 100)) * mNumDias
                End If

                'cpt(cuota patronal)
                'pdt(prestanciones en dinero)
                'crpt(cesantia y vejez patronal)
                'ivt(invalides y vida-trabajador)
                'cvt(cesantia y vejes-trabajador)

                If CapPatDif1 < 0 Then CapPatDif1 = 0
                ' Sum of the five parts at the current SDI.
                mC("52").Total = CapPatDif1 + CapPatDif2 + CapPatDif3 + CapPatDif4 + CapPatDif5

                mC("52A").Total = 0
            End If
            ' Wage floor: when the current SDI is below 1.0452 times the daily minimum wage, both
            ' 52 and 52A are zeroed, even if 52 was captured. With a minimum wage of 200 the
            ' threshold is 209.04.
            If mT.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                mC("52").Total = 0
                mC("52A").Total = 0
            End If
        Catch EX As Exception
            ' On an exception, any totals written before the failure stay in the collection.
            MessageBox.Show("d_52_IMSS_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured nonzero Cap1 sets both 53 and 45. A captured zero Cap1 leaves both unchanged.
    ''' When not captured, 53 copies 45's total, so 45 must already be filled.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Try
            mC = mCONCEPTOS
            If mC("53").Capturado = True Then
                If mC("53").Cap1 <> 0 Then
                    mC("53").Total = mC("53").Cap1
                    mC("45").Total = mC("53").Cap1
                End If
            Else
                mC("53").Total = mC("45").Total
            End If
        Catch EX As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as vouchers: a captured nonzero Cap1 sets 54 and 54A, and when not captured
    ''' both copy concept 42's total. mSALDOS and mANUALES are not read.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Try
            'calcula fondo de ahorro 
            mC = mCONCEPTOS
            If mC("54").Capturado = True Then
                If mC("54").Cap1 <> 0 Then
                    mC("54").Total = mC("54").Cap1
                    mC("54A").Total = mC("54").Cap1
                End If
            Else
                mC("54").Total = mC("42").Total
                mC("54A").Total = mC("42").Total
            End If
        Catch EX As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when 54B is captured: Cap1, or 0 when Cap1 is zero. When not captured, the total
    ''' is left as it was.
    ''' </summary>
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS("54B").Capturado = True Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If
        Catch EX As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 54B, applied to concept 54C.
    ''' </summary>
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS("54C").Capturado = True Then
                If mCONCEPTOS("54C").Cap1 <> 0 Then
                    mCONCEPTOS("54C").Total = mCONCEPTOS("54C").Cap1
                Else
                    mCONCEPTOS("54C").Total = 0
                End If
            End If
        Catch EX As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount takes Cap1 as is, even 0. Otherwise the amount comes from
    ''' CalculaPensionAlimenticia, fed with the PERC, 51, 51A and 52 totals, so IMSS must already be
    ''' computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        'Defincion de objetos
        Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mP As CLS_PERIODO
        Dim mT As CLS_TRABAJADORc

        '########## Rutina principal #######################################

        Dim vImporte As Double

        Try
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            mP = mPERIODO

            If mC("55").Capturado = True Then
                mC("55").Total = mC("55").Cap1
            Else
                mT.LoadKardexBasico()
                mC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mT.ClaveCompania, mT.Clave, mP.TipoNomina, mP.Clave, mC("PERC").Total, mC("51").Total, mC("51A").Total, mC("52").Total, 0, 0, 0, 0, 0)
            End If

        Catch EX As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 56 with the housing-credit deduction. A capture wins (Cap1, or 0). Otherwise
    ''' the formula depends on TipoCredito 1 or 4, 2 or 3, and any other type leaves the total
    ''' unchanged.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        'Defincion de objetos
        Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mP As CLS_PERIODO
        Dim mT As CLS_TRABAJADORc

        '########## Rutina principal #######################################

        Dim Pct As Double = 0
        Dim SMd As Double
        Dim mNoDias As Integer
        Dim mDiasTra As Double
        Dim mFaltas As Integer = 0
        Dim mIncapacidades As Integer = 0
        Dim vFalta As Boolean = False
        Dim mDias As String

        Try
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            mP = mPERIODO

            Dim mNumDiasBimestre As Integer
            ' The second assignment wins, so mNoDias is always 15 for the fixed-amount formula of
            ' type 2.
            mNoDias = mP.Dias : mNoDias = 15
            ' Adding DVAC and DPXP back in the formulas below makes the day count DiasTrabajados +
            ' DPEND - mFaltas.
            mDiasTra = mT.DiasTrabajados - (mC("DVAC").Total + mC("DPXP").Total)

            Dim aFaltas() As DataRow
            Dim aIncapacidades() As DataRow
            If mC("56").Capturado = True Then
                If mC("56").Cap1 <> 0 Then
                    mC("56").Total = mC("56").Cap1
                Else
                    mC("56").Total = 0
                End If
            Else
                ' Each absence row of type F, S, P or X between the cut dates counts as one day
                ' subtracted in the formulas below.
                mDias = "(cve146='" & mT.Clave & "')" _
                & " and (fha194>='" & Format(mP.FechaCorteInicial, "dd/MM/yyyy") & "'" _
                & " and fha194<='" & Format(mP.FechaCorteFinal, "dd/MM/yyyy") & "')" _
                & " and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                aFaltas = MOD_TABLAS.gdtFALTAS.Select(mDias)
                mFaltas = aFaltas.Length

                mDias = "(CLAVE_TRABAJADOR = '" & mT.Clave & "')" & " and (fecha>='" & Format(mP.FechaCorteInicial, "dd/MM/yyyy") & "'" _
                & " and fecha<='" & Format(mP.FechaCorteFinal, "dd/MM/yyyy") & "')"

                ' The incapacity count only decides whether type 2 charges the fixed half-month
                ' amount.
                aIncapacidades = MOD_TABLAS.gdtINCAPACIDADES.Select(mDias)
                mIncapacidades = aIncapacidades.Length

                'Verificam si el Trabajador tuvo Movimiento de Alta o Reingreso (A,R) Vaciar    
                If (mT.UltimoMovimiento = "A" Or mT.UltimoMovimiento = "R") And (mT.FechaUltimoMov >= mP.FechaInicial And mT.FechaUltimoMov <= mP.FechaFinal) Then
                    ' A hire or rehire dated inside the period also blocks the fixed type-2
                    ' amount.
                    vFalta = True
                End If

                'Aplica Infonafit uma credito 20%  
                If mT.TipoCredito = 1 Or mT.TipoCredito = 4 Then
                    ' Credits granted on or before the cutoff date use a percentage from the
                    ' discount table. Later credits use ValorCredito directly as the percentage.
                    If mT.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                        'INFONAVIT-----  
                        Dim nSm As Double = GetSalarioMinimo_(mT, mP)
                        ' The SDI is expressed in minimum wages, and the row with lower bound <
                        ' nSdi <= upper bound is chosen. ValorCredito 20, 25 or 30 selects that
                        ' column, and any other value is used as the percentage. With no matching
                        ' row, Pct stays 0 and so does the deduction.
                        Dim nSdi As Double = mT.SueldoIntegrado / nSm
                        Dim aDescuentos() As DataRow = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & nSdi & " AND Rango_superior >= " & nSdi)
                        If aDescuentos.Length > 0 Then
                            If mT.ValorCredito = 20 Then
                                Pct = aDescuentos(0).Item("20%")
                            ElseIf mT.ValorCredito = 25 Then
                                Pct = aDescuentos(0).Item("25%")
                            ElseIf mT.ValorCredito = 30 Then
                                Pct = aDescuentos(0).Item("30%")
                            Else
                                Pct = mT.ValorCredito
                            End If
                        End If

                        ' Pct percent of SDI times the days. With SDI 400, Pct 20, 15 days worked,
                        ' 0 pending and 1 absence: 0.20*400*14 = 1120.
                        mC("56").Total = Pct * (mT.SueldoIntegrado * (mDiasTra + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total - mFaltas)) / 100

                    Else
                        mC("56").Total = mT.ValorCredito * (mT.SueldoIntegrado * (mDiasTra + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total - mFaltas)) / 100
                    End If

                    'calcula en Veces salario minimo    
                ElseIf mT.TipoCredito = 2 Then
                    'Valida que no hubieran faltas, Incapacidades dias o Alta en Periodo    
                    If mFaltas = 0 And mIncapacidades = 0 And vFalta = False Then
                        ' Type 2 is a monthly amount: with no absences, incapacities or hire it
                        ' charges ValorCredito/(30/15), half of it, so 3000 gives 1500. Otherwise
                        ' it charges 3000/30 = 100 a day, 1400 over 14 days.
                        mC("56").Total = mT.ValorCredito / (30 / mNoDias)
                    Else
                        mC("56").Total = mT.ValorCredito / 30 * (mDiasTra + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total - mFaltas)
                    End If
                    'calcula en pesos    
                ElseIf mT.TipoCredito = 3 Then
                    ' Type 3 counts minimum-wage units: the daily UMA when Aplica_Uma is "SI",
                    ' otherwise the minimum wage. ValorCredito times 2 is spread over the
                    ' bimester's days. With SMd 100, ValorCredito 10 and a 61-day bimester:
                    ' 2000/61 ≈ 32.79 a day, ≈ 459.02 over 14 days.
                    SMd = IIf(mT.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mNumDiasBimestre = DiasBimestre_(mP.FechaInicial)
                    mC("56").Total = SMd * mT.ValorCredito * 2 / mNumDiasBimestre * (mDiasTra + mC("DPEND").Total + mC("DVAC").Total + mC("DPXP").Total - mFaltas)

                End If

            End If
        Catch EX As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 sets the adjustment whether or not the concept is
    ''' captured. All three zero leave the total unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Try
            mC = mCONCEPTOS
            If mC("56A").Cap1 <> 0 Then
                mC("56A").Total = mC("56A").Cap1
            ElseIf mC("56A").Cap2 <> 0 Then
                mC("56A").Total = mC("56A").Cap2
            ElseIf mC("56A").Cap3 <> 0 Then
                mC("56A").Total = mC("56A").Cap3
            End If
        Catch EX As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & EX.Message)
        End Try
    End Function

    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        'Defincion de objetos
        Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mA As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim mP As CLS_PERIODO
        Dim mT As CLS_TRABAJADORc

        '########## Rutina principal #######################################
        Try
            mT = mTRABAJADOR
            mP = mPERIODO
            mC = mCONCEPTOS
            mA = mANUALES

            ' The insurance is charged only when the credit deduction 56 is nonzero, so
            ' d_56_CREDITO_INFONAVIT_ must run first.
            If mC("56").Total <> 0 Then   'SI EXISTE INFONAVIT VERIFICAR SI TIENE EL SEGURO  
                If mC("56B").Capturado = True Then
                    If mC("56B").Cap1 <> 0 Then
                        mC("56B").Total = mC("56B").Cap1
                    ElseIf mC("56B").Cap2 <> 0 Then
                        mC("56B").Total = mC("56B").Cap2
                    ElseIf mC("56B").Cap3 <> 0 Then
                        mC("56B").Total = mC("56B").Cap3
                    Else
                        ' Reached only when all three captured values are zero, so the total
                        ' becomes 0.
                        mC("56B").Total = mC("56B").Cap1
                    End If
                Else
                    ' The first period of the bimester charges the full policy. Later periods
                    ' charge the policy minus what the annual collection has accumulated for the
                    ' bimester, so the bimester total equals the policy. With a policy of 15
                    ' already fully accumulated, the charge is 0.
                    If mP.IsBimestreInicio Then
                        mC("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        If mANUALES("56B").AcumuladoBimestral = 0 Then
                            mC("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            mC("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("56B").AcumuladoBimestral
                        End If
                    End If

                End If
            Else
                mC("56B").Total = 0
            End If
        Catch EX As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & EX.Message)
        End Try
    End Function



#Region "FUNCIONES PRIVADAS"
#End Region
End Class

#End Region
