' Computes tax-withholding payroll concepts for one worker inside the partial class that
' implements I_FORMULARIO. Each method reads and writes entries of the concept collection, keyed
' by concept code such as PGR1, IMP1, CRED, SUBS, 51 and 51A, so results travel through that
' collection; none of the functions returns a value. Tax amounts come either from bracket rows of
' CLS_TABLAS_IMPUESTOS, using (base − LimiteInferior) × Excedente% + CuotaFija, or from
' CLS_IMPUESTOS. Captured values in Cap1–Cap3, or the Capturado flag, override computed totals.
' Several methods write the same codes, and some read what another wrote, such as 51F reading 51J,
' so call order decides the final values. Exceptions are caught and shown in a MessageBox, and
' anything already written to the collection stays.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports ESPIRIT = LORVAVEX.ESPIRIT.LOGIC
Imports STD = LORVAVEX.ESPIRIT.STANDART
Imports LORVAVEX.ESPIRIT.SERVICIOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.VARIABLES
Imports LORVAVEX.ESPIRIT.MODELO
Imports System
Imports Microsoft.VisualBasic
Partial Public Class CLS_CRYSTAL_NAR_033 : Implements I_FORMULARIO
   
#Region " CONCEPTOS DE IMPUESTOS (51) "

    ''' <summary>
    ''' Projects the month's tax for a payroll paid in several periods per month. The period's
    ''' taxable amount is multiplied by the periods left in the month and added to what has already
    ''' accumulated this month. The bracket tax on that projected base, less tax already
    ''' accumulated, is then spread evenly over the remaining periods. Finally the net of IMP1 minus
    ''' CRED lands in 51 when positive or in 51A when negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim vdls_li As Double
            Dim vdls_cf As Double
            Dim vdls_ex As Double
            Dim vdls_col As Double
            Dim vdls_cc As Double
            Dim vdls_sub As Double
            Dim vdls_per As Double
            Dim vdls_lilb As Double
            Dim vdls_cfdl As Double
            Dim vdls_lilb2 As Double
            Dim vdls_cfdl2 As Double
            Dim mDiasMesActual As Integer

            '///////////////////////////////////////////////////////
            'Calculo del Tope maximo del PGR1 para el Impuesto ****
            '///////////////////////////////////////////////////////
            mDiasMesActual = mP.SecuenciasMes - mP.SecuenciaActual + 1
            ' Counts the periods left in the month, including the current one; for example,
            ' SecuenciasMes 4 and SecuenciaActual 3 give 2. Forcing at least 1 keeps the later
            ' division of IMP1 and CRED from dividing by zero or flipping sign.
            If Not mDiasMesActual > 0 Then mDiasMesActual = 1
            ' A captured PGR1 is taken as the full monthly base, with no projection and no
            ' accumulated amount added.
            If mC("PGR1").Capturado Then
                mC("PGR1").Total = mC("PGR1").Cap1
                vdls_lilb = mC("PGR1").Total
            Else
                ' Example: PGR1 2000 with 2 periods left and 3000 already accumulated this month
                ' gives a projected base of 7000.
                vdls_lilb = mC("PGR1").Total * mDiasMesActual + mA("PGR1").AcumuladoMensual
            End If

            ' With no positive taxable amount, IMP1, CRED and SUBS are zeroed, which makes the net
            ' difference below zero.
            If mC("PGR1").Total > 0 Then
                ' Bracket rows are selected by the projected base; the first supplies the tax and
                ' the third the credit.
                Dim TI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vdls_lilb)
                Dim TI117 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vdls_lilb)
                Dim TI118 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vdls_lilb)

                '/////////////////////////////
                '                           CONCEPTO IMP1 
                '/////////////////////////////
                If mC("IMP1").Capturado Then
                    mC("IMP1").Total = mC("IMP1").Cap1
                Else
                    vdls_li = TI114.LimiteInferior
                    vdls_cf = TI114.CuotaFija
                    vdls_ex = TI114.Excedente / 100
                    ' Example: base 7000, LimiteInferior 5000, Excedente 10 and CuotaFija 300 give
                    ' 2000 × 0.10 + 300 = 500. Subtracting 350 already accumulated leaves 150 for
                    ' the rest of the month.
                    vdls_col = (vdls_lilb - vdls_li) * vdls_ex + vdls_cf
                    mC("IMP1").Total = vdls_col - mA("IMP1").AcumuladoMensual
                End If

                '/////////////////////////////
                '                           CONCEPTO CRED
                '/////////////////////////////
                If mC("CRED").Capturado Then
                    mC("CRED").Total = mC("CRED").Cap1
                Else
                    vdls_cf = TI118.CuotaFija
                    ' The month's credit is the bracket's fixed quota less credit already
                    ' accumulated this month.
                    mC("CRED").Total = vdls_cf - mA("CRED").AcumuladoMensual
                End If

                ' Captured and computed values alike are divided by the remaining periods, so a
                ' captured IMP1 or CRED is treated as a month amount. Continuing the example, 150
                ' over 2 periods gives 75 for this period.
                mC("IMP1").Total = mC("IMP1").Total / mDiasMesActual
                mC("CRED").Total = mC("CRED").Total / mDiasMesActual
            Else
                mC("IMP1").Total = 0
                mC("CRED").Total = 0
                mC("SUBS").Total = 0
            End If

            '/////////////////////////////
            '                           CONCEPTO 51-ISPT
            '/////////////////////////////
            vdls_sub = mC("IMP1").Total - mC("CRED").Total
            ' A difference of exactly zero reassigns neither 51 nor 51A, so both keep the values
            ' they had on entry.
            If vdls_sub > 0 Then
                mC("51").Total = vdls_sub
                mC("51A").Total = 0
            ElseIf vdls_sub < 0 Then
                mC("51").Total = 0
                mC("51A").Total = vdls_sub
            End If
            ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3, keeping the computed
            ' total if all are zero, and it clears 51A.
            If mC("51").Capturado Then
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If
                mC("51A").Total = 0
            End If

            ' Checked after 51, so if both are captured, 51A wins and 51 is zeroed.
            If mC("51A").Capturado Then
                If mC("51A").Cap1 <> 0 Then
                    mC("51A").Total = mC("51A").Cap1
                ElseIf mC("51A").Cap2 <> 0 Then
                    mC("51A").Total = mC("51A").Cap2
                ElseIf mC("51A").Cap3 <> 0 Then
                    mC("51A").Total = mC("51A").Cap3
                End If
                mC("51").Total = 0
            End If


        Catch ex As Exception
            ' The message carries the worker's key.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the whole 51 calculation to MOD_FUNCIONES, passing the Operacion string through
    ''' unchanged. This class adds only the error display, whose message carries no worker key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try

            '/////////////////////////////
            '                           CONCEPTO 51-ISPT
            '/////////////////////////////
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


    '//////////////////////////////////////////////////////////
    '                           FORMULA 51-ISPT PARA SUELDO 
    '//////////////////////////////////////////////////////////
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Taxes the days paid in this payroll by scaling the period's taxable amount up to a
        ' month-length base and looking up the brackets on it. Every result is then scaled back
        ' down by the same days-to-month ratio.
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            Dim vdls_Empresas As System.Data.DataTable
            Dim vdls_li As Double
            Dim vdls_cf As Double
            Dim vdls_ex As Double
            Dim vdls_col As Double
            Dim vdls_cc As Double
            Dim vdls_sub As Double
            Dim vdls_lilb As Double
            Dim vdls_cfdl As Double
            Dim vdls_lilc As Double
            Dim vdls_cfdc As Double
            Dim vdls_dias As Double

            Dim vdls_proy As Double = gPARAMS02.DiasProyecta
            ' This month-length factor scales to the monthly base and back. The same value must be
            ' used in both directions so that an amount round-trips unchanged.
            vdls_proy = 30.4166
            ' Days paid are payroll days plus pending days; this sum divides every daily rate
            ' below.
            vdls_dias = mC("DNOM").Total + mC("DPEND").Total
            ' Example: PGR1 3000 over 15 days gives 200 a day, and 200 × 30.4166 gives a monthly
            ' base of 6083.32.
            vdls_lilc = mC("PGR1").Total / vdls_dias * vdls_proy
            ' A nonzero capture replaces PGR1 with the first nonzero of Cap1, Cap2 and Cap3, and
            ' the base is recomputed from it. This tests the Cap values, not the Capturado flag.
            If mC("PGR1").Cap1 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap1
                vdls_lilc = mC("PGR1").Total / vdls_dias * vdls_proy
            ElseIf mC("PGR1").Cap2 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap2
                vdls_lilc = mC("PGR1").Total / vdls_dias * vdls_proy
            ElseIf mC("PGR1").Cap3 <> 0 Then
                mC("PGR1").Total = mC("PGR1").Cap3
                vdls_lilc = mC("PGR1").Total / vdls_dias * vdls_proy
            End If

            Dim TI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vdls_lilc)
            Dim TI117 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vdls_lilc)
            Dim TI118 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vdls_lilc)

            '/////////////////////////////
            '                           CONCEPTO IMP1 
            '/////////////////////////////
            vdls_li = TI114.LimiteInferior
            vdls_cf = TI114.CuotaFija
            vdls_ex = TI114.Excedente / 100
            vdls_col = (vdls_lilc - vdls_li) * vdls_ex + vdls_cf
            ' Brings the monthly tax back to the period: a monthly tax of 608.33 gives 608.33 /
            ' 30.4166 × 15 ≈ 300.
            mC("IMP1").Total = vdls_col / vdls_proy * vdls_dias
            ' The capture overrides only when Capturado is set and some Cap is nonzero.
            If mC("IMP1").Capturado Then
                If mC("IMP1").Cap1 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap1
                ElseIf mC("IMP1").Cap2 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap2
                ElseIf mC("IMP1").Cap3 <> 0 Then
                    mC("IMP1").Total = mC("IMP1").Cap3
                End If
            End If

            '/////////////////////////////
            '                           CONCEPTO SUBS y SUBN
            '/////////////////////////////
            vdls_li = TI117.LimiteInferior
            vdls_cf = TI117.CuotaFija
            Dim vdls_ex2 As Double = TI117.Excedente / 100
            vdls_col = (vdls_lilc - vdls_li) * vdls_ex * vdls_ex2 + vdls_cf
            ' The amount from the second bracket row is split by gPARAMS02.FactorSubcidio: SUBS
            ' gets amount × factor and SUBN the rest. Both are prorated to the days paid, so SUBS
            ' + SUBN equals the prorated amount.
            Dim vdls_subs As Double = vdls_col * gPARAMS02.FactorSubcidio
            mC("SUBS").Total = vdls_subs / vdls_proy * vdls_dias
            mC("SUBN").Total = (vdls_col - vdls_subs) / vdls_proy * vdls_dias

            '/////////////////////////////
            '                           CONCEPTO CRED
            '/////////////////////////////
            vdls_cf = TI118.CuotaFija

            ' Credit is the third bracket row's fixed quota prorated to the days paid. Any nonzero
            ' Cap then replaces it without checking Capturado.
            mC("CRED").Total = vdls_cf / vdls_proy * vdls_dias
            If mC("CRED").Cap1 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap1
            ElseIf mC("CRED").Cap2 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap2
            ElseIf mC("CRED").Cap3 <> 0 Then
                mC("CRED").Total = mC("CRED").Cap3
            End If


            '/////////////////////////////
            '                           CONCEPTO 51-ISPT
            '/////////////////////////////
            vdls_sub = mC("IMP1").Total - (mC("SUBS").Total + mC("CRED").Total)
            If vdls_sub > 0 Then
                mC("51").Total = vdls_sub
                mC("51A").Total = 0
            Else
                mC("51").Total = 0
                mC("51A").Total = vdls_sub
            End If

            ' This override of 51 leaves 51A as computed, unlike the projected method.
            If mC("51").Capturado Then
                If mC("51").Cap1 <> 0 Then
                    mC("51").Total = mC("51").Cap1
                ElseIf mC("51").Cap2 <> 0 Then
                    mC("51").Total = mC("51").Cap2
                ElseIf mC("51").Cap3 <> 0 Then
                    mC("51").Total = mC("51").Cap3
                End If
            End If
            '/////////////////////////////
            '                           CONCEPTO 51A-ISPT NEGATIVO PARA SUELDOS
            '/////////////////////////////
            If mC("51A").Cap1 <> 0 Then
                mC("51A").Total = mC("51A").Cap1
            ElseIf mC("51A").Cap2 <> 0 Then
                mC("51A").Total = mC("51A").Cap2
            ElseIf mC("51A").Cap3 <> 0 Then
                mC("51A").Total = mC("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B, the tax on lump amounts in concepts 30, 21 and 29 whose Reglamento is 86, by a
    ''' marginal-rate method. A 30-day salary is taxed alone, then again with one month's share of
    ''' the lump added. The tax increase divided by that share gives a rate, which is applied to the
    ''' whole lump.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mISPT1 As New CLS_IMPUESTOS
            Dim mISPT2 As New CLS_IMPUESTOS
            Dim mISPT3 As New CLS_IMPUESTOS
            Dim mY1 As Double
            Dim mY3 As Double

            Dim mD4 As Double
            Dim mD5 As Double
            Dim mD6 As Double
            Dim mD7 As Double
            Dim mP As Double
            Dim mISPT As Double
            Dim mX1 As Double
            Dim mX2 As Double
            Dim mX3 As Double
            Dim mDiasAnt As Integer

            Dim mIMPUESTO_PGR2 As Double
            Dim mIMPUESTO_EX30 As Double
            Dim mIMPUESTO_EX24 As Double
            Dim mIMPUESTO_29 As Double

            '86	SEPTIMO DIA
            '51B	SPPF	1% DEL AUMENTO DEL SALARIO VARIABLE	Total	Deducción	Sueldos	ISPT	Mensual	

            mIMPUESTO_PGR2 = 0
            mIMPUESTO_EX24 = 0
            mIMPUESTO_29 = 0
            ' The month is fixed at 30 days here, and a lump's monthly share is amount / 365 × 30.
            mDiasAnt = 30

            mX1 = mTRABAJADOR.SueldoDiario * mDiasAnt
            ' Baseline tax on the salary alone; each portion below is measured against this ISPT.
            mISPT1.CalculoReglamento113SinSubsEmp_(mX1)

            '/////////////////////////////
            '                           CONCEPTO 51B Sel SPPF antes fue AISPT - SPPF
            '/////////////////////////////
            If mC("30").Reglamento = 86 Then
                If mC("51B").Capturado Then
                    mIMPUESTO_PGR2 = mC("51B").Cap1
                Else
                    ' Only the non-exempt part of concept 30 counts. Example: SueldoDiario 300
                    ' gives 9000, and a taxable 3650 gives 300 for the month. If tax on 9300
                    ' exceeds tax on 9000 by 60, the rate is 0.2, and the lump's tax is 3650 × 0.2
                    ' = 730.
                    mX2 = mC("30").Total - mC("EX30").Total
                    mX3 = mX2 / 365 * mDiasAnt
                    mY1 = mX1 + mX3
                    mISPT2.CalculoReglamento113SinSubsEmp_(mY1)
                    mY3 = mISPT2.ISPT - mISPT1.ISPT
                    ' A zero monthly share would divide by zero when forming the rate, so the
                    ' portion is set to zero instead.
                    If mX3 <> 0 Then
                        mD4 = mY3 / mX3
                        mIMPUESTO_PGR2 = mX2 * mD4
                    Else
                        mIMPUESTO_PGR2 = 0
                    End If
                    ' When 890Z or 590Z is captured and either has a nonzero Cap1, the concept-30
                    ' portion is dropped; the 21 and 29 portions still count.
                    If (mC("890Z").Capturado Or mC("590Z").Capturado) And ((mC("890Z").Cap1 <> 0) Or (mC("590Z").Cap1 <> 0)) Then
                        mIMPUESTO_PGR2 = 0
                    End If

                End If
            Else
                mIMPUESTO_PGR2 = 0
            End If

            '/////////////////////////////
            '                           CONCEPTO 86
            '/////////////////////////////
            If mC("21").Reglamento = 86 Then
                ' Applies the same marginal method to concept 21, net of EX21.
                mD5 = mC("21").Total - mC("EX21").Total                 '           P/Excenpto
                mD6 = mD5 / 365 * mDiasAnt                              '           SDBASE
                mD7 = mX1 + mD6
                mISPT3.CalculoReglamento113SinSubsEmp_(mD7)
                mY3 = mISPT3.ISPT - mISPT1.ISPT
                If mD6 <> 0 Then
                    mP = mY3 / mD6
                    mIMPUESTO_EX24 = mD5 * mP
                Else
                    mIMPUESTO_EX24 = 0
                End If
            Else
                mIMPUESTO_EX24 = 0
            End If

            '/////////////////////////////
            '                           CONCEPTO 86
            '/////////////////////////////
            If mC("29").Reglamento = 86 Then
                mD5 = mC("29").Total            ' P/gravar
                mD6 = mD5 / 365 * mDiasAnt
                mD7 = mX1 + mD6
                ' mISPT3 is reused, but ISPT is read right after each call, so the concept-21
                ' result is consumed before this recompute. Concept 29 is taken whole, with no
                ' exempt part subtracted.
                mISPT3.CalculoReglamento113SinSubsEmp_(mD7)
                mY3 = mISPT3.ISPT - mISPT1.ISPT
                If mD6 <> 0 Then
                    mP = mY3 / mD6
                    mIMPUESTO_29 = mD5 * mP
                Else
                    mIMPUESTO_29 = 0
                End If
            Else
                mIMPUESTO_29 = 0
            End If

            '/////////////////////////////
            '                           CONCEPTO 51B
            '/////////////////////////////
            If mC("51B").Capturado Then
                ' A captured 51B uses Cap1 as the whole total, so the three portions computed
                ' above are not used.
                mC("51B").Total = mC("51B").Cap1
            Else
                mC("51B").Total = mIMPUESTO_PGR2 + mIMPUESTO_EX24 + mIMPUESTO_29
                ' A negative sum is clamped to zero.
                If mC("51B").Total < 0 Then
                    mC("51B").Total = 0
                End If
            End If

            'NO GENERAR IMPUESTOS
            If (mPERIODO.IsEspecial) And (Not mPERIODO.IsEspecial2) Then
                mC("51A").Total = 0
                mC("51").Total = 0
                mC("IMP1").Total = 0
                mC("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_NAR_033.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C by applying the effective tax rate of a one-month salary to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Const mDiasAnt = 30
            Dim mTI79 As Double = 0
            Dim mISPT1 As New CLS_IMPUESTOS
            Dim mIMPUESTO As Double
            Dim mX1 As Double

            '/////////////////////////////
            '                           CONCEPTO 51C
            '/////////////////////////////
            Dim mC As CLS_CONCEPTO = mCONCEPTOS("51C")
            ' mC here is the single 51C concept. A capture with all Caps zero gives 0.
            If mC.Capturado Then
                If mC.Cap1 <> 0 Then
                    mC.Total = mC.Cap1
                ElseIf mC.Cap2 <> 0 Then
                    mC.Total = mC.Cap2
                ElseIf mC.Cap3 <> 0 Then
                    mC.Total = mC.Cap3
                Else
                    mC.Total = 0
                End If
            Else
                ' Takes the month length from the calendar month of the period's start date, for
                ' example 31 for a January start.
                Dim mdiasEnMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mX3 As Double
                Dim mX1a3 As Double
                mX1 = mTRABAJADOR.SueldoDiario * mdiasEnMes
                mISPT1.CalculoReglamento113SinSubsEmp_(mX1)
                ' Effective rate = tax / salary. Example: SueldoDiario 300 × 31 = 9300 and ISPT
                ' 930 give 0.1. PGR3 2000 then gives 51C = 200, while PGR3 −500 gives −50, which
                ' goes positive into 800 with 51C at zero.
                mTI79 = mISPT1.ISPT / mX1
                mX3 = mCONCEPTOS("PGR3").Total
                mX1a3 = mX3 * mTI79
                If mX1a3 < 0 Then
                    ' When the product is not negative, 800 is left as it was.
                    mCONCEPTOS("800").Total = mX1a3 * -1
                    mC.Total = 0
                Else
                    mC.Total = mX1a3
                End If
            End If
          

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function


#Region " ISPT ANUAL Y AJUSTES "


    ''' <summary>
    ''' Moves a captured 51D amount into 890Z when negative or into 590Z when positive, then resets
    ''' 51D entirely.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mISPT As CLS_CONCEPTO = mCONCEPTOS("51D")

            If mISPT.Capturado Then

                If mISPT.Cap1 <> 0 Then
                    ' Example: Cap1 −1200 sets 890Z to 1200, and Cap1 1200 sets 590Z to 1200;
                    ' these replace the existing totals rather than adding to them.
                    If mISPT.Cap1 < 0 Then mCONCEPTOS("890Z").Total = mISPT.Cap1 * -1
                    If mISPT.Cap1 > 0 Then mCONCEPTOS("590Z").Total = mISPT.Cap1
                End If
                ' Because 51D ends uncaptured and zeroed, a repeated call finds nothing to move
                ' and leaves everything unchanged.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo del Concepto [51B]
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' The first nonzero of Cap1, Cap2 and Cap3 wins regardless of Capturado; with all
            ' zero, the existing total is kept.
            If mC("51B").Cap1 <> 0 Then
                mC("51B").Total = mC("51B").Cap1
            ElseIf mC("51B").Cap2 <> 0 Then
                mC("51B").Total = mC("51B").Cap2
            ElseIf mC("51B").Cap3 <> 0 Then
                mC("51B").Total = mC("51B").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mS As CLS_SALDOS
            Dim mSAL As Double

            ' For a captured 51C only Cap1 is consulted; Cap2 and Cap3 are ignored, and a zero
            ' Cap1 gives zero.
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not (mSALDOS Is Nothing) Then

                    ' Each balance record for 51C adds one installment. Saldo 1000 with Descuento
                    ' 300 adds 300 and leaves 700. Saldo 200 with Descuento 300 adds 200 and
                    ' leaves 0. Equal Saldo and Descuento give mSAL 0, so the Saldo is added.
                    For Each mS In mSALDOS

                        If mS.ClaveConcepto = "51C" Then
                            mSAL = mS.Saldo - mS.Descuento

                            ' The += builds on whatever 51C held on entry and sums over several
                            ' matching records, while Saldo keeps only the last record's
                            ' remainder.
                            mCONCEPTOS("51C").Total += IIf(mSAL > 0, mS.Descuento, mS.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSAL > 0, mSAL, 0)

                        End If

                    Next

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Applies the same first-nonzero override to 51E, with no computed fallback.
            If mC("51E").Cap1 <> 0 Then
                mC("51E").Total = mC("51E").Cap1
            ElseIf mC("51E").Cap2 <> 0 Then
                mC("51E").Total = mC("51E").Cap2
            ElseIf mC("51E").Cap3 <> 0 Then
                mC("51E").Total = mC("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function

#End Region

#Region " CONCEPTOS PARA LIQUIDACION - NO DEFINIDO "

    ''' <summary>
    ''' Calculo del Concepto [51B]
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' For a captured concept, Cap1 is taken directly; otherwise Total is untouched. Exento and
        ' Gravado are zeroed either way.
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("51B").Capturado Then
                mC("51B").Total = mC("51B").Cap1
            End If
            mC("51B").Exento = 0
            mC("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo del Concepto [51C]
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Also writes 51C, as two other methods in this class do; whichever runs last sets the
        ' final value.
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("51C").Capturado Then
                mC("51C").Total = mC("51C").Cap1
            End If
            mC("51C").Exento = 0
            mC("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike d_51D_AjusteAnualIspt, this keeps a captured amount in 51D rather than moving it to
    ''' 590Z or 890Z.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("51D").Capturado Then
                mC("51D").Total = mC("51D").Cap1
            End If
            mC("51D").Exento = 0
            mC("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51E, which d_51E_ComplementoSubsidioEmpleo also writes.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("51E").Capturado Then
                mC("51E").Total = mC("51E").Cap1
            End If
            mC("51E").Exento = 0
            mC("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim vdls_Empresas As System.Data.DataTable
            Dim TI108 As CLS_TABLAS_IMPUESTOS
            Dim TI111 As CLS_TABLAS_IMPUESTOS
            Dim TI112 As CLS_TABLAS_IMPUESTOS
            Dim vdls_li As Double
            Dim vdls_cf As Double
            Dim vdls_ex As Double
            Dim vdls_col As Double
            Dim vdls_cc As Double
            Dim vdls_sub As Double

            Dim vdls_lib As Double
            Dim vdls_lic As Double
            Dim vdls_lid As Double
            Dim vdls_ptu As Double
            Dim vdls_semg As Double
            Dim vdls_sdbim As Double
            Dim vdls_sdbme As Double
            Dim vdls_lic1019 As Double
            Dim vdls_lic1020 As Double
            Dim vdls_lidl As Double
            Dim vdls_cfdl As Double
            Dim vdls_sbase As Double
            Dim vdls_sdl As Double
            Dim vdls_sanua As Double


            Dim mCOLHON As Double
            Dim mCONCEPTO01A As Double

            mCONCEPTO01A = mC("01A").Total
            ' 51G is 10% of 01A, without consulting any capture or resetting Exento and Gravado;
            ' for example, 01A 10000 gives 1000.
            mCOLHON = mCONCEPTO01A * 0.1
            mC("51G").Total = mCOLHON

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo del Concepto [51H]
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same capture pattern for 51H.
            If mC("51H").Capturado Then
                mC("51H").Total = mC("51H").Cap1
            End If
            mC("51H").Exento = 0
            mC("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same capture pattern for 51I.
            If mC("51I").Capturado Then
                mC("51I").Total = mC("51I").Cap1
            End If
            mC("51I").Exento = 0
            mC("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function


    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("51J").Capturado Then
                mC("51J").Total = mC("51J").Cap1
            Else
                ' When not captured, this is 16% of 01A with the sign flipped; for example, 01A
                ' 10000 gives −1600.
                mC("51J").Total = mC("01A").Total * 0.16 * -1
            End If
            mC("51J").Exento = 0
            mC("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC("51F").Capturado Then
                mC("51F").Total = mC("51F").Cap1
            Else
                ' Two thirds of 51J with the sign flipped, so this must run after
                ' d_51J_IVA_CAUSADO_HONORARIOS_; from −1600 it gives about 1066.67.
                mC("51F").Total = mC("51J").Total / 3 * 2 * -1
            End If
            mC("51F").Exento = 0
            mC("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
