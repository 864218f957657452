' Computes the ISR withholding concepts of a payroll run by reading and writing entries of a
' concept collection keyed by code strings such as "PGR1", "IMP1", "CRED", "51" and "51A". The
' projection routines turn a taxable base into a monthly or remaining-period figure and look up
' tax tiers through CLS_TABLAS_IMPUESTOS. They then put a positive net result in "51" and a
' negative one in "51A". Other routines compute indemnity ISR in "51B" and "51C", split an annual
' adjustment into "890Z" or "590Z", and derive fee-related amounts from "01A". A concept's
' Capturado flag or its nonzero Cap1, Cap2 and Cap3 values override computed totals, and some
' methods read totals that others write (for example "51F" reads "51J"), so call order matters;
' every method catches its own exceptions, shows them in a MessageBox and returns normally,
' leaving any totals already written in place.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Minetra.LogicLayer
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

#Region " IMPUESTOS "

    ''' <summary>
    ''' Projects tax over the periods left in the month by taxing the PGR1 base for the remaining
    ''' periods, plus what was already accumulated, as one amount. The IMP1 and CRED already
    ''' accumulated are subtracted, and the remainder is spread evenly over those periods. Results
    ''' land in IMP1, CRED, 51 and 51A of mCONCEPTOS; the function returns no value of its own.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Li As Double, CI As Double, TI As Double, ISPT As Double, IMP As Double, LI_CS As Double, Cot_CS As Double
            Dim TRAMO As CLS_TABLAS_IMPUESTOS, TRAMO_CS As CLS_TABLAS_IMPUESTOS, TRAMO_SUB As CLS_TABLAS_IMPUESTOS

            ' MESES counts the current period and the ones after it in the month; e.g.
            ' SecuenciasMes 4 and SecuenciaActual 3 give 2. A zero or negative count is forced to
            ' 1, so the later multiplication and division by MESES never use zero.
            Dim MESES As Integer = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            If MESES <= 0 Then MESES = 1

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If CONCEPTOS("PGR1").Capturado Then
                ' A captured PGR1 replaces the total and is taken as the full taxable amount,
                ' without multiplying by MESES or adding the accumulation.
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                IMP = CONCEPTOS("PGR1").Total
            Else
                ' Otherwise the current total is assumed to repeat in each remaining period; e.g.
                ' a total of 10000, MESES 2 and 20000 accumulated from earlier periods give IMP
                ' 40000.
                IMP = CONCEPTOS("PGR1").Total * MESES + ANUALES("PGR1").AcumuladoMensual
            End If

            ' The test uses the PGR1 total after any capture override; with nothing to tax, IMP1,
            ' CRED and SUBS are zeroed instead.
            If CONCEPTOS("PGR1").Total > 0 Then
                TRAMO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(IMP)
                TRAMO_CS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(IMP)
                TRAMO_SUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(IMP)

                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                Else
                    Li = TRAMO.LimiteInferior
                    CI = TRAMO.CuotaFija
                    TI = TRAMO.Excedente / 100
                    ' Tiered tax is the excess over the tier's lower limit times its percentage,
                    ' plus the tier's fixed fee. With a tier of lower limit 30000, fee 3000 and 20
                    ' percent, IMP 40000 gives (40000 - 30000) * 0.20 + 3000 = 5000.
                    ISPT = (IMP - Li) * TI + CI
                    ' Subtracting the IMP1 already accumulated leaves the tax still owed for the
                    ' remaining periods; e.g. 5000 minus 2000 already withheld leaves 3000.
                    CONCEPTOS("IMP1").Total = ISPT - ANUALES("IMP1").AcumuladoMensual
                End If

                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                Else
                    Cot_CS = TRAMO_SUB.CuotaFija
                    ' CRED takes the fixed fee of the table 115 tier for IMP, less the CRED
                    ' already accumulated.
                    CONCEPTOS("CRED").Total = Cot_CS - ANUALES("CRED").AcumuladoMensual
                End If

                '*****************************************************************************************************
                ' PROYECTO INFORMATIVO
                '*****************************************************************************************************
                CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Total / MESES
                ' CRED, like IMP1 just before it, is divided by MESES whether computed or
                ' captured, so each period carries an equal share; continuing the example, 3000 of
                ' IMP1 over 2 periods gives 1500.
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Total / MESES
                '*****************************************************************************************************
            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
                CONCEPTOS("SUBS").Total = 0
            End If

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim ISR As Double
            ' When ISR is exactly zero neither branch runs, so 51 and 51A keep whatever totals
            ' they already held.
            ISR = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If ISR > 0 Then
                CONCEPTOS("51").Total = ISR
                CONCEPTOS("51A").Total = 0
            ElseIf ISR < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ISR
            End If

            ' For a captured 51 the first nonzero of Cap1, Cap2 and Cap3 wins. If all three are
            ' zero the computed total stays, but 51A is still zeroed.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
                CONCEPTOS("51A").Total = 0
            End If

            ' This block runs after the one for 51, so when both are captured 51A keeps its value
            ' and 51 ends at zero.
            If CONCEPTOS("51A").Capturado Then
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
                CONCEPTOS("51").Total = 0
            End If
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            ' The exception is not rethrown, so any totals set before the failure remain in the
            ' collection.
            MessageBox.Show("d_51_ISPT_Proyecta (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the whole calculation, including the Operacion text, to
    ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto; this method only adds the error message on
    ''' failure.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(
       mTRABAJADOR As CLS_TRABAJADORc,
       mPERIODO As CLS_PERIODO,
       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
       mANUALES As CLS_COLLECTION_CONCEPTOS,
       Operacion As String
       )
        Try

            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's tax by scaling its PGR1 base up to a monthly amount, taxing that
    ''' amount, and then scaling the tax and credits back down by the period's days. Writes IMP1,
    ''' SUBS, SUBN, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DatosISPT As DataTable

            Dim Li As Double, CI As Double, TI As Double, ISPT As Double, IMP As Double, LI_CS As Double, Cot_CS As Double, TI_CS As Double
            Dim TRAMO As CLS_TABLAS_IMPUESTOS, TRAMO_CS As CLS_TABLAS_IMPUESTOS, TRAMO_SUB As CLS_TABLAS_IMPUESTOS

            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            ' DIAS DEL PERIODO
            Dim DiasPeriodo As Double
            Dim ISR As Double

            DiasPeriodo = gPARAMS02.DiasProyecta
            DiasPeriodo = 30.4166

            ' The period's day count is DNOM plus DPEND; it is the divisor or multiplier in every
            ' scaling step below.
            Dim DPep = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

            ' Monthly equivalent of the base: e.g. PGR1 5000 over 15 days gives 5000 / 15 *
            ' 30.4166, about 10138.87. Any nonzero Cap1, Cap2 or Cap3 of PGR1 replaces the total
            ' and the projection is redone, without checking Capturado.
            Dim IMP_PRO = CONCEPTOS("PGR1").Total / DPep * DiasPeriodo
            If CONCEPTOS("PGR1").Cap1 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                IMP_PRO = CONCEPTOS("PGR1").Total / DPep * DiasPeriodo
            ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                IMP_PRO = CONCEPTOS("PGR1").Total / DPep * DiasPeriodo
            ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                IMP_PRO = CONCEPTOS("PGR1").Total / DPep * DiasPeriodo
            End If

            '*********************************************************************************************************************
            ' CALCULO IMPUESTOS
            '*********************************************************************************************************************
            TRAMO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(IMP_PRO)
            TRAMO_CS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(IMP_PRO)
            TRAMO_SUB = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(IMP_PRO)

            ' Tiers are looked up for the monthly amount, not the period amount, so the tables are
            ' applied as monthly tables.
            Li = TRAMO.LimiteInferior
            CI = TRAMO.CuotaFija
            TI = TRAMO.Excedente / 100
            ISPT = (IMP_PRO - Li) * TI + CI

            ' The monthly tax is brought back to the period's days; with a monthly tax of 1000 and
            ' 15 days, IMP1 = 1000 / 30.4166 * 15, about 493.15.
            CONCEPTOS("IMP1").Total = ISPT / DiasPeriodo * DPep

            ' Only a captured IMP1 may override. The first nonzero Cap wins, and if all Caps are
            ' zero the computed tax is kept.
            If CONCEPTOS("IMP1").Capturado Then
                If CONCEPTOS("IMP1").Cap1 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                ElseIf CONCEPTOS("IMP1").Cap2 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap2
                ElseIf CONCEPTOS("IMP1").Cap3 <> 0 Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap3
                End If
            End If

            LI_CS = TRAMO_CS.LimiteInferior
            Cot_CS = TRAMO_CS.CuotaFija
            TI_CS = TRAMO_CS.Excedente / 100
            ' The subsidy is built from the table 114 tier: its fixed fee plus the excess over its
            ' lower limit times both percentages. That amount is scaled by
            ' gPARAMS02.FactorSubcidio and prorated to the period's days as SUBS. SUBN below
            ' recomputes the unscaled amount and subtracts the scaled one, so SUBS plus SUBN
            ' equals the full prorated tier amount, and a factor of 1 leaves SUBN at zero.
            IMP = ((IMP_PRO - LI_CS) * TI * TI_CS + Cot_CS) * gPARAMS02.FactorSubcidio
            CONCEPTOS("SUBS").Total = IMP / DiasPeriodo * DPep
            '*********************************************************************************************************************
            ' SUBSIDIO NO ENTREGADO
            '*********************************************************************************************************************
            CONCEPTOS("SUBN").Total = (((IMP_PRO - LI_CS) * TI * TI_CS + Cot_CS) - IMP) / DiasPeriodo * DPep
            '*********************************************************************************************************************
            'BAJA DE CREDITO AL SALARIO
            '*********************************************************************************************************************
            Cot_CS = TRAMO_SUB.CuotaFija
            ' CRED is the fixed fee of the table 115 tier, prorated to the period's days in the
            ' same way as IMP1.
            CONCEPTOS("CRED").Total = Cot_CS / DiasPeriodo * DPep

            ' Unlike IMP1, CRED's first nonzero Cap overrides without checking Capturado.
            If CONCEPTOS("CRED").Cap1 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
            ElseIf CONCEPTOS("CRED").Cap2 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap2
            ElseIf CONCEPTOS("CRED").Cap3 <> 0 Then
                CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap3
            End If

            ' A positive difference goes to 51. Zero or a negative difference goes to 51A with its
            ' sign, and the other concept is set to zero.
            ISR = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
            If ISR > 0 Then
                CONCEPTOS("51").Total = ISR
                CONCEPTOS("51A").Total = 0
            Else
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ISR
            End If

            ' A captured 51 takes its first nonzero Cap; 51A is left as computed here.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            ' 51A's first nonzero Cap replaces its total regardless of Capturado.
            If CONCEPTOS("51A").Cap1 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
            ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR on concepts 30, 21 and 29 when their Reglamento is 86, using a marginal-rate
    ''' method. One month's slice of each amount is added to a month of salary, and the rise in tax
    ''' on that slice gives a rate. The rate is then applied to the whole amount, and the three
    ''' results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim ISPT_Gravado As Double, DiasIndemnizacion As Integer, ISPT_Diario As Double, ISPT_Exento As Double, ISPT_IndemnizacionExenta As Double, SueldoGravado As Double
            Dim XX_ISPT_Gravado As Double, XX_DiasIndemnizacion As Double, XX_ISPT_Diario As Double, XX_ISPT_Exento As Double, XX_ISPT_IndemnizacionExenta As Double, XX_SueldoGravado As Double
            Dim TOTAL_AX As Double, TOTAL_AY As Double, TOTAL_AZ As Double
            Dim GRA_ISR86 As New CLS_IMPUESTOS
            Dim X1 As New CLS_IMPUESTOS
            Dim X2 As New CLS_IMPUESTOS

            TOTAL_AX = 0 : TOTAL_AY = 0 : TOTAL_AZ = 0
            DiasIndemnizacion = 30
            ' Monthly salary base for the method; e.g. a daily salary of 500 gives 15000, whose
            ' tax in GRA_ISR86 is the reference every marginal step subtracts.
            SueldoGravado = mTRABAJADOR.SueldoDiario * DiasIndemnizacion

            ' CALCULO DEL ISR REG 111
            GRA_ISR86.CalculoReglamento113SinSubsEmp_(SueldoGravado)

            If CONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B skips the concept 30 calculation; its Cap1 becomes the final
                ' total below.
                If CONCEPTOS("51B").Capturado Then
                    TOTAL_AX = CONCEPTOS("51B").Cap1
                Else
                    ' The taxable part of concept 30 is its total less the exempt part in EX30;
                    ' e.g. 100000 less 26500 gives 73500.
                    XX_ISPT_IndemnizacionExenta = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                    ' One month's slice of the taxable amount: 73500 / 365 * 30, about 6041.10.
                    XX_ISPT_Diario = XX_ISPT_IndemnizacionExenta / 365 * DiasIndemnizacion
                    XX_SueldoGravado = (SueldoGravado + (XX_ISPT_Diario))

                    ' CALCULO DEL ISR REG 111
                    X2.CalculoReglamento113SinSubsEmp_(XX_SueldoGravado)
                    XX_ISPT_Gravado = X2.ISPT - GRA_ISR86.ISPT
                    ' ***********************************************************************************************************
                    If XX_ISPT_Diario <> 0 Then
                        ' Effective rate on the slice: if the tax rises by 1500 for that slice,
                        ' the rate is about 0.2483, and applied to the full 73500 it gives about
                        ' 18250 for TOTAL_AX. The guard keeps a zero slice out of the divisor and
                        ' sets the part to zero.
                        ISPT_Diario = XX_ISPT_Gravado / XX_ISPT_Diario
                        TOTAL_AX = XX_ISPT_IndemnizacionExenta * ISPT_Diario
                    Else
                        TOTAL_AX = 0
                    End If

                    '*********************************************************************************************************************************************
                    ' 19/MARZO/2014
                    ' 890Z: Devolución ISR 590Z: Reintegro de ISR  ORIGEN ART. 113 ² LISR SE CAPTURO ANUALMENTE PARA DEVOLVER PASIVO DE ISR
                    '*********************************************************************************************************************************************
                    If (CONCEPTOS("890Z").Capturado Or CONCEPTOS("590Z").Capturado) And (CONCEPTOS("890Z").Cap1 <> 0 Or CONCEPTOS("590Z").Cap1 <> 0) Then
                        TOTAL_AX = 0
                    End If
                End If
            Else
                TOTAL_AX = 0
            End If

            '***********************************************************************************************************
            ' CALCULA DATOS DEL HABERES DE RETIRO
            '***********************************************************************************************************
            If CONCEPTOS("21").Reglamento = 86 Then
                ' Same method for concept 21, net of EX21, using X1 and giving TOTAL_AY.
                XX_ISPT_IndemnizacionExenta = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                XX_ISPT_Diario = XX_ISPT_IndemnizacionExenta / 365 * DiasIndemnizacion
                XX_SueldoGravado = (SueldoGravado + (XX_ISPT_Diario))

                ' CALCULO DEL ISR REG 111
                X1.CalculoReglamento113SinSubsEmp_(XX_SueldoGravado)
                XX_ISPT_Gravado = X1.ISPT - GRA_ISR86.ISPT

                ' ***********************************************************************************************************
                If XX_ISPT_Diario <> 0 Then
                    ISPT_Diario = XX_ISPT_Gravado / XX_ISPT_Diario
                    TOTAL_AY = XX_ISPT_IndemnizacionExenta * ISPT_Diario
                Else
                    TOTAL_AY = 0
                End If
            Else
                TOTAL_AY = 0
            End If

            '*************************************************************************************
            ' CONCEPTO 29 QUE SON LOS ANTICIPOS SE SUMAN COMO ING ACUMULABLE
            '*************************************************************************************
            If CONCEPTOS("29").Reglamento = 86 Then
                ' Concept 29 uses its whole total with no exempt part subtracted. X1 is used
                ' again, and its ISPT is read right after this new calculation.
                XX_ISPT_IndemnizacionExenta = CONCEPTOS("29").Total
                XX_ISPT_Diario = XX_ISPT_IndemnizacionExenta / 365 * DiasIndemnizacion
                XX_SueldoGravado = (SueldoGravado + (XX_ISPT_Diario))

                ' CALCULO DEL ISR REG 111
                X1.CalculoReglamento113SinSubsEmp_(XX_SueldoGravado)
                XX_ISPT_Gravado = X1.ISPT - GRA_ISR86.ISPT

                ' ***********************************************************************************************************
                If XX_ISPT_Diario <> 0 Then
                    ISPT_Diario = XX_ISPT_Gravado / XX_ISPT_Diario
                    TOTAL_AZ = XX_ISPT_IndemnizacionExenta * ISPT_Diario
                Else
                    TOTAL_AZ = 0
                End If
            Else
                TOTAL_AZ = 0
            End If

            ' CALCULO FINAL******************************************************************************************************
            If CONCEPTOS("51B").Capturado Then
                ' A captured 51B takes Cap1 as it is. Otherwise the three parts are summed and a
                ' negative sum is floored at zero.
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                CONCEPTOS("51B").Total = TOTAL_AX + TOTAL_AY + TOTAL_AZ
                If CONCEPTOS("51B").Total < 0 Then CONCEPTOS("51B").Total = 0
            End If

            ' In a period flagged IsEspecial but not IsEspecial2, the ordinary concepts 51, 51A,
            ' IMP1 and CRED are zeroed, so only 51B carries ISR for that period.
            If (mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2) Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
            '********************************************************************************************************************
        Catch ex As Exception
            MessageBox.Show("CLS_DRATEREL_514.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51C as the indemnity in PGR3 times the effective tax rate of one month of salary,
    ''' unless 51C was captured.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")
            Dim ISPT_Exento As Double = 0, DiasIndemnizacion As Integer, IndemnizacionTotal As Double, SueldoGravado As Double, CantidadGRA As Double, ISPT_Gravado As Double
            Dim GRA_ISR86 As New CLS_IMPUESTOS

            ' A captured 51C takes its first nonzero Cap, or zero when all three Caps are zero.
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' The month's length comes from FechaInicial; February of a non-leap year gives
                ' 28, and a daily salary of 400 then gives a base of 11200.
                DiasIndemnizacion = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                SueldoGravado = mTRABAJADOR.SueldoDiario * DiasIndemnizacion

                GRA_ISR86.CalculoReglamento113SinSubsEmp_(SueldoGravado)
                ISPT_Gravado = GRA_ISR86.ISPT
                ' Average rate is the tax divided by the base; a tax of 1120 on 11200 gives 0.10.
                ' A zero daily salary makes the base zero, and Double division then yields a
                ' non-finite value rather than an exception.
                CantidadGRA = ISPT_Gravado / SueldoGravado

                ' ***********************************************************************************************************
                IndemnizacionTotal = mCONCEPTOS("PGR3").Total
                ' With that rate, a PGR3 of 50000 gives 5000.
                Dim ISPT_Indemnizacion As Double = IndemnizacionTotal * CantidadGRA

                'Afectación negativa 18/1/2018
                If ISPT_Indemnizacion < 0 Then
                    ' A negative result is moved into 800 as a positive amount, and 51C is set to
                    ' zero.
                    mCONCEPTOS("800").Total = ISPT_Indemnizacion * -1
                    CONCEPTO.Total = 0
                Else
                    CONCEPTO.Total = ISPT_Indemnizacion
                End If
                ' ***********************************************************************************************************
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a captured annual adjustment in 51D by sign. A negative Cap1 becomes a positive 890Z
    ''' total, a positive one goes to 590Z, and zero writes neither.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO = mCONCEPTOS("51D")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    If mConcepto.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mConcepto.Cap1 * -1
                    ElseIf mConcepto.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mConcepto.Cap1
                    End If
                End If
                ' Once used, every 51D field and its Capturado flag are cleared, so the capture is
                ' applied once; a later call finds 51D uncaptured and writes nothing.
                mCONCEPTOS("51D").Cap1 = 0 : mCONCEPTOS("51D").Cap2 = 0 : mCONCEPTOS("51D").Cap3 = 0 : mCONCEPTOS("51D").Total = 0 : mCONCEPTOS("51D").Exento = 0 : mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function


#Region " ISR NÓMINA "
    ''' <summary>
    ''' Replaces 51B with its first nonzero Cap without checking Capturado; when all Caps are zero
    ''' the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("51B").Cap1 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            ElseIf CONCEPTOS("51B").Cap2 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap2
            ElseIf CONCEPTOS("51B").Cap3 <> 0 Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or zero when Cap1 is zero. Otherwise the 51C total is built from
    ''' the balance records whose ClaveConcepto is "51C".
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each mSALDO As CLS_SALDOS In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' Each matching record pays its Descuento while the balance stays
                            ' above it, and otherwise pays the whole remaining balance. For
                            ' example, Saldo 1000 with Descuento 300 adds 300 and leaves 700,
                            ' while Saldo 200 with Descuento 300 adds 200 and leaves 0. Equal
                            ' amounts pay the balance and leave 0.
                            Dim mAuxSaldo As Double = mSALDO.Saldo - mSALDO.Descuento
                            With mCONCEPTOS("51C")
                                ' The total grows with += across matching records, starting from
                                ' whatever it already held. Saldo, however, is overwritten by each
                                ' record in turn, so it ends with the last record's remainder.
                                .Total += IIf(mAuxSaldo > 0, mSALDO.Descuento, mSALDO.Saldo)
                                mCONCEPTOS("51C").Saldo = IIf(mAuxSaldo > 0, mAuxSaldo, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero override for 51E, without a Capturado check; nothing is computed when all
    ''' Caps are zero.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              mSALDOS As CLS_SALDOS_COLLECTION,
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51E").Cap1 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            ElseIf CONCEPTOS("51E").Cap2 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap2
            ElseIf CONCEPTOS("51E").Cap3 <> 0 Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51B takes Cap1 only, and Cap2 and Cap3 are ignored. Exento and Gravado are zeroed
    ''' in every case.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc,
                                                            mPERIODO As CLS_PERIODO,
                                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            End If

            CONCEPTOS("51B").Exento = 0
            CONCEPTOS("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51C: Cap1 replaces the total when captured, and the exempt and taxable
    ''' parts are always cleared.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc,
             mPERIODO As CLS_PERIODO,
             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             mANUALES As CLS_COLLECTION_CONCEPTOS,
             mSALDOS As CLS_SALDOS_COLLECTION,
             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51C").Capturado Then
                CONCEPTOS("51C").Total = CONCEPTOS("51C").Cap1
            End If

            CONCEPTOS("51C").Exento = 0
            CONCEPTOS("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51D, which d_51D_AjusteAnualIspt clears after splitting it.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51D").Capturado Then
                CONCEPTOS("51D").Total = CONCEPTOS("51D").Cap1
            End If

            CONCEPTOS("51D").Exento = 0
            CONCEPTOS("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51E: captured Cap1 only, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51E").Capturado Then
                CONCEPTOS("51E").Total = CONCEPTOS("51E").Cap1
            End If

            CONCEPTOS("51E").Exento = 0
            CONCEPTOS("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51G is always set to 10 percent of 01A, e.g. 20000 gives 2000. There is no capture check, so
    ''' any captured value is overwritten.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim TablaISPT As DataTable

            Dim Li As Double, CI As Double, TI As Double, ISPT As Double, IMP As Double, LI_CS As Double, Cot_CS As Double
            Dim TRAMO As CLS_TABLAS_IMPUESTOS, TRAMO_CS As CLS_TABLAS_IMPUESTOS, TRAMO_SUB As CLS_TABLAS_IMPUESTOS
            Dim ISOCIO51G As Double
            Dim X As Double

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            X = CONCEPTOS("01A").Total
            ISOCIO51G = X * 0.1


            CONCEPTOS("51G").Total = ISOCIO51G

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51H: captured Cap1 only, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51H").Capturado Then
                CONCEPTOS("51H").Total = CONCEPTOS("51H").Cap1
            End If

            CONCEPTOS("51H").Exento = 0
            CONCEPTOS("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 51I: captured Cap1 only, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51I").Capturado Then
                CONCEPTOS("51I").Total = CONCEPTOS("51I").Cap1
            End If

            CONCEPTOS("51I").Exento = 0
            CONCEPTOS("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless captured, 51J is 16 percent of 01A with a negative sign; 20000 gives -3200.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51J").Capturado Then
                CONCEPTOS("51J").Total = CONCEPTOS("51J").Cap1
            Else
                CONCEPTOS("51J").Total = CONCEPTOS("01A").Total * 0.16 * (-1)
            End If

            CONCEPTOS("51J").Exento = 0
            CONCEPTOS("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the 51J total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first for a computed value.
    ''' Unless captured, 51F is two thirds of 51J with the sign flipped: -3200 gives about 2133.33.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("51F").Capturado Then
                CONCEPTOS("51F").Total = CONCEPTOS("51F").Cap1
            Else
                CONCEPTOS("51F").Total = (CONCEPTOS("51J").Total / 3 * 2) * -1
            End If

            CONCEPTOS("51F").Exento = 0
            CONCEPTOS("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function
#End Region

#End Region


End Class
