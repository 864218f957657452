' Computes several payroll perception concepts (18, 19, 20, 20F, 20C, 21, 22, 29). Each method
' reads and writes entries of a shared CLS_COLLECTION_CONCEPTOS keyed by concept code, filling
' Total and splitting it into Exento and Gravado. Totals come either from captured values (Cap1,
' Cap2, Cap3) or from the worker's SueldoDiario times day counts held in companion entries such as
' DVAC, DVAA and SEPVA, so those entries must be filled before these methods run. Exempt ceilings
' are built from gPARAMS02.UMA_Diario or gPARAMS02.SalarioMinimoDf. p_21_PRIMA_VACACIONAL_
' dispatches to three variants, which cap the exemption against the year's accumulated EX21 and
' add EX21 into EXEN.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Calcula la percepcion por descanso trabajado
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' Chooses the daily base for the exemption ceiling: UMA_Diario only when AplicaUma is
            ' exactly the text "SI", otherwise SalarioMinimoDf, so any other spelling or case
            ' falls to the latter.
            Dim exentoPRUMA As Double = IIf(CONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Only a captured concept gets a new Total; otherwise Total keeps whatever value it
            ' already holds and only the exempt split below is redone on it.
            If CONCEPTOS.Item("18").Capturado Then
                If CONCEPTOS.Item("18").Cap1 <> 0 Then
                    ' Cap1 is a day count paid at double the daily salary, e.g. 2 days at a daily
                    ' salary of 300 give 1,200; Cap1 wins over Cap2 when both are nonzero.
                    CONCEPTOS.Item("18").Total = CONCEPTOS.Item("18").Cap1 * TRABAJADOR.SueldoDiario * 2
                ElseIf CONCEPTOS.Item("18").Cap2 <> 0 Then
                    ' Cap2 is taken as the amount itself, with no salary factor.
                    CONCEPTOS.Item("18").Total = CONCEPTOS.Item("18").Cap2
                Else
                    CONCEPTOS.Item("18").Total = 0
                End If
            End If

            ' Reset before capping so a value from an earlier run never carries over.
            CONCEPTOS.Item("18").Exento = 0

            ' The ceiling depends on Cap1, not on Capturado: below 2 (including 0 when the amount
            ' came from Cap2) half the total is exempt up to five daily bases; at 2 or more the
            ' ceiling rises to ten daily bases.
            If CONCEPTOS.Item("18").Cap1 < 2 Then
                ' Example: base 100, Cap1 1, daily salary 400 give Total 800; half is 400, not
                ' above 500, so 400 is exempt and 400 taxed.
                If CONCEPTOS.Item("18").Total / 2 > exentoPRUMA * 5 Then
                    CONCEPTOS.Item("18").Exento = exentoPRUMA * 5
                Else
                    CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total / 2
                End If
            Else
                ' Example: base 100, Cap1 3, daily salary 400 give Total 2,400; half is 1,200,
                ' above 1,000, so 1,000 is exempt and 1,400 taxed.
                If CONCEPTOS.Item("18").Total / 2 > exentoPRUMA * 10 Then
                    CONCEPTOS.Item("18").Exento = exentoPRUMA * 10
                Else
                    CONCEPTOS.Item("18").Exento = CONCEPTOS.Item("18").Total / 2
                End If
            End If

            ' EX18 mirrors the exempt part so it can be accumulated apart from concept 18.
            CONCEPTOS.Item("EX18").Total = CONCEPTOS.Item("18").Exento

            ' Gravado is always the remainder, so Exento plus Gravado equals Total.
            CONCEPTOS.Item("18").Gravado = CONCEPTOS.Item("18").Total - CONCEPTOS.Item("18").Exento

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula la percepcion por prima dominical
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim exentoPRUMA As Double

            ' The concept is processed when any of Cap1, Cap2 or Capturado is set; with none of
            ' them, Total, Exento and Gravado are left as they were.
            If CONCEPTOS.Item("19").Cap1 <> 0 Or CONCEPTOS.Item("19").Cap2 <> 0 Or CONCEPTOS.Item("19").Capturado Then
                ' Cap2 is tested first and skips every exclusion rule of the Cap1 branch, so a
                ' count captured in Cap2 is paid regardless of worker type, department, position
                ' or rest days.
                If CONCEPTOS.Item("19").Cap2 <> 0 Then

                    ' Total is days times daily salary times the PrimaDominical factor from the
                    ' parameters.
                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    ' Here Exento_UMA is used as a boolean, unlike the AplicaUma text used by
                    ' concept 18.
                    exentoPRUMA = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    ' One daily base is exempt per counted day. Example: base 100, Cap2 2, salary
                    ' 400, factor 0.25 give Total 200, not above 200, so all 200 is exempt.
                    If CONCEPTOS.Item("19").Total > exentoPRUMA * CONCEPTOS.Item("19").Cap2 Then

                        CONCEPTOS.Item("EX19").Total = exentoPRUMA * CONCEPTOS.Item("19").Cap2

                        CONCEPTOS.Item("19").Exento = exentoPRUMA * CONCEPTOS.Item("19").Cap2

                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento

                    Else

                        ' The whole amount is exempt, so Gravado ends at zero.
                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total

                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total

                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento

                    End If

                ElseIf CONCEPTOS.Item("19").Cap1 <> 0 Then

                    ' Exclusion lists are comma-delimited strings searched for ",key,", so a list
                    ' must start and end with a comma for its first and last keys to match; a
                    ' match clears Capturado and leaves Total, Exento and Gravado untouched.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," + TRABAJADOR.TipoTrabajador.Trim + ",") <> 0 Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same exclusion test against the department key list.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," + TRABAJADOR.ClaveDepartamento.Trim + ",") <> 0 Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same exclusion test against the position key list.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," + TRABAJADOR.ClavePuesto.Trim + ",") <> 0 Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose first or second rest day is the text DOMINGO is excluded; the
                    ' comparison is exact after trimming, so letter case matters.
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS.Item("19").Capturado = False
                        Exit Function
                    End If

                    ' Same formula as the Cap2 branch, with Cap1 as the day count.
                    CONCEPTOS.Item("19").Total = CONCEPTOS.Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                    exentoPRUMA = IIf(CONCEPTOS.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    ' Example: base 100, Cap1 3, salary 600, factor 0.25 give Total 450, above
                    ' 300, so 300 is exempt and 150 taxed.
                    If CONCEPTOS.Item("19").Total > exentoPRUMA * CONCEPTOS.Item("19").Cap1 Then

                        CONCEPTOS.Item("EX19").Total = exentoPRUMA * CONCEPTOS.Item("19").Cap1

                        CONCEPTOS.Item("19").Exento = exentoPRUMA * CONCEPTOS.Item("19").Cap1

                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento

                    Else

                        CONCEPTOS.Item("EX19").Total = CONCEPTOS.Item("19").Total

                        CONCEPTOS.Item("19").Exento = CONCEPTOS.Item("19").Total

                        CONCEPTOS.Item("19").Gravado = CONCEPTOS.Item("19").Total - CONCEPTOS.Item("19").Exento

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula la percepcion por vacaciones
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Captured values take precedence; otherwise the day count comes from the Total of the
            ' DVAC entry.
            If CONCEPTOS.Item("20").Capturado Then

                If CONCEPTOS.Item("20").Cap1 <> 0 Then

                    ' One daily salary per day; the captured days are copied into DVAC.Cap1 so
                    ' that entry reflects the count actually paid.
                    CONCEPTOS.Item("20").Total = CONCEPTOS.Item("20").Cap1 * TRABAJADOR.SueldoDiario

                    CONCEPTOS.Item("DVAC").Cap1 = CONCEPTOS.Item("20").Cap1

                Else

                    ' With Cap1 at zero, Cap2 is the amount itself and DVAC is not updated.
                    CONCEPTOS.Item("20").Total = CONCEPTOS.Item("20").Cap2

                End If

            Else

                ' DVAC.Total must be computed beforehand; at zero or below, concept 20 keeps its
                ' previous Total and Cap1.
                If CONCEPTOS.Item("DVAC").Total > 0 Then

                    CONCEPTOS.Item("20").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("DVAC").Total

                    ' Cap1 holds the day count so p_21_PRIMA_VACACIONAL_PROPORCIONAL_ can add it
                    ' to 20A.Cap1.
                    CONCEPTOS.Item("20").Cap1 = CONCEPTOS.Item("DVAC").Total

                End If

            End If

            ' No exemption applies, so the whole total is taxed.
            CONCEPTOS.Item("20").Exento = 0

            CONCEPTOS.Item("20").Gravado = CONCEPTOS.Item("20").Total - CONCEPTOS.Item("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula la percepcion por vacaciones anticipadas
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Mirrors p_20_VACACIONES_, but for concept 20F with its day count taken from or
            ' copied to the DVAA entry.
            If CONCEPTOS.Item("20F").Capturado Then

                If CONCEPTOS.Item("20F").Cap1 <> 0 Then

                    CONCEPTOS.Item("20F").Total = CONCEPTOS.Item("20F").Cap1 * TRABAJADOR.SueldoDiario

                    ' Captured days are copied into DVAA.Cap1 so that entry reflects the count
                    ' paid.
                    CONCEPTOS.Item("DVAA").Cap1 = CONCEPTOS.Item("20F").Cap1

                Else

                    CONCEPTOS.Item("20F").Total = CONCEPTOS.Item("20F").Cap2

                End If

            Else

                ' DVAA.Total must be computed beforehand; at zero or below, 20F keeps its previous
                ' Total.
                If CONCEPTOS.Item("DVAA").Total > 0 Then

                    CONCEPTOS.Item("20F").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("DVAA").Total

                    CONCEPTOS.Item("20F").Cap1 = CONCEPTOS.Item("DVAA").Total

                End If

            End If

            ' No exemption applies, so the whole total is taxed.
            CONCEPTOS.Item("20F").Exento = 0

            CONCEPTOS.Item("20F").Gravado = CONCEPTOS.Item("20F").Total - CONCEPTOS.Item("20F").Exento

        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula la percepciona por el 7mo. dia
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' When captured, Cap1 is the amount itself, not a day count.
            If (CONCEPTOS.Item("20C").Capturado) Then

                CONCEPTOS.Item("20C").Total = CONCEPTOS.Item("20C").Cap1

            Else

                ' The day count comes from the Total of the SEPVA entry, which must already be
                ' computed; the local mTIEMPO_EXTRA holds that count.
                Dim mTIEMPO_EXTRA As Double = CONCEPTOS.Item("SEPVA").Total

                CONCEPTOS.Item("20C").Cap1 = mTIEMPO_EXTRA

                ' Example: SEPVA Total 2 and a daily salary of 350 give 700.
                CONCEPTOS.Item("20C").Total = mTIEMPO_EXTRA * TRABAJADOR.SueldoDiario

            End If

            ' No exemption applies, so the whole total is taxed.
            CONCEPTOS.Item("20C").Exento = 0

            CONCEPTOS.Item("20C").Gravado = CONCEPTOS.Item("20C").Total - CONCEPTOS.Item("20C").Exento

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calcula la percepcion de Prima vacacional
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSANUALES"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANTERIOR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The exempt ceiling is fifteen daily bases, e.g. a base of 100 gives 1,500;
            ' Exento_UMA picks which base.
            Dim LIMITE As Double = IIf(CONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' The captured path computes and caps here without looking at the year's accumulation;
            ' the uncaptured path hands the whole calculation to a variant chosen by
            ' TipoPrimaVacacional.
            If CONCEPTOS.Item("21").Capturado Then
                If CONCEPTOS.Item("21").Cap1 <> 0 Then

                    ' Cap1 days times salary times the worker's f_pvaca percentage, e.g. 6 days at
                    ' 500 with 25 give 750.
                    CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)

                ElseIf CONCEPTOS.Item("21").Cap2 <> 0 Then

                    CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap2

                Else

                    CONCEPTOS.Item("21").Total = 0

                End If

                ' Reset first, so a zero total leaves EX21 at zero while Exento and Gravado of
                ' concept 21 keep their earlier values.
                CONCEPTOS.Item("EX21").Total = 0

                If CONCEPTOS.Item("21").Total <> 0 Then

                    ' When Total equals the limit the else branch runs, which gives the same
                    ' exempt amount.
                    If LIMITE > CONCEPTOS.Item("21").Total Then

                        CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Total

                        CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("21").Total

                        CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento
                    Else

                        CONCEPTOS.Item("EX21").Total = LIMITE

                        CONCEPTOS.Item("21").Exento = LIMITE

                        CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                    End If

                End If

            Else

                ' A TipoPrimaVacacional other than P, A or C leaves concept 21 untouched. The
                ' captured path above does not add EX21 into EXEN, while each variant does.
                If gPARAMS02.TipoPrimaVacacional = "P" Then

                    ' Reached only when Capturado is false, so from here the variant runs its
                    ' uncaptured branch.
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, ANTERIOR)

                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, ANTERIOR)

                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, ANTERIOR)

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calcula percepcion por Prima Vacacional en proporcion a lo pagado
    ''' por vacaciones en el periodo, aplicando el porcentaje de prima del trabajador
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSANUALES"></param>
    ''' <remarks></remarks>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANTERIOR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONCEPTO As CLS_CONCEPTO

            Dim LIMITE As Double = IIf(CONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim LIMITE_NUEVO As Double

            ' The captured branch repeats the dispatcher's rules and adds Cap3 as a percentage
            ' applied to the vacation totals.
            If CONCEPTOS.Item("21").Capturado Then
                If CONCEPTOS.Item("21").Cap1 <> 0 Then

                    CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)

                ElseIf CONCEPTOS.Item("21").Cap2 <> 0 Then

                    CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap2

                ElseIf CONCEPTOS.Item("21").Cap3 <> 0 Then

                    'En Cap3 se captura el Porcentaje de la prima vacacional a calcular..
                    CONCEPTOS.Item("21").Total = (CONCEPTOS.Item("20").Total + CONCEPTOS.Item("20A").Total) * (CONCEPTOS.Item("21").Cap3 / 100)

                Else

                    CONCEPTOS.Item("21").Total = 0

                End If
            Else

                ' The worker's f_pvaca percent of concepts 20 and 20A, which must be computed
                ' first; e.g. 20 at 3,000 and 20A at 0 with 25 give 750.
                CONCEPTOS.Item("21").Total = (CONCEPTOS.Item("20").Total + CONCEPTOS.Item("20A").Total) * (TRABAJADOR.f_pvaca / 100)

                ' Cap1 records the total vacation days behind the amount.
                CONCEPTOS.Item("21").Cap1 = CONCEPTOS.Item("20").Cap1 + CONCEPTOS.Item("20A").Cap1

            End If

            ' With an annual collection, the ceiling is reduced by the EX21 already accumulated
            ' this year, except in the period flagged IsAnioInicio, which gets the full ceiling.
            If ANTERIOR IsNot Nothing Then

                mCONCEPTO = ANTERIOR.Item("EX21")
                If PERIODO.IsAnioInicio Then

                    LIMITE_NUEVO = LIMITE

                Else

                    ' The two amounts are compared by their text form; when they match the
                    ' remaining room is zero, otherwise it is the difference, e.g. a ceiling of
                    ' 1,500 with 1,200 accumulated leaves 300.
                    If LIMITE.ToString = mCONCEPTO.AcumuladoAnual.ToString Then

                        LIMITE_NUEVO = 0

                    Else

                        LIMITE_NUEVO = LIMITE - mCONCEPTO.AcumuladoAnual

                    End If

                End If

                ' An accumulation above the ceiling would give a negative room, so it is clamped
                ' to zero.
                If LIMITE_NUEVO < 0 Then
                    LIMITE_NUEVO = 0
                End If

                'CAMBIO 5/nov/2018

                If LIMITE_NUEVO > CONCEPTOS.Item("21").Total Then

                    CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Total

                    CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("21").Total

                    CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                Else

                    ' Example: room 300 and Total 750 make 300 exempt and 450 taxed, and the 450
                    ' is also added to PGR1.
                    If LIMITE_NUEVO > 0 Then

                        CONCEPTOS.Item("EX21").Total = LIMITE_NUEVO

                        ' PGR1 is accumulated with +=, not assigned, so each call adds its taxed
                        ' excess again.
                        CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("21").Total - LIMITE_NUEVO

                        CONCEPTOS.Item("21").Exento = LIMITE_NUEVO

                        CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                    Else

                        ' No room is left, so the whole prima is taxed and PGR1 is not touched.
                        CONCEPTOS.Item("EX21").Total = 0

                        CONCEPTOS.Item("21").Exento = 0

                        CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento


                    End If

                End If

            Else

                'CAMBIO 5/nov/2018

                If LIMITE > CONCEPTOS.Item("21").Total And CONCEPTOS.Item("21").Total > 0 Then

                    ' Without an annual collection the full fifteen-base ceiling applies to this
                    ' period alone.
                    CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Total


                    CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total

                    CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("21").Total

                    CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                Else

                    ' Reached when Total is zero or below, or at least the ceiling; Min then
                    ' yields the total or the ceiling respectively.
                    CONCEPTOS.Item("EX21").Total = Min(LIMITE, CONCEPTOS.Item("21").Total)

                    CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("EX21").Total

                    CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                End If

            End If
            ' EXEN is accumulated, so each call adds the exempt part again, even when it is zero.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calcula la percepcion por Prima Vacacional con el factor de integracion y 
    ''' el porcentaje de la prima vacacional, calculada de acuerdo al aniversario
    ''' del trabajador 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSANUALES"></param>
    ''' <remarks></remarks>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANTERIOR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONCEPTO As CLS_CONCEPTO

            Dim filas() As DataRow
            Dim FECHA As Date
            Dim ANTIGUEDAD As Double
            Dim f_i As Integer = 0
            Dim p_prima As Integer = 0
            Dim LIMITE_NUEVO As Double
            ' Ceiling of fifteen daily bases, chosen by Exento_UMA as in the other variants.
            Dim LIMITE As Double = IIf(CONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim FECHR As String

            Dim INICIO_NOMINA As Date
            Dim FIN_NOMINA As Date
            Dim MES_PAGADOR As Boolean = False
            'se obtiene la fecha de ingreso a la empresa por parte del trabajdor
            'si este no existe, se toma la fecha de alta 
            'y se hace un ajuste en caso de que sea bisiesto  
            FECHA = IIf(TRABAJADOR.FechaIngreso = Date.MinValue, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)
            ' When PERIODO.IsBisiesto is false, a 29 February hire date is moved to 28 February so
            ' the anniversary text built below parses as a valid date.
            If Not PERIODO.IsBisiesto And FECHA.Day.ToString = "29" And FECHA.Month.ToString = "2" Then
                FECHA = FECHA.AddDays(-1)
            End If
            'Se obtiene la cadena de la fecha
            FECHR = FECHA.Day.ToString + "/" + FECHA.Month.ToString + "/" + PERIODO.Ejercicio.ToString.Trim
            ' Frecuencia_PrimaVac selects the window in which an anniversary triggers payment: PA
            ' uses the period's own dates and always allows payment.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                INICIO_NOMINA = PERIODO.FechaInicial
                FIN_NOMINA = PERIODO.FechaFinal
                MES_PAGADOR = True
            End If
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ' IM and FM use the whole MesAcumula month, with Dias_Mes as its last day; the
                ' dates are built as day/month/year text and parsed by CDate, so parsing follows
                ' the current culture's date order.
                INICIO_NOMINA = CDate("1/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio)
                FIN_NOMINA = CDate(PERIODO.Dias_Mes & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio)
                ' IM pays only in the period flagged as month start and FM only in the period
                ' flagged as month end; with any other frequency MES_PAGADOR stays false and
                ' nothing is computed.
                If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then MES_PAGADOR = True
                If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then MES_PAGADOR = True
            End If


            'se valida que el aniversario caiga dentro del periodo a pagar
            'y se calcula la antiguedad del trabajador dividiendo los dias entre 365
            If (MES_PAGADOR) And (FECHA < INICIO_NOMINA) And (INICIO_NOMINA <= CDate(FECHR) And (FIN_NOMINA >= CDate(FECHR))) Then

                ' Reached only when paying is allowed, the hire date precedes the window and this
                ' year's anniversary FECHR falls inside it. Seniority counts days from hire to two
                ' months before the period start, divides by 365, truncates and adds one, e.g.
                ' 1,100 days give 3.01, then 3, then 4.
                ANTIGUEDAD = DateDiff(DateInterval.Day, FECHA, PERIODO.FechaInicial.AddMonths(-2)) / 365
                ANTIGUEDAD = Convert.ToDouble((Decimal.Truncate(ANTIGUEDAD)))
                ANTIGUEDAD = ANTIGUEDAD + 1
                'se obtienen los dias de vacaciones y el porcentaje de la prima vacacional
                'para el trabajador de acuerdo a su antiguedad
                filas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                ' With no row for the worker type and seniority, f_i and p_prima stay 0 and the
                ' prima becomes zero.
                If filas.Length > 0 Then
                    ' Both locals are Integer, so a fractional table value would be rounded on
                    ' assignment.
                    f_i = filas(0)("dias_vacaciones")
                    p_prima = filas(0)("porcentaje_prima")
                End If

                'se calcula el pago de la prima vacacional sobre los dias de vacaciones
                'y con el porcentaje de la prima vacacional
                CONCEPTOS.Item("21").Total = f_i * TRABAJADOR.SueldoDiario * (p_prima / 100)
                ' Cap1 records the vacation days used for the amount.
                CONCEPTOS.Item("21").Cap1 = f_i

                ' Same annual ceiling logic as the proportional variant, except that PGR1 is never
                ' updated in this branch.
                If ANTERIOR IsNot Nothing Then

                    mCONCEPTO = ANTERIOR.Item("EX21")
                    If PERIODO.IsAnioInicio Then

                        LIMITE_NUEVO = LIMITE

                    Else

                        ' Compared by trimmed text form; a match means no room is left this year.
                        If LIMITE.ToString.Trim = mCONCEPTO.AcumuladoAnual.ToString.Trim Then

                            LIMITE_NUEVO = 0

                        Else

                            LIMITE_NUEVO = LIMITE - mCONCEPTO.AcumuladoAnual

                        End If

                    End If

                    ' Clamped so an accumulation above the ceiling leaves zero room.
                    If LIMITE_NUEVO < 0 Then
                        LIMITE_NUEVO = 0
                    End If

                    If LIMITE_NUEVO > CONCEPTOS.Item("21").Total Then

                        CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Total

                        CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("21").Total

                        CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                    Else

                        ' Since the room was clamped at zero, these two branches cover every value
                        ' left.
                        If LIMITE_NUEVO > 0 Then

                            CONCEPTOS.Item("EX21").Total = LIMITE_NUEVO

                            CONCEPTOS.Item("21").Exento = LIMITE_NUEVO

                            CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                        ElseIf LIMITE_NUEVO = 0 Then

                            CONCEPTOS.Item("EX21").Total = 0

                            CONCEPTOS.Item("21").Exento = 0

                            CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento


                        End If

                    End If

                Else
                    'CAMBIO 5/nov/2018
                    If LIMITE > CONCEPTOS.Item("21").Total And CONCEPTOS.Item("21").Total > 0 Then

                        CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Total

                        CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("21").Total - CONCEPTOS.Item("EX21").Total

                        CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("21").Total

                        CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                    Else

                        CONCEPTOS.Item("EX21").Total = Min(LIMITE, CONCEPTOS.Item("21").Total)

                        CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("EX21").Total

                        CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento
                    End If

                End If

            End If
            ' Runs even when no anniversary fell in the window, adding whatever EX21 holds at that
            ' moment.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calcula la percepcion Prima Vacacional capturando los dias o el total
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSANUALES"></param>
    ''' <remarks></remarks>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANTERIOR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mCONCEPTO As CLS_CONCEPTO

            Dim LIMITE As Double = IIf(CONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim LIMITE_NUEVO As Double

            ' Recomputes when captured or when Cap3 is set: Cap1 days with Cap2 as the percentage
            ' when both are nonzero, e.g. 6 days, 25 and salary 400 give 600; otherwise Cap3 is
            ' the amount.
            If CONCEPTOS.Item("21").Capturado Or CONCEPTOS.Item("21").Cap3 <> 0 Then
                If CONCEPTOS.Item("21").Cap1 <> 0 AndAlso CONCEPTOS.Item("21").Cap2 <> 0 Then

                    CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap1 * TRABAJADOR.SueldoDiario * (CONCEPTOS.Item("21").Cap2 / 100)

                Else

                    ' If Cap3 is also zero, Total becomes zero.
                    CONCEPTOS.Item("21").Total = CONCEPTOS.Item("21").Cap3

                End If

            End If

            ' Here the remaining room is the plain difference from the accumulated EX21, without
            ' the text comparison used by the other variants.
            If ANTERIOR IsNot Nothing Then

                mCONCEPTO = ANTERIOR.Item("EX21")
                If PERIODO.IsAnioInicio Then

                    LIMITE_NUEVO = LIMITE

                Else

                    LIMITE_NUEVO = LIMITE - mCONCEPTO.AcumuladoAnual

                End If

                If LIMITE_NUEVO < 0 Then
                    LIMITE_NUEVO = 0
                End If

                If LIMITE_NUEVO > CONCEPTOS.Item("21").Total Then

                    CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Total

                    CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("21").Total

                    CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                Else

                    ' Also reached when the room is zero, which makes Exento zero and all of Total
                    ' taxed.
                    CONCEPTOS.Item("EX21").Total = LIMITE_NUEVO

                    CONCEPTOS.Item("21").Exento = LIMITE_NUEVO

                    CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                End If

            Else

                'CAMBIO 5/nov/2018

                If LIMITE > CONCEPTOS.Item("21").Total And CONCEPTOS.Item("21").Total > 0 Then

                    CONCEPTOS.Item("EX21").Total = CONCEPTOS.Item("21").Total

                    CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("21").Total

                    CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                Else

                    ' Reached when Total is zero or below, or at least the ceiling; Min yields the
                    ' total or the ceiling.
                    CONCEPTOS.Item("EX21").Total = Min(LIMITE, CONCEPTOS.Item("21").Total)

                    CONCEPTOS.Item("21").Exento = CONCEPTOS.Item("EX21").Total

                    CONCEPTOS.Item("21").Gravado = CONCEPTOS.Item("21").Total - CONCEPTOS.Item("21").Exento

                End If

            End If
            ' EXEN is accumulated, so each call adds the exempt part again.
            CONCEPTOS.Item("EXEN").Total += CONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calcula la percepcion por premio a la productividad
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When captured, Cap1 is the amount; otherwise Total keeps its prior value.
            If CONCEPTOS.Item("22").Capturado Then

                CONCEPTOS.Item("22").Total = CONCEPTOS.Item("22").Cap1

            End If

            ' No exemption applies, so the whole total is taxed.
            CONCEPTOS.Item("22").Exento = 0

            CONCEPTOS.Item("22").Gravado = CONCEPTOS.Item("22").Total - CONCEPTOS.Item("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calcula la percepcion por Otras Percepciones
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When captured, Cap1 is the amount; otherwise Total keeps its prior value.
            If CONCEPTOS.Item("29").Capturado Then

                CONCEPTOS.Item("29").Total = CONCEPTOS.Item("29").Cap1

            End If

            ' No exemption applies, so the whole total is taxed.
            CONCEPTOS.Item("29").Exento = 0

            CONCEPTOS.Item("29").Gravado = CONCEPTOS.Item("29").Total - CONCEPTOS.Item("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


#End Region

End Class
