' Calculates the payroll deductions of one worker for one period, one routine per deduction
' concept, by reading and writing entries of the concept collection keyed by concept code. Each
' routine first checks whether the concept was captured by hand, and if so takes Cap1, Cap2 or
' Cap3. Otherwise it computes the value from the worker, the period, the global parameters in
' gPARAMS02 and the loaded tables of IMSS rates, absences, incapacities and INFONAVIT discounts.
' Results go only into the concepts' Total fields, since no routine returns a value. Some routines
' read totals that other concepts must already hold: d_54 reads concept 42, and d_55 reads 51,
' 51A, 51B, 51C, PERC and 52.
Option Strict Off
Imports Minetra.Negocios.Funciones
Imports Minetra
Imports Minetra_Logic
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS

Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the IMSS deduction into concept 52, and its capped part into 52A. It works from day
    ''' counts taken from the period's concepts and from the most recent row of dbPORCIMSS. The
    ''' mSALDOS and mTIEMPoEXTRA arguments are not read.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Leer los parametros de factores de la tabla de porcentajes del IMSS para con este SDI realizar los calculos

        Dim iDiasLaborados As Integer
        Dim iDiasDescuento As Integer
        Dim mDIAS_MES_ As Integer

        Dim MONTO_DIAS_PAGADOS As Integer
        Dim MONTO_DIAS_PAGADOS_CUOTA_FIJA As Integer

        Dim C_Enf_Mat As Double
        Dim I_Ivt As Double
        Dim C_Rt As Double
        Dim C_Cv As Double
        Dim C_Gmv As Double

        Dim DiasSub_PAT As Integer
        Dim DiasSub_EMP As Integer
        Dim DiasSub_CF_EMP As Integer
        Dim DiasSub_RET_CF_EMP As Integer
        Dim DiasSub_I_ENF_MAT_PAT As Integer

        Dim mEVENTUAL As Integer

        Dim CV_FIJA As Double
        Dim GMV_FIJA As Integer
        Dim IVT_FIJA As Integer

        Try

            ' Fcv_fija is the daily UMA used as the unit for the three-UMA excess and for both
            ' capped bases below.
            Dim Fcv_fija As Double = gPARAMS02.UMA_Diario
            Dim Fgmv_Fija As Double = gPARAMS02.UMA_Diario

            Dim mCON_52 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mNOM_52 As CLS_PERIODO = mPERIODO
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDED_52 As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim DiasXMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            iDiasLaborados = mDED_52("DAUS").AcumuladoMensual
            iDiasLaborados = iDiasLaborados - (mDED_52("DINCAP").AcumuladoMensual + mDED_52("DIASM").AcumuladoMensual + mDED_52("DIAST").AcumuladoMensual)

            If iDiasDescuento >= 7 Then
                iDiasLaborados = iDiasLaborados - 7
            Else
                iDiasLaborados = 0
            End If
            ' Current-period DAUS days less the incapacity and absence days (DINCAP, DIASM,
            ' DIAST). The result is stored in an Integer, so a fractional total is rounded. This
            ' count is subtracted again from the two day counts used for the capped components.
            MONTO_DIAS_PAGADOS_CUOTA_FIJA = mCON_52("DAUS").Total

            MONTO_DIAS_PAGADOS_CUOTA_FIJA = MONTO_DIAS_PAGADOS_CUOTA_FIJA - (mCON_52("DINCAP").Total + mCON_52("DIASM").Total + mCON_52("DIAST").Total)

            MONTO_DIAS_PAGADOS = iDiasLaborados + MONTO_DIAS_PAGADOS_CUOTA_FIJA
            MONTO_DIAS_PAGADOS = IIf(MONTO_DIAS_PAGADOS < 0, 0, MONTO_DIAS_PAGADOS)

            ' Base day count for the contributions is DVIG plus DPEND.
            mDIAS_MES_ = mCON_52("DVIG").Total + mCON_52("DPEND").Total

            mEVENTUAL = 0
            ' Adds one day when all five conditions hold: the month has 31 days, the period
            ' category starts with Q or M, the period ends the month, the worker's factor is C and
            ' PagoConfianza is on. For example, 15 base days become 16.
            If DiasXMes = 31 _
                And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                And mPERIODO.IsMesFin = True _
                And mTRA.CategoriaFactor = "C" _
                And gPARAMS02.PagoConfianza = True Then

                mEVENTUAL = 1
            End If

            Dim mC_52 As CLS_CONCEPTO = mCONCEPTOS("52")
            mDIAS_MES_ = mDIAS_MES_ + mEVENTUAL

            '==================================================================
            'CALCULO IMSS POR DIAS PAGADOS
            '==================================================================
            DiasSub_I_ENF_MAT_PAT = mDIAS_MES_ - (mCON_52("DINCAP").Total + mCON_52("DIASM").Total + mCON_52("DIAST").Total)
            DiasSub_PAT = mDIAS_MES_ - (mCON_52("DINCAP").Total + mCON_52("DIASM").Total + mCON_52("DIAST").Total)

            '==================================================================
            'CALCULO IMSS POR DIAS PAGADOS EMP
            '==================================================================
            DiasSub_EMP = mDIAS_MES_ - (mCON_52("DINCAP").Total + mCON_52("DIASM").Total + mCON_52("DIAST").Total)

            '==================================================================
            'CALCULO RETIROS, CESANTIA Y VEJEZ;SAR,INFONAVIT IMSS Y GUARDERIAS EMP
            '==================================================================
            DiasSub_RET_CF_EMP = mDIAS_MES_ - MONTO_DIAS_PAGADOS_CUOTA_FIJA - (mCON_52("DINCAP").Total + mCON_52("DIASM").Total + mCON_52("DIAST").Total)
            ' Unlike the three counts above, the two counts on this line and the previous one also
            ' subtract MONTO_DIAS_PAGADOS_CUOTA_FIJA. For example, with 16 base days, DAUS 3 and
            ' DINCAP 1, the first three counts give 15 and these two give 16 - 2 - 1 = 13.
            DiasSub_CF_EMP = mDIAS_MES_ - MONTO_DIAS_PAGADOS_CUOTA_FIJA - (mCON_52("DINCAP").Total + mCON_52("DIASM").Total + mCON_52("DIAST").Total)

            ' Clamps every day count at zero, so more deducted days than base days give a zero
            ' component instead of a negative one.
            DiasSub_I_ENF_MAT_PAT = IIf(DiasSub_I_ENF_MAT_PAT < 0, 0, DiasSub_I_ENF_MAT_PAT)
            DiasSub_PAT = IIf(DiasSub_PAT < 0, 0, DiasSub_PAT)
            DiasSub_EMP = IIf(DiasSub_EMP < 0, 0, DiasSub_EMP)
            DiasSub_RET_CF_EMP = IIf(DiasSub_RET_CF_EMP < 0, 0, DiasSub_RET_CF_EMP)
            DiasSub_CF_EMP = IIf(DiasSub_CF_EMP < 0, 0, DiasSub_CF_EMP)

            ' With manual capture, the first nonzero of Cap1, Cap2, Cap3 wins, and all zero
            ' gives 0. Concept 52A is not touched in this branch.
            If mC_52.Capturado = True Then

                If mC_52.Cap1 <> 0 Then
                    mC_52.Total = mC_52.Cap1

                ElseIf mC_52.Cap2 <> 0 Then
                    mC_52.Total = mC_52.Cap2
                ElseIf mC_52.Cap3 <> 0 Then
                    mC_52.Total = mC_52.Cap3
                Else
                    mC_52.Total = 0
                End If

            Else

                ' Daily wages below 1.0452 times the minimum wage produce a zero concept 52.
                ' Concept 52A is left as it was.
                If mTRA.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCON_52("52").Total = 0

                Else

                    'PARAMETROS DE ENTRADA
                    Dim FactorVacaciones As Double = (mCON_52("DVAC").Total * mCON_52("21").Total + mCON_52("30").Total) / 365
                    Dim PromedioPercepciones As Double = (mCON_52("10").Total + mCON_52("19").Total + mCON_52("18").Total + mCON_52("17").Total + mCON_52("45").Total) / mDIAS_MES_

                    'OBTIENE SUELDO INTEGRADO
                    Dim SueldoIntegrado As Double = mTRA.SueldoIntegrado

                    Dim MontoAntiguedad_pat As Double = 0
                    Dim MontoAntiguedad_emp As Double = 0

                    Dim MontoInvalidez_pat As Double = 0

                    Dim MontoCesanVejez_CF_emp As Double = 0

                    ' Takes the latest rate row whose FECHA is not after now. If no row matches,
                    ' every rate and cap stays zero, and so does the final total.
                    Dim Rows() As DataRow = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If Rows.Length > 0 Then
                        Dim dr As DataRow = Rows(0)
                        ' cpt, pdt, crpt, ivt and cvt are percentages; cvst and ivst are cap
                        ' multiples of the UMA. Those two land in Integer variables, so fractional
                        ' values are rounded.
                        MontoAntiguedad_pat = IIf(IsDBNull(dr("cpt")) = False, dr("cpt"), 0)
                        MontoCesanVejez_CF_emp = IIf(IsDBNull(dr("pdt")) = False, dr("pdt"), 0)
                        MontoAntiguedad_emp = IIf(IsDBNull(dr("crpt")) = False, dr("crpt"), 0)
                        MontoInvalidez_pat = IIf(IsDBNull(dr("ivt")) = False, dr("ivt"), 0)
                        CV_FIJA = IIf(IsDBNull(dr("cvt")) = False, dr("cvt"), 0)
                        GMV_FIJA = IIf(IsDBNull(dr("cvst")) = False, dr("cvst"), 0)
                        IVT_FIJA = IIf(IsDBNull(dr("ivst")) = False, dr("ivst"), 0)
                    End If

                    'CUOTA EXCEDENTE
                    C_Enf_Mat = (SueldoIntegrado - (Fcv_fija * 3)) * (MontoAntiguedad_pat / 100) * DiasSub_I_ENF_MAT_PAT

                    ' The excess is negative when the integrated wage is under three UMA, so it is
                    ' clamped to zero.
                    If C_Enf_Mat < 0 Then C_Enf_Mat = 0

                    ' These two components use the full integrated wage with no cap, on the
                    ' uncapped day counts.
                    C_Gmv = SueldoIntegrado * (MontoCesanVejez_CF_emp / 100) * DiasSub_PAT
                    C_Rt = SueldoIntegrado * (MontoAntiguedad_emp / 100) * DiasSub_EMP

                    'limite para obtener cuota fija
                    If mTRA.SueldoIntegrado >= IVT_FIJA * Fcv_fija Then
                        I_Ivt = Fcv_fija * IVT_FIJA * (MontoInvalidez_pat / 100) * DiasSub_RET_CF_EMP
                    Else
                        I_Ivt = mTRA.SueldoIntegrado * (MontoInvalidez_pat / 100) * DiasSub_RET_CF_EMP
                    End If

                    ' Same capping rule as above, using the GMV_FIJA multiple, the cvt rate and
                    ' the DiasSub_CF_EMP day count.
                    If mTRA.SueldoIntegrado >= GMV_FIJA * Fcv_fija Then
                        C_Cv = Fcv_fija * GMV_FIJA * (CV_FIJA / 100) * DiasSub_CF_EMP
                    Else
                        C_Cv = mTRA.SueldoIntegrado * (CV_FIJA / 100) * DiasSub_CF_EMP
                    End If
                    If C_Enf_Mat < 0 Then C_Enf_Mat = 0

                    ' Concept 52 is the sum of all five components. Concept 52A keeps only the two
                    ' capped ones.
                    mCON_52("52").Total = C_Enf_Mat + C_Gmv + C_Rt + I_Ivt + C_Cv

                    mCON_52("52A").Total = I_Ivt + C_Cv

                End If
            End If

        Catch ex As Exception
            ' On any error a message naming the routine is shown. Concepts already assigned before
            ' the failure keep their new values.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extraordinary union dues. When the concept is not captured, its Total is left unchanged.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'CUOTAS SINDICALES EXTRAORDINARIAS
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado = True Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                ' Exento and Gravado are zeroed whether or not the concept was captured.
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund. Concept 54A always mirrors 54. The argument order differs from the other
    ''' routines: mSALDOS comes before mANUALES.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON_54 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER_54 As CLS_PERIODO = mPERIODO


            If mCON_54("54").Capturado = True Then
                ' A captured Cap1 of zero leaves both totals as they were.
                If mCON_54("54").Cap1 <> 0 Then
                    mCON_54("54").Total = mCON_54("54").Cap1
                    mCON_54("54A").Total = mCON_54("54").Cap1
                End If
            Else

                ' Copies the total of concept 42, so 42 must be computed before this routine runs.
                mCON_54("54").Total = mCON_54("42").Total
                mCON_54("54A").Total = mCON_54("42").Total

                'SI ES TIPO AGUINALDO
                If mPER_54.TipoNomina = ENM_TIPO_NOMINA.AGUINALDO Then
                    mCON_54("54").Total = 0
                    mCON_54("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function 'd_54_FONDO_AHORRO_

    ''' <summary>
    ''' Alimony deduction. A captured value wins; otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SueldoDiario As Double
            Dim mCON_55 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER_55 As CLS_PERIODO = mPERIODO

            Dim mTRA_55 As CLS_TRABAJADORc = mTRABAJADOR
            If mCON_55("55").Capturado = True Then
                mCON_55("55").Total = mCON_55("55").Cap1
            Else


                ' The daily amount passed on is the sum of the totals of concepts 51, 51B and 51C.
                SueldoDiario = mCON_55("51").Total + mCON_55("51B").Total + mCON_55("51C").Total

                mTRA_55.LoadKardexBasico()

                ' Passes the PERC, 51A and 52 totals along with the worker and period keys.
                ' Concepts 51 to 52 must therefore already be computed. The last five arguments
                ' are fixed at zero.
                mCON_55("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRA_55.ClaveCompania, mTRA_55.Clave, mPER_55.TipoNomina, mPER_55.Clave, mCON_55("PERC").Total, SueldoDiario, mCON_55("51A").Total, mCON_55("52").Total, 0, 0, 0, 0, 0)

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' INFONAVIT credit deduction into concept 56. The credit type picks one of three formulas,
    ''' each applied to a day count. That count is either proportional from the credit start date or
    ''' taken from the period's day concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mPER_56 As CLS_PERIODO = mPERIODO
            Dim mDED_56 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mTRA_56 As CLS_TRABAJADORc = mTRABAJADOR

            Dim AsistenciaEntera As Double
            Dim DiasCalculoInfonavit As Double

            ' Days in the month of the period start. Type 2 credits prorate by it.
            Dim DiasXMes As Double = Date.DaysInMonth(mPER_56.FechaInicial.Year, mPER_56.FechaInicial.Month)
            Dim DiasPrDom_eventual As Integer = 0

            Dim dblDescuento As Double = 0

            ' Same extra-day rule as in d_52_Imss. It only affects the non-proportional day count.
            If DiasXMes = 31 _
                And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                And mPERIODO.IsMesFin = True _
                And mTRA_56.CategoriaFactor = "C" _
                And gPARAMS02.PagoConfianza = True Then

                DiasPrDom_eventual = 1
            End If

            Dim mC_56 As CLS_CONCEPTO = mCONCEPTOS("56")

            ' As in d_52_Imss, the first nonzero capture wins, and all zero gives 0.
            If mC_56.Capturado = True Then

                If mC_56.Cap1 <> 0 Then
                    mC_56.Total = mC_56.Cap1
                ElseIf mC_56.Cap2 <> 0 Then
                    mC_56.Total = mC_56.Cap2
                ElseIf mC_56.Cap3 <> 0 Then
                    mC_56.Total = mC_56.Cap3
                Else
                    mC_56.Total = 0
                End If

            Else


                'INFONAVIT
                'DESCUENTO POR DÍAS TRABAJADOS EL MES

                'Por Metodos de pago INFONAVIT
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    mC_56.Total = 0
                Else

                    ' Credit types outside 1 to 4 leave the Total unchanged.
                    If mTRABAJADOR.TipoCredito = 1 Or _
                       mTRABAJADOR.TipoCredito = 2 Or _
                       mTRABAJADOR.TipoCredito = 3 Or _
                       mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional mode starts from the worker's stored day count. It
                        ' subtracts one day for each matching absence or incapacity row between
                        ' the credit start and the period end.
                        If mTRABAJADOR.InfonavitProporcional = True Then

                            DiasCalculoInfonavit = mTRABAJADOR.DiasCalculoInfonavit

                            Dim sql As String
                            Dim iFaltas As Integer
                            Dim irow As DataRow()

                            ' Absence rows of types F, O, P, R and S for this worker are counted.
                            sql = "(cve146='" & mTRA_56.Clave.Trim & "')" _
                                                 & " and (fha194>='" & Format(mTRA_56.FechaIniciaCredito, "dd/MM/yyyy") & "'" _
                                                 & " and fha194<='" & Format(mPER_56.FechaFinal, "dd/MM/yyyy") & "')" _
                                                 & " and (tipo IN ('F','O','P','R','S'))"

                            irow = gdtFALTAS.Select(sql)
                            iFaltas = irow.Length


                            '*************
                            ' Incapacidades
                            '*************
                            sql = "(CLAVE_TRABAJADOR='" & mTRA_56.Clave.Trim & "')" _
                                                 & " and (FECHA>='" & Format(mTRA_56.FechaIniciaCredito, "dd/MM/yyyy") & "'" _
                                                 & " and FECHA<='" & Format(mPER_56.FechaFinal, "dd/MM/yyyy") & "')" _
                                                 & " and (tipo in ('I','M','T'))"
                            ' Incapacity rows of types I, M and T are added to the same count.
                            irow = gdtINCAPACIDADES.Select(sql)
                            iFaltas += irow.Length

                            DiasCalculoInfonavit -= iFaltas
                            ' A negative count is clamped at zero, which makes the discount zero.
                            If DiasCalculoInfonavit <= 0 Then
                                DiasCalculoInfonavit = 0
                            End If
                        Else
                            ' Non-proportional mode adds the DNOM, DVAC, DIASC, DPEND and SEPD day
                            ' totals, plus the extra day.
                            DiasCalculoInfonavit = mCONCEPTOS("DNOM").Total + _
                            mCONCEPTOS("DVAC").Total + _
                            mCONCEPTOS("DIASC").Total + _
                            mCONCEPTOS("DPEND").Total + _
                             mCONCEPTOS("SEPD").Total


                            DiasCalculoInfonavit += DiasPrDom_eventual
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted on or before 30/1/1998 take their percentage from
                            ' the discount table, chosen by the wage expressed in minimum wages.
                            If mTRA_56.FechaOtorgamiento <= CDate("30/1/1998") Then

                                Dim rSalMin_98 As Double = GetSalarioMinimo_(mTRA_56, mPER_56)
                                ' For example, SDI 600 with a minimum wage of 200 gives SI = 3.
                                Dim SI As Double = mTRA_56.SueldoIntegrado / rSalMin_98

                                ' The range is exclusive below and inclusive above. If no row
                                ' matches, dblDescuento stays 0 and the deduction is zero.
                                Dim filas() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SI & " AND Rango_superior >= " & SI)

                                If filas.Length > 0 Then

                                    If mTRA_56.ValorCredito = 20 Then
                                        dblDescuento = filas(0)("20%")
                                    ElseIf mTRA_56.ValorCredito = 25 Then
                                        dblDescuento = filas(0)("25%")
                                    ElseIf mTRA_56.ValorCredito = 30 Then
                                        dblDescuento = filas(0)("30%")
                                    Else
                                        ' A ValorCredito other than 20, 25 or 30 is used directly
                                        ' as the percentage.
                                        dblDescuento = mTRABAJADOR.ValorCredito
                                    End If

                                End If
                            Else
                                ' Later credits use ValorCredito directly as the percentage.
                                dblDescuento = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage of the integrated wage over the counted days. For
                            ' example, 20% with SDI 400 and 15 days gives 20 × 6000 / 100 = 1200.
                            mC_56.Total = dblDescuento * (mTRABAJADOR.SueldoIntegrado * DiasCalculoInfonavit) / 100
                            AsistenciaEntera = mTRABAJADOR.SueldoIntegrado * DiasXMes * (dblDescuento / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' ValorCredito is a monthly amount prorated by the days in the month.
                            ' For example, 3100 / 31 × 15 = 1500.
                            mC_56.Total = mTRABAJADOR.ValorCredito / DiasXMes * DiasCalculoInfonavit
                            AsistenciaEntera = mTRABAJADOR.ValorCredito
                            AsistenciaEntera = AsistenciaEntera / 30 * DiasXMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim decSalarioM As Double = IIf(mTRA_56.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' ValorCredito is a multiple of the daily UMA or minimum wage, spread
                            ' over the bimester's days. For example, 100 × 30 × 2 / 60 × 15 =
                            ' 1500.
                            mC_56.Total = decSalarioM * (mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim * DiasCalculoInfonavit
                            AsistenciaEntera = decSalarioM * (mTRABAJADOR.ValorCredito)
                            AsistenciaEntera = AsistenciaEntera / 30 * DiasXMes
                        End If

                    End If

                End If


            End If 'MANUALES

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' INFONAVIT adjustment. The first nonzero of Cap1, Cap2 and Cap3 becomes the Total, without
    ''' checking Capturado. When all three are zero, the Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union dues: the captured Cap1 if captured, otherwise the fixed CuotaSindicalMonto parameter.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON_58 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER_58 As CLS_PERIODO = mPERIODO
            Dim mTRA_58 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDED_58 As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Salario As Double = gPARAMS02.SalarioMinimoZona

            If mCON_58("58").Capturado = True Then
                mCON_58("58").Total = mCON_58("58").Cap1
            Else
                mCON_58("58").Total = gPARAMS02.CuotaSindicalMonto
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Staff canteen deduction. It is zero unless captured.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mTRA_59 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER_59 As CLS_PERIODO = mPERIODO
                Dim Salario As Double = gPARAMS02.SalarioMinimoDf
                Dim AlimentosMonto As Double = Salario * 2 * 1.2
                ' The Total is reset first, so an uncaptured concept always ends at zero.
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a count multiplied by the per-unit Alimentos parameter. For
                        ' example, 10 × 35 = 350.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Social cost concept, reset to zero and set to Cap1 only when captured.
    ''' </summary>
    Public Function d_60_COSTO_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Es usado solo para intercambio con el IMSS, no es parte del calculo.

            With mCONCEPTOS
                Dim mTRA_60 As CLS_TRABAJADORc = mTRABAJADOR
                .Item("60").Total = 0
                If .Item("60").Capturado = True Then
                    .Item("60").Total = .Item("60").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance: the captured Cap1, otherwise the SeguroVidaSindicato parameter.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim mTRA_60A As CLS_TRABAJADORc = mTRABAJADOR
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance. Cap1 is a number of daily wages and Cap2 a fixed amount, applied whether or
    ''' not the concept is captured. For example, daily wage 300, Cap1 2 and Cap2 100 give 700.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings-bank loan. The captured Cap1 becomes the Total; otherwise the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function 'd_63_PRES_CAJA_AHORRO_

    ''' <summary>
    ''' Other deductions. The captured Cap1 becomes the Total; otherwise the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)

        End Try

    End Function 'd_65_OTRAS_DEDUCCIONES_

End Class 'CLS_LORVAVEX
