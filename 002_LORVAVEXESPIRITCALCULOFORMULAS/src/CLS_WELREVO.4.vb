' Computes payroll concept amounts for one worker and one period, and writes Total, Exento and
' Gravado into the concept collection keyed by concept code. The perception methods cover
' savings-fund interest, returns and liquidations, food vouchers, incapacity subsidy and
' net-salary adjustment. The deduction methods turn the taxable base PGR1 into withholding through
' tax tables, and add extra withholding for concepts flagged Reglamento 86 or for PGR3. In most
' methods a captured concept overrides the calculation with the first nonzero of Cap1, Cap2 and
' Cap3. Call order matters: p_50 adds to PGR1, which the d_51 methods read, and p_44 resets EX44
' before p_44A adds to it.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLS_PERIODO
Imports LORVAVEX.NEGOCIO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.LOGIC.Calculos.Welrevo


Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' When captured, Total becomes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all three are
    ''' zero. When not captured, Total keeps whatever value it already held.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                End If

                ' Both buckets are zeroed even when Total is nonzero, so this amount counts as
                ' neither exempt nor taxable here.
                .Exento = 0
                .Gravado = 0

            End With
        Catch EX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, Total comes from the Saldo of balance 54. The whole Total is exempt, so
    ''' Gravado is always 0. Example: a Saldo of 1200 gives Total 1200, Exento 1200 and EX44 1200.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The indexer can return Nothing for a missing balance. In that case Total
                    ' keeps its prior value instead of failing.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If

                .Exento = .Total
                .Gravado = .Total - .Exento
                ' This is a plain assignment, so it resets EX44 for the run. p_44A adds to it
                ' afterwards and must run after this method.
                mCONCEPTOS("EX44").Total = .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_44 using balance 54A, but adds its exempt amount to EX44. Example: p_44 sets EX44
    ''' to 1200, and a 54A Saldo of 800 then makes EX44 2000.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If

                .Exento = .Total
                .Gravado = .Total - .Exento
                ' The sum is only correct if p_44 has already reset EX44 in this run. Otherwise it
                ' builds on whatever EX44 held before.
                mCONCEPTOS("EX44").Total += .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total is the annual accumulation of concept 54 minus half of concept 71's
    ''' current Total. Example: 10,000 − 600/2 = 9,700. Concept 71 must already be computed, and
    ''' Exento and Gravado are left untouched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If

            End With
        Catch EX As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, it reads the same concepts 54 and 71 as p_43. Both methods therefore
    ''' produce the same Total from the same inputs.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If

            End With
        Catch EX As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when concept 01 has a nonzero Total. If it does not, 45 is set to 0. The listed
    ''' department keys and the one worker key get a fixed Total of 1 that is fully exempt. Everyone
    ''' else gets a day-based amount that is capped, rounded and split into exempt and taxable
    ''' parts. The results are written to 45, 49 and EX49.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer
        Dim iDiasVaciones As Integer

        Dim mTRAB As CLS_TRABAJADORc
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mPERI As CLS_PERIODO

        Dim mVALES_DESPENSA As Double
        Dim mTOPE_VALES_DESPENSA As Double
        Dim mPERCEPCIONES_VALES_DESPENSA As Double
        Dim mVALES_DESPENSA2, mTOPE_VALES_DESPENSA1, mVALES_DESPENSA1 As Double

        Try
            mPERI = mPERIODO
            mTRAB = mTRABAJADOR
            mCONC = mCONCEPTOS

            If mCONC("01").Total <> 0 Then

                If mTRABAJADOR.ClaveDepartamento.Trim = "0801" Or _
                    mTRABAJADOR.ClaveDepartamento.Trim = "0901" Or _
                    mTRABAJADOR.ClaveDepartamento.Trim = "1301" Or _
                    mTRABAJADOR.Clave.Trim = "1375" Then
                    mCONCEPTOS("45").Total = 1

                    mCONCEPTOS("45").Exento = mCONCEPTOS("45").Total
                    mCONCEPTOS("45").Gravado = (mCONCEPTOS("45").Total - mCONCEPTOS("45").Exento)
                    mCONC("EX49").Total = mCONCEPTOS("45").Exento
                Else
                    ' Day count for this period. It multiplies the wage, serves as the divisor
                    ' when rescaling the concept 05 portion, and multiplies the exemption limit.
                    iDiasVaciones = mCONC("DVIG").Total + mCONC("DIAS").Total + mCONC("DPXP").Total
                    ' The base is the daily UMA only when Aplica_Uma is exactly "SI". Any other
                    ' value uses the DF minimum wage.
                    Dim _UMA As Double = IIf(mTRAB.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The daily cap is the base × 15.2, rounded to a whole number. Math.Round
                    ' rounds midpoints to even by default. Example: a base of 100 gives 1520.
                    Dim mTOPE_VALES_DESPENSA_DIA As Double = _UMA * 15.2
                    mTOPE_VALES_DESPENSA_DIA = System.Math.Round(mTOPE_VALES_DESPENSA_DIA, 0)

                    ' In this captured path mVALES_DESPENSA2 stays 0. As a result, the concept 05
                    ' portion below adds nothing, and the captured Cap1 still passes through the
                    ' cap and the rounding.
                    If mCONC("45").Capturado Then
                        If mCONC("45").Cap1 <> 0 Then
                            mVALES_DESPENSA = mCONC("45").Cap1
                        ElseIf mCONC("45").Cap1 = 0 Then
                            mCONC("45").Total = 0
                        Else

                            mVALES_DESPENSA = 0
                        End If
                    Else
                        ' Workers of type SA or SB use the ValesDespensaSp rate; all others use
                        ' ValesDespensaCp. Example: a daily wage of 200 × 7 days × a rate of 0.1
                        ' gives 140.
                        If mTRAB.TipoTrabajador.Trim = "SA" Or mTRAB.TipoTrabajador.Trim = "SB" Then
                            mVALES_DESPENSA2 = gPARAMS02.ValesDespensaSp
                            mVALES_DESPENSA = (mTRAB.SueldoDiario * iDiasVaciones) * mVALES_DESPENSA2
                        Else
                            mVALES_DESPENSA2 = gPARAMS02.ValesDespensaCp
                            mVALES_DESPENSA = (mTRAB.SueldoDiario * iDiasVaciones) * mVALES_DESPENSA2
                        End If
                    End If

                    ' The cap is the single rounded figure from above and is not multiplied by the
                    ' day count.
                    If mVALES_DESPENSA > mTOPE_VALES_DESPENSA_DIA Then mVALES_DESPENSA = mTOPE_VALES_DESPENSA_DIA

                    ' The condition is >= 0, so this also runs when 05 is zero, in which case it
                    ' adds 0. An amount over the cap is rescaled to cap / days × (05 Total / daily
                    ' wage). Example: 1520 / 7 × (400 / 200) ≈ 434.29.
                    If mCONC("05").Total >= 0 Then
                        mVALES_DESPENSA1 = mCONC("05").Total * mVALES_DESPENSA2
                        If mVALES_DESPENSA1 > mTOPE_VALES_DESPENSA_DIA Then

                            mVALES_DESPENSA1 = (mTOPE_VALES_DESPENSA_DIA / iDiasVaciones) * (mCONC("05").Total / mTRAB.SueldoDiario)
                        End If
                    End If
                    mVALES_DESPENSA += mVALES_DESPENSA1
                    ' Rounds to a whole amount: a fraction strictly above 0.5 rounds up, and
                    ' exactly 0.5 or less truncates. Example: 140.5 → 140, 140.6 → 141. The Double
                    ' is converted implicitly to Decimal under Option Strict Off.
                    If mVALES_DESPENSA - Decimal.Truncate(mVALES_DESPENSA) > 0.5 Then
                        mVALES_DESPENSA = Decimal.Truncate(mVALES_DESPENSA) + 1
                    Else
                        mVALES_DESPENSA = Decimal.Truncate(mVALES_DESPENSA)
                    End If
                    mCONC("45").Total = mVALES_DESPENSA

                    ' The exemption limit is base × days. Example: 100 × 7 = 700. A Total of 800
                    ' then gives Exento 700 and Gravado 100.
                    mTOPE_VALES_DESPENSA = _UMA * iDiasVaciones
                    mPERCEPCIONES_VALES_DESPENSA = IIf(mCONC("45").Total <= mTOPE_VALES_DESPENSA, mCONC("45").Total, mTOPE_VALES_DESPENSA)

                    mCONC("EX49").Total = mPERCEPCIONES_VALES_DESPENSA
                    mCONC("45").Exento = mPERCEPCIONES_VALES_DESPENSA
                    mCONC("45").Gravado = (mCONC("45").Total - mPERCEPCIONES_VALES_DESPENSA)

                    ' Concept 49 copies Total and Exento from 45, but its Gravado is not set here.
                    mCONC("49").Total = mCONC("45").Total
                    mCONC("49").Exento = mPERCEPCIONES_VALES_DESPENSA
                End If
            Else
                mCONCEPTOS("45").Total = 0
            End If

        Catch EX As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRAB.Clave.Trim & "): " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only when Subsidio_Incap is set. Cap1 is treated as days at 40% of the daily wage, Cap2
    ''' as days at the full wage, and Cap3 as a direct amount. If all three are zero, Total keeps
    ''' its prior value. Example: 300 × 0.4 × 5 = 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try

            mCONC = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap Then
                If mCONC("46").Cap1 <> 0 Then
                    mCONC("46").Total = mTRAB.SueldoDiario * 0.4 * mCONC("46").Cap1
                ElseIf mCONC("46").Cap2 <> 0 Then
                    mCONC("46").Total = mTRAB.SueldoDiario * mCONC("46").Cap2
                ElseIf mCONC("46").Cap3 <> 0 Then
                    mCONC("46").Total = mCONC("46").Cap3
                End If

                ' A parameter value of exactly 1 makes the whole Total taxable. Any other value
                ' makes it fully exempt.
                mCONC("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONC("46").Total)
                mCONC("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONC("46").Total, 0)
            End If

        Catch EX As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3. If none is set, it keeps its prior
    ''' value. The amount is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer

        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Dim mFactorHorasExtrasDobles As Double
        Dim mFactorHorasExtrasTriples As Double

        Try
            mCONC = mCONCEPTOS
            If mCONC("50").Cap1 <> 0 Then
                mCONC("50").Total = mCONC("50").Cap1
            ElseIf mCONC("50").Cap2 <> 0 Then
                mCONC("50").Total = mCONC("50").Cap2
            ElseIf mCONC("50").Cap3 <> 0 Then
                mCONC("50").Total = mCONC("50").Cap3
            End If


            ' Adds to the taxable base PGR1 instead of replacing it. This must run before the d_51
            ' methods, and running it twice adds the amount twice.
            mCONC("PGR1").Total += mCONC("50").Total

            mCONC("50").Exento = 0
            mCONC("50").Gravado = mCONC("50").Total - mCONC("50").Exento

        Catch EX As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & EX.Message)
        End Try
    End Function


#End Region

#Region "DEDUCCIONES"
    ''' <summary>
    ''' Looks up tax and subsidy for PGR1 in the table named by the period's Tabla_Ispt, and only
    ''' when PGR1 is positive. Their difference decides the result: a positive difference goes to
    ''' 51, a negative one to 51A. Example: IMP1 500 and CRED 200 give 51 = 300; IMP1 100 and CRED
    ''' 250 give 51A = −150.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPERI As CLS_PERIODO
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Dim mSUELDO_GRAVADO As Double
        Dim mISPT As Double
        Dim mSUBSIDIO As Double
        Dim mDIFERENCIA_ISPT As Double


        Try
            mTRAB = mTRABAJADOR
            mCONC = mCONCEPTOS
            mPERI = mPERIODO

            mSUELDO_GRAVADO = mCONC("PGR1").Total
            mISPT = 0
            mSUBSIDIO = 0

            If mSUELDO_GRAVADO > 0 Then
                mISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSUELDO_GRAVADO)
                mSUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mSUELDO_GRAVADO)
            End If

            mCONC("IMP1").Total = mISPT
            mCONC("CRED").Total = mSUBSIDIO

            mDIFERENCIA_ISPT = mCONC("IMP1").Total - mCONC("CRED").Total

            ' A difference of exactly zero reassigns neither 51 nor 51A, so both keep their prior
            ' values.
            If mDIFERENCIA_ISPT > 0 Then
                mCONC("51").Total = mDIFERENCIA_ISPT
                mCONC("51A").Total = 0
            ElseIf mDIFERENCIA_ISPT < 0 Then
                mCONC("51").Total = 0
                mCONC("51A").Total = mDIFERENCIA_ISPT
            End If

            ' A captured 51 zeroes 51A. If all three caps are zero, 51 keeps the table result.
            If mCONC("51").Capturado Then
                mCONC("51A").Total = 0
                If mCONC("51").Cap1 <> 0 Then
                    mCONC("51").Total = mCONC("51").Cap1
                ElseIf mCONC("51").Cap2 <> 0 Then
                    mCONC("51").Total = mCONC("51").Cap2
                ElseIf mCONC("51").Cap3 <> 0 Then
                    mCONC("51").Total = mCONC("51").Cap3
                End If
            End If

            ' Checked after 51, so when both are captured 51A wins and 51 ends at 0.
            If mCONC("51A").Capturado Then
                mCONC("51").Total = 0
                If mCONC("51A").Cap1 <> 0 Then
                    mCONC("51A").Total = mCONC("51A").Cap1
                ElseIf mCONC("51A").Cap2 <> 0 Then
                    mCONC("51A").Total = mCONC("51A").Cap2
                ElseIf mCONC("51A").Cap3 <> 0 Then
                    mCONC("51A").Total = mCONC("51A").Cap3
                End If
            End If


        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRAB.Clave.Trim & "): " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51 takes its cap values and skips everything else. Otherwise the period's pay is
    ''' projected to a monthly gross, the monthly tax from table 113 and the credit from table 115
    ''' are computed, both are prorated back to the days worked, and the amounts already accumulated
    ''' in the month are subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mBRUTO_MENSUAL As Double
        Dim mCONT As Double
        Dim iDiasVac As Double
        Dim mDIFERENCIA_ISPT As Double
        Dim mISPT As Double
        Dim mFACTOR As Double
        Dim mPERIODO_PAGO As Double
        Dim mLIMITE_INFERIOR As Double
        Dim mCUOTA_FIJA As Double
        Dim mTASA As Double
        Dim mISPT_MENSUAL As Double
        Dim mCRED As Double
        Dim TablaCredito As System.Data.DataTable
        Dim mCRED_MENSUAL As Double
        Dim OBJECT_TABLA_113 As CLS_TABLAS_IMPUESTOS
        Dim OBJECT_TABLA_114 As CLS_TABLAS_IMPUESTOS
        Dim OBJECT_TABLA_115 As CLS_TABLAS_IMPUESTOS
        Dim mDIAS_DE_VACACIONES As Double
        Dim ImpuestoDelEjercicio As Double

        Dim mTRAB As CLS_TRABAJADORc
        Dim mANUA As CLS_COLLECTION_CONCEPTOS
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mPERI As CLS_PERIODO
        Try
            mTRAB = mTRABAJADOR
            mCONC = mCONCEPTOS
            mPERI = mPERIODO
            mANUA = mANUALES

            If mCONC("51").Capturado Then
                If mCONC("51").Cap1 <> 0 Then
                    mCONC("51").Total = mCONC("51").Cap1
                ElseIf mCONC("51").Cap2 <> 0 Then
                    mCONC("51").Total = mCONC("51").Cap2
                ElseIf mCONC("51").Cap3 <> 0 Then
                    mCONC("51").Total = mCONC("51").Cap3
                Else
                    mCONC("51").Total = 0
                End If
            Else
                ' Current period days include DPEND, unlike in p_45. iDiasVac adds the same day
                ' concepts already accumulated in the month.
                mDIAS_DE_VACACIONES = (mCONC("DVIG").Total + mCONC("DIAS").Total + mCONC("DPEND").Total + mCONC("DPXP").Total)
                iDiasVac = (mANUA("DVIG").AcumuladoMensual + mANUA("DPEND").AcumuladoMensual + mANUA("DIAS").AcumuladoMensual + mANUA("DPXP").AcumuladoMensual)
                ' In the first period of the month, the gross is PGR1 / days × 30.4166. In later
                ' periods, PGR1 plus the month's accumulated PGR1 is divided by all days. Example:
                ' (7000 + 14000) / (7 + 14) × 30.4166 = 30416.6.
                If mPERI.IsMesInicio Then
                    If mDIAS_DE_VACACIONES > 0 Then
                        mBRUTO_MENSUAL = (mCONC("PGR1").Total / mDIAS_DE_VACACIONES) * 30.4166


                    Else
                        mBRUTO_MENSUAL = 0
                    End If
                Else
                    mBRUTO_MENSUAL = (mCONC("PGR1").Total + mANUA("PGR1").AcumuladoMensual)
                    If (mDIAS_DE_VACACIONES + iDiasVac) <> 0 Then
                        mBRUTO_MENSUAL = mBRUTO_MENSUAL / (mDIAS_DE_VACACIONES + iDiasVac)
                        mBRUTO_MENSUAL = mBRUTO_MENSUAL * 30.4166
                    Else
                        mBRUTO_MENSUAL = 0
                    End If
                End If

                ' A captured PGR1 replaces PGR1's Total and recomputes the gross from the current
                ' period's days only, even in later periods.
                If mCONC("PGR1").Cap1 <> 0 Then
                    mCONC("PGR1").Total = mCONC("PGR1").Cap1
                    mBRUTO_MENSUAL = (mCONC("PGR1").Total / mDIAS_DE_VACACIONES) * 30.4166
                ElseIf mCONC("PGR1").Cap2 <> 0 Then
                    mCONC("PGR1").Total = mCONC("PGR1").Cap2
                    mBRUTO_MENSUAL = (mCONC("PGR1").Total / mDIAS_DE_VACACIONES) * 30.4166
                ElseIf mCONC("PGR1").Cap3 <> 0 Then
                    mCONC("PGR1").Total = mCONC("PGR1").Cap3
                    mBRUTO_MENSUAL = (mCONC("PGR1").Total / mDIAS_DE_VACACIONES) * 30.4166
                End If

                OBJECT_TABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBRUTO_MENSUAL)
                OBJECT_TABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBRUTO_MENSUAL)
                OBJECT_TABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBRUTO_MENSUAL)

                ' Monthly tax = (gross − lower limit) × excess rate% + fixed fee. Example:
                ' (30416.6 − 25000) × 0.30 + 4000 = 5624.98.
                mLIMITE_INFERIOR = OBJECT_TABLA_113.LimiteInferior
                mCUOTA_FIJA = OBJECT_TABLA_113.CuotaFija
                mTASA = OBJECT_TABLA_113.Excedente / 100
                ImpuestoDelEjercicio = (mBRUTO_MENSUAL - mLIMITE_INFERIOR) * mTASA + mCUOTA_FIJA
                ' The monthly tax is prorated to the days covered. In later periods, the IMP1
                ' already recorded in the month is subtracted. Example: 5624.98 / 30.4166 × 21 ≈
                ' 3883.6, minus the accumulated IMP1.
                If mPERI.IsMesInicio Then
                    mCONC("IMP1").Total = ImpuestoDelEjercicio / 30.4166 * mDIAS_DE_VACACIONES
                Else

                    mCONC("IMP1").Total = (ImpuestoDelEjercicio / 30.4166 * (mDIAS_DE_VACACIONES + iDiasVac)) - mANUA("IMP1").AcumuladoMensual

                End If
                ' SUBS and SUBN are zeroed on every calculated run.
                mCONC("SUBS").Total = 0
                mCONC("SUBN").Total = 0


                ' The credit is table 115's fixed fee, prorated and reduced by the month's
                ' accumulated CRED in the same way as IMP1.
                mCRED = OBJECT_TABLA_115.CuotaFija
                If mPERI.IsMesInicio Then
                    mCONC("CRED").Total = mCRED / 30.4166 * mDIAS_DE_VACACIONES
                Else
                    mCONC("CRED").Total = (mCRED / 30.4166 * (mDIAS_DE_VACACIONES + iDiasVac)) - mANUA("CRED").AcumuladoMensual
                End If

                ' Captured IMP1 or CRED take only Cap1, and it replaces the prorated value before
                ' the difference is taken.
                If mCONC("IMP1").Capturado Then
                    mCONC("IMP1").Total = mCONC("IMP1").Cap1
                End If
                If mCONC("CRED").Capturado Then
                    mCONC("CRED").Total = mCONC("CRED").Cap1
                End If

                mDIFERENCIA_ISPT = mCONC("IMP1").Total - mCONC("CRED").Total

                ' Unlike d_51_ISPT_SegunTabla, a zero difference falls into the Else branch and
                ' sets both 51 and 51A to 0.
                If mDIFERENCIA_ISPT > 0 Then
                    mCONC("51").Total = mDIFERENCIA_ISPT
                    mCONC("51A").Total = 0
                Else
                    mCONC("51").Total = 0
                    mCONC("51A").Total = mDIFERENCIA_ISPT

                End If



                ' 51A caps are applied whether or not 51A is flagged captured, and they do not
                ' zero 51.
                If mCONC("51A").Cap1 <> 0 Then
                    mCONC("51A").Total = mCONC("51A").Cap1

                ElseIf mCONC("51A").Cap2 <> 0 Then
                    mCONC("51A").Total = mCONC("51A").Cap2
                ElseIf mCONC("51A").Cap3 <> 0 Then
                    mCONC("51A").Total = mCONC("51A").Cap3
                End If

            End If

        Catch EX As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRAB.Clave.Trim & "): " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' For each of concepts 31, 31C, 03 and 04A flagged Reglamento 86, a share of the amount is
    ''' spread over a month and added to the monthly wage. The extra tax over the tax on the wage
    ''' alone gives a rate, and that rate is applied to the full amount. Example: 36,500 spreads to
    ''' 3,040; an extra tax of 608 gives a rate of 0.2 and a tax of 7,300. The four taxes are summed
    ''' into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The monthly wage uses the calendar days of the month containing FechaInicial.
            ' Example: daily wage 300 in a 31-day month gives 9300.
            Dim iDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim mSueldoMensual As Double = mTRABAJADOR.SueldoDiario * iDiasMes
            Dim mBASE_DE_CALCULO, mBASE_DE_CALCULO_DOS, mBASE_DE_CALCULO_PRUEBA As Double
            Dim mTASA_PROMEDIO_DEL_ISR_PARA_LA_BASE_DOS, mWEN_AS_IR, mAS_IR As Double
            Dim mFactorFIN, mIPR0 As Double
            Dim mISR_ANUAL_DOS As New CLS_IMPUESTOS
            Dim mISR_ANUAL_PRUEBA As New CLS_IMPUESTOS
            Dim mISR_BASE_1 As New CLS_IMPUESTOS

            mISR_BASE_1.CalculoReglamento113_(mSueldoMensual)

            Dim mImpuestoPTU, mImpuestoVacacionesPendientes, mImpuestoVacaciones, mImpuestoPrima As Double
            If mCONC("31").Reglamento = 86 Then

                ' Only concept 31 subtracts its exempt part (EX31). The other three use their full
                ' Total.
                mBASE_DE_CALCULO = (mCONC("31").Total - mCONC("EX31").Total)
                mBASE_DE_CALCULO_DOS = (mBASE_DE_CALCULO / 365) * 30.4
                mBASE_DE_CALCULO_PRUEBA = ((mSueldoMensual) + mBASE_DE_CALCULO_DOS)

                mISR_ANUAL_PRUEBA.CalculoReglamento113_(mBASE_DE_CALCULO_PRUEBA)

                mIPR0 = (mISR_ANUAL_PRUEBA.ISPT - mISR_BASE_1.ISPT)

                If mBASE_DE_CALCULO_DOS <> 0 Then
                    mFactorFIN = (mIPR0 / mBASE_DE_CALCULO_DOS)
                    mImpuestoPTU = (mBASE_DE_CALCULO * mFactorFIN)
                Else
                    mImpuestoPTU = 0
                End If

            Else
                mImpuestoPTU = 0
            End If


            If mCONC("31C").Reglamento = 86 Then

                mBASE_DE_CALCULO = (mCONC("31C").Total)
                mBASE_DE_CALCULO_DOS = (mBASE_DE_CALCULO / 365) * 30.4
                mBASE_DE_CALCULO_PRUEBA = ((mSueldoMensual) + mBASE_DE_CALCULO_DOS)

                mISR_ANUAL_PRUEBA.CalculoReglamento113_(mBASE_DE_CALCULO_PRUEBA)

                mIPR0 = (mISR_ANUAL_PRUEBA.ISPT - mISR_BASE_1.ISPT)

                If mBASE_DE_CALCULO_DOS <> 0 Then
                    mFactorFIN = (mIPR0 / mBASE_DE_CALCULO_DOS)
                    mImpuestoVacacionesPendientes = mBASE_DE_CALCULO * mFactorFIN
                Else
                    mImpuestoVacacionesPendientes = 0
                End If
            Else
                mImpuestoVacacionesPendientes = 0
            End If

            If mCONC("03").Reglamento = 86 Then

                mBASE_DE_CALCULO = (mCONC("03").Total)
                mBASE_DE_CALCULO_DOS = (mBASE_DE_CALCULO / 365) * 30.4

                mBASE_DE_CALCULO_PRUEBA = ((mSueldoMensual) + mBASE_DE_CALCULO_DOS)

                mISR_ANUAL_PRUEBA.CalculoReglamento113_(mBASE_DE_CALCULO_PRUEBA)

                mIPR0 = (mISR_ANUAL_PRUEBA.ISPT - mISR_BASE_1.ISPT)

                If mBASE_DE_CALCULO_DOS <> 0 Then
                    mFactorFIN = (mIPR0 / mBASE_DE_CALCULO_DOS)
                    mImpuestoVacaciones = mBASE_DE_CALCULO * mFactorFIN
                Else
                    mImpuestoVacaciones = 0
                End If

            Else
                mImpuestoVacaciones = 0
            End If

            If mCONC("04A").Reglamento = 86 Then

                mBASE_DE_CALCULO = (mCONC("04A").Total)
                mBASE_DE_CALCULO_DOS = (mBASE_DE_CALCULO / 365) * 30.4

                mBASE_DE_CALCULO_PRUEBA = ((mSueldoMensual) + mBASE_DE_CALCULO_DOS)

                mISR_ANUAL_PRUEBA.CalculoReglamento113_(mBASE_DE_CALCULO_PRUEBA)

                mIPR0 = (mISR_ANUAL_PRUEBA.ISPT - mISR_BASE_1.ISPT)

                If mBASE_DE_CALCULO_DOS <> 0 Then
                    mFactorFIN = (mIPR0 / mBASE_DE_CALCULO_DOS)
                    mImpuestoPrima = mBASE_DE_CALCULO * mFactorFIN
                Else
                    mImpuestoPrima = 0
                End If

            Else
                mImpuestoPrima = 0
            End If

            ' 51B is overwritten with the sum, not added to.
            mCONC("51B").Total = (mImpuestoPTU + mImpuestoVacaciones + mImpuestoVacacionesPendientes + mImpuestoPrima)
        Catch EX As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same method as the PTU variant, but for concepts 30, 21 and 03, with the spread computed as
    ''' base / 365 × 30. A captured 51B or 51D replaces the calculation, and it is counted only once
    ''' across the three concepts.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iDiasMes As Integer = 30  ' iDiasMes=30 , NO LO TOMA DE LA FECHA SI NO PONE A MANO 30
            Dim mSueldoMensual As Double = mTRABAJADOR.SueldoDiario * iDiasMes
            Dim mBASE_DE_CALCULO, mBASE_DE_CALCULO_DOS, mBASE_DE_CALCULO_PRUEBA As Double
            Dim mFactorFIN, mIPR0 As Double
            Dim mISR_ANUAL_DOS As New CLS_IMPUESTOS
            Dim mISR_ANUAL_PRUEBA As New CLS_IMPUESTOS
            Dim mISR_BASE_1 As New CLS_IMPUESTOS

            mISR_BASE_1.CalculoReglamento113_(mSueldoMensual)

            Dim mImpuestoPTU, mImpuestoVacacionesPendientes, mImpuestoPrima As Double

            If mCONC("30").Reglamento = 86 Then
                ' 51B is checked before 51D. Concept 30 tests the Capturado flag, while 21 and 03
                ' test whether 51B's Cap1 is nonzero.
                If mCONC("51B").Capturado = True Then
                    mImpuestoPTU = mCONC("51B").Cap1

                ElseIf mCONC("51D").Capturado = True Then
                    mImpuestoPTU = mCONC("51D").Cap1
                Else
                    ' Example: (30 Total − EX30) of 36,500 spreads to 36,500 / 365 × 30 = 3,000,
                    ' which is added to the 30-day wage before the tax lookup.
                    mBASE_DE_CALCULO = (mCONC("30").Total - mCONC("EX30").Total)
                    mBASE_DE_CALCULO_DOS = (mBASE_DE_CALCULO / 365) * iDiasMes
                    mBASE_DE_CALCULO_PRUEBA = ((mSueldoMensual) + mBASE_DE_CALCULO_DOS)

                    mISR_ANUAL_PRUEBA.CalculoReglamento113_(mBASE_DE_CALCULO_PRUEBA)

                    mIPR0 = (mISR_ANUAL_PRUEBA.ISPT - mISR_BASE_1.ISPT)

                    If mBASE_DE_CALCULO_DOS <> 0 Then
                        mFactorFIN = (mIPR0 / mBASE_DE_CALCULO_DOS)
                        mImpuestoPTU = (mBASE_DE_CALCULO * mFactorFIN)
                    Else
                        mImpuestoPTU = 0
                    End If
                End If

            Else
                mImpuestoPTU = 0
            End If

            If mCONC("21").Reglamento = 86 Then
                If mCONC("51B").Cap1 <> 0 Then
                    ' A captured 51B counts once: 30 above takes it first when it is flagged 86.
                    mImpuestoVacacionesPendientes = IIf(mCONC("30").Reglamento = 86, 0, mCONC("51B").Cap1)
                Else
                    mBASE_DE_CALCULO = (mCONC("21").Total - mCONC("EX21").Total)
                    mBASE_DE_CALCULO_DOS = (mBASE_DE_CALCULO / 365) * iDiasMes
                    mBASE_DE_CALCULO_PRUEBA = ((mSueldoMensual) + mBASE_DE_CALCULO_DOS)

                    mISR_ANUAL_DOS.CalculoReglamento113_(mBASE_DE_CALCULO_PRUEBA)

                    mIPR0 = (mISR_ANUAL_DOS.ISPT - mISR_BASE_1.ISPT)

                    If mBASE_DE_CALCULO_DOS <> 0 Then
                        mFactorFIN = (mIPR0 / mBASE_DE_CALCULO_DOS)
                        mImpuestoVacacionesPendientes = (mBASE_DE_CALCULO * mFactorFIN)
                    Else
                        mImpuestoVacacionesPendientes = 0
                    End If

                End If

            Else
                mImpuestoVacacionesPendientes = 0
            End If

            If mCONC("03").Reglamento = 86 Then
                If mCONC("51B").Cap1 <> 0 Then
                    ' The captured 51B goes to concept 03 only when neither 30 nor 21 is flagged
                    ' 86; otherwise it has already been counted.
                    mImpuestoPrima = IIf(mCONC("30").Reglamento = 86 Or mCONC("21").Reglamento = 86, 0, mCONC("51B").Cap1)
                Else
                    mBASE_DE_CALCULO = (mCONC("03").Total)
                    mBASE_DE_CALCULO_DOS = (mBASE_DE_CALCULO / 365) * iDiasMes

                    mBASE_DE_CALCULO_PRUEBA = ((mSueldoMensual) + mBASE_DE_CALCULO_DOS)

                    mISR_ANUAL_DOS.CalculoReglamento113_(mBASE_DE_CALCULO_PRUEBA)

                    mIPR0 = (mISR_ANUAL_DOS.ISPT - mISR_BASE_1.ISPT)

                    If mBASE_DE_CALCULO_DOS <> 0 Then
                        mFactorFIN = (mIPR0 / mBASE_DE_CALCULO_DOS)
                        mImpuestoPrima = mBASE_DE_CALCULO * mFactorFIN
                    Else
                        mImpuestoPrima = 0
                    End If
                End If

            Else
                mImpuestoPrima = 0
            End If



            ' In a period that is IsEspecial but not IsEspecial2, the regular withholding concepts
            ' are zeroed and only 51B remains. This must run after the d_51 methods, or they would
            ' rewrite those values.
            mCONC("51B").Total = (mImpuestoPTU + mImpuestoVacacionesPendientes + mImpuestoPrima)
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                mCONC("51A").Total = 0
                mCONC("51").Total = 0
                mCONC("IMP1").Total = 0
                mCONC("CRED").Total = 0
            End If
        Catch EX As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the effective rate of the worker's monthly wage (calendar days of the period's first
    ''' month) to PGR3 and writes the result to 51C. Example: a tax of 900 on 9000 gives a rate of
    ''' 0.1, so a PGR3 of 2000 yields 200.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim iDiasMes As Integer
        Dim mSueldoMensual As Double

        Dim mBASE_DE_CALCULO As Double
        Dim mFactorFIN As Double = 0

        Dim mImpuesto As Double

        Dim mISR_BASE_1 As New CLS_IMPUESTOS

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'Calculamos el Impuesto de la 79 con factor directo
            iDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSueldoMensual = mTRABAJADOR.SueldoDiario * iDiasMes


            mISR_BASE_1.CalculoReglamento113_(mSueldoMensual)
            mFactorFIN = mISR_BASE_1.ISPT / mSueldoMensual

            mBASE_DE_CALCULO = mCONC("PGR3").Total
            mImpuesto = mBASE_DE_CALCULO * mFactorFIN

            mCONC("51C").Total = mImpuesto
        Catch EX As Exception
            MessageBox.Show("CLS_WELREVO.d_51xx_REGLAMENTO_79_ : " & EX.Message)
        End Try
    End Function
#End Region

End Class
