' Computes payroll withholding-tax concepts for one worker and period by reading and overwriting
' the Total of entries in a concept collection keyed by short codes such as PGR1, IMP1, CRED, 51,
' 51A, 51B, 51C and 51D. The collection passed in is the only state the methods share: Totals
' written by one method are what the others read or override, so the results depend on the order
' in which the caller runs them. Tax is taken from a named table, from bracket tables 113 and 115
' prorated over the days worked in the month, or as a marginal or average rate measured through
' CLS_IMPUESTOS. Captured values Cap1 to Cap3 override computed Totals. Every failure is shown in
' a message box instead of being rethrown, and no method sets a return value.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.RULES
Imports LORVAVEX.ESPIRIT.CALCULO.BASE

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Writes into 51B the tax on concepts 31, 31C, 04A and 28 when their Reglamento is 86, using a
    ''' marginal rate. Each amount is spread as a monthly share, the tax on the salary plus that
    ''' share is compared with the tax on the salary alone, and the resulting rate per peso is
    ''' applied to the whole amount. Example: SueldoDiario 100 in a 30-day month gives 3000; an
    ''' amount of 3650 adds 304; if the tax rises by 30.40, the factor is 0.1 and 365 is charged.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERCEPCIONES As Double
        Dim vREPARTO As Double
        Dim FactorCalculoISPT As Double
        Dim CalculoISPT As Double
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_DEL_MES As Integer
        Dim CalculoConceptoGratificacion31 As Double
        Dim CalculoConceptoGratificacion33C As Double
        Dim CalculoConceptoGratificacion04A As Double
        Dim CalculoConceptoGratificacion28 As Double
        Dim cGRATIFICACION31 As Double
        Dim cGRATIFICACION31EX As Double
        Dim cGRATIFICACION33c As Double
        Dim cGRATIFICACION04a As Double
        Dim cGRATIFICACION28 As Double
        Dim DIAS2 As Double
        Dim PERCEPCIONES2 As Double

        ' para calculo de ispt de las gratificaciones
        Dim mISPT_ANTES As New CLS_IMPUESTOS
        Dim mISPT_DESPUES As New CLS_IMPUESTOS
        Dim mISPT_DESPUES_33C As New CLS_IMPUESTOS

        Try
            cCONCEPTOS = mCONCEPTOS


            ' The base month length comes from the calendar month of FechaInicial, so February
            ' gives 28 or 29 days and a smaller base salary than a 31-day month.
            DIAS_DEL_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            PERCEPCIONES = mTRABAJADOR.SueldoDiario * DIAS_DEL_MES

            ' This is the tax on the salary alone. Every branch below subtracts this same
            ' baseline, so it must be computed before any concept is processed.
            mISPT_ANTES.CalculoReglamento113_(PERCEPCIONES)


            'GRATIFICACION 31
            If cCONCEPTOS("31").Reglamento = 86 Then
                ' The taxable part of concept 31 is its total, less the exempt EX31 part, plus
                ' 31A.
                cGRATIFICACION31 = cCONCEPTOS("31").Total - cCONCEPTOS("EX31").Total + cCONCEPTOS("31A").Total
                ' Converts the annual amount to a monthly share by dividing by 365 days and
                ' multiplying by an average month of 30.4 days, so 3650 becomes 304.
                DIAS2 = cGRATIFICACION31 / 365 * 30.4
                PERCEPCIONES2 = PERCEPCIONES + DIAS2

                mISPT_DESPUES.CalculoReglamento113_(PERCEPCIONES2)
                ' The same mISPT_DESPUES instance is recalculated in each branch, so its ISPT
                ' reflects only the concept currently being handled.
                CalculoISPT = mISPT_DESPUES.ISPT - mISPT_ANTES.ISPT

                ' A zero share means a zero amount, which gets zero tax instead of a division by
                ' zero.
                If Not DIAS2 = 0 Then
                    FactorCalculoISPT = CalculoISPT / DIAS2
                    CalculoConceptoGratificacion31 = cGRATIFICACION31 * FactorCalculoISPT
                Else
                    CalculoConceptoGratificacion31 = 0
                End If

            Else
                CalculoConceptoGratificacion31 = 0
            End If

            'PAGO POR SEPARACION 33C
            If cCONCEPTOS("31C").Reglamento = 86 Then
                cGRATIFICACION33c = cCONCEPTOS("31C").Total
                DIAS2 = cGRATIFICACION33c / 365 * 30.4
                PERCEPCIONES2 = PERCEPCIONES + DIAS2

                mISPT_DESPUES.CalculoReglamento113_(PERCEPCIONES2)
                CalculoISPT = mISPT_DESPUES.ISPT - mISPT_ANTES.ISPT

                If Not DIAS2 = 0 Then
                    FactorCalculoISPT = CalculoISPT / DIAS2
                    CalculoConceptoGratificacion33C = cGRATIFICACION33c * FactorCalculoISPT
                Else
                    CalculoConceptoGratificacion33C = 0
                End If
            Else
                CalculoConceptoGratificacion33C = 0
            End If


            'PAGO POR SEPARACION 04A
            If cCONCEPTOS("04A").Reglamento = 86 Then
                cGRATIFICACION04a = cCONCEPTOS("04A").Total
                DIAS2 = cGRATIFICACION04a / 365 * 30.4
                PERCEPCIONES2 = PERCEPCIONES + DIAS2

                mISPT_DESPUES.CalculoReglamento113_(PERCEPCIONES2)
                CalculoISPT = mISPT_DESPUES.ISPT - mISPT_ANTES.ISPT

                If Not DIAS2 = 0 Then
                    FactorCalculoISPT = CalculoISPT / DIAS2
                    CalculoConceptoGratificacion04A = cGRATIFICACION04a * FactorCalculoISPT
                Else
                    CalculoConceptoGratificacion04A = 0
                End If
            Else
                CalculoConceptoGratificacion04A = 0
            End If

            'PRIMA DE ANTIGUEDAD 28
            If cCONCEPTOS("28").Reglamento = 86 Then
                cGRATIFICACION28 = cCONCEPTOS("28").Total
                DIAS2 = cGRATIFICACION28 / 365 * 30.4
                PERCEPCIONES2 = PERCEPCIONES + DIAS2

                mISPT_DESPUES.CalculoReglamento113_(PERCEPCIONES2)
                CalculoISPT = mISPT_DESPUES.ISPT - mISPT_ANTES.ISPT

                If Not DIAS2 = 0 Then
                    FactorCalculoISPT = CalculoISPT / DIAS2
                    CalculoConceptoGratificacion28 = cGRATIFICACION28 * FactorCalculoISPT
                Else
                    CalculoConceptoGratificacion28 = 0
                End If
            Else
                CalculoConceptoGratificacion28 = 0
            End If


            ' Overwrites 51B with the sum, and a concept not under Reglamento 86 adds zero. If any
            ' lookup above throws, the catch skips this line and 51B keeps its previous Total.
            cCONCEPTOS("51B").Total = CalculoConceptoGratificacion31 + CalculoConceptoGratificacion04A + CalculoConceptoGratificacion33C + CalculoConceptoGratificacion28
        Catch err As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Table-driven tax: the period's Tabla_Ispt name selects the table and PGR1 is the taxable
    ''' income. The net of tax minus subsidy is split between 51, when positive, and 51A, which
    ''' holds a negative net, and captured values take precedence.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERCEPCIONES As Double
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vIMPUESTO As Double
        Dim vIMPUESTO_ANUAL As Double
        Dim cPERIODO As CLS_PERIODO
        Dim vSUBSIDIO As Double
        Dim cTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            PERCEPCIONES = cCONCEPTOS.Item("PGR1").Total

            vIMPUESTO = 0
            vSUBSIDIO = 0

            ' Zero or negative income skips both table lookups, so IMP1 and CRED are written as
            ' zero.
            If PERCEPCIONES > 0 Then
                vIMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PERCEPCIONES)
                vSUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PERCEPCIONES)
            End If

            cCONCEPTOS("IMP1").Total = vIMPUESTO
            cCONCEPTOS("CRED").Total = vSUBSIDIO

            vIMPUESTO_ANUAL = cCONCEPTOS("IMP1").Total - cCONCEPTOS("CRED").Total
            ' A net of exactly zero matches neither branch, so 51 and 51A keep whatever Totals
            ' they held before this call.
            If vIMPUESTO_ANUAL > 0 Then
                cCONCEPTOS("51").Total = vIMPUESTO_ANUAL
                cCONCEPTOS("51A").Total = 0
            ElseIf vIMPUESTO_ANUAL < 0 Then
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("51A").Total = vIMPUESTO_ANUAL
            End If



            ' A captured 51 clears 51A and takes the first nonzero of Cap1, Cap2 and Cap3. If all
            ' three are zero, the computed 51 stays.
            If cCONCEPTOS("51").Capturado Then
                cCONCEPTOS("51A").Total = 0
                If cCONCEPTOS("51").Cap1 <> 0 Then
                    cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap1
                ElseIf cCONCEPTOS("51").Cap2 <> 0 Then
                    cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap2
                ElseIf cCONCEPTOS("51").Cap3 <> 0 Then
                    cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap3
                End If
            End If

            ' This block runs after the 51 block, so when both are captured this one wins: 51 ends
            ' at zero and 51A takes its captured value.
            If cCONCEPTOS("51A").Capturado Then
                cCONCEPTOS("51").Total = 0
                If cCONCEPTOS("51A").Cap1 <> 0 Then
                    cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap1
                ElseIf cCONCEPTOS("51A").Cap2 <> 0 Then
                    cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap2
                ElseIf cCONCEPTOS("51A").Cap3 <> 0 Then
                    cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap3
                End If
            End If

        Catch err As Exception
            ' The message includes the worker's Clave to identify the failing record.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & cTRABAJADOR.Clave.Trim & "): " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Monthly-projection tax: income for the days covered so far in the month is scaled to a
    ''' 30.4166-day month, taxed with bracket table 113 and given the subsidy from table 115. Both
    ''' are then converted back to the days covered, less what was already recorded earlier in the
    ''' same month. mANUALES must supply AcumuladoMensual for the day concepts, PGR1, IMP1 and CRED.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERCEPCIONES As Double
        Dim vIMPUESTO As Double
        Dim vSUBSIDIO As Double
        Dim vIMPUESTO_ANUAL As Double
        Dim BaseISPT As Double
        Dim DIAS As Double
        Dim DIAS_ACUMULADOS As Double
        Dim bACUMULADOS As DataTable
        Dim ISPT As Double
        Dim CUOTA As Double
        Dim TASA As Double
        Dim CREDITO As Double
        Dim PROCENTAJE_CREDITO As Double
        Dim ISPT_REAL As Double
        Dim mTABLA_IMPUESTOS As CLS_TABLAS_IMPUESTOS
        Dim mTABLA_IMPUESTOS_ANTERIOR As CLS_TABLAS_IMPUESTOS
        Dim mTABLA_SUBSIDIOS As CLS_TABLAS_IMPUESTOS

        Dim cANUALES As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO
        Dim cTRABAJADOR As CLS_TRABAJADORc = Nothing

        Dim ISPT_ACUMULADO As Double
        Dim CREDITO_ACUMULADO As Double

        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            cANUALES = mANUALES


            ' Days in this period are the sum of the DVIG, DVAC, DPEND and DPXP totals, and the
            ' next line adds the same concepts already accumulated this month.
            DIAS = cCONCEPTOS("DVIG").Total + cCONCEPTOS("DVAC").Total + cCONCEPTOS("DPEND").Total + cCONCEPTOS("DPXP").Total
            DIAS_ACUMULADOS = cANUALES("DVIG").AcumuladoMensual + cANUALES("DPEND").AcumuladoMensual + cANUALES("DVAC").AcumuladoMensual + cANUALES("DPXP").AcumuladoMensual


            ' In the first period of a month nothing accumulated is included, so only this period
            ' is projected. Example: with DIAS 15 and PGR1 6000, the monthly income is 6000 / 15 *
            ' 30.4166 = 12166.64.
            If cPERIODO.IsMesInicio Then
                If DIAS > 0 Then
                    PERCEPCIONES = cCONCEPTOS("PGR1").Total / DIAS * 30.4166
                Else
                    PERCEPCIONES = 0
                End If
            Else
                ' Later periods project the month to date: the income and days of earlier periods
                ' are added, so the bracket reflects the whole month so far.
                PERCEPCIONES = cCONCEPTOS("PGR1").Total + cANUALES("PGR1").AcumuladoMensual
                If Not (DIAS + DIAS_ACUMULADOS) = 0 Then
                    PERCEPCIONES = PERCEPCIONES / (DIAS + DIAS_ACUMULADOS)
                    PERCEPCIONES = PERCEPCIONES * 30.4166
                Else
                    PERCEPCIONES = 0
                End If
            End If

            ' A nonzero capture replaces PGR1 and recomputes the monthly income from this period's
            ' days alone, without the accumulated days or income.
            If cCONCEPTOS("PGR1").Cap1 <> 0 Then
                cCONCEPTOS("PGR1").Total = cCONCEPTOS("PGR1").Cap1
                PERCEPCIONES = cCONCEPTOS("PGR1").Total / DIAS * 30.4166
            ElseIf cCONCEPTOS("PGR1").Cap2 <> 0 Then
                cCONCEPTOS("PGR1").Total = cCONCEPTOS("PGR1").Cap2
                PERCEPCIONES = cCONCEPTOS("PGR1").Total / DIAS * 30.4166
            ElseIf cCONCEPTOS("PGR1").Cap3 <> 0 Then
                cCONCEPTOS("PGR1").Total = cCONCEPTOS("PGR1").Cap3
                PERCEPCIONES = cCONCEPTOS("PGR1").Total / DIAS * 30.4166
            End If

            ' Table 113 supplies the tax bracket and table 115 the subsidy for the projected
            ' monthly income.
            mTABLA_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PERCEPCIONES)
            mTABLA_IMPUESTOS_ANTERIOR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PERCEPCIONES)
            mTABLA_SUBSIDIOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PERCEPCIONES)

            BaseISPT = mTABLA_IMPUESTOS.LimiteInferior
            CUOTA = mTABLA_IMPUESTOS.CuotaFija
            TASA = mTABLA_IMPUESTOS.Excedente / 100
            ' Bracket formula: the excess over the lower limit times the marginal rate, plus the
            ' fixed quota. Example: income 10000, limit 8000, rate 20 and quota 500 give 2000 *
            ' 0.2 + 500 = 900.
            ISPT = (PERCEPCIONES - BaseISPT) * TASA + CUOTA


            ' Converts the monthly tax back to the days covered. With a monthly tax of 900, a
            ' first period of 15 days charges 900 / 30.4166 * 15 = 443.84. A second period of 15
            ' days computes 887.67 for 30 days, subtracts the 443.84 already accumulated and
            ' charges 443.83.
            If cPERIODO.IsMesInicio Then
                cCONCEPTOS("IMP1").Total = ISPT / 30.4166 * DIAS
            Else
                cCONCEPTOS("IMP1").Total = ISPT / 30.4166 * (DIAS + DIAS_ACUMULADOS) - cANUALES("IMP1").AcumuladoMensual
            End If

            cCONCEPTOS("SUBS").Total = 0

            ' The subsidy is the fixed quota of its bracket. It is prorated and reduced by the
            ' month's accumulated CRED in the same way as the tax.
            CREDITO = mTABLA_SUBSIDIOS.CuotaFija
            If cPERIODO.IsMesInicio Then
                cCONCEPTOS("CRED").Total = CREDITO / 30.4166 * DIAS
            Else
                cCONCEPTOS("CRED").Total = CREDITO / 30.4166 * (DIAS + DIAS_ACUMULADOS) - cANUALES("CRED").AcumuladoMensual
            End If


            ' This override applies a nonzero capture even when CRED is not flagged Capturado. It
            ' runs before the net is calculated, so it does affect 51 and 51A.
            If cCONCEPTOS("CRED").Cap1 <> 0 Then
                cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap1
            ElseIf cCONCEPTOS("CRED").Cap2 <> 0 Then
                cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap2
            ElseIf cCONCEPTOS("CRED").Cap3 <> 0 Then
                cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap3
            End If

            vIMPUESTO_ANUAL = cCONCEPTOS("IMP1").Total - cCONCEPTOS("CRED").Total

            ' Here a zero net falls into the Else branch, so 51A is set to zero instead of being
            ' left unchanged.
            If vIMPUESTO_ANUAL > 0 Then
                cCONCEPTOS("51").Total = vIMPUESTO_ANUAL
                cCONCEPTOS("51A").Total = 0
            Else
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("51A").Total = vIMPUESTO_ANUAL
            End If


            ' Each of 51, 51A, IMP1 and CRED takes its first nonzero capture, or zero when all
            ' three captures are zero. Here 51 and 51A do not clear each other.
            If cCONCEPTOS("51").Capturado Then
                If cCONCEPTOS("51").Cap1 <> 0 Then
                    cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap1
                ElseIf cCONCEPTOS("51").Cap2 <> 0 Then
                    cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap2
                ElseIf cCONCEPTOS("51").Cap3 <> 0 Then
                    cCONCEPTOS("51").Total = cCONCEPTOS("51").Cap3
                Else
                    cCONCEPTOS("51").Total = 0
                End If

            End If

            If cCONCEPTOS("51A").Capturado Then
                If cCONCEPTOS("51A").Cap1 <> 0 Then
                    cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap1
                ElseIf cCONCEPTOS("51A").Cap2 <> 0 Then
                    cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap2
                ElseIf cCONCEPTOS("51A").Cap3 <> 0 Then
                    cCONCEPTOS("51A").Total = cCONCEPTOS("51A").Cap3
                Else
                    cCONCEPTOS("51A").Total = 0
                End If
            End If

            ' These run after the net was split, so a captured IMP1 or CRED changes only its own
            ' Total and not 51 or 51A.
            If cCONCEPTOS("IMP1").Capturado Then
                If cCONCEPTOS("IMP1").Cap1 <> 0 Then
                    cCONCEPTOS("IMP1").Total = cCONCEPTOS("IMP1").Cap1
                ElseIf cCONCEPTOS("IMP1").Cap2 <> 0 Then
                    cCONCEPTOS("IMP1").Total = cCONCEPTOS("IMP1").Cap2
                ElseIf cCONCEPTOS("IMP1").Cap3 <> 0 Then
                    cCONCEPTOS("IMP1").Total = cCONCEPTOS("IMP1").Cap3
                Else
                    cCONCEPTOS("IMP1").Total = 0
                End If
            End If


            If cCONCEPTOS("CRED").Capturado Then
                If cCONCEPTOS("CRED").Cap1 <> 0 Then
                    cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap1
                ElseIf cCONCEPTOS("CRED").Cap2 <> 0 Then
                    cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap2
                ElseIf cCONCEPTOS("CRED").Cap3 <> 0 Then
                    cCONCEPTOS("CRED").Total = cCONCEPTOS("CRED").Cap3
                Else
                    cCONCEPTOS("CRED").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & cTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Marginal-rate tax for concepts 30 and 21 under Reglamento 86, written to 51B, using a fixed
    ''' 30-day month instead of the calendar month. A captured 51B or 51D supplies the concept-30
    ''' tax directly from Cap1 and skips the calculation. Example: SueldoDiario 200 gives 6000, and
    ''' a taxable amount of 7300 adds 7300 / 365 * 30 = 600 before the second tax calculation.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERCEPCIONES As Double
        Dim FactorCalculoISPT As Double
        Dim CalculoISPT As Double
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_DEL_MES As Integer
        Dim CalculoConceptoGratificacion30 As Double
        Dim cGRATIFICACION30 As Double
        Dim DIAS2 As Double
        Dim PERCEPCIONES2 As Double

        Dim CalculoConceptoGratificacion21 As Double
        Dim cGRATIFICACION21 As Double
        Dim DIAS21A As Double
        Dim PERCEPCIONES21A As Double


        ' para calculo de ispt de gratificacion 30
        Dim mISPT_ANTES As New CLS_IMPUESTOS
        Dim mISPT_DESPUES As New CLS_IMPUESTOS

        ' para calculo de ispt de gratificacion 21
        Dim mISPT_DESPUESa As New CLS_IMPUESTOS

        Try
            cCONCEPTOS = mCONCEPTOS

            '------------------------------------
            ' CALCULAMOS EL ISPT DE LA GRATIFICACION
            DIAS_DEL_MES = 30
            PERCEPCIONES = mTRABAJADOR.SueldoDiario * DIAS_DEL_MES
            mISPT_ANTES.CalculoReglamento113_(PERCEPCIONES)

            'GRATIFICACION  
            If cCONCEPTOS("30").Reglamento = 86 Then
                ' 51B is checked first, so a captured 51B takes precedence over a captured 51D.
                ' Only Cap1 is used, even when it is zero.
                If cCONCEPTOS("51B").Capturado Then

                    CalculoConceptoGratificacion30 = cCONCEPTOS("51B").Cap1
                ElseIf cCONCEPTOS("51D").Capturado Then
                    CalculoConceptoGratificacion30 = cCONCEPTOS("51D").Cap1
                Else

                    ' Only the part above the exempt EX30 amount is taxed.
                    cGRATIFICACION30 = (cCONCEPTOS("30").Total - cCONCEPTOS("EX30").Total)
                    DIAS2 = cGRATIFICACION30 / 365 * DIAS_DEL_MES
                    PERCEPCIONES2 = PERCEPCIONES + DIAS2
                    mISPT_DESPUES.CalculoReglamento113_(PERCEPCIONES2)

                    CalculoISPT = mISPT_DESPUES.ISPT - mISPT_ANTES.ISPT

                    If Not DIAS2 = 0 Then
                        FactorCalculoISPT = CalculoISPT / DIAS2

                        CalculoConceptoGratificacion30 = cGRATIFICACION30 * FactorCalculoISPT
                    Else
                        CalculoConceptoGratificacion30 = 0
                    End If
                End If

            Else
                CalculoConceptoGratificacion30 = 0
            End If

            '-----------------------------------
            ' CALCULAMOS EL ISPT DEL AGUINALDO TAMBIEN
            If cCONCEPTOS("21").Reglamento = 86 Then


                ' Concept 21 has its own CLS_IMPUESTOS instance but the same salary-only baseline,
                ' so its tax is measured on its own and not on top of concept 30.
                cGRATIFICACION21 = (cCONCEPTOS("21").Total - cCONCEPTOS("EX21").Total)
                DIAS21A = cGRATIFICACION21 / 365 * DIAS_DEL_MES
                PERCEPCIONES21A = PERCEPCIONES + DIAS21A
                mISPT_DESPUESa.CalculoReglamento113_(PERCEPCIONES21A)

                CalculoISPT = mISPT_DESPUESa.ISPT - mISPT_ANTES.ISPT

                If Not DIAS21A = 0 Then

                    FactorCalculoISPT = CalculoISPT / DIAS21A
                    CalculoConceptoGratificacion21 = cGRATIFICACION21 * FactorCalculoISPT
                Else

                    CalculoConceptoGratificacion21 = 0
                End If
            Else
                CalculoConceptoGratificacion21 = 0
            End If


            ' Overwrites 51B with both results. When 51B was captured, its Cap1 becomes the
            ' concept-30 part and the concept-21 tax is still added to it.
            cCONCEPTOS("51B").Total = CalculoConceptoGratificacion30 + CalculoConceptoGratificacion21

            ' In a period that is IsEspecial but not IsEspecial2, the regular tax concepts are
            ' cleared, so only 51B carries tax.
            If (mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2) Then
                cCONCEPTOS("51A").Total = 0
                cCONCEPTOS("51").Total = 0
                cCONCEPTOS("IMP1").Total = 0
                cCONCEPTOS("CRED").Total = 0
            End If

        Catch err As Exception
            MessageBox.Show("CLS_LORVADEX.d_51x_REGLAMENTO_142_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Average-rate tax for PGR3, written to 51C: the tax on a full calendar month of salary
    ''' divided by that salary gives an effective rate, which is applied to PGR3. Example: a salary
    ''' of 3000 with a tax of 300 gives 0.1, so a PGR3 of 1000 yields 100. It takes a CLS_TRABAJADOR
    ''' where the other methods take a CLS_TRABAJADORc.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERCEPCIONES As Double
        Dim FactorCalculoISPT As Double = 0
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_DEL_MES As Integer
        Dim CalculoConceptoGratificacion30 As Double
        Dim cGRATIFICACION30 As Double
        Dim mISPT_ANTES As New CLS_IMPUESTOS

        Try
            cCONCEPTOS = mCONCEPTOS


            DIAS_DEL_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            PERCEPCIONES = mTRABAJADOR.SueldoDiario * DIAS_DEL_MES

            mISPT_ANTES.CalculoReglamento113_(PERCEPCIONES)
            ' With a zero SueldoDiario, PERCEPCIONES is zero and this Double division does not
            ' raise an exception. It gives NaN or infinity, which then reaches 51C.
            FactorCalculoISPT = mISPT_ANTES.ISPT / PERCEPCIONES

            cGRATIFICACION30 = cCONCEPTOS("PGR3").Total
            CalculoConceptoGratificacion30 = cGRATIFICACION30 * FactorCalculoISPT

            cCONCEPTOS("51C").Total = CalculoConceptoGratificacion30
        Catch err As Exception
            MessageBox.Show("CLS_LORVADEX.d_51xx_REGLAMENTO_79_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51D only when it is captured: with Cap3 zero the Total is Cap1, and any nonzero Cap3
    ''' forces the Total to 0.01 regardless of Cap1. An uncaptured 51D keeps its current Total.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            cCONCEPTO = mCONCEPTOS.Item("51D")
            If cCONCEPTO.Capturado Then
                If cCONCEPTO.Cap3 = 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                Else
                    cCONCEPTO.Total = 0.01
                End If
            End If
        Catch err As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces 51B with the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When
    ''' all three are zero, 51B keeps what was written earlier, for example by the Reglamento
    ''' methods above, so running this after them lets a capture win.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            cCONCEPTOS = mCONCEPTOS
            If Not cCONCEPTOS("51B").Cap1 = 0 Then
                cCONCEPTOS("51B").Total = cCONCEPTOS("51B").Cap1
            ElseIf Not cCONCEPTOS("51B").Cap2 = 0 Then
                cCONCEPTOS("51B").Total = cCONCEPTOS("51B").Cap2
            ElseIf Not cCONCEPTOS("51B").Cap3 = 0 Then
                cCONCEPTOS("51B").Total = cCONCEPTOS("51B").Cap3
            End If
        Catch err As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1, or zero when Cap1 is zero. Otherwise, pending balances recorded
    ''' for 51C are charged in instalments and added to whatever 51C already holds, such as the
    ''' value written by d_51xx_REGLAMENTO_79_.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim vSALDO As Double
        Dim mSALDO As CLS_SALDOS
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            If mCONCEPTOS("51C").Capturado Then
                If Not mCONCEPTOS("51C").Cap1 = 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' A null balance collection leaves 51C unchanged.
                If Not mSALDOS Is Nothing Then
                    For Each mSALDO In mSALDOS
                        If mSALDO.ClaveConcepto = "51C" Then
                            ' The balance left after this period's instalment decides how much is
                            ' charged. Saldo 500 with Descuento 200 charges 200 and leaves 300;
                            ' Saldo 150 with Descuento 200 gives -50, so only the 150 is charged
                            ' and the balance becomes 0.
                            vSALDO = mSALDO.Saldo - mSALDO.Descuento
                            cCONCEPTO = mCONCEPTOS("51C")
                            ' Charges accumulate across matching balances through +=, but the
                            ' Saldo written next is overwritten on each match, so with several
                            ' matches it reflects only the last one.
                            cCONCEPTO.Total += IIf(vSALDO > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(vSALDO > 0, vSALDO, 0)
                        End If
                    Next
                End If
            End If
        Catch err As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51D from Cap1, or to zero when Cap1 is zero, only when 51D is captured. Cap2, Cap3 and
    ''' the balances are not consulted, and an uncaptured 51D is left as it is.
    ''' </summary>
    Public Function d_51D_Dev_Subs_Para_el_EMpleo_Mes_Anterior_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim vSALDO As Double
        Dim mSALDO As CLS_SALDOS

        Try
            If mCONCEPTOS("51D").Capturado Then
                If Not mCONCEPTOS("51D").Cap1 = 0 Then
                    mCONCEPTOS("51D").Total = mCONCEPTOS("51D").Cap1
                Else
                    mCONCEPTOS("51D").Total = 0
                End If

            End If
        Catch err As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & err.Message)
        End Try
    End Function

End Class
