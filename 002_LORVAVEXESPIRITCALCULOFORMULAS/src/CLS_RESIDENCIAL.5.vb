' Computes one worker's payroll concepts for a period inside a shared concept collection, keyed by
' codes such as "45", "PGR1", "IMP1" and "51". The perception methods set a concept's Total from a
' captured amount (Cap1, then Cap2, then Cap3) or from wage data. They split it into Exento and
' Gravado, and add the taxable part to the running "PGR1" total with +=, so each should run once
' per calculation and before the tax methods. The tax methods read PGR1, plus monthly
' accumulations from the annual collection, look up the tax and credit tables, and write the tax
' to IMP1 and the credit to CRED. The net of the two goes to "51" when positive or to "51A" when
' negative, and captured amounts on those concepts override the computed result. Every method
' catches its own exceptions and shows them in a message box. Whatever totals were written before
' the error stay in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

#Region " FormulasTrabajador "
    ''' <summary>
    ''' Grocery-voucher perception "45" has two paths. A captured Cap1 is used as the amount and
    ''' capped for exemption. Otherwise an amount is computed from the daily wage only in the first
    ''' sequence of payroll types 1 and 2. Either path writes the exempt part to EX49 and adds it to
    ''' EXEN, and adds the rest to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                ' Fetched for the worker key, the period's Ejercicio and MesAcumula. It is used
                ' only on the non-captured path, where it gates the calculation and, after
                ' rounding, multiplies the daily wage.
                Dim SUELDO As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior( _
                                                                                       mTRABAJADOR.Clave.Trim _
                                                                                       , .Ejercicio _
                                                                                       , .MesAcumula)

                With mTRABAJADOR
                    With mCONCEPTOS
                        'SI SE CAPTURO     
                        If .Item("45").Capturado = True Then
                            ' Captured path. It runs even when SUELDO is zero. TOPAR is 30 times
                            ' the minimum wage, rounded to a whole amount, and it limits only the
                            ' exempt part here, not the Total.
                            Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                            Dim TOPAR As Double = (SM * 30)
                            TOPAR = Math.Round(TOPAR, 0)
                            .Item("45").Total = .Item("45").Cap1
                            ' Worked example: Cap1 3500 with TOPAR 3000 gives Exento 3000, so EXEN
                            ' gains 3000, PGR1 gains 500 and Gravado is 500. With Cap1 2000, all
                            ' of it is exempt and PGR1 gains 0.
                            Dim Exento As Double = IIf(.Item("45").Total <= TOPAR, .Item("45").Total, TOPAR)
                            .Item("EX49").Total = Exento
                            ' EXEN and PGR1 are accumulated, not assigned, so running this method
                            ' twice in one calculation counts the voucher twice.
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                            .Item("45").Exento = Exento
                            .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                        Else
                            ' When SUELDO is 0 on the non-captured path, nothing is written at
                            ' all: "45" and EX49 keep their previous totals.
                            If Not SUELDO = 0 Then
                                ' Math.Round without digits rounds half to even, so 2.5 becomes 2
                                ' and 3.5 becomes 4.
                                Dim mIntNoDias As Integer = Math.Round(SUELDO)
                                Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                Dim TOPAR As Double = (SM * 30)
                                TOPAR = Math.Round(TOPAR, 0)
                                Dim ValesEnDinero As Double = 0
                                .Item("45").Total = 0
                                ' VB evaluates And before Or, so this reads (type 1 and sequence
                                ' 1) or (type 2 and sequence 1). In any other sequence or payroll
                                ' type, ValesEnDinero stays 0.
                                If (mPERIODO.TipoNomina = 1 And mPERIODO.SecuenciaActual = 1 Or mPERIODO.TipoNomina = 2 And mPERIODO.SecuenciaActual = 1) Then
                                    If .Item("45").Capturado = True Then
                                        ValesEnDinero = .Item("45").Cap1
                                    Else
                                        Dim PorcentajeVales As Double = 0
                                        ' Only the first character of the trimmed TipoTrabajador
                                        ' is compared. "S" selects ValesDespensaSp from the global
                                        ' parameters, and anything else selects ValesDespensaCp.
                                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                            PorcentajeVales = gPARAMS02.ValesDespensaSp 'cargar de acuerdo a periodos
                                        Else
                                            PorcentajeVales = gPARAMS02.ValesDespensaCp 'cargar de acuerdo a periodos
                                        End If
                                        ' Worked example: daily wage 200, 30 days, concept "14"
                                        ' total 500 and a rate of 0.1 give (200*30+500)*0.1 = 650.
                                        ' Concept "14" must already be computed in this run,
                                        ' because its Total is read here.
                                        ValesEnDinero = (mTRABAJADOR.SueldoDiario * mIntNoDias + .Item("14").Total) * PorcentajeVales
                                    End If
                                End If

                                ' When the computation was skipped, the value is 0, so "45" ends
                                ' at 0 and EX49 is overwritten with 0.
                                If ValesEnDinero > TOPAR Then ValesEnDinero = TOPAR
                                ' Rounds up only when the fraction is strictly above one half:
                                ' 650.51 becomes 651, while 650.5 and 650.2 become 650. The Double
                                ' is converted implicitly to Decimal for the truncation.
                                If ValesEnDinero - Decimal.Truncate(ValesEnDinero) > 0.5 Then
                                    ValesEnDinero = Decimal.Truncate(ValesEnDinero) + 1
                                Else
                                    ValesEnDinero = Decimal.Truncate(ValesEnDinero)
                                End If
                                .Item("45").Total = ValesEnDinero   'y añadimos o agregamos 
                                ' The amount was capped at the whole-number TOPAR before rounding,
                                ' so rounding cannot exceed TOPAR. On this path Exento equals
                                ' Total and PGR1 receives 0.
                                Dim Exento As Double = IIf(.Item("45").Total <= TOPAR, .Item("45").Total, TOPAR)
                                .Item("EX49").Total = Exento
                                .Item("EXEN").Total += .Item("EX49").Total
                                .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                                .Item("45").Exento = Exento
                                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                            End If
                        End If

                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incapacity-subsidy perception "46" takes the first nonzero capture. Cap1 is multiplied by
    ''' 40% of the daily wage, Cap2 by the full daily wage, and Cap3 is used as the amount. Example:
    ''' with a daily wage of 300, Cap1 = 3 gives 360 and Cap2 = 3 gives 900.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1

                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' With all captures at zero, Total keeps its previous value and that value is
                ' still added to PGR1. Exento is forced to 0, so the whole Total is taxable.
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0 'para el calculo
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net-salary adjustment "50" uses the first nonzero capture, Cap1 before Cap2 before Cap3, as
    ''' the amount itself and treats all of it as taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1

                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                ' Accumulated into PGR1 with +=. When no capture is set, the prior Total of "50"
                ' is what gets added.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "56B" follows the same rule as "50": the first nonzero capture becomes Total, Exento
    ''' is 0 and the full amount is added to PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3

                End If
                ' Added to PGR1 even when all captures are zero, in which case the earlier Total
                ' of "56B" is used.
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0 'para el calculo
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Deducciones Trabajador y CALCULOS"

    ''' <summary>
    ''' For concepts "31" and "31A" flagged with Reglamento 86, estimates the tax attributable to
    ''' each. It measures how much the monthly tax rises when a monthly share of the concept is
    ''' added to the salary, turns that rise into a rate, and applies the rate to the concept's full
    ''' amount. The sum of both results overwrites "51B", which is 0 when neither concept is
    ''' flagged.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim bb As Double
        Try
            With mCONCEPTOS
                Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The monthly salary is always 30 daily wages, whatever the calendar length of the
                ' period's month.
                Dim mSueldoMensual As Double = mTRABAJADOR.SueldoDiario * 30

                Dim ISRANUAL_SIN_PTU As Double = 0

                Dim mISR1 As New CLS_IMPUESTOS
                Dim mISR2 As New CLS_IMPUESTOS
                Dim mISR3 As New CLS_IMPUESTOS

                ' Baseline tax on salary alone. Both concept blocks compare against this same
                ' value, so each rate is measured independently rather than stacked.
                mISR1.CalculoReglamento113_(mSueldoMensual)

                If .Item("31").Reglamento = 86 Then
                    ' Only the taxable part of "31" is used: Total minus its exempt counterpart
                    ' EX31. Worked example: 3650 taxable gives 3650/365*30.4 = 304 added to the
                    ' monthly salary. If the tax rises by 30.4, the rate is 0.1 and 365 is added.
                    Dim Impuesto As Double = .Item("31").Total - .Item("EX31").Total
                    'REGLA: 4 ="SUELDO ANUAL CON PTU"
                    Dim SueldoConPtuAnual As Double = (Impuesto / 365) * 30.4
                    'Sueldo Mensual
                    Dim SueldoMensualConPTU As Double = mSueldoMensual + SueldoConPtuAnual
                    'CalculoISR1
                    mISR2.CalculoReglamento113_(SueldoMensualConPTU)
                    'REGLA: 5 = "ISR ANUAL CON PTU"
                    Dim ISRANUAL_CON_PTU As Double = mISR2.ISPT - mISR1.ISPT

                    ' Guards the division. A zero amount would otherwise make the rate NaN and
                    ' carry it into "51B".
                    If Not SueldoConPtuAnual = 0 Then
                        'REGLA: 6 = "PORCENTAJE DE IMPUESTO"
                        Dim PORCENTAJE As Double = ISRANUAL_CON_PTU / SueldoConPtuAnual
                        ISRANUAL_SIN_PTU += (Impuesto) * PORCENTAJE
                    Else
                        ISRANUAL_SIN_PTU += 0
                    End If


                Else
                    ISRANUAL_SIN_PTU += 0
                End If
                '-------- R
                If .Item("31A").Reglamento = 86 Then
                    ' For "31A" the full Total is used, with no exempt part subtracted. mISR2 is
                    ' recalculated here, so its earlier result from "31" is replaced.
                    Dim Impuesto As Double = .Item("31A").Total

                    'REGLA: 4 ="SUELDO ANUAL CON PTU"
                    Dim SueldoConPtuAnual As Double = (Impuesto / 365) * 30.4
                    'Sueldo Mensual
                    Dim SueldoMensualConPTU As Double = mSueldoMensual + SueldoConPtuAnual
                    'CalculoISR1
                    mISR2.CalculoReglamento113_(SueldoMensualConPTU)
                    'REGLA: 5 = "ISR ANUAL CON PTU"
                    Dim ISRANUAL_CON_PTU As Double = mISR2.ISPT - mISR1.ISPT


                    If Not SueldoConPtuAnual = 0 Then
                        'REGLA: 6 = "PORCENTAJE DE IMPUESTO"
                        Dim PORCENTAJE As Double = ISRANUAL_CON_PTU / SueldoConPtuAnual
                        '----
                        ISRANUAL_SIN_PTU += (Impuesto) * PORCENTAJE
                    Else
                        ISRANUAL_SIN_PTU += 0
                    End If



                Else
                    ISRANUAL_SIN_PTU += 0
                End If
                '---------------
                'R16
                .Item("51B").Total = ISRANUAL_SIN_PTU

                '--------------


            End With
        Catch ex As Exception
            ' The message shows only the exception text. "51B" may already hold a partial sum, or
            ' its old value, depending on where the error occurred.
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Simplest tax variant: it taxes the current PGR1 total directly with the table named by the
    ''' period, with no projection or accumulation, then splits the net into "51" or "51A".
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim pgr1 As Double = .Item("PGR1").Total
                        Dim isr As Double = 0
                        Dim subs As Double = 0
                        If pgr1 > 0 Then
                            ' The table name comes from the period's Tabla_Ispt. A PGR1 of zero or
                            ' less skips both lookups and leaves tax and credit at 0.
                            isr = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, pgr1)
                            subs = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, pgr1)
                        End If
                        ' IMP1 and CRED are assigned, not accumulated, so calling this again
                        ' simply recomputes them.
                        .Item("IMP1").Total = isr
                        .Item("CRED").Total = subs

                        ''R20

                        Dim NetoIspt As Double = .Item("IMP1").Total - .Item("CRED").Total
                    
                        ' A positive net goes to "51" and a negative net goes to "51A" as a
                        ' negative number. An exact zero writes neither, so both keep their
                        ' previous totals.
                        If NetoIspt > 0 Then
                            .Item("51").Total = NetoIspt
                            .Item("51A").Total = 0
                        ElseIf NetoIspt < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = NetoIspt
                        End If
                        ' A captured "51" clears "51A" and takes the first nonzero capture. With
                        ' all captures at zero, "51" keeps the computed value. Because "51A" is
                        ' checked afterwards, it wins when both are captured.
                        If .Item("51").Capturado = True Then
                            .Item("51A").Total = 0
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If
                        If .Item("51A").Capturado = True Then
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
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Tax with day-based projection. Before month end, the period's PGR1, together with the
    ''' worker's PGR1_anterior, is scaled up to a full month of DiasProyecta days, taxed, and the
    ''' tax is scaled back down to the days worked. At month end, the whole month's accumulated base
    ''' is taxed and the tax and credit already accumulated for the month are subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim pgr1 As Double


                        ' Number of days that represents a full month for projection, taken from
                        ' the global parameters.
                        Dim dias_proyecta_mes As Double = gPARAMS02.DiasProyecta

                        ' Days counted for the current period: the sum of the DVIG, DPEND, DVAC,
                        ' DIASC and SEPD totals.
                        Dim dias_trabajador_del_mes As Double = .Item("DVIG").Total _
                                                              + .Item("DPEND").Total _
                                                              + .Item("DVAC").Total _
                                                              + .Item("DIASC").Total _
                                                              + .Item("SEPD").Total

                        ' Earlier months add only the DVIG, DPEND and DVAC monthly accumulations.
                        ' These days are used only to rescale a negative "51A" at month end.
                        Dim dias_trabajador_mesesanteriores As Double = mANUALES.Item("DVIG").AcumuladoMensual _
                                                                      + mANUALES.Item("DPEND").AcumuladoMensual _
                                                                      + mANUALES.Item("DVAC").AcumuladoMensual

                        Dim dias_trabajador_bimestre As Double = dias_trabajador_del_mes + dias_trabajador_mesesanteriores

                        ' When PGR1 is zero or less, tax, subsidy and credit are all set to 0 and
                        ' the net becomes 0.
                        If .Item("PGR1").Total > 0 Then
                            ' At month end the base is the month's accumulated PGR1 plus this
                            ' period's PGR1. It becomes 0 if no days were counted in this period.
                            If mPERIODO.IsMesFin Then
                                pgr1 = IIf(dias_trabajador_del_mes > 0, _
                                          mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, _
                                          0)
                            Else
                                ' Worked example: PGR1_anterior 4000, current PGR1 4000, 15 days
                                ' and 30.4 projection days give 8000/15*30.4 = 16213.33 as the
                                ' monthly base. A period with zero days gives 0, avoiding a
                                ' division by zero.
                                pgr1 = IIf(dias_trabajador_del_mes > 0, _
                                           (mTRABAJADOR.PGR1_anterior + .Item("PGR1").Total) / dias_trabajador_del_mes * dias_proyecta_mes, _
                                            0)
                            End If

                            ' A captured PGR1 replaces both the concept's Total and the tax base.
                            ' The captured base is used as given, without projection.
                            If .Item("PGR1").Cap1 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                pgr1 = .Item("PGR1").Total
                            ElseIf .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                pgr1 = .Item("PGR1").Total
                            ElseIf .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                pgr1 = .Item("PGR1").Total

                            End If


                            ' Each lookup returns the table row that applies to the base pgr1. The
                            ' tax uses its lower limit, fixed fee and percentage, and the credit
                            ' uses only its fixed fee.
                            Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pgr1)
                            Dim mTablaSubsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pgr1)
                            Dim mTablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pgr1)
                            Dim LimiteInferior As Double = mTablaImpuestos.LimiteInferior
                            Dim LI As Double

                            Dim CuotaFija As Double = mTablaImpuestos.CuotaFija
                            Dim Excedente As Double = mTablaImpuestos.Excedente / 100
                            ' Worked example: base 16213.33 with lower limit 10000, excess rate
                            ' 20% and fixed fee 1000 gives 6213.33*0.2+1000 = 2242.67.
                            Dim Impuesto As Double = (pgr1 - LimiteInferior) * Excedente + CuotaFija

                            ' At month end the tax already accumulated this month is subtracted.
                            ' Otherwise the monthly tax is prorated to the days worked, so
                            ' 2242.67/30.4*15 = 1106.58.
                            If mPERIODO.IsMesFin Then
                                Impuesto -= mANUALES.Item("IMP1").AcumuladoMensual
                            Else
                                Impuesto = (Impuesto / dias_proyecta_mes) * dias_trabajador_del_mes
                            End If

                            .Item("IMP1").Total = Impuesto
                            ' A captured IMP1 replaces the computed tax with its first nonzero
                            ' capture. If all captures are zero, the computed value stays.
                            If .Item("IMP1").Capturado Then
                                If .Item("IMP1").Cap1 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                ElseIf .Item("IMP1").Cap2 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap2
                                ElseIf .Item("IMP1").Cap3 <> 0 Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap3
                                End If
                            End If

                            ' SUBS is reset to 0, so the net below is effectively tax minus
                            ' credit. The credit is the fixed fee from the credit table, reduced
                            ' or prorated in the same way as the tax.
                            .Item("SUBS").Total = 0
                            Dim subsidio As Double = mTablaCredito.CuotaFija
                            If mPERIODO.IsMesFin Then
                                subsidio -= mANUALES.Item("CRED").AcumuladoMensual
                            Else
                                subsidio = (subsidio / dias_proyecta_mes) * dias_trabajador_del_mes
                            End If

                            .Item("CRED").Total = subsidio
                            ' The credit is overridden by any nonzero capture without checking its
                            ' Capturado flag, unlike IMP1.
                            If .Item("CRED").Cap1 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            ElseIf .Item("CRED").Cap2 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap2
                            ElseIf .Item("CRED").Cap3 <> 0 Then
                                .Item("CRED").Total = .Item("CRED").Cap3
                            End If
                        Else

                            .Item("IMP1").Total = 0
                            .Item("SUBS").Total = 0
                            .Item("CRED").Total = 0

                        End If


                        ' A positive net goes to "51" and a negative one to "51A" as a negative
                        ' number. An exact zero writes neither.
                        Dim NetoIspt As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                        If NetoIspt > 0 Then
                            .Item("51").Total = NetoIspt
                            .Item("51A").Total = 0
                        ElseIf NetoIspt < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = NetoIspt
                        End If
                        ' At month end, a negative "51A" is rescaled to the days of this and
                        ' earlier months. Example: -200/30.4*45.6 = -300.
                        If mPERIODO.IsMesFin And .Item("51A").Total < 0 Then
                            .Item("51A").Total = (.Item("51A").Total / dias_proyecta_mes) * dias_trabajador_bimestre
                        End If

                        '--------[Si existe a Capturar la propiedad se trabaja como monto en efectivo]
                        If .Item("51").Capturado = True Then
                            .Item("51A").Total = 0
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                        End If

                        ' Checked after "51", so when both are captured, "51A" wins and "51" is
                        ' set to 0. A captured "51" with all captures at zero keeps its computed
                        ' value but clears "51A".
                        If .Item("51A").Capturado = True Then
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
                End With
            End With
        Catch ex As Exception
            ' The shown label differs from the method name, but the worker key identifies the
            ' failing employee. Totals written before the error remain.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Tax by sequence projection. It projects the month's PGR1 as this period's amount repeated
    ''' for every remaining payroll sequence plus what the month has already accumulated. It taxes
    ''' that target, subtracts the tax and credit already accumulated, and divides the remainder
    ''' evenly across the remaining sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim PGR1meta As Double

                        ' Counts the current sequence as remaining: with 4 sequences in the month
                        ' and current sequence 2, there are 3. A value of zero or less is forced
                        ' to 1 so the later divisions stay valid.
                        Dim secuenciasRestantes As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                        If secuenciasRestantes <= 0 Then secuenciasRestantes = 1

                        ' A captured PGR1 uses only Cap1, ignoring Cap2 and Cap3, and becomes the
                        ' target as given, without projection or accumulation.
                        If .Item("PGR1").Capturado = True Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            PGR1meta = .Item("PGR1").Total
                        Else
                            ' Worked example: current PGR1 5000, 3 remaining sequences and 5000
                            ' accumulated give a target of 20000.
                            PGR1meta = (.Item("PGR1").Total * secuenciasRestantes) + mANUALES.Item("PGR1").AcumuladoMensual
                        End If

                        ' The check uses the Total after any capture. A captured Cap1 of 0
                        ' therefore zeroes tax, credit and subsidy.
                        If .Item("PGR1").Total > 0 Then

                            Dim mTablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1meta)
                            Dim mTablaSubsidios As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1meta)
                            Dim mTablaCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1meta)

                            '-----------[Para Impuesto (calculo)]-----------------
                            If .Item("IMP1").Capturado Then
                                '-- tiene el monto fijo acordado por el trabajador---
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            Else
                                Dim LimiteInferior As Double = mTablaImpuestos.LimiteInferior
                                Dim LI As Double

                                Dim CuotaFija As Double = mTablaImpuestos.CuotaFija
                                Dim Excedente As Double = mTablaImpuestos.Excedente / 100
                                ' Same formula as the day-based variant, applied to the target:
                                ' the excess over the lower limit times the percentage, plus the
                                ' fixed fee. The tax already accumulated this month is then
                                ' subtracted.
                                Dim Impuesto As Double = (PGR1meta - LimiteInferior) * Excedente + CuotaFija

                                '-----********[MENSUALIZAR ACUMULADO]-----------

                                .Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual

                            End If
                            '-----------[Para Credito (calculo)]------------------
                            If .Item("CRED").Capturado = True Then
                                '-- tiene el monto fijo acordado por el trabajador---
                                .Item("CRED").Total = .Item("CRED").Cap1
                            Else
                                Dim CuotaFijaCrEd As Double = mTablaCredito.CuotaFija

                                '-----********[MENSUALIZAR ACUMULADO]-----------

                                .Item("CRED").Total = CuotaFijaCrEd - mANUALES.Item("CRED").AcumuladoMensual

                            End If

                            ' Spreads what is left over the remaining sequences. Example: tax 3000
                            ' with 700 accumulated and 3 sequences left gives 2300/3 = 766.67 now.
                            ' Captured IMP1 and CRED amounts are divided here as well.
                            .Item("IMP1").Total = .Item("IMP1").Total / secuenciasRestantes
                            .Item("CRED").Total = .Item("CRED").Total / secuenciasRestantes

                        Else

                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("SUBS").Total = 0

                        End If


                        ' A positive net goes to "51" and a negative one to "51A". A net of
                        ' exactly zero leaves both with their previous totals.
                        Dim NetoIspt As Double = .Item("IMP1").Total - .Item("CRED").Total

                        If NetoIspt > 0 Then
                            .Item("51").Total = NetoIspt
                            .Item("51A").Total = 0
                        ElseIf NetoIspt < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = NetoIspt
                        End If

                        '--------[Si existe a Capturar la propiedad se trabaja como monto en efectivo]
                        If .Item("51").Capturado = True Then
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                            .Item("51A").Total = 0
                        End If

                        ' Evaluated after "51", so a captured "51A" takes precedence and sets "51"
                        ' to 0. With all captures at zero, "51A" keeps the computed value.
                        If .Item("51A").Capturado = True Then
                            If .Item("51A").Cap1 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap1
                            ElseIf .Item("51A").Cap2 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap2
                            ElseIf .Item("51A").Cap3 <> 0 Then
                                .Item("51A").Total = .Item("51A").Cap3
                            End If
                            .Item("51").Total = 0
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            ' The failing worker key is shown in the message. Concepts already written before the
            ' exception keep their new values.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

End Class
