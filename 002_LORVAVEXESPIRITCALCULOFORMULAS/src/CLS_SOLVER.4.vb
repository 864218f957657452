' Calculates payroll concepts for one worker in one period. Every method reads and writes entries
' in a shared concept collection keyed by codes such as "45", "PGR1", "EXEN", "IMP1", "CRED",
' "51", "51A" and "51B". The perception methods set their own total and add its taxable part into
' PGR1 and any exempt part into EXEN, so they must run before the tax methods that read PGR1 as
' their base. The tax methods take IMP1, CRED, SUBS and SUBN from tax tables and put the net into
' 51 when positive or 51A otherwise. The reglamento and adjustment methods fill 51B, 51C and 51D,
' and captured Cap1–Cap3 values override computed totals. Each method catches its own exceptions,
' shows them in a message box and keeps any updates already made.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.ESPIRIT_TOOLS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO


    ''' <summary>
    ''' Adds to PGR1 and EXEN with +=, so it must run once per calculation, after those accumulators
    ''' have been reset.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO

            With mTRABAJADOR
                Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' Assigning to Integer rounds any fractional day totals to whole days.
                Dim mDIAS_VALES As Integer = (mCONC("DVIG").Total + mCONC("DVAC").Total)
                Dim mDIAS_VALES_MES As Integer = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                Dim mSALARIO_MINIMO As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPER))
                ' The cap is the minimum wage times 15.2, rounded to whole units; a minimum wage
                ' of 100 gives a cap of 1520.
                Dim mLIMITE As Double = mSALARIO_MINIMO * 15.2
                mLIMITE = Math.Round(mLIMITE, 0)
                Dim mIMPORTE As Double = 0

                Dim VALE_DESPENSA As Double = 0
                ' A captured concept takes Cap1 as its value, and a capture with Cap1 = 0 forces
                ' the amount to zero instead of falling back to the formula.
                If mCONC("45").Capturado Then
                    If mCONC("45").Cap1 <> 0 Then
                        VALE_DESPENSA = mCONC("45").Cap1
                    Else
                        VALE_DESPENSA = 0
                    End If
                Else
                    ' The first character of the trimmed worker type picks the rate. For example,
                    ' with a daily wage of 200, 15 days and a rate of 0.1, the amount is 200 × 15
                    ' × 0.1 = 300.
                    If Mid(.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mIMPORTE = gPARAMS02.ValesDespensaSp
                        VALE_DESPENSA = (.SueldoDiario * mDIAS_VALES) * mIMPORTE
                    Else
                        mIMPORTE = gPARAMS02.ValesDespensaCp
                        VALE_DESPENSA = (.SueldoDiario * mDIAS_VALES) * mIMPORTE
                    End If
                End If

                ' Captured amounts are capped too.
                If VALE_DESPENSA > mLIMITE Then
                    VALE_DESPENSA = mLIMITE
                End If

                ' Rounds to a whole amount only when the fraction is above 0.5, so 123.6 becomes
                ' 124 while 123.5 becomes 123.
                If (VALE_DESPENSA - Decimal.Truncate(CDec(VALE_DESPENSA))) > 0.5 Then
                    VALE_DESPENSA = Decimal.Truncate(CDec(VALE_DESPENSA)) + 1
                Else
                    VALE_DESPENSA = Decimal.Truncate(CDec(VALE_DESPENSA))
                End If

                mCONC("45").Total = VALE_DESPENSA

                ' Total has already been capped at the whole-number limit, and rounding cannot
                ' push it past that. So here the exempt part equals Total and the taxable part
                ' sent to PGR1 comes out as zero.
                Dim mEXENTO_VALES As Double = IIf(mCONC("45").Total <= mLIMITE, mCONC("45").Total, mLIMITE)
                mCONC("EX49").Total = mEXENTO_VALES
                mCONC("EXEN").Total += mCONC("EX49").Total
                mCONC("PGR1").Total += (mCONC("45").Total - mCONC("EX49").Total)

                mCONC("45").Exento = mEXENTO_VALES
                mCONC("45").Gravado = mCONC("45").Total - mCONC("45").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is multiplied by 40% of the daily wage, Cap2 by the full daily wage, and Cap3 is taken
    ''' as a fixed amount. With a daily wage of 300 and Cap1 = 3, the total is 360. When all three
    ''' are zero, the total keeps its previous value. The whole amount is taxable and is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRAB.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRAB.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If

                .Item("PGR1").Total += .Item("46").Total

                .Item("46").Exento = 0.0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero capture among Cap1, Cap2 and Cap3 as the amount and adds all of it
    ''' to PGR1 as taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0.0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes 51B with = rather than +=, so d_51x_REGLAMENTO_86_ or d_51D_AjusteAnualIspt, if
    ''' called afterwards, replaces this result.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mIMPUESTOS_SOLO_CON_GRAVADO86 As New CLS_IMPUESTOS
        Dim mImpuestos_PTU_con_reglamento_79 As New CLS_IMPUESTOS
        Dim mIMPUESTOS_SUELDO_MAS_EX_21_PODER_JUDICIAL As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly wage is the daily wage times the number of days in the month of the
                ' period's start date.
                Dim mSUELDO_MENSUAL As Double = mTRABAJADOR.SueldoDiario * mDIAS_MES

                Dim ISPT_1 As Double

                Dim ISPT_2 As Double
                Dim mFA As Double
                Dim ComBinacion_19 As Double

                ' This tax on the wage alone is the baseline that the extra income is compared
                ' against.
                mIMPUESTOS_SOLO_CON_GRAVADO86.CalculoReglamento113_(mSUELDO_MENSUAL)

                ' Visual Basic names are case-insensitive, so the variables spelled with different
                ' casing below are the same objects declared at the top.
                If .Item("31").Reglamento = 86 Then

                    Dim mGRAVADO_21 = (.Item("31").Total) - (.Item("EX31").Total)

                    ' Spreads the taxable part over a month as amount / 365 × 30.4. A taxable part
                    ' of 36500 gives 3040.
                    Dim mEX21_MENSUALIZADO As Double = mGRAVADO_21 / 365 * 30.4

                    Dim mSUELDO_MENSUAL_CON_TOTAL_EX21 As Double = mSUELDO_MENSUAL + mEX21_MENSUALIZADO
                    mIMPUESTOS_PTU_CON_REGLAMENTO_79.CalculoReglamento113_(mSUELDO_MENSUAL_CON_TOTAL_EX21)

                    ISPT_1 = mImpuestos_PTU_con_reglamento_79.ISPT - mImpuestos_SOLO_CON_GRAVADO86.ISPT

                    If mEX21_MENSUALIZADO <> 0 Then
                        ' The extra tax per unit of monthly income is applied to the whole taxable
                        ' part. If the tax difference is 304 on 3040, the factor is 0.1 and 51B
                        ' becomes 3650. The zero check guards this division.
                        mFA = ISPT_1 / mEX21_MENSUALIZADO
                        ISPT_2 = mGRAVADO_21 * mFA
                    Else
                        ISPT_2 = 0
                    End If
                Else
                    ISPT_2 = 0
                End If

                .Item("51B").Total = ISPT_2

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_SOLVER.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses PGR1 as the base for the period table named by Tabla_Ispt. When the base is zero or
    ''' negative, IMP1 and CRED are written as zero.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO

                Dim mBASE As Double = .Item("PGR1").Total
                Dim mImpuesto_Segun_tabla As Double = 0
                Dim mSubs As Double = 0
                If mBASE > 0 Then
                    mImpuesto_Segun_tabla = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                    mSubs = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBASE)
                End If

                .Item("IMP1").Total = mImpuesto_Segun_tabla
                .Item("CRED").Total = mSubs

                Dim mIspt As Double = .Item("IMP1").Total - .Item("CRED").Total

                ' A net of 500 − 600 puts −100 in 51A and 0 in 51. A net of exactly zero matches
                ' neither branch, so 51 and 51A keep their earlier values.
                If mIspt > 0 Then
                    .Item("51").Total = mIspt
                    .Item("51A").Total = 0
                ElseIf mIspt < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mIspt
                End If

                ' A captured 51 clears 51A and takes the first nonzero capture.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' This check runs after the one for 51, so when both are captured, 51 ends at
                ' zero.
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Converts the period's income into a monthly-equivalent base using a 30.4166-day month. It
    ''' applies the tax tables to that base and prorates the results back by days. Outside the
    ''' month's first period, it subtracts what was already recorded for the month, so IMP1 and CRED
    ''' hold only this period's share.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO

                Dim AnualTotal As Double

                Dim mDIAS_PGR1 As Double = 0
                Dim mDIAS_PGR1_MES As Double = 0

                ' Counts payable days from DVIG, DVAC and DPEND for this period, and from their
                ' monthly accumulations in mANUALES.
                mDIAS_PGR1 = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                mDIAS_PGR1_MES = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual

                ' In the month's first period, PGR1 of 3000 over 15 days gives (3000 / 15) ×
                ' 30.4166 = 6083.32. In later periods, the accumulated PGR1 and days are added
                ' before dividing.
                If mPER.IsMesInicio Then
                    If mDIAS_PGR1 > 0 Then
                        AnualTotal = (.Item("PGR1").Total / mDIAS_PGR1) * 30.4166
                    Else
                        AnualTotal = 0
                    End If
                Else
                    AnualTotal = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual)
                    If mDIAS_PGR1 + mDIAS_PGR1_MES <> 0 Then
                        AnualTotal = AnualTotal / (mDIAS_PGR1 + mDIAS_PGR1_MES)
                        AnualTotal = AnualTotal * 30.4166
                    Else
                        AnualTotal = 0
                    End If
                End If

                ' A nonzero capture replaces PGR1 and rebuilds the base from this period's days
                ' only, even in a later period of the month.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    AnualTotal = If(mDIAS_PGR1 > 0, (.Item("PGR1").Total / mDIAS_PGR1) * 30.4166, 0)
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    AnualTotal = If(mDIAS_PGR1 > 0, (.Item("PGR1").Total / mDIAS_PGR1) * 30.4166, 0)
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    AnualTotal = If(mDIAS_PGR1 > 0, (.Item("PGR1").Total / mDIAS_PGR1) * 30.4166, 0)
                End If

                Dim mTV As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(AnualTotal)
                Dim mTV_VALORES_1 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(AnualTotal)
                Dim mTV_VALORES_2 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(AnualTotal)

                Dim mLIM_INF As Double = mTV.LimiteInferior
                Dim mCUOTA_FIJA As Double = mTV.CuotaFija
                Dim mPorcExederte As Double = mTV.Excedente / 100

                ' The tax is the excess over the bracket's lower limit times its percentage, plus
                ' the fixed quota.
                Dim mIMPUESTO_ANUAL As Double = ((AnualTotal - mLIM_INF) * mPorcExederte) + mCUOTA_FIJA

                If mPER.IsMesInicio Then
                    .Item("IMP1").Total = ((mIMPUESTO_ANUAL / 30.4166) * mDIAS_PGR1)
                Else
                    ' For a later period, tax for all days worked in the month minus the IMP1
                    ' already accumulated gives only the amount still due.
                    .Item("IMP1").Total = ((mIMPUESTO_ANUAL / 30.4166) * (mDIAS_PGR1 + mDIAS_PGR1_MES)) - mANUALES.Item("IMP1").AcumuladoMensual
                End If

                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If


                Dim mLIM_INF_1 As Double = mTV_VALORES_1.LimiteInferior
                Dim mCUOTA_FIJA_1 As Double = mTV_VALORES_1.CuotaFija
                Dim mPorcExederte_1 As Double = mTV_VALORES_1.Excedente / 100
                ' Uses the excess over the lower limit of the 114 bracket, multiplied by both the
                ' 113 percentage and the 114 percentage, plus the 114 fixed quota. The result is
                ' scaled by gPARAMS02.FactorSubcidio.
                Dim mIMPUESTO_ANUAL_1 As Double = ((((AnualTotal - mLIM_INF_1) * mPorcExederte) * mPorcExederte_1) + mCUOTA_FIJA_1) * gPARAMS02.FactorSubcidio

                If mPER.IsMesInicio Then
                    .Item("SUBS").Total = (mIMPUESTO_ANUAL_1 / 30.4166) * mDIAS_PGR1
                    ' SUBN holds the part that the factor removed, that is the unscaled amount
                    ' minus SUBS's annual amount, prorated by the same days.
                    .Item("SUBN").Total = (((((AnualTotal - mLIM_INF_1) * mPorcExederte) * mPorcExederte_1) + mCUOTA_FIJA_1) - mIMPUESTO_ANUAL_1) / 30.4166 * mDIAS_PGR1
                Else
                    ' In later periods, SUBS subtracts the worker's SUBS_anterior, while SUBN is
                    ' not reduced by any earlier amount.
                    .Item("SUBS").Total = ((mIMPUESTO_ANUAL_1 / 30.4166) * (mDIAS_PGR1 + mDIAS_PGR1_MES)) - mTRAB.SUBS_anterior
                    .Item("SUBN").Total = (((((AnualTotal - mLIM_INF_1) * mPorcExederte) * mPorcExederte_1) + mCUOTA_FIJA_1) - mIMPUESTO_ANUAL_1) / 30.4166 * (mDIAS_PGR1 + mDIAS_PGR1_MES)
                End If

                ' The fixed quota of the 115 bracket is treated as the monthly credit and prorated
                ' by days.
                Dim mCreditoAnual As Double = mTV_VALORES_2.CuotaFija
                If mPER.IsMesInicio Then
                    .Item("CRED").Total = (mCreditoAnual / 30.4166) * mDIAS_PGR1
                Else
                    .Item("CRED").Total = (mCreditoAnual / 30.4166) * (mDIAS_PGR1 + mDIAS_PGR1_MES) - mANUALES.Item("CRED").AcumuladoMensual
                End If

                ' Unlike IMP1, CRED takes any nonzero capture without checking Capturado.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                Dim mISPT As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                ' Here a net of exactly zero takes the else branch and sets 51A to 0. This differs
                ' from d_51_ISPT_SegunTabla.
                If mISPT > 0 Then
                    .Item("51").Total = mISPT
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mISPT
                End If

                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' 51A takes any nonzero capture without checking Capturado and without clearing
                ' 51.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the same per-unit factor as d_51x_REGLAMENTO_86_PTU_ for concepts "30" and "21".
    ''' Both are measured against the same wage-only baseline, and their sum goes into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mIMPUESTOS_SOLO_CON_GRAVADO86 As New CLS_IMPUESTOS
        Dim mImpuestos_PTU_con_reglamento_79 As New CLS_IMPUESTOS
        Dim mIMPUESTOS_SUELDO_MAS_EX_21_PODER_JUDICIAL As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS

                Dim mDIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mSUELDO_MENSUAL As Double = mTRABAJADOR.SueldoDiario * mDIAS_MES

                Dim ISPT_1 As Double

                Dim ISPT_2 As Double
                Dim mFA As Double
                Dim ComBinacion_19 As Double

                mIMPUESTOS_SOLO_CON_GRAVADO86.CalculoReglamento113_(mSUELDO_MENSUAL)

                If .Item("30").Reglamento = 86 Then

                    Dim mGRAVADO_21 = (.Item("30").Total) - (.Item("EX30").Total)

                    Dim mEX21_MENSUALIZADO As Double = mGRAVADO_21 / 365 * 30.4

                    Dim mSUELDO_MENSUAL_CON_TOTAL_EX21 As Double = mSUELDO_MENSUAL + mEX21_MENSUALIZADO
                    mIMPUESTOS_PTU_CON_REGLAMENTO_79.CalculoReglamento113_(mSUELDO_MENSUAL_CON_TOTAL_EX21)

                    ISPT_1 = mImpuestos_PTU_con_reglamento_79.ISPT - mImpuestos_SOLO_CON_GRAVADO86.ISPT

                    If mEX21_MENSUALIZADO <> 0 Then
                        mFA = ISPT_1 / mEX21_MENSUALIZADO
                        ISPT_2 = mGRAVADO_21 * mFA
                    Else
                        ISPT_2 = 0
                    End If
                Else
                    ISPT_2 = 0
                End If


                '*******************************************************************
                If .Item("21").Reglamento = 86 Then

                    Dim mGRAVADO_PODER_JUDICIAL = (.Item("21").Total) - (.Item("EX21").Total)

                    Dim mEX21_MENSUALIZADO As Double = mGRAVADO_PODER_JUDICIAL / 365 * 30.4

                    Dim mSUELDO_MENSUAL_CON_TOTAL_EX21 As Double = mSUELDO_MENSUAL + mEX21_MENSUALIZADO
                    mIMPUESTOS_SUELDO_MAS_EX_21_PODER_JUDICIAL.CalculoReglamento113_(mSUELDO_MENSUAL_CON_TOTAL_EX21)

                    ISPT_1 = mIMPUESTOS_SUELDO_MAS_EX_21_PODER_JUDICIAL.ISPT - mIMPUESTOS_SOLO_CON_GRAVADO86.ISPT

                    If mEX21_MENSUALIZADO <> 0 Then
                        mFA = ISPT_1 / mEX21_MENSUALIZADO
                        ComBinacion_19 = mGRAVADO_PODER_JUDICIAL * mFA
                    Else
                        ComBinacion_19 = 0
                    End If
                Else
                    ComBinacion_19 = 0

                End If

                .Item("51B").Total = ISPT_2 + ComBinacion_19

                ' Special periods that are not marked IsEspecial2 have their regular tax concepts
                ' zeroed. This must run after the d_51_ISPT methods, or their results would
                ' replace these zeros.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_SOLVER.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes the first nonzero capture, or 0 if none.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mSaldoISR As Double = 0
        Dim mImpuestos_PTU_con_reglamento_79 As New CLS_IMPUESTOS
        Try
            Dim mISR_Mensual As CLS_CONCEPTO = mCONCEPTOS("51C")

            If mISR_Mensual.Capturado Then
                If mISR_Mensual.Cap1 <> 0 Then
                    mISR_Mensual.Total = mISR_Mensual.Cap1
                ElseIf mISR_Mensual.Cap2 <> 0 Then
                    mISR_Mensual.Total = mISR_Mensual.Cap2
                ElseIf mISR_Mensual.Cap3 <> 0 Then
                    mISR_Mensual.Total = mISR_Mensual.Cap3
                Else
                    mISR_Mensual.Total = 0
                End If
            Else
                Dim mDiasPgr1 As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mSueldoMensual As Double = mTRABAJADOR.SueldoDiario * mDiasPgr1
                mImpuestos_PTU_con_reglamento_79.CalculoReglamento113_(mSueldoMensual)
                ' The effective rate is the tax divided by the monthly wage. A wage of 9000 taxed
                ' 900 gives 0.1, so a PGR3 of 5000 yields 500 in 51C.
                mSaldoISR = (mImpuestos_PTU_con_reglamento_79.ISPT / mSueldoMensual)
                Dim mPGR3 As Double = mCONCEPTOS.Item("PGR3").Total
                Dim mISRMensual As Double = mPGR3 * mSaldoISR
                mISR_Mensual.Total = mISRMensual
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1 moves the captured amount into 51B and zeroes 51D. Cap2 or Cap3 stay in 51D
    ''' itself. An uncaptured 51D is left unchanged.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mISR_Anual As CLS_CONCEPTO = mCONCEPTOS("51D")


            If mISR_Anual.Capturado Then
                If mISR_Anual.Cap1 <> 0 Then
                    mCONCEPTOS("51B").Total = mISR_Anual.Cap1
                    mISR_Anual.Total = 0
                ElseIf mISR_Anual.Cap2 <> 0 Then
                    mISR_Anual.Total = mISR_Anual.Cap2
                ElseIf mISR_Anual.Cap3 <> 0 Then
                    mISR_Anual.Total = mISR_Anual.Cap3
                Else
                    mISR_Anual.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overrides 51B with the first nonzero capture; otherwise it keeps whatever the reglamento
    ''' methods left there.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, only Cap1 is used, and Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mSaldoRestante As Double
            Dim mConcepto As CLS_CONCEPTO

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If mSALDOS IsNot Nothing Then

                    ' Each matching balance adds its discount to 51C's existing total and keeps
                    ' the remainder as the balance. A balance of 1000 with a discount of 300 adds
                    ' 300 and leaves 700. A balance of 200 with a discount of 300 adds 200 and
                    ' leaves 0. With several matching balances, the totals add up and the last
                    ' remainder is kept.
                    For Each mSaldo As CLS_SALDOS In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            mSaldoRestante = mSaldo.Saldo - mSaldo.Descuento
                            mConcepto = mCONCEPTOS("51C")
                            mConcepto.Total += IIf(mSaldoRestante > 0, mSaldo.Descuento, mSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSaldoRestante > 0, mSaldoRestante, 0)
                        End If
                    Next

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

End Class
