' Payroll formulas for one worker that read and write concept entries (Total, Saldo, Exento,
' Gravado) in the passed concept collection, keyed by codes such as "51", "51A", "51B" and "IMP1".
' Many methods share one override pattern: the first non-zero of Cap1, Cap2, Cap3 replaces the
' computed Total, sometimes only when Capturado is set. Several methods write the same concept
' (51B, 51C, 51D and 51E each have more than one writer), so whichever runs last decides that
' Total. d_51F_IVA_RETENIDO_ derives its amount from whatever 51J Total holds when it runs.
' d_51x_REGLAMENTO_86_ can zero totals that d_51_ISPT_SA_ writes. Each method catches its own
' exceptions and shows a message box, so a failure leaves earlier writes in place.
#Region " IMPORTS "
Imports LORVAVEX.ESPIRIT.BaseDeDatos
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Works out the period's tax from PGR1. It projects taxable income to a 30.4166-day month,
    ''' looks up three tax tables by that monthly amount, and scales each monthly figure back by
    ''' DNOM. The net of tax minus subsidy and credit is then split between concept 51 (positive)
    ''' and 51A (zero or negative). The function assigns no return value; all results are left in
    ''' the concept collection.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISPT5363, ISPTSA, C, DNOMISRSUBS, DNOM, ISPT5_63, S, D, EXT, EXT2, SUBS, CRED As Double
        Dim TOTIMP5363 As Double
        Try

            Dim colCpto As CLS_COLLECTION_CONCEPTOS

            DNOMISRSUBS = gPARAMS02.DiasProyecta
            ' This value overrides the one just read and is the factor used in both directions: up
            ' to a month as amount / DNOM * 30.4166, and back to the period as monthly / 30.4166 *
            ' DNOM.
            DNOMISRSUBS = 30.4166

            'OJO SALARIO NORMAL////////////////////////////////////////////////////////
            colCpto = mCONCEPTOS

            ' Period days are DNOM plus DPEND. The same count divides the projection and
            ' multiplies every monthly result, so a period of 15 days gets 15/30.4166 of each
            ' monthly amount.
            DNOM = colCpto.Item("DNOM").Total + colCpto.Item("DPEND").Total
            ' Projects the period's taxable income to a month. Example: PGR1 = 1500 over DNOM = 15
            ' gives 1500 / 15 * 30.4166 = 3041.66. With DNOM = 0 the division gives Infinity or
            ' NaN, so D is set to 0 after the captures below.
            D = colCpto.Item("PGR1").Total / DNOM * DNOMISRSUBS


            ' A captured PGR1 value, taken in the order Cap1, Cap2, Cap3 (first non-zero),
            ' overwrites the collection's PGR1 Total itself. Later readers of PGR1 therefore see
            ' the captured amount, and D is recomputed from it. The Capturado flag is not checked
            ' here.
            If colCpto.Item("PGR1").Cap1 <> 0 Then
                colCpto.Item("PGR1").Total = colCpto.Item("PGR1").Cap1 : D = colCpto.Item("PGR1").Total / DNOM * DNOMISRSUBS
            ElseIf colCpto.Item("PGR1").Cap2 <> 0 Then
                colCpto.Item("PGR1").Total = colCpto.Item("PGR1").Cap2 : D = colCpto.Item("PGR1").Total / DNOM * DNOMISRSUBS
            ElseIf colCpto.Item("PGR1").Cap3 <> 0 Then
                colCpto.Item("PGR1").Total = colCpto.Item("PGR1").Cap3 : D = colCpto.Item("PGR1").Total / DNOM * DNOMISRSUBS
            End If
            ' With zero days D becomes 0, the tables are looked up for 0, and every amount scaled
            ' by "* DNOM" below comes out 0 unless a capture replaces it.
            If DNOM = 0 Then D = 0


            Dim TablaFactorExce As CLS_TABLAS_IMPUESTOS
            ' All three lookups use the same monthly base D. The first table supplies lower limit,
            ' fixed fee and excess percent for the tax. The second supplies them for the subsidy.
            ' Only the fixed fee of the third is used, as the credit.
            TablaFactorExce = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(D)

            Dim TablaFactorExce2 As CLS_TABLAS_IMPUESTOS
            TablaFactorExce2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(D)

            Dim TablaFactorExce3 As CLS_TABLAS_IMPUESTOS
            TablaFactorExce3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(D)

            ISPT5363 = TablaFactorExce.LimiteInferior 'LIMITE INFERIOR
            C = TablaFactorExce.CuotaFija 'CUOTA FIJA 
            EXT = TablaFactorExce.Excedente / 100 'EXCEDENTE 

            ' Example: D = 3041.66 on a row with lower limit 2000, fixed fee 100 and excess 10
            ' (EXT 0.10) gives (3041.66 - 2000) * 0.10 + 100 = 204.17 a month.
            TOTIMP5363 = (D - ISPT5363) * EXT + C

            ' Continuing the example with DNOM = 15: 204.17 / 30.4166 * 15 is about 100.68 for the
            ' period.
            colCpto.Item("IMP1").Total = TOTIMP5363 / DNOMISRSUBS * DNOM

            ' Unlike PGR1 and CRED, the IMP1 override applies only when Capturado is set. Without
            ' the flag, stored Cap values are ignored and the table result stays.
            If colCpto.Item("IMP1").Capturado = True Then
                If colCpto.Item("IMP1").Cap1 <> 0 Then
                    colCpto.Item("IMP1").Total = colCpto.Item("IMP1").Cap1

                ElseIf colCpto.Item("IMP1").Cap2 <> 0 Then

                    colCpto.Item("IMP1").Total = colCpto.Item("IMP1").Cap2

                ElseIf colCpto.Item("IMP1").Cap3 <> 0 Then

                    colCpto.Item("IMP1").Total = colCpto.Item("IMP1").Cap3


                End If
            End If


            ISPT5_63 = TablaFactorExce2.LimiteInferior 'LIMITE INFERIOR
            S = TablaFactorExce2.CuotaFija 'CUOTA FIJA
            EXT2 = TablaFactorExce2.Excedente / 100 'EXCEDENTE 


            ' The excess over the subsidy table's lower limit is multiplied by both the tax rate
            ' EXT and the subsidy rate EXT2 before the fixed fee S is added. The result is then
            ' scaled by FactorSubcidio; SUBS stays a monthly figure at this point.
            SUBS = ((D - ISPT5_63) * EXT * EXT2 + S) * gPARAMS02.FactorSubcidio
            colCpto.Item("SUBS").Total = SUBS / DNOMISRSUBS * DNOM
            ' SUBN is the same monthly table amount minus SUBS, i.e. the share the factor leaves
            ' out, scaled to the period. Example: a monthly amount of 100 with factor 0.6 gives
            ' SUBS 60 and SUBN 40 before scaling.
            colCpto.Item("SUBN").Total = ((D - ISPT5_63) * EXT * EXT2 + S - SUBS) / DNOMISRSUBS * DNOM
            ' The credit is only the third table's fixed fee, prorated as CRED / 30.4166 * DNOM.
            ' The Cap override below does not depend on Capturado.
            CRED = TablaFactorExce3.CuotaFija
            colCpto.Item("CRED").Total = CRED / DNOMISRSUBS * DNOM



            If colCpto.Item("CRED").Cap1 <> 0 Then
                colCpto.Item("CRED").Total = colCpto.Item("CRED").Cap1

            ElseIf colCpto.Item("CRED").Cap2 <> 0 Then

                colCpto.Item("CRED").Total = colCpto.Item("CRED").Cap2

            ElseIf colCpto.Item("CRED").Cap3 <> 0 Then

                colCpto.Item("CRED").Total = colCpto.Item("CRED").Cap3

            End If


            ' The net uses the Totals after all overrides, so captured IMP1 or CRED values feed
            ' straight in. Example: IMP1 100.68, SUBS 20 and CRED 90 give -9.32, so 51 = 0 and 51A
            ' = -9.32.
            ISPTSA = colCpto.Item("IMP1").Total - (colCpto.Item("SUBS").Total + colCpto.Item("CRED").Total)


            ' An exact zero takes the Else branch and leaves both 51 and 51A at 0.
            If ISPTSA > 0 Then
                colCpto.Item("51").Total = ISPTSA
                colCpto.Item("51A").Total = 0

            Else
                colCpto.Item("51").Total = 0
                colCpto.Item("51A").Total = ISPTSA


            End If


            ' The 51 override requires Capturado, while the 51A override that follows does not.
            ' With captures, both concepts can end non-zero.
            If colCpto.Item("51").Capturado Then
                If colCpto.Item("51").Cap1 <> 0 Then
                    colCpto.Item("51").Total = colCpto.Item("51").Cap1

                ElseIf colCpto.Item("51").Cap2 <> 0 Then

                    colCpto.Item("51").Total = colCpto.Item("51").Cap2

                ElseIf colCpto.Item("51").Cap3 <> 0 Then

                    colCpto.Item("51").Total = colCpto.Item("51").Cap3

                End If

            End If

            If colCpto.Item("51A").Cap1 <> 0 Then
                colCpto.Item("51A").Total = colCpto.Item("51A").Cap1

            ElseIf colCpto.Item("51A").Cap2 <> 0 Then

                colCpto.Item("51A").Total = colCpto.Item("51A").Cap2

            ElseIf colCpto.Item("51A").Cap3 <> 0 Then

                colCpto.Item("51A").Total = colCpto.Item("51A").Cap3

            End If


        Catch ex As Exception
            ' An exception skips every remaining step. Concepts already written keep their new
            ' Totals, and the message carries the worker's trimmed Clave.
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' For concepts 30, 21 and 29 marked Reglamento 86, spreads the taxable amount over a 30-day
    ''' month and takes the extra ISPT this adds to the plain monthly salary. It turns that extra
    ''' into a rate and applies the rate to the whole amount. The three results are summed into 51B,
    ''' which is cleared to no less than 0.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim BASE As Double
            Dim COLECCION_112 As CLS_COLLECTION_CONCEPTOS
            Dim DIAS As Integer
            Dim base34 As Double
            Dim base23 As Double
            Dim impuesto21 As Double
            Dim impuesto29 As Double
            Dim impuesto51B As Double
            Dim impuesto_base34 As New CLS_IMPUESTOS
            Dim impuesto_BASE_51B As New CLS_IMPUESTOS
            Dim impuesto_BASE23 As New CLS_IMPUESTOS
            Dim base29 As Double
            Dim base29Sin As Double
            Dim tasa_reglamento21 As Double
            Dim Tasa_reglamento29 As Double
            Dim tasa_reglamento51B As Double
            Dim base34_361365 As Double
            Dim base23_361365 As Double
            Dim base_DESPENSA As Double
            Dim base_PTU As Double
            Dim base_aguinaldo As Double
            Dim Diferencia As Double


            COLECCION_112 = mCONCEPTOS
            impuesto29 = 0
            impuesto51B = 0
            impuesto21 = 0
            DIAS = 30
            ' The base month is fixed at 30 days of SueldoDiario, whatever the period's real month
            ' length.
            BASE = mTRABAJADOR.SueldoDiario * DIAS

            ' Baseline ISPT on salary alone. Each branch below subtracts this object's ISPT from
            ' the ISPT on salary plus the prorated extra.
            impuesto_base34.CalculoReglamento113_(BASE)

            ' 51B priority: a captured 51B takes its Cap1. Otherwise a captured 51D with Cap3 = 1
            ' takes 51D Cap1. A captured 51D with any other Cap3 leaves 0, and only an uncaptured
            ' 51D reaches the computation.
            If COLECCION_112.Item("30").Reglamento = 86 Then
                If COLECCION_112.Item("51B").Capturado Then
                    impuesto51B = COLECCION_112.Item("51B").Cap1
                Else
                    If COLECCION_112.Item("51D").Capturado = True Then
                        If COLECCION_112.Item("51D").Cap3 = 1 Then
                            impuesto51B = COLECCION_112.Item("51D").Cap1
                        End If

                    Else

                        'DIAS A APLICAR 365
                        base34 = (COLECCION_112.Item("30").Total) - COLECCION_112.Item("EX30").Total
                        ' Example: 30 Total 3650 and EX30 365 give base34 = 3285 and a monthly
                        ' share of 3285 / 365 * 30 = 270. If ISPT on BASE + 270 is 40 more than on
                        ' BASE, the rate is 40 / 270 and impuesto51B = 3285 * 40 / 270 = 486.67.
                        base34_361365 = base34 / 365 * DIAS
                        'sumo a la base mensual para sacar el isr nuevo y restar al calculado
                        base_DESPENSA = BASE + base34_361365
                        impuesto_BASE_51B.CalculoReglamento113_(base_DESPENSA)


                        Diferencia = impuesto_BASE_51B.ISPT - impuesto_base34.ISPT

                        ' Guards the rate division when the taxable amount (total minus exempt) is
                        ' 0.
                        If base34_361365 <> 0 Then
                            tasa_reglamento51B = Diferencia / base34_361365
                            'calculo el impuesto

                            impuesto51B = (base34) * tasa_reglamento51B
                        Else
                            impuesto51B = 0
                        End If

                    End If

                End If

            Else
                impuesto51B = 0
            End If



            If COLECCION_112.Item("21").Reglamento = 86 Then
                ' Same proration as concept 30, using the 21 total less EX21.
                base23 = (COLECCION_112.Item("21").Total) - COLECCION_112.Item("EX21").Total
                base23_361365 = base23 / 365 * DIAS
                'sumo a la base mensual para sacar el isr nuevo y restar al calculado
                base_PTU = BASE + base23_361365
                impuesto_BASE23.CalculoReglamento113_(base_PTU)


                Diferencia = impuesto_BASE23.ISPT - impuesto_base34.ISPT

                If base23_361365 <> 0 Then
                    tasa_reglamento21 = Diferencia / base23_361365
                    'calculo el impuesto

                    impuesto21 = (base23) * tasa_reglamento21
                Else
                    impuesto21 = 0
                End If
            Else
                impuesto21 = 0
            End If


            ' Concept 29 takes its full Total with no exempt part subtracted. It reuses the
            ' impuesto_BASE23 object, whose ISPT from the 21 step is no longer read by then.
            If COLECCION_112.Item("29").Reglamento = 86 Then
                base29Sin = COLECCION_112.Item("29").Total
                base29 = base29Sin / 365 * DIAS
                base_aguinaldo = BASE + base29
                impuesto_BASE23.CalculoReglamento113_(base_aguinaldo)

                Diferencia = impuesto_BASE23.ISPT - impuesto_base34.ISPT

                If base29 <> 0 Then
                    Tasa_reglamento29 = Diferencia / base29
                    'calculo el impuesto

                    impuesto29 = base29Sin * Tasa_reglamento29

                Else
                    impuesto29 = 0
                End If


            Else
                impuesto29 = 0
            End If


            ' A captured 51B takes Cap1 even if it is 0. Otherwise the sum of the three amounts is
            ' clamped so that a negative result becomes 0.
            If COLECCION_112.Item("51B").Capturado Then
                COLECCION_112.Item("51B").Total = COLECCION_112.Item("51B").Cap1
            Else

                COLECCION_112.Item("51B").Total = impuesto51B + impuesto21 + impuesto29
                If COLECCION_112.Item("51B").Total < 0 Then COLECCION_112.Item("51B").Total = 0
            End If

            ' In a period flagged IsEspecial but not IsEspecial2, this clears the ordinary tax
            ' results 51A, 51, IMP1 and CRED. That affects values from d_51_ISPT_SA_ only if that
            ' method ran first.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                COLECCION_112.Item("51A").Total = 0
                COLECCION_112.Item("51").Total = 0
                COLECCION_112.Item("IMP1").Total = 0
                COLECCION_112.Item("CRED").Total = 0


            End If

        Catch ex As Exception
            ' Errors stop the remaining steps without rethrowing; 51B may already hold its new
            ' Total.
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C. If it is captured, 51C takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if
    ''' all are zero. Otherwise a rate is taken as ISPT on a full month of daily salary divided by
    ''' that monthly gross, and applied to the PGR3 total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim CONCEPTO51xx As CLS_CONCEPTO


            Dim PERCEPCIONES_GRAVADOS3 As Double
            Dim DIAS As Integer
            Dim porcentaje_regla79 As Double = 0
            Dim brutoMesSC As Double
            Dim importeCPTO51xx As Double
            Dim impuesto_61365 As New CLS_IMPUESTOS

            CONCEPTO51xx = mCONCEPTOS.Item("51C")
            ' Here, unlike the Reglamento 86 method, all three captures are tried and an all-zero
            ' capture forces 0 rather than keeping the prior Total.
            If CONCEPTO51xx.Capturado Then
                'pagina 5  si es 3 prioridad 1 y 2 y 3 captura
                If CONCEPTO51xx.Cap1 <> 0 Then
                    CONCEPTO51xx.Total = CONCEPTO51xx.Cap1
                ElseIf CONCEPTO51xx.Cap2 <> 0 Then
                    CONCEPTO51xx.Total = CONCEPTO51xx.Cap2
                ElseIf CONCEPTO51xx.Cap3 <> 0 Then
                    CONCEPTO51xx.Total = CONCEPTO51xx.Cap3
                Else
                    CONCEPTO51xx.Total = 0
                End If
            Else

                'pagina 6 para todas las demas periodicidades
                'el impuesto 51xx 
                'calculado indiviual
                'necesito el gravado de 51 en sin usar 30
                DIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The month length comes from the period's FechaInicial, so a February start in a
                ' non-leap year uses 28 days. Example: SueldoDiario 200 over 31 days gives 6200.
                brutoMesSC = mTRABAJADOR.SueldoDiario * DIAS

                ' If ISPT here is 620 on 6200, the rate is 0.10, and a PGR3 of 3000 gives 300 for
                ' 51C. With SueldoDiario = 0, the rate is a Double division by zero, giving NaN or
                ' Infinity, which flows into 51C Total.
                impuesto_61365.CalculoReglamento113_(brutoMesSC)

                'pagina 6 porcentaje
                'total percepciones gravados para la tasa de 51XX
                porcentaje_regla79 = impuesto_61365.ISPT / brutoMesSC

                'percepciones gravadas del mes
                PERCEPCIONES_GRAVADOS3 = mCONCEPTOS.Item("PGR3").Total

                'pagina 6
                'el impuesto 51xx 79 de la regla 79 viene a ser = '% reglamento 79 * remuneracion gravada
                importeCPTO51xx = PERCEPCIONES_GRAVADOS3 * porcentaje_regla79

                CONCEPTO51xx.Total = importeCPTO51xx
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

#Region "AJUSTES ISPT"

    ''' <summary>
    ''' Acts only on a captured 51D: with Cap3 = 0 the Total is Cap1, and with any other Cap3 it
    ''' becomes the marker amount 0.01. An uncaptured 51D keeps its Total. d_51x_REGLAMENTO_86_
    ''' separately reads a 51D with Cap3 = 1 to take its Cap1.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Concepto As CLS_CONCEPTO
            Concepto = mCONCEPTOS.Item("51D")
            If Concepto.Capturado Then
                If Concepto.Cap3 = 0 Then
                    Concepto.Total = Concepto.Cap1
                Else
                    Concepto.Total = 0.01
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 replaces the 51B Total, without checking
    ''' Capturado. When all three are 0, the existing Total is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS
            col_cto = mCONCEPTOS
            If col_cto.Item("51B").Cap1 <> 0 Then
                col_cto.Item("51B").Total = col_cto.Item("51B").Cap1

            ElseIf col_cto.Item("51B").Cap2 <> 0 Then

                col_cto.Item("51B").Total = col_cto.Item("51B").Cap2

            ElseIf col_cto.Item("51B").Cap3 <> 0 Then

                col_cto.Item("51B").Total = col_cto.Item("51B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured 51C uses Cap1 and ignores Cap2 and Cap3. Otherwise each balance entry keyed "51C"
    ''' adds to the existing Total and Saldo, which are not reset first, so repeated calls or
    ''' several matching entries accumulate.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try
            '
            ' AJUSTE CREDITO   51C
            ' REGLAS :
            ' 1.- EL AJUSTE SE TOMA DE LA CAPTURA MANUAL SI VIENE DEFINIDO
            ' 2.- EL AJUSTE SE TOMA DE LAS TABLAS DE ACUMULADOS

            Dim mSALDO_DIFERENCIA As Double

            If mCONCEPTOS.Item("51C").Capturado Then

                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then

                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1

                Else

                    mCONCEPTOS.Item("51C").Total = 0

                End If


            Else
                ' With no balance collection, an uncaptured 51C keeps whatever Total it already
                ' had.
                If Not mSALDOS Is Nothing Then
                    'REGLA 2
                    For Each mACUMULADO As CLS_SALDOS In mSALDOS
                        If mACUMULADO.ClaveConcepto = "51C" Then
                            ' SI EL SALDO DEL ACUMULADO ES MAYOR QUE EL DESCUENTO APLICADO EN EL MES
                            ' SE ASIGNA EL IMPORTE DEL DESCUENTO APLICADO
                            ' EN OTRO CASO EN SALDO DIFERENCIA = SALDO MENOS EL DESCUENTO
                            ' SI ES MAYOR DE CERO SE ASIGNA EL SALDO 
                            ' EN OTRO CASO CERO
                            mSALDO_DIFERENCIA = mACUMULADO.Saldo - mACUMULADO.Descuento
                            With mCONCEPTOS.Item("51C")
                                ' Example: Saldo 500 and Descuento 200 give a difference of 300,
                                ' so Total gains 200 and Saldo gains 300. Saldo 150 and Descuento
                                ' 200 give -50, so Total gains 150 and Saldo gains 0. A difference
                                ' of exactly 0 adds Saldo, which then equals Descuento.
                                .Total += IIf(mSALDO_DIFERENCIA > 0, mACUMULADO.Descuento, mACUMULADO.Saldo)
                                mCONCEPTOS.Item("51C").Saldo += IIf(mSALDO_DIFERENCIA > 0, mSALDO_DIFERENCIA, 0)
                            End With
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture priority as the 51B adjustment: the first non-zero of Cap1, Cap2 and Cap3 wins
    ''' regardless of Capturado, and all-zero captures keep the prior Total.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS


            col_cto = mCONCEPTOS
            If col_cto.Item("51E").Cap1 <> 0 Then
                col_cto.Item("51E").Total = col_cto.Item("51E").Cap1
            ElseIf col_cto.Item("51E").Cap2 <> 0 Then
                col_cto.Item("51E").Total = col_cto.Item("51E").Cap2
            ElseIf col_cto.Item("51E").Cap3 <> 0 Then
                col_cto.Item("51E").Total = col_cto.Item("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

#End Region

#Region "NOTA SEP"


    ''' <summary>
    ''' A captured 51B takes Cap1, even if zero, and replaces any total set by other 51B writers
    ''' before it. Exento and Gravado are cleared whether or not there is a capture.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS


            col_cto = mCONCEPTOS

            If col_cto.Item("51B").Capturado Then
                col_cto.Item("51B").Total = col_cto.Item("51B").Cap1
            End If

            'para que no afecte al recibo lo pongo en 0
            col_cto.Item("51B").Exento = 0
            col_cto.Item("51B").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Same pattern for 51C. Because d_51xx_REGLAMENTO_79_ and d_51C_AJUSTE_CREDITO_ also set 51C
    ''' Total, the call order decides which value remains.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS


            col_cto = mCONCEPTOS

            If col_cto.Item("51C").Capturado Then
                col_cto.Item("51C").Total = col_cto.Item("51C").Cap1
            End If

            'para que no afecte al recibo lo pongo en 0
            col_cto.Item("51C").Exento = 0
            col_cto.Item("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)

        End Try

    End Function

    'pag20 ajuste anual
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Same capture-then-clear pattern for 51D. An uncaptured 51D keeps its Total; only Exento
        ' and Gravado are zeroed.
        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS

            col_cto = mCONCEPTOS

            If col_cto.Item("51D").Capturado Then
                col_cto.Item("51D").Total = col_cto.Item("51D").Cap1
            End If

            'para que no afecte al recibo lo pongo en 0
            col_cto.Item("51D").Exento = 0
            col_cto.Item("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same capture-then-clear pattern for 51E. Its Cap1 overrides whatever
    ''' d_51E_ComplementoSubsidioEmpleo set if this method runs later.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                               , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS

            col_cto = mCONCEPTOS

            If col_cto.Item("51E").Capturado Then
                col_cto.Item("51E").Total = col_cto.Item("51E").Cap1
            End If

            'para que no afecte al recibo lo pongo en 0
            col_cto.Item("51E").Exento = 0
            col_cto.Item("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)

        End Try

    End Function

    'cfdi hoja 13
    ' honorarios
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim colCpto As CLS_COLLECTION_CONCEPTOS
            Dim DNOM, DNOM2, DIVISOR As Double 'numero de dias laborados del periodo contenido en la nomina.
            Dim base, [IS] As Double
            colCpto = mCONCEPTOS

            ' The tax is a flat 10% of the 01A total, with no capture check. Example: 01A = 5000
            ' gives 51G = 500, and a negative base gives a negative tax.
            base = colCpto.Item("01A").Total
            'ajuste 01/02/2013
            'calculo del impuesto art.139
            [IS] = base * 0.1

            'el impuesto se le asigna al concepto
            colCpto.Item("51G").Total = [IS]

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    'hoja 13.1
    ' ret_honora a asimilables
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same capture-then-clear pattern for 51H.
        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS


            col_cto = mCONCEPTOS
            If col_cto.Item("51H").Capturado Then
                col_cto.Item("51H").Total = col_cto.Item("51H").Cap1
            End If

            'para que no afecte al recibo lo pongo en 0
            col_cto.Item("51H").Exento = 0
            col_cto.Item("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)

        End Try

    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                     , ByVal mPERIODO As CLS_PERIODO _
                                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Same capture-then-clear pattern for 51I.
        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS


            col_cto = mCONCEPTOS
            If col_cto.Item("51I").Capturado Then
                col_cto.Item("51I").Total = col_cto.Item("51I").Cap1
            End If

            'para que no afecte al recibo lo pongo en 0
            col_cto.Item("51I").Exento = 0
            col_cto.Item("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)

        End Try

    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS


            col_cto = mCONCEPTOS


            'si tiene captura ocupa la captura
            If col_cto.Item("51J").Capturado Then
                col_cto.Item("51J").Total = col_cto.Item("51J").Cap1
            Else ' si no tiene captura aplica el proceso
                ' Without a capture, 51J is 16% of 01A with the sign flipped. Example: 01A = 5000
                ' gives -800.
                col_cto.Item("51J").Total = col_cto.Item("01A").Total * 0.16 * -1
            End If

            'para que no afecte al recibo lo pongo en 0
            col_cto.Item("51J").Exento = 0
            col_cto.Item("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)

        End Try

    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                      , ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim col_cto As CLS_COLLECTION_CONCEPTOS


            col_cto = mCONCEPTOS

            'si tiene captura ocupa la captura
            If col_cto.Item("51F").Capturado Then
                col_cto.Item("51F").Total = col_cto.Item("51F").Cap1
            Else ' si no tiene captura aplica el proceso
                ' Flips the sign back and takes two thirds of 51J. Example: 51J = -800 gives 51F =
                ' 533.33. If 51J has not been set yet, its current Total, whatever it holds, is
                ' used.
                col_cto.Item("51F").Total = col_cto.Item("51J").Total / 3 * 2 * -1
            End If

            'para que no afecte al recibo lo pongo en 0
            col_cto.Item("51F").Exento = 0
            col_cto.Item("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)

        End Try
    End Function

#End Region



End Class
