' Computes single pay concepts for one worker and one period by writing the Total, Exento and
' Gravado fields of entries looked up by code in a shared concept collection. Most public methods
' take an amount or a count of days or hours from the captured fields Cap1, Cap2 and Cap3, scale
' it by the worker's SueldoDiario, and then split it into exempt and taxable parts. Several
' methods also add into accumulator entries such as PGR1, EX10, EXEN, EX17 and EX18. Because those
' entries are read later, the calling order matters: 10C reads the exempt amounts already stored
' on 10, 17 and 18. The private helpers apply the same "half exempt up to a cap" rule but return
' their figures in an array instead of writing to the collection.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns a five-slot array for fixed overtime hours: slot 0 is the amount, slot 1 the exempt
    ''' part, slot 2 the taxable part and slot 3 the exempt figure carried forward. The shared
    ''' parameters in gPARAMS02 must be loaded before it is called.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                               ByVal Horas As Double,
                               ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim SMDF As Double, EX1D As Double
        Dim FACTOR As Double

        ' Declaring with an upper bound of 4 gives five Double slots, all starting at 0. Only
        ' slots 0 to 3 are written below, so any slot left untouched reads as 0.
        Dim RESULTADO(4) As Double

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO

            ' When Horas is zero or negative, nothing is computed and the array comes back all
            ' zeros.
            If Horas > 0 Then
                ' The ExentoUMA flag chooses whether the exemption cap is based on the UMA daily
                ' value or on the minimum daily wage. IIf returns Object, so CDbl converts the
                ' result back to Double.
                SMDF = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                EX1D = SMDF * 5

                ' The hour value is a seventh of the daily salary, doubled. For example,
                ' SueldoDiario 700 and 3 hours give 700 / 7 = 100, then 100 × 2 × 3 = 600.
                RESULTADO(0) = pTRABAJADOR.SueldoDiario / 7 * 2 * Horas
                ' This threshold always compares against the minimum daily wage, whatever
                ' ExentoUMA says. At or below it, the whole amount is exempt and slot 2 keeps its
                ' initial 0.
                If pTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    RESULTADO(1) = RESULTADO(0)
                    RESULTADO(3) = RESULTADO(0)
                Else
                    ' Otherwise half the amount is exempt, up to EX1D. With a base of 100, EX1D is
                    ' 500: an amount of 600 gives 300 exempt and 300 taxable, while an amount of
                    ' 1400 gives 500 exempt and 900 taxable.
                    If (RESULTADO(0) / 2) <= (EX1D) Then
                        RESULTADO(1) = RESULTADO(0) / 2
                        RESULTADO(2) = RESULTADO(0) / 2
                        RESULTADO(3) = RESULTADO(0) / 2
                    Else
                        RESULTADO(1) = EX1D
                        RESULTADO(2) = RESULTADO(0) - EX1D
                        RESULTADO(3) = EX1D
                    End If
                End If
            End If

            Return RESULTADO
        Catch ex As Exception
            ' An exception is shown in a message box and is not rethrown. The function then
            ' reaches End Function without a Return, so the caller receives Nothing instead of an
            ' array and must allow for that.
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes worked rest days into the same five-slot array as the overtime helper. It caps the
    ''' exempt part at five base values per exempt day, then trims that part against exemptions
    ''' already used, which the caller passes in AcumEx.
    ''' </summary>
    Private Function SUB_DESCANSO_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                               ByVal Dias As Double,
                               ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim SMDF As Double, EX1D As Double
        Dim FACTOR As Double

        Dim RESULTADO(4) As Double

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO

            If Dias > 0 Then
                SMDF = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' The cap grows with nExentos. If nExentos is 0, EX1D is 0, so above the
                ' minimum-wage threshold the whole amount becomes taxable.
                EX1D = SMDF * 5 * nExentos
                ' Each day is paid at double the daily salary. For example, SueldoDiario 400 and 1
                ' day give 800.
                RESULTADO(0) = pTRABAJADOR.SueldoDiario * 2 * Dias
                If pTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    RESULTADO(1) = RESULTADO(0)
                    RESULTADO(3) = RESULTADO(0)
                Else
                    If (RESULTADO(0) / 2) <= (EX1D) Then
                        RESULTADO(1) = RESULTADO(0) / 2
                        RESULTADO(2) = RESULTADO(0) / 2
                        RESULTADO(3) = RESULTADO(0) / 2
                    Else
                        RESULTADO(1) = EX1D
                        RESULTADO(2) = RESULTADO(0) - EX1D
                        RESULTADO(3) = EX1D
                    End If
                End If

                ' Applies the running exemption limit. With EX1D 500, an exempt part of 400 and
                ' AcumEx 300, the sum 700 exceeds 500, so exempt becomes 500 − 300 = 200, taxable
                ' becomes 800 − 200 = 600, and slot 3 is set to the full cap of 500.
                If AcumEx + RESULTADO(3) > EX1D Then
                    RESULTADO(1) = EX1D - AcumEx
                    ' When earlier exemptions already exceed the cap, the difference would be
                    ' negative, so it is floored at 0 and the whole amount becomes taxable.
                    If RESULTADO(1) < 0 Then RESULTADO(1) = 0
                    RESULTADO(2) = RESULTADO(0) - RESULTADO(1)
                    RESULTADO(3) = EX1D
                Else
                    ' Under the cap, slot 3 returns the updated running total so the caller can
                    ' pass it as AcumEx to the next concept.
                    RESULTADO(3) = AcumEx + (RESULTADO(3))
                End If

            End If

            Return RESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked holidays in the same way as SUB_DESCANSO_. The one difference is that the
    ''' number of exempt days is always the number of days worked, not the value the caller passes.
    ''' </summary>
    Private Function SUB_FESTIVO_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                               ByVal Dias As Double,
                               ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pPERIODO As CLS_PERIODO
        Dim SMDF As Double, EX1D As Double
        Dim FACTOR As Double

        Dim RESULTADO(4) As Double

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO

            If Dias > 0 Then
                SMDF = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Overwriting nExentos with Dias makes the cap five base values per holiday day.
                ' The parameter is ByVal, so the caller's variable is not changed.
                nExentos = Dias
                EX1D = SMDF * 5 * nExentos
                RESULTADO(0) = pTRABAJADOR.SueldoDiario * 2 * Dias
                If pTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    RESULTADO(1) = RESULTADO(0)
                    RESULTADO(3) = RESULTADO(0)
                Else
                    If (RESULTADO(0) / 2) <= (EX1D) Then
                        RESULTADO(1) = RESULTADO(0) / 2
                        RESULTADO(2) = RESULTADO(0) / 2
                        RESULTADO(3) = RESULTADO(0) / 2
                    Else
                        RESULTADO(1) = EX1D
                        RESULTADO(2) = RESULTADO(0) - EX1D
                        RESULTADO(3) = EX1D
                    End If
                End If

                ' Uses the same running-limit step as the rest-day helper. Slot 3 returns either
                ' the capped total or AcumEx plus this exempt part.
                If AcumEx + RESULTADO(3) > EX1D Then
                    RESULTADO(1) = EX1D - AcumEx
                    If RESULTADO(1) < 0 Then RESULTADO(1) = 0
                    RESULTADO(2) = RESULTADO(0) - RESULTADO(1)
                    RESULTADO(3) = EX1D
                Else
                    RESULTADO(3) = AcumEx + (RESULTADO(3))
                End If

            End If

            Return RESULTADO
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 10A as a fully taxable amount and adds it to PGR1. Only the concept
    ''' collection is used, even though more parameters are passed in.
    ''' </summary>
    Public Function p_10A_HorasDobles(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pANUALES As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pDIAS As Double
        Dim SM As Double, UMA As Double
        Dim EX1 As Double, EX1D As Double, EX1S As Double, EX2 As Double
        Dim PAGRAV As Double
        Dim DIAS_ As Double
        Dim TOTAL_P3 As Double
        Dim VALE_Ex As Double
        Dim AGUIE_Ex As Double
        Dim TOTAL_PERCEPCIONES As Double

        Dim pPGRAV As Double
        Dim pPEXEN As Double
        Dim pDEXEN As Double

        Dim aSALARIO_MENSUAL As Double
        Dim aVALES2 As Double
        Dim INFONA As Double
        Dim aCOMERC As Double
        Dim aTOTAL_FALTAS As Double
        Dim SEXSM As Double
        Dim AGUIE As Double
        Dim VALES As Double
        Dim APOYO As Double

        Dim TOTAL_GRAV As Double

        Dim SD As Double
        Dim SB As Double
        Dim DIAS_Prima As Double
        Dim nExentos As Double

        Dim aD10 As Double()
        Dim aD11 As Double()
        Dim aAguie_Notas As Double()
        Dim aNecesidades As Double()
        Dim aPago_Neto As Double()
        Dim P_Fonacot As Double()

        Dim XCONCEP As String
        Dim xFORMULA As String

        Try
            pCONCEPTOS = mCONCEPTOS

            With pCONCEPTOS

                ' A captured value replaces Total with Cap1. If nothing was captured, whatever
                ' Total already holds is kept and used below.
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If



                ' PGR1 is accumulated with += and never reset here. Each call therefore adds 10A
                ' again, so it must run once per calculation of the collection.
                .Item("PGR1").Total += .Item("10A").Total
                ' The exempt part is fixed at 0, so Gravado always equals Total.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes fixed overtime for concept 10C from captured hours, with the exemption capped at
    ''' five base values. Runs of earlier exemptions on 10, 17 and 18 can remove that exemption. It
    ''' is Overridable, so a derived class may replace the rule.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pDIAS As Double
        Dim SM As Double, UMA As Double
        Dim EX1 As Double, EX1D As Double, EX1S As Double, EX2 As Double
        Dim PAGRAV As Double
        Dim DIAS_ As Double
        Dim TOTAL_P3 As Double
        Dim VALE_Ex As Double
        Dim AGUIE_Ex As Double
        Dim TOTAL_PERCEPCIONES As Double

        Dim pPGRAV As Double
        Dim pPEXEN As Double
        Dim pDEXEN As Double

        Dim aSALARIO_MENSUAL As Double
        Dim aVALES2 As Double
        Dim INFONA As Double
        Dim aCOMERC As Double
        Dim aTOTAL_FALTAS As Double
        Dim SEXSM As Double
        Dim AGUIE As Double
        Dim VALES As Double
        Dim APOYO As Double

        Dim TOTAL_GRAV As Double

        Dim SD As Double
        Dim SB As Double
        Dim DIAS_Prima As Double
        Dim nExentos As Double

        Dim aD10 As Double()
        Dim aD11 As Double()
        Dim aAguie_Notas As Double()
        Dim aNecesidades As Double()
        Dim aPago_Neto As Double()
        Dim P_Fonacot As Double()

        Dim XCONCEP As String
        Dim xFORMULA As String

        Dim ConExento As Double
        Dim ConSujetoISPT As Double
        Dim ConExentoImss As Double
        Dim ConExentoInfonavit As Double

        Dim DIAS_N As Double
        Dim MONTO_N As Double
        Dim EX_SAL_MIN As Double
        Dim SUELDO_MINIMO As Double

        Dim nDias_xAplicar As Double = 0
        Dim pFactor As Double = 0

        Try
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS

            With pCONCEPTOS
                Dim MONTO_CAPTURADO_ As Double
                pTRABAJADOR = mTRABAJADOR
                With pCONCEPTOS
                    ' When 10C is not captured, nothing on 10C or on the accumulators is changed.
                    If .Item("10C").Capturado Then

                        ' Cap1 holds hours, each paid at double a seventh of the daily salary. For
                        ' example, 4 hours with SueldoDiario 700 gives 4 × 100 × 2 = 800.
                        .Item("10C").Total = .Item("10C").Cap1 * (pTRABAJADOR.SueldoDiario / 7) * 2
                        ' Exento and Gravado are cleared first. A zero Total then leaves both at 0
                        ' and skips the accumulators.
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0

                        ' The concept's AplicaUma field, compared with the text "SI", chooses UMA
                        ' or the minimum daily wage as the base. The variable is named UMA either
                        ' way.
                        UMA = CDbl(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        EX1D = UMA * 5

                        If .Item("10C").Total <> 0 Then
                            ' Unlike the private helpers, this threshold uses the chosen base, not
                            ' always the minimum wage. A daily salary at or below it makes the
                            ' whole amount exempt.
                            If pTRABAJADOR.SueldoDiario <= UMA Then
                                .Item("10C").Exento = .Item("10C").Total
                                .Item("10C").Gravado = 0
                            Else
                                ' With a base of 100, EX1D is 500. A Total of 800 gives 400 exempt
                                ' and 400 taxable, while a Total of 1200 gives 500 exempt and 700
                                ' taxable.
                                If .Item("10C").Total / 2 <= EX1D Then
                                    .Item("10C").Exento = .Item("10C").Total / 2
                                    .Item("10C").Gravado = .Item("10C").Total / 2
                                Else
                                    .Item("10C").Exento = EX1D
                                    .Item("10C").Gravado = .Item("10C").Total - EX1D
                                End If
                                Dim ACUM_EX As Double
                                ' Reads exemptions already stored on concepts 10, 17 and 18. Those
                                ' methods must run before this one, or stale or zero values will
                                ' be used.
                                ACUM_EX = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                                ' The test compares the earlier exemptions alone with the cap. If
                                ' they total 600 against a cap of 500, then 500 − 600 is negative,
                                ' is floored to 0, and all of 10C becomes taxable.
                                If ACUM_EX > EX1D Then
                                    .Item("10C").Exento = EX1D - ACUM_EX
                                    If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                End If

                            End If
                            ' Both accumulators receive the final exempt amount for any non-zero
                            ' Total. Unlike 10A, 10C adds nothing to PGR1.
                            .Item("EX10").Total += .Item("10C").Exento
                            .Item("EXEN").Total += .Item("10C").Exento

                        End If
                    End If
                End With


            End With

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 12 the same way as 10A: Cap1 when captured, added to PGR1, and fully
    ''' taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pDIAS As Double
        Dim SM As Double, UMA As Double
        Dim EX1 As Double, EX1D As Double, EX1S As Double, EX2 As Double
        Dim PAGRAV As Double
        Dim DIAS_ As Double
        Dim TOTAL_P3 As Double
        Dim VALE_Ex As Double
        Dim AGUIE_Ex As Double
        Dim TOTAL_PERCEPCIONES As Double

        Dim aSALARIO_MENSUAL As Double
        Dim aVALES2 As Double
        Dim INFONA As Double
        Dim aCOMERC As Double
        Dim aTOTAL_FALTAS As Double
        Dim SEXSM As Double
        Dim AGUIE As Double
        Dim VALES As Double
        Dim APOYO As Double

        Dim TOTAL_GRAV As Double

        Dim SD As Double
        Dim SB As Double
        Dim DIAS_Prima As Double
        Dim MONTO_CAPTURADO_ As Double
        Dim nExentos As Double

        Dim aD10 As Double()
        Dim aD11 As Double()
        Dim aAguie_Notas As Double()
        Dim aNecesidades As Double()
        Dim aPago_Neto As Double()
        Dim P_Fonacot As Double()

        Dim XCONCEP As String
        Dim xFORMULA As String

        Dim ConExento As Double
        Dim ConSujetoISPT As Double
        Dim ConExentoImss As Double
        Dim ConExentoInfonavit As Double

        Dim DIAS_N As Double
        Dim MONTO_N As Double
        Dim EX_SAL_MIN As Double
        Dim SUELDO_MINIMO As Double

        Dim nDias_xAplicar As Double = 0
        Dim pFactor As Double = 0

        Try

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS


            With pCONCEPTOS

                ' Without a capture, the existing Total is kept and still added to PGR1.
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If

                ' Repeated calls add to PGR1 again, because nothing here resets it.
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 13, either from a captured amount or as a top-up. When computed, 13 pays
    ''' the difference by which a UMA-based floor exceeds the worker's salary times a fund factor
    ''' over the counted days. Only workers flagged in gdtDATOsEXTRAS, and not excluded by
    ''' department or position, receive it.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO

        Dim SD As Double
        Dim FA As Double
        Dim MONTO_DIARIO As Double, xSMG As Double, MONTOMENSUAL As Double, MONTOFINAL As Double
        Dim SALARIO_MENSUAL_REAL As Double
        Dim pdias As Integer
        Dim ManoObraReal As Double, CompenEjecutiva As Double, UMA As Double
        Dim MONTO_REAL As Double, D13 As Double, DMENSUAL As Double, DMENSUALgravado As Double, maxMontoISR As Double, baseISR As Double
        Dim CONCEPTOS_ As CLS_CONCEPTO
        Dim xTIPO As String
        Dim sueldo_max_cotizar As Double
        Dim mExentoSAL As Double, mGravadoSAL As Double, mExentoDIV As Double, mGravadoDIV As Double
        Dim mExentoUTI As Double, mGravadoUTI As Double, mExentoVAC As Double, mGravadoVAC As Double
        Dim mExentoPRIMA_D As Double, mGravadoPRIMA_D As Double, mExentoSA As Double, mGravadoSA As Double
        Dim mPago_dia_zona As Double
        Dim mExento_dia_zona As Double
        Dim mGravado_dia_zona As Double
        Dim mPago_dia_zona_ayer As Double
        Dim mExento_dia_zona_ayer As Double
        Dim mGravado_dia_zona_ayer As Double

        Dim nDias_xAplicar As Double = 0
        Dim pFactor As Double = 0

        Dim FALTAS_TOTALES As Double,
            D13_DIAS As Double,
            DiasBasePTU As Double,
            DIAS_VACACIONES As Double
        Dim tDIAS_GRAV As Double = 0
        Dim tDIAS_EXEN As Double = 0
        Dim ACUMULADO As Double = 0
        Dim D13_DIAS_PTU As Double
        Dim FALTAS_O As Double

        Dim _o10C As Double()
        Dim _o10H As Double()
        Dim _o11A As Double()

        Try
            pPERIODO = mPERIODO
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS

            ' The base is UMA when AplicaUma is "SI", and otherwise the minimum daily wage.
            UMA = CDbl(IIf(pCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            pdias = pPERIODO.Dias

            Dim monto_final As Double = 0
            ' Total starts at 0, so every path that does not set it explicitly leaves 13 at zero.
            pCONCEPTOS.Item("13").Total = monto_final

            Dim DESC_COMP_EJE_ As Boolean = False

            ' A captured non-zero Cap1 is used as is. A captured zero with Cap3 = 1 asks for the
            ' computed top-up. A captured zero with any other Cap3 gives 0. No capture at all also
            ' asks for the computed top-up.
            If mCONCEPTOS.Item("13").Capturado Then
                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                    monto_final = mCONCEPTOS.Item("13").Total
                Else
                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                        DESC_COMP_EJE_ = True
                    Else
                        monto_final = 0
                        mCONCEPTOS.Item("13").Total = monto_final
                    End If
                End If
            Else
                DESC_COMP_EJE_ = True
            End If

            If DESC_COMP_EJE_ Then
                ' Looks up the worker's extra data row by key. Single quotes in the key are
                ' doubled so the DataTable.Select filter expression stays valid.
                Dim nRow() As DataRow = (gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "'"))
                Dim COMP_EJECUTIVA As Boolean = False
                If nRow.Length > 0 Then
                    ' Only the first matching row is used. A DBNull flag counts as False, and
                    ' Option Strict Off lets the Object value convert to Boolean.
                    COMP_EJECUTIVA = IIf(IsDBNull(nRow(0).Item("COMP_EJECUTIVA")) = False, nRow(0).Item("COMP_EJECUTIVA"), False)
                End If
                If COMP_EJECUTIVA Then
                    ' InStr finds the code anywhere within the parameter text, so a code that is
                    ' only part of a listed entry still matches. The GoTo skips to the end,
                    ' leaving Total at 0 and Exento and Gravado of 13 as they were.
                    If InStr(gPARAMS02.NoPagaFondoDepto, pTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then GoTo ETIQUETA
                    If InStr(gPARAMS02.NoPagaFondoPuesto, pTRABAJADOR.ClavePuesto.Trim) <> 0 Then GoTo ETIQUETA

                    Dim FACTOR As Double
                    ' A worker type whose first letter is "S" uses FondoAhorroSp, and any other
                    ' type uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FACTOR = gPARAMS02.FondoAhorroSp
                    Else
                        FACTOR = gPARAMS02.FondoAhorroCp
                    End If

                    Dim DiasBase As Double = pCONCEPTOS.Item("DVIG").Total + pCONCEPTOS.Item("DVAC").Total + pCONCEPTOS.Item("SEPD").Total
                    Dim DiasAnt As Double = pCONCEPTOS.Item("DVAC").Total + pCONCEPTOS.Item("DIASC").Total + pCONCEPTOS.Item("DPEND").Total
                    Dim DiasAus As Double = pCONCEPTOS.Item("DAUS").Total

                    ' This recomputation replaces the earlier sum: DVIG plus DVAC, DIASC and
                    ' DPEND, minus DAUS, plus DIASO. For example, 15 + 0 − 1 + 0 = 14 days.
                    DiasBase = (pCONCEPTOS.Item("DVIG").Total + DiasAnt) - DiasAus
                    DiasBase += pCONCEPTOS.Item("DIASO").Total
                    ' Negative day counts are floored at 0, which makes both amounts 0, so no
                    ' top-up is paid.
                    If DiasBase <= 0 Then DiasBase = 0

                    ' The expression reduces to UMA × 1.3 per day. With a base of 100 and 14 days,
                    ' the floor is 130 × 14 = 1820.
                    Dim SUELDO_13 As Double = (UMA * 10 * 30 * 0.13 / 30) * DiasBase
                    monto_final = pTRABAJADOR.SueldoDiario * FACTOR * DiasBase

                    ' With SueldoDiario 1000 and a factor of 0.1, 1000 × 0.1 × 14 = 1400, which is
                    ' below 1820. The top-up of 420 is stored in both Cap2 and Total. When the
                    ' product reaches the floor, no top-up is paid.
                    If monto_final < SUELDO_13 Then
                        monto_final = SUELDO_13 - monto_final
                        pCONCEPTOS.Item("13").Cap2 = monto_final
                        pCONCEPTOS.Item("13").Total = monto_final
                    Else
                        monto_final = 0
                    End If
                End If
            End If
            ' Concept 13 is fully taxable, and Gravado takes monto_final. On the captured path
            ' that value equals Cap1.
            pCONCEPTOS.Item("13").Exento = 0
            pCONCEPTOS.Item("13").Gravado = monto_final

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
' Target of the exclusion jumps. Reaching it through GoTo skips the exempt/taxable assignment
' above.
ETIQUETA:

    End Function

    ''' <summary>
    ''' Sets concept 13A to its captured amount, or keeps its existing Total, and marks all of it
    ''' taxable. Unlike 13, it does not touch PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERCEPCION_ As String
        Dim ACUMULADO As Double

        Try
            Dim monto_final As Double = 0
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS

            ' Without a capture, Total keeps whatever value it already holds.
            If mCONCEPTOS.Item("13A").Capturado Then
                mCONCEPTOS.Item("13A").Total = mCONCEPTOS.Item("13A").Cap1
            End If
            pCONCEPTOS.Item("13A").Exento = 0
            pCONCEPTOS.Item("13A").Gravado = pCONCEPTOS.Item("13A").Total - pCONCEPTOS.Item("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 14 as a fully taxable amount added to PGR1. A non-zero Cap1 decides whether
    ''' Total is replaced, instead of the Capturado flag.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pDIAS As Double
        Dim SM As Double, UMA As Double
        Dim EX1 As Double, EX1D As Double, EX1S As Double, EX2 As Double
        Dim PAGRAV As Double
        Dim DIAS_ As Double
        Dim TOTAL_P3 As Double
        Dim VALE_Ex As Double
        Dim AGUIE_Ex As Double
        Dim TOTAL_PERCEPCIONES As Double

        Dim pPGRAV As Double
        Dim pPEXEN As Double
        Dim pDEXEN As Double

        Dim aSALARIO_MENSUAL As Double
        Dim aVALES2 As Double
        Dim INFONA As Double
        Dim aCOMERC As Double
        Dim aTOTAL_FALTAS As Double
        Dim SEXSM As Double
        Dim AGUIE As Double
        Dim VALES As Double
        Dim APOYO As Double

        Dim TOTAL_GRAV As Double

        Dim SD As Double
        Dim SB As Double
        Dim DIAS_Prima As Double
        Dim MONTO_CAPTURADO_ As Double
        Dim nExentos As Double

        Dim aD10 As Double()
        Dim aD11 As Double()
        Dim aAguie_Notas As Double()
        Dim aNecesidades As Double()
        Dim aPago_Neto As Double()
        Dim P_Fonacot As Double()

        Dim XCONCEP As String
        Dim xFORMULA As String

        Dim ConExento As Double
        Dim ConSujetoISPT As Double
        Dim ConExentoImss As Double
        Dim ConExentoInfonavit As Double

        Dim DIAS_N As Double
        Dim MONTO_N As Double
        Dim EX_SAL_MIN As Double
        Dim SUELDO_MINIMO As Double

        Dim nDias_xAplicar As Double = 0
        Dim pFactor As Double = 0

        Try

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS


            With pCONCEPTOS

                If Not .Item("14").Cap1 = 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If

                ' Each call adds Total to PGR1 again.
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes double shifts as Cap1 shifts at twice the daily salary, plus the extra amount in
    ''' Cap2. The result is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pPERIODO As CLS_PERIODO
        Dim SMDF As Double, EX1D As Double
        Dim TOTAL_SALARIO As Double

        Try
            With mCONCEPTOS
                ' Both branches give Cap1 × SueldoDiario × 2, because a zero Cap1 yields 0 either
                ' way. For example, 2 shifts at 500 give 2000.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added after the shift amount, so a captured zero count can still give a
                ' non-zero Total.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 16 as fully exempt. A captured Cap1 is a count of days at the daily salary,
    ''' and otherwise the captured Cap2 amount is used. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pDIAS As Double
        Dim SM As Double, UMA As Double
        Dim EX1 As Double, EX1D As Double, EX1S As Double, EX2 As Double
        Dim PAGRAV As Double
        Dim DIAS_ As Double
        Dim TOTAL_P3 As Double
        Dim VALE_Ex As Double
        Dim AGUIE_Ex As Double
        Dim TOTAL_PERCEPCIONES As Double

        Dim pPGRAV As Double
        Dim pPEXEN As Double
        Dim pDEXEN As Double

        Dim aSALARIO_MENSUAL As Double
        Dim aVALES2 As Double
        Dim INFONA As Double
        Dim aCOMERC As Double
        Dim aTOTAL_FALTAS As Double
        Dim SEXSM As Double
        Dim AGUIE As Double
        Dim VALES As Double
        Dim APOYO As Double

        Dim TOTAL_GRAV As Double

        Dim SD As Double
        Dim SB As Double
        Dim DIAS_Prima As Double
        Dim MONTO_CAPTURADO_ As Double
        Dim nExentos As Double

        Dim aD10 As Double()
        Dim aD11 As Double()
        Dim aAguie_Notas As Double()
        Dim aNecesidades As Double()
        Dim aPago_Neto As Double()
        Dim P_Fonacot As Double()

        Dim XCONCEP As String
        Dim xFORMULA As String

        Dim ConExento As Double
        Dim ConSujetoISPT As Double
        Dim ConExentoImss As Double
        Dim ConExentoInfonavit As Double

        Dim DIAS_N As Double
        Dim MONTO_N As Double
        Dim EX_SAL_MIN As Double
        Dim SUELDO_MINIMO As Double

        Dim nDias_xAplicar As Double = 0
        Dim pFactor As Double = 0

        Try
            With mCONCEPTOS
                pTRABAJADOR = mTRABAJADOR

                ' If 16 is not captured, the existing Total is kept and still marked exempt.
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * pTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If

                ' The whole amount is exempt, so Gravado is 0.
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 16A from the captured Cap1, plus Cap2, as a fully taxable amount added to
    ''' PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS


            With pCONCEPTOS

                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If

                ' Cap2 is added onto whatever Total holds. When 16A is not captured, that is the
                ' previous Total.
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 16B like 16A: captured Cap1, plus Cap2, fully taxable, and added to PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS

            With pCONCEPTOS

                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If

                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 17B as captured Cap1 plus Cap2, fully taxable. It adds nothing to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pDIAS As Double

        Try

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS


            With pCONCEPTOS

                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If

                .Item("17B").Total += .Item("17B").Cap2
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes worked holidays as Cap1 days at double salary, plus Cap2. The sum is added to PGR1,
    ''' and half of it is exempt up to a cap that depends on the day count. The exempt amount is
    ''' recorded in EX17, which 10C later reads back through 17's Exento.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO

        Dim SMDF As Double, EX1D As Double

        Dim _o As Double()

        Dim FACTOR As Double


        Try

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            ' AplicaUma "SI" selects UMA, and any other value selects the minimum daily wage, as
            ' the exemption base.
            SMDF = CDbl(IIf(pCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            ' Unlike the captured-only concepts, Total is always recomputed. For example, 1 day at
            ' 600 with Cap2 0 gives 1200.
            pCONCEPTOS.Item("17").Total = pCONCEPTOS.Item("17").Cap1 * pTRABAJADOR.SueldoDiario * 2 + pCONCEPTOS.Item("17").Cap2
            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("17").Total

            pCONCEPTOS.Item("17").Exento = 0

            ' Fewer than 2 days caps the exemption at five base values, and more caps it at ten.
            ' With a base of 100, 1200 gives 600 / 2 → capped at 500 exempt and 700 taxable. Three
            ' days at 600 give 3600, half is 1800, capped at 1000.
            If pCONCEPTOS.Item("17").Cap1 < 2 Then
                If pCONCEPTOS.Item("17").Total / 2 > SMDF * 5 Then
                    pCONCEPTOS.Item("17").Exento = SMDF * 5
                Else
                    pCONCEPTOS.Item("17").Exento = pCONCEPTOS.Item("17").Total / 2
                End If
            Else
                If pCONCEPTOS.Item("17").Total / 2 > SMDF * 10 Then
                    pCONCEPTOS.Item("17").Exento = SMDF * 10
                Else
                    pCONCEPTOS.Item("17").Exento = pCONCEPTOS.Item("17").Total / 2
                End If
            End If

            ' EX17 is assigned, not accumulated, so it always holds only this calculation's
            ' exemption.
            pCONCEPTOS.Item("EX17").Total = pCONCEPTOS.Item("17").Exento

            pCONCEPTOS.Item("17").Gravado = pCONCEPTOS.Item("17").Total - pCONCEPTOS.Item("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked rest days exactly like concept 17, using concept 18's captured fields, and
    ''' records the exemption in EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO

        Dim SMDF As Double, EX1D As Double

        Dim _o As Double()

        Dim FACTOR As Double


        Try

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            SMDF = CDbl(IIf(pCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            pCONCEPTOS.Item("18").Total = pCONCEPTOS.Item("18").Cap1 * pTRABAJADOR.SueldoDiario * 2 + pCONCEPTOS.Item("18").Cap2
            pCONCEPTOS.Item("PGR1").Total += pCONCEPTOS.Item("18").Total

            pCONCEPTOS.Item("18").Exento = 0

            ' A Cap1 below 2 selects the five-base cap, and otherwise the ten-base cap. Half of
            ' Total is exempt up to that cap.
            If pCONCEPTOS.Item("18").Cap1 < 2 Then
                If pCONCEPTOS.Item("18").Total / 2 > SMDF * 5 Then
                    pCONCEPTOS.Item("18").Exento = SMDF * 5
                Else
                    pCONCEPTOS.Item("18").Exento = pCONCEPTOS.Item("18").Total / 2
                End If
            Else
                If pCONCEPTOS.Item("18").Total / 2 > SMDF * 10 Then
                    pCONCEPTOS.Item("18").Exento = SMDF * 10
                Else
                    pCONCEPTOS.Item("18").Exento = pCONCEPTOS.Item("18").Total / 2
                End If
            End If

            ' EX18 is overwritten, not added to, and Gravado is the remainder of Total after the
            ' exemption.
            pCONCEPTOS.Item("EX18").Total = pCONCEPTOS.Item("18").Exento
            pCONCEPTOS.Item("18").Gravado = pCONCEPTOS.Item("18").Total - pCONCEPTOS.Item("18").Exento


        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " + ex.Message)
        End Try

    End Function

End Class
