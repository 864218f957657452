' Computes an employee's termination settlement by running one fixed chain of per-concept steps
' over a shared concept collection, most inherited from CLS_GARDAZO, while replacing a few steps
' with settlement rules. Each step reads and writes Total, Exento and Gravado on concepts looked
' up by key, and several also add into running concepts such as PGR1 (taxed income), EXEN (exempt
' income) and EX44, so the call order matters: day counts before tax, concept 42 before 44 and
' 44A, and 44 before 44A. In many steps a capture (Capturado with Cap1, Cap2, Cap3) overrides the
' computed value, with the first nonzero cap winning. Overtime, holiday and rest-day pay is split
' into exempt and taxed parts against a cap of five minimum daily wages times an allowance count.
' Each step shown here catches its own errors and shows them in a Windows Forms message box, and
' the chain then goes on.
Imports System.Windows.Forms

''' <summary>
''' Termination settlement calculation built on CLS_GARDAZO. It replaces the savings-fund,
''' overtime, worked-holiday, worked-rest-day, Sunday premium, day-count and income tax steps.
''' ProcesarCalculoFiniquito runs the whole settlement in a fixed order.
''' </summary>
Public Class CLS_GARDAZO_fin
    Inherits CLS_GARDAZO

    ' Función: p_44_LiquidacionFondoAhorroTrabajador
    ' Objetivo: Cuenta Individual
    ' Fecha de Creación: 07/07/2011
    ' Modificaciones: --/--/----
    Public Overrides Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Settles the worker's part of the savings fund into concept 44. With a capture, the first
        ' nonzero of Cap1, Cap2, Cap3 becomes Total, or zero if all are zero. Without one, Total
        ' and Exento start from the saldo under key "54" when it exists, and both then add the
        ' current Total of concept 42, so p_42_FONDO_AHORRO_ must already have run. The whole
        ' amount counts as exempt and is assigned to EX44, which resets it;
        ' p_44A_LiquidacionFondoAhorroEmpresa then adds to EX44, so this method must run first.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            'CONCEPTO= 44 FONDO DE AHORRO A PAGAR
            'CONCEPTO= -54 FONDO DE AHORRO A PAGAR
            mCONCEPTO = mCONCEPTOS.ITEM("44")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
                ' Exento is added to, not set, so an exempt amount already on concept 44 is kept
                ' and the captured Total comes on top. Example: Exento 0 and only Cap2 = 1200 give
                ' Exento 1200 and EX44 1200.
                mCONCEPTO.Exento += mCONCEPTO.Total
                mCONCEPTOS.ITEM("EX44").Total = mCONCEPTO.Exento
            Else
                'Liquidacion en automarico al momento de calculo
                If mSALDOS.ITEM("54") IsNot Nothing Then
                    ' If no saldo "54" exists, Total and Exento keep whatever they held before the
                    ' additions below.
                    mCONCEPTO.Total = mSALDOS.ITEM("54").Saldo
                    mCONCEPTO.Exento = mSALDOS.ITEM("54").Saldo
                End If
                '-- Se agrega este proceso por Qna ya que la parte empresa no regresa el acumulado empresa, solo el del empleado
                mCONCEPTO.Total += mCONCEPTOS.ITEM("42").Total
                ' Example: saldo 5000 and concept 42 Total 200 give Total 5200, Exento 5200 and
                ' EX44 5200.
                mCONCEPTO.Exento += mCONCEPTOS.ITEM("42").Total
                mCONCEPTOS.ITEM("EX44").Total = mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function

    ' Función: p_44A_LiquidacionFondoAhorroEmpresa
    ' Objetivo: Cuenta Individual
    ' Fecha de Creación: 06/07/2011
    ' Modificaciones: --/--/----
    Public Overrides Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same flow as the worker's part but for the company share: concept 44A, saldo key "54A",
        ' and the Total of concept 42 added as well. The difference is that EX44 is increased here
        ' instead of assigned, so after both methods EX44 holds both exempt amounts. Example: a
        ' worker part of 1000 and a company part of 1000, with no exempt amount carried in, leave
        ' EX44 at 1000 after the first call and 2000 after this one.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            'CONCEPTO= 44A FONDO DE AHORRO A PAGAR + EMPRESA
            'CONCEPTO= -54A FONDO DE AHORRO A PAGAR + EMPRESA
            mCONCEPTO = mCONCEPTOS.ITEM("44A")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
                mCONCEPTO.Exento += mCONCEPTO.Total
                ' Adds rather than assigns; if this ran before
                ' p_44_LiquidacionFondoAhorroTrabajador, that method's assignment would overwrite
                ' the company amount in EX44.
                mCONCEPTOS.ITEM("EX44").Total += mCONCEPTO.Exento
            Else
                'Liquidacion en automarico al momento de calculo
                If mSALDOS.ITEM("54A") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS.ITEM("54A").Saldo
                    mCONCEPTO.Exento = mSALDOS.ITEM("54A").Saldo
                End If
                '-- Se agrega este proceso por Qna ya que la parte empresa no regresa el acumulado empresa, solo el del empleado
                mCONCEPTO.Total += mCONCEPTOS.ITEM("42").Total
                mCONCEPTO.Exento += mCONCEPTOS.ITEM("42").Total
                mCONCEPTOS.ITEM("EX44").Total += mCONCEPTO.Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year worker savings, concept 44B, is set only from a capture: the first nonzero of
    ''' Cap1, Cap2, Cap3, or zero. Without a capture Total is left as it was, and Exento and EX44
    ''' are not touched in either case.
    ''' </summary>
    Public Function p_44B_LiquidacionEjercicioAntFondoTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            'CONCEPTO= 44B AHORRO A PAGAR EJERCICIO ANT
            mCONCEPTO = mCONCEPTOS.ITEM("44B")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("p_44B_LiquidacionEjercicioAntFondoTrabajador : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year company savings, concept 44C, follows the same capture-only rule as 44B: first
    ''' nonzero cap or zero, nothing when not captured, and no exempt or EX44 update.
    ''' </summary>
    Public Function p_44C_LiquidacionEjercicioAntFondoEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            'CONCEPTO= 44C EMPRESA AHORRO A PAGAR EJERCICIO ANT
            mCONCEPTO = mCONCEPTOS.ITEM("44C")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("p_44C_LiquidacionEjercicioAntFondoEmpresa : " + ex.Message)
        End Try
    End Function

    ' Función: p_10_HorasExtras
    ' Objetivo: Calcular las horas extras semanales
    ' Fecha de Creación: 22/02/2008
    ' Modificaciones: 20/03/2010
    Public Overrides Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        'Definir variablas
        Dim mSEMANA As Integer
        ' Weekly overtime from the captured time records. ProcesarCalculoFiniquito calls
        ' p_10_HORAS_EXTRAS_FIN2 instead of this method. Records are first merged per week; each
        ' week's current hours are then split into doubles (up to 9) and triples (the rest),
        ' doubles priced through SUB_HORAS_EXTRAS_DOBLES_P_ with one allowance and triples through
        ' SUB_HORAS_EXTRAS_TRIPLES_01_ as fully taxed, and finally EX10, EX17 and EX18 are added
        ' into EXEN.
        Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA

        'Si no ha capturado las horas extraa, salir.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try
            With mCONCEPTOS
                'Inicializar. Conceptos que usa este proceso
                .ITEM("10").Total = 0
                ' Only Total of 10, 11 and EX10 is reset; Cap1 of 10 and 11, PGR1 and EXEN are
                ' added to below and carry in whatever they already held.
                .ITEM("EX10").Total = 0
                .ITEM("11").Total = 0

                ' Working collection of per-week sums, keyed by the week number as text.
                Dim mTIEMPOXTRACollections As New CLS_TIEMPoEXTRA_COLLECTION

                'Agrupar horas Extras de los dos periodos.
                For Each mHORAEXTRA As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    ' mSEMANA starts at 0 and holds the previous record's week, so only
                    ' consecutive records with the same Semana are merged; the input is expected
                    ' ordered by week. Example: records for weeks 3, 3, 4 give two entries, the
                    ' first holding the sum of both week-3 records.
                    If mHORAEXTRA.Semana <> mSEMANA Then
                        mTIEMPoEXTRA = New CLS_TIEMPoEXTRA
                        mTIEMPoEXTRA.ClaveConcepto = mHORAEXTRA.Semana.ToString
                    Else
                        ' For a repeated week the existing entry is fetched by its week key and
                        ' the sums continue on it.
                        mTIEMPoEXTRA = mTIEMPOXTRACollections(mHORAEXTRA.Semana.ToString)
                    End If
                    With mTIEMPoEXTRA
                        .DescansoActuales += mHORAEXTRA.DescansoActuales
                        .DescansoAnteriores += mHORAEXTRA.DescansoAnteriores
                        .DescansoTotal += mHORAEXTRA.DescansoTotal
                        .FestivoActual += mHORAEXTRA.FestivoActual
                        .FestivoAnteriores += mHORAEXTRA.FestivoAnteriores
                        .FestivoTotal += mHORAEXTRA.FestivoTotal
                        .HorasExtraActuales += mHORAEXTRA.HorasExtraActuales
                        .HorasExtraAnteriores += mHORAEXTRA.HorasExtraAnteriores
                        .HorasExtraTotales += mHORAEXTRA.HorasExtraTotales
                        .ClavePeriodo = mHORAEXTRA.ClavePeriodo
                        .Semana = mHORAEXTRA.Semana
                        mTIEMPOXTRACollections.Add(mTIEMPoEXTRA)
                    End With
                    mSEMANA = mHORAEXTRA.Semana
                Next

                'Recorremos la lista de horas Extras Agrupandas para determinar su valor.
                For Each mHORAEXTRA As CLS_TIEMPoEXTRA In mTIEMPOXTRACollections

                    'CONCEPTO= 10 PAGO DE HORAS EXTRAS DOBLES
                    'CONCEPTO= 11 PAGO DE HORAS EXTRAS TRIPLES
                    Dim hDobles As Integer = 9
                    ' One allowance means the exempt cap for each weekly entry is five minimum
                    ' daily wages.
                    Dim hExentos As Double = 1
                    ' Of the current hours, the first 9 are doubles and any beyond are triples.
                    ' Example: 12 hours give 9 doubles and 3 triples; 7 hours give 7 doubles and 0
                    ' triples. Hours of earlier periods are not priced here.
                    mHORAEXTRA.HorasExtraDobles += IIf(mHORAEXTRA.HorasExtraActuales >= 9, 9, mHORAEXTRA.HorasExtraActuales)
                    mHORAEXTRA.HorasExtraTriples += IIf(mHORAEXTRA.HorasExtraActuales >= 9, mHORAEXTRA.HorasExtraActuales - 9, 0)
                    If Not mTIEMPoEXTRA.IsSemanaTrunca Then
                        ' The returned array holds total pay at index 0, the exempt part at 1 and
                        ' the taxed part at 2.
                        Dim mVALORES_HRS_EXTRAS_10() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHORAEXTRA.HorasExtraDobles, 0, hExentos)
                        'CONCEPTO= 10 PAGO DE HORAS EXTRAS DOBLES
                        .ITEM("10").Cap1 += mHORAEXTRA.HorasExtraDobles
                        .ITEM("10").Total += mVALORES_HRS_EXTRAS_10(0)        'monto total de pago
                        .ITEM("EX10").Total += mVALORES_HRS_EXTRAS_10(1)      'monto total de exencion
                        .ITEM("PGR1").Total += mVALORES_HRS_EXTRAS_10(2)      'monto total de percepcion gravada
                        .ITEM("10").Exento += mVALORES_HRS_EXTRAS_10(1)       'Monto exento
                        ' Gravado is recomputed from the running Total and Exento after each week,
                        ' so it reflects all weeks priced so far.
                        .ITEM("10").Gravado = .ITEM("10").Total - .ITEM("10").Exento

                        'CONCEPTO= 11 HORAS EXTRAS TRIPLES 
                        Dim mVALORES_HRS_EXTRAS_11() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHORAEXTRA.HorasExtraTriples)
                        .ITEM("11").Cap1 += mHORAEXTRA.HorasExtraTriples
                        .ITEM("11").Total += mVALORES_HRS_EXTRAS_11(0)          'Monto de pago
                        .ITEM("PGR1").Total += mVALORES_HRS_EXTRAS_11(2)        'Monto Gravado
                        ' Triple hours carry no exemption; their whole pay goes to PGR1 and to
                        ' Gravado.
                        .ITEM("11").Exento = 0
                        .ITEM("11").Gravado = .ITEM("11").Total - .ITEM("11").Exento
                    End If
                Next
                ' EXEN is only added to; EX17 and EX18 are not set by this method and hold
                ' whatever earlier steps left in them.
                .ITEM("EXEN").Total += .ITEM("EX10").Total
                .ITEM("EXEN").Total += .ITEM("EX17").Total
                .ITEM("EXEN").Total += .ITEM("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settlement overtime, worked holidays and worked rest days, priced from captured quantities
    ''' rather than weekly records; mCONCEPTOSHrs is not read. Each concept is priced only when
    ''' Capturado, with Cap1 as the count (hours for 10 and 11, days for 17 and 18). The exempt cap
    ''' of five minimum daily wages, doubled when concept 10 has 9 or more hours, is shared in
    ''' order: 10 first, then 17 against what 10 used, then 18 against what 10 and 17 used.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Inicializar. Conceptos que usa este proceso
                .ITEM("10").Total = 0
                .ITEM("11").Total = 0
                ' Only these three are reset; EX17 and EX18 are assigned below only when their
                ' concept is captured, otherwise they keep earlier values, which are still added
                ' to EXEN at the end.
                .ITEM("EX10").Total = 0

                Dim mSalarioMinimo As Double
                Dim mMontoExento As Double
                ' Example: Cap1 of 6 hours gives one allowance and 12 hours give two, so with a
                ' minimum wage of 100 the cap is 500 or 1000. The count is taken before the
                ' capture check, so it also governs 17 and 18 when 10 is not captured.
                Dim nExentos As Integer = IIf(.ITEM("10").Cap1 < 9, 1, 2)

                With .ITEM("10")
                    If .Capturado Then
                        mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mMontoExento = mSalarioMinimo * 5 * nExentos

                        ' Double pay per hour is an eighth of the daily wage times two. Example:
                        ' SueldoDiario 400 and 6 hours give 400 / 8 * 2 * 6 = 600.
                        .Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Cap1
                        ' At or below the minimum wage the whole amount is exempt and nothing is
                        ' added to PGR1.
                        If mTRABAJADOR.SueldoDiario <= mSalarioMinimo Then 'Si ganan menos del salario minimo toda la percepcion pasa a ser exenta.
                            mCONCEPTOS.ITEM("EX10").Total = mCONCEPTOS.ITEM("10").Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' Half of the overtime is exempt up to the cap. Example: total 600
                            ' with cap 500 gives half 300, within the cap, so 300 exempt and 300
                            ' to PGR1; total 2000 gives half 1000, over the cap, so 500 exempt and
                            ' 1500 to PGR1.
                            If .Total / 2 <= mMontoExento Then
                                mCONCEPTOS.ITEM("EX10").Total = .Total / 2
                                mCONCEPTOS.ITEM("PGR1").Total += .Total / 2
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS.ITEM("EX10").Total = mMontoExento '        monto total de exencion
                                mCONCEPTOS.ITEM("PGR1").Total += .Total - mMontoExento            'Total - Monto exento
                                .Exento = mMontoExento
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With

                With .ITEM("11")
                    If .Capturado Then
                        ' Triple hours: an eighth of the daily wage times three per hour, all
                        ' taxed. Example: daily 400 and 3 hours give 450, all added to PGR1.
                        .Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Cap1
                        mCONCEPTOS.ITEM("PGR1").Total += .Total
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End If
                End With

                ' Worked holidays, priced at twice the daily wage for each day in Cap1.
                With .ITEM("17")
                    If .Capturado Then
                        mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mMontoExento = mSalarioMinimo * 5 * nExentos

                        ' Example: 1 holiday at a daily wage of 400 gives 800.
                        .Total = (mTRABAJADOR.SueldoDiario * 2) * .Cap1

                        If mTRABAJADOR.SueldoDiario <= mSalarioMinimo Then 'Si ganan menos del salario minimo toda la percepcion pasa a ser exenta.
                            mCONCEPTOS.ITEM("EX17").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' The half that could be exempt is tested together with what concept
                            ' 10 already used, so both share one cap. Example: cap 500, EX10 300
                            ' and holiday total 800: 400 + 300 = 700 exceeds 500, so EX17 = 200
                            ' and 600 goes to PGR1.
                            If .Total / 2 + mCONCEPTOS.ITEM("EX10").Total <= mMontoExento Then
                                mCONCEPTOS.ITEM("EX17").Total = .Total / 2
                                mCONCEPTOS.ITEM("PGR1").Total += .Total / 2
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS.ITEM("EX17").Total = mMontoExento - mCONCEPTOS.ITEM("EX10").Total
                                mCONCEPTOS.ITEM("PGR1").Total += .Total - mCONCEPTOS.ITEM("EX17").Total   'Total - Monto exento
                                .Exento = mMontoExento - mCONCEPTOS.ITEM("EX10").Total
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With

                ' Worked rest days, same pricing as holidays, competing for whatever cap remains
                ' after EX10 and EX17.
                With .ITEM("18")
                    If .Capturado Then
                        mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mMontoExento = mSalarioMinimo * 5 * nExentos

                        .Total = (mTRABAJADOR.SueldoDiario * 2) * .Cap1

                        If mTRABAJADOR.SueldoDiario <= mSalarioMinimo Then 'Si ganan menos del salario minimo toda la percepcion pasa a ser exenta.
                            mCONCEPTOS.ITEM("EX18").Total = .Total
                            .Exento = .Total
                            .Gravado = .Total - .Exento
                        Else
                            ' Example: cap 1000, EX10 500, EX17 300 and rest-day total 600: 300 +
                            ' 800 = 1100 exceeds 1000, so EX18 = 200 and 400 goes to PGR1.
                            If .Total / 2 + mCONCEPTOS.ITEM("EX10").Total + mCONCEPTOS.ITEM("EX17").Total <= mMontoExento Then
                                mCONCEPTOS.ITEM("EX18").Total = .Total / 2
                                mCONCEPTOS.ITEM("PGR1").Total += .Total / 2
                                .Exento = .Total / 2
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS.ITEM("EX18").Total = mMontoExento - mCONCEPTOS.ITEM("EX10").Total - mCONCEPTOS.ITEM("EX17").Total
                                mCONCEPTOS.ITEM("PGR1").Total += .Total - mCONCEPTOS.ITEM("EX18").Total   'Total - Monto exento
                                .Exento = mMontoExento - mCONCEPTOS.ITEM("EX10").Total - mCONCEPTOS.ITEM("EX17").Total
                                .Gravado = .Total - .Exento
                            End If
                        End If
                    End If
                End With

                ' EXEN is added to, not reset, so this method must run once per calculation for
                ' these exemptions to be counted once.
                .ITEM("EXEN").Total += .ITEM("EX10").Total
                .ITEM("EXEN").Total += .ITEM("EX17").Total
                .ITEM("EXEN").Total += .ITEM("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime hours and splits the pay. Returns total pay at index 0, exempt at 1
    ''' and taxed at 2; index 3 stays zero. MontoAnterior is not read, so the cap is not reduced by
    ''' earlier exemptions. At or below the minimum wage everything is exempt and index 2 stays
    ''' zero. On an exception the message is shown and the function returns Nothing, so a caller
    ''' indexing the result fails inside its own handler.
    ''' </summary>
    Public Overrides Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        'nExentas Se pasa de nivel en nivel para pasar el numero de veces que a la persona se le pueden dar las horas extras
        Dim mVALORES_HRS_EXTRAS(3) As Double
        Try
            With mTRABAJADOR
                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' nExentos scales the cap: 1 gives five minimum daily wages, 2 gives ten.
                Dim mMontoExento As Double = mSalarioMinimo * 5 * nExentos
                'Total de las horas extras sin exentar
                mVALORES_HRS_EXTRAS(0) = .SueldoDiario / 8 * 2 * Horas
                If .SueldoDiario <= mSalarioMinimo Then        'Si ganan menos del salario minimo toda la percepcion pasa a ser exenta.
                    mVALORES_HRS_EXTRAS(1) = mVALORES_HRS_EXTRAS(0)
                Else
                    ' Example: daily 400, minimum 100, 4 hours, one allowance: pay 400, half 200
                    ' fits within 500, so 200 exempt and 200 taxed.
                    If mVALORES_HRS_EXTRAS(0) / 2 <= mMontoExento Then
                        mVALORES_HRS_EXTRAS(1) = mVALORES_HRS_EXTRAS(0) / 2 '       monto total de exencion
                        mVALORES_HRS_EXTRAS(2) = mVALORES_HRS_EXTRAS(0) / 2 'Porcion gravada
                    Else
                        mVALORES_HRS_EXTRAS(1) = mMontoExento  'Monto exento
                        mVALORES_HRS_EXTRAS(2) = mVALORES_HRS_EXTRAS(0) - mMontoExento '    monto total gravado
                    End If
                End If
                Return mVALORES_HRS_EXTRAS
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Triple overtime is wholly taxed: index 0 and index 2 both hold the pay and index 1 (exempt)
    ''' stays zero. Example: daily 240 and 2 hours give 240 / 8 * 3 * 2 = 180.
    ''' </summary>
    Public Overrides Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mVALORES_HRS_EXTRAS(3) As Double
        Try
            With mTRABAJADOR
                mVALORES_HRS_EXTRAS(0) = .SueldoDiario / 8 * 3 * Horas
                mVALORES_HRS_EXTRAS(2) = mVALORES_HRS_EXTRAS(0)
                mVALORES_HRS_EXTRAS(2) = mVALORES_HRS_EXTRAS(0)

                Return mVALORES_HRS_EXTRAS
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices worked holidays at twice a daily wage per day and splits the pay, with MontoAnterior
    ''' as exemption already taken from the same cap by earlier concepts. When the worker had a
    ''' salary movement in the period and the first holiday found in the period's cut range falls on
    ''' or before FechaModificacion, SalarioAnterior prices the pay. The minimum-wage test still
    ''' uses the current SueldoDiario. The exempt and taxed parts returned add up to the pay.
    ''' </summary>
    Public Overrides Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mVALORES(3) As Double
        Try
            With mTRABAJADOR
                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim mMontoExento As Double = mSalarioMinimo * 5 * nExentos
                ' Starts at the current wage and is replaced only by the salary-change check
                ' below.
                Dim mSueldoDiario As Double = .SueldoDiario
                Dim mDatos() As DataRow
                Dim mWHERE As String
                '*** INICIO CAMBIOS POR APLICACION DE AUMENTOS PRIORIDAD DESARROLLO 26/04/2012 ***
                If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                    ' gdtFESTIVOS is a shared table of holidays with mes and dia columns; with no
                    ' table or no rows the current wage is kept.
                    If (gdtFESTIVOS IsNot Nothing) AndAlso (gdtFESTIVOS.Rows.Count > 0) Then
                        ' Within one month, matches holidays between the two cut days. Otherwise
                        ' matches holidays from the start cut day to the end of its month, or from
                        ' the start of the end month up to the end cut day, so periods spanning
                        ' two months are covered.
                        If mPERIODO.FechaCorteInicial.Month = mPERIODO.FechaCorteFinal.Month Then
                            mWHERE = "mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & " AND dia <= " & mPERIODO.FechaCorteFinal.Day
                        Else
                            ' Example: cut dates 26 December to 10 January give (mes = 12 AND dia
                            ' >= 26) OR (mes = 1 AND dia <= 10).
                            mWHERE = "(mes = " & mPERIODO.FechaCorteInicial.Month & " AND dia >= " & mPERIODO.FechaCorteInicial.Day & ") OR (mes = " & mPERIODO.FechaCorteFinal.Month & " AND dia <= " & mPERIODO.FechaCorteFinal.Day & ")"
                        End If
                        mDatos = gdtFESTIVOS.Select(mWHERE)
                        If (mDatos.Length > 0) Then
                            ' The date is built from the holiday row's day and month, with the
                            ' year of the cut date in that month. Only the first matching row is
                            ' checked.
                            Dim mMes As Integer = CInt(mDatos(0).Item("mes"))
                            ' A month earlier than the start cut month belongs to the end year: in
                            ' the December to January example, a January holiday takes the year of
                            ' the end cut date and a December one the year of the start cut date.
                            Dim mAnio As Integer = IIf(mMes < mPERIODO.FechaCorteInicial.Month, mPERIODO.FechaCorteFinal.Year, mPERIODO.FechaCorteInicial.Year)
                            Dim mFecha As Date = New Date(mAnio, mMes, CInt(mDatos(0).Item("dia")))
                            If mFecha <= mTRABAJADOR.FechaModificacion Then
                                'El pago del festivo, en caso de haber cambiado el sueldo el cálculo es diferente.
                                mSueldoDiario = mTRABAJADOR.SalarioAnterior
                            End If
                        End If
                    End If
                End If

                ' Example: 1 day at a wage of 300 gives 600.
                mVALORES(0) = mSueldoDiario * 2 * Dias
                'Verifica si se excendio con el salario minimo o no
                If .SueldoDiario <= mSalarioMinimo Then
                    mVALORES(1) = mVALORES(0)
                Else
                    ' Example: pay 800, MontoAnterior 200, cap 500: 400 + 200 = 600 exceeds 500,
                    ' so exempt 500 - 200 = 300 and taxed 800 - 500 + 200 = 500.
                    If mVALORES(0) / 2 + MontoAnterior <= mMontoExento Then
                        mVALORES(1) = mVALORES(0) / 2
                        mVALORES(2) = mVALORES(0) / 2
                    Else
                        mVALORES(1) = mMontoExento - MontoAnterior
                        mVALORES(2) = mVALORES(0) - mMontoExento + MontoAnterior
                    End If
                End If
                Return mVALORES
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same exempt split as SUB_FESTIVO_ for worked rest days, priced at the current SueldoDiario
    ''' with no salary-change check.
    ''' </summary>
    Public Overrides Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mVALORES(3) As Double
        Try
            With mTRABAJADOR
                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim mMontoExento As Double = mSalarioMinimo * 5 * nExentos
                ' Example: 2 rest days at 250 give 1000; with MontoAnterior 0 and cap 500, half
                ' 500 fits exactly, so 500 exempt and 500 taxed.
                mVALORES(0) = .SueldoDiario * 2 * Dias
                If .SueldoDiario <= mSalarioMinimo Then
                    mVALORES(1) = mVALORES(0)
                Else
                    If mVALORES(0) / 2 + MontoAnterior <= mMontoExento Then
                        mVALORES(1) = mVALORES(0) / 2
                        mVALORES(2) = mVALORES(0) / 2
                    Else
                        mVALORES(1) = mMontoExento - MontoAnterior
                        mVALORES(2) = mVALORES(0) - mMontoExento + MontoAnterior
                    End If
                End If
                Return mVALORES
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " + ex.Message)
        End Try
    End Function

    ' Función: p_17_TiempoExtraFestivoTrabajado
    ' Objetivo: Calcular el pago del tiempo extra y festivo trabajado
    ' Fecha de Creación: 18/02/2008
    ' Modificaciones: --/--/---- 
    Public Overrides Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Worked holidays for the settlement. With a capture, Cap1 is a day count priced at twice
        ' SueldoDiario, while Cap2 or Cap3 are taken as ready amounts; without one Total is zero.
        ' The split uses a cap of its own with one allowance, ignoring EX10, and writes only
        ' Exento and Gravado of concept 17, not EX17 or PGR1. Running after
        ' p_10_HORAS_EXTRAS_FIN2, it replaces the Total and Exento that step set on concept 17,
        ' and Gravado too above the minimum wage.
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mHorase As CLS_TIEMPoEXTRA
        Dim mExentos As Double = 1
        Try
            mCONCEPTO = mCONCEPTOS.ITEM("17") 'PAGO DEL FESTIVO TRABAJADO
            Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            Dim mMontoExento As Double = mSalarioMinimo * 5 * mExentos

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    ' Example: 2 days at a daily wage of 350 give 2 * 700 = 1400.
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mCONCEPTO.Total = 0
            End If

            ' In this branch Gravado is left as it was, not set to zero.
            If mTRABAJADOR.SueldoDiario <= mSalarioMinimo Then 'Si ganan menos del salario minimo toda la percepcion pasa a ser exenta.
                mCONCEPTO.Exento = mCONCEPTO.Total
            Else
                ' Example: total 1400 with minimum 100: cap 500, half 700 exceeds it, so Exento
                ' 500 and Gravado 900.
                If mCONCEPTO.Total * 0.5 <= mMontoExento Then
                    mCONCEPTO.Exento = mCONCEPTO.Total * 0.5
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                Else
                    mCONCEPTO.Exento = mMontoExento 'Monto exento
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento 'Total - Monto exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " + ex.Message)
        End Try
    End Function

    ' Función: p_18_DescansoTrabajado
    ' Objetivo: Calcular el pago de descanso trabajado
    ' Fecha de Creación: 10/03/2010
    ' Modificaciones: --/--/----
    Public Function p_18_DescansoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Worked rest days for the settlement, with the same capture, pricing and exempt rules as
        ' p_17_TiempoExtraFestivoTrabajado but on concept 18; its cap starts fresh and does not
        ' see what holidays or overtime used. Like that step, it runs after p_10_HORAS_EXTRAS_FIN2
        ' and replaces what that step set on concept 18, leaving EX18 as it was.
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mHorase As CLS_TIEMPoEXTRA
        Dim mExentos As Double = 1
        Try
            mCONCEPTO = mCONCEPTOS.ITEM("18") 'PAGO DEL DESCANSO TRABAJADO

            Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            Dim mMontoExento As Double = mSalarioMinimo * 5 * mExentos

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mCONCEPTO.Total = 0
            End If

            If mTRABAJADOR.SueldoDiario <= mSalarioMinimo Then 'Si ganan menos del salario minimo toda la percepcion pasa a ser exenta.
                mCONCEPTO.Exento = mCONCEPTO.Total
            Else
                ' Example: 1 day at 500 gives 1000; with cap 500 the half of 500 fits exactly, so
                ' 500 exempt and 500 taxed.
                If mCONCEPTO.Total * 0.5 <= mMontoExento Then
                    mCONCEPTO.Exento = mCONCEPTO.Total * 0.5
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                Else
                    mCONCEPTO.Exento = mMontoExento     'Monto exento
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento '    monto total gravado
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrabajado : " + ex.Message)
        End Try
    End Function

    ' Función: p_19_PRIMA_DOMINICAL_FIN_
    ' Objetivo: Calcula la prima dominical de acuerdo a lo trabajado en la quincena
    ' Fecha de Creación: --/03/2012
    ' Modificaciones: 22/03/2012 Se corrige si es menor el total al exento
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sunday premium. Cap2 takes precedence as a Sunday count paid without any exclusion
        ' check; otherwise Cap1 is the count, paid only if the worker's type, department and
        ' position are absent from the three comma-separated exclusion lists in gPARAMS02 and
        ' neither rest day is DOMINGO. Pay is Sundays times SueldoDiario times the PrimaDominical
        ' factor; the exempt part is one minimum daily wage per Sunday, and any excess is added to
        ' PGR1.
        Try
            Dim mSalarioMinimo As Double
            With mCONCEPTOS
                ' Or does not short-circuit, so all three conditions are evaluated; any one of
                ' them enters the calculation.
                If .ITEM("19").Cap1 <> 0 Or .ITEM("19").Cap2 <> 0 Or .ITEM("19").Capturado Then
                    If .ITEM("19").Cap2 <> 0 Then
                        .ITEM("19").Total = .ITEM("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Example: 2 Sundays, daily 400, factor 0.25, minimum 100: pay 200 equals
                        ' the cap of 200, is not greater, so it is all exempt. At a daily wage of
                        ' 600 the pay is 300, so 200 exempt and 100 to PGR1.
                        If .ITEM("19").Total > mSalarioMinimo * .ITEM("19").Cap2 Then
                            .ITEM("EX19").Total = mSalarioMinimo * .ITEM("19").Cap2
                            .ITEM("PGR1").Total += .ITEM("19").Total - mSalarioMinimo * .ITEM("19").Cap2 'Total - Monto exento
                            .ITEM("19").Exento = mSalarioMinimo * .ITEM("19").Cap2 'Monto exento
                            .ITEM("19").Gravado = .ITEM("19").Total - .ITEM("19").Exento 'Total - Monto exento
                        Else
                            .ITEM("EX19").Total = .ITEM("19").Total
                            .ITEM("19").Exento = .ITEM("19").Total     'Monto exento
                            .ITEM("19").Gravado = .ITEM("19").Total - .ITEM("19").Exento '    monto total gravado
                        End If
                    Else
                        If .ITEM("19").Cap1 <> 0 Then
                            'Validando si no debe pagar prima dominical
                            Dim WTipos() As String
                            Dim WDeptos() As String
                            Dim WPuestos() As String

                            ' Split keeps spaces while the worker fields are trimmed before
                            ' comparing, so list entries written with spaces around the commas do
                            ' not match.
                            WTipos = gPARAMS02.NoPagaPrimaDominicalTT.Split(",")
                            WDeptos = gPARAMS02.NoPagaPrimaDominicalDepto.Split(",")
                            WPuestos = gPARAMS02.NoPagaPrimaDominicalPuesto.Split(",")
                            Dim i As Integer

                            Dim total As Integer = UBound(WTipos)
                            For i = 0 To total
                                If WTipos(i) = mTRABAJADOR.TipoTrabajador.Trim Then
                                    ' Leaving here also skips the EXEN update at the end, so no
                                    ' Sunday exemption reaches EXEN for an excluded worker in this
                                    ' run.
                                    Exit Function
                                End If
                            Next

                            total = UBound(WDeptos)
                            For i = 0 To total
                                If WDeptos(i) = mTRABAJADOR.ClaveDepartamento.Trim Then
                                    Exit Function
                                End If
                            Next

                            total = UBound(WPuestos)
                            For i = 0 To total
                                If WPuestos(i) = mTRABAJADOR.ClavePuesto.Trim Then
                                    Exit Function
                                End If
                            Next

                            ' A worker whose rest day is Sunday gets no premium; the comparison is
                            ' exact on the trimmed text.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then Exit Function

                            ' Same price as the Cap2 path: count times daily wage times the
                            ' factor.
                            .ITEM("19").Total = .ITEM("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                            If .ITEM("19").Total > mSalarioMinimo * .ITEM("19").Cap1 Then
                                .ITEM("EX19").Total = mSalarioMinimo * .ITEM("19").Cap1
                                .ITEM("PGR1").Total += .ITEM("19").Total - mSalarioMinimo * .ITEM("19").Cap1 'Total - Monto exento
                                .ITEM("19").Exento = mSalarioMinimo * .ITEM("19").Cap1 'Monto exento
                                .ITEM("19").Gravado = .ITEM("19").Total - .ITEM("19").Exento 'Total - Monto exento
                            Else
                                .ITEM("EX19").Total = .ITEM("19").Total
                                .ITEM("19").Exento = .ITEM("19").Total     'Monto exento
                                .ITEM("19").Gravado = .ITEM("19").Total - .ITEM("19").Exento '    monto total gravado
                            End If
                        End If
                    End If
                End If
                ' EX19 is added even when no branch set it in this run, so a value left by an
                ' earlier step also reaches EXEN.
                .ITEM("EXEN").Total += .ITEM("EX19").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " + ex.Message)
        End Try
    End Function

    ' Función: d_51_Ispt
    ' Objetivo: Calcular el impuesto Sobre la Renta
    ' Fecha de Creación: 02/02/2008
    ' Modificaciones: --/--/----
    Public Overrides Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Income tax for the settlement. A captured concept 51 wins: the first nonzero of Cap1,
        ' Cap2, Cap3, otherwise Total is left unchanged. Without a capture the taxed base PGR1, or
        ' its capture, is turned into a monthly base, table 113 gives the tax and table 115 the
        ' subsidy, intermediate amounts are kept in IMP1 and CRED, and their difference becomes
        ' concept 51 when positive.
        Dim mBaseGravable As Double
        Try
            With mCONCEPTOS
                'Si el usuario modifico el calculo del Isr, setear ese valor y no calcular nada
                If .ITEM("51").Capturado Then
                    If .ITEM("51").Cap1 <> 0 Then
                        .ITEM("51").Total = .ITEM("51").Cap1
                    Else
                        If .ITEM("51").Cap2 <> 0 Then
                            .ITEM("51").Total = .ITEM("51").Cap2
                        Else
                            If .ITEM("51").Cap3 <> 0 Then
                                .ITEM("51").Total = .ITEM("51").Cap3
                            End If
                        End If
                    End If
                Else
                    ' Days in the period: current, vacation, pending and paid-leave days. These
                    ' come from the day-count steps, so they must run before this one.
                    Dim mPeriodoDIAS = (.ITEM("DVIG").Total + .ITEM("DVAC").Total + .ITEM("DPEND").Total + .ITEM("DICG").Total)
                    Dim mPeriodoAcumulado = (mANUALES.ITEM("DVIG").AcumuladoMensual + mANUALES.ITEM("DPEND").AcumuladoMensual + mANUALES.ITEM("DVAC").AcumuladoMensual + mANUALES.ITEM("DICG").AcumuladoMensual)

                    'Si el se modifica el calculo de la base gravable...
                    ' A captured PGR1 follows the same base rules as the computed one, below.
                    If .ITEM("PGR1").Capturado Then
                        If .ITEM("PGR1").Cap1 <> 0 Then
                            .ITEM("PGR1").Total = .ITEM("PGR1").Cap1
                        Else
                            If .ITEM("PGR1").Cap2 <> 0 Then
                                .ITEM("PGR1").Total = .ITEM("PGR1").Cap2
                            Else
                                If .ITEM("PGR1").Cap3 <> 0 Then
                                    .ITEM("PGR1").Total = .ITEM("PGR1").Cap3
                                End If
                            End If
                        End If
                    End If

                    ' In the month's first period the period income is scaled to a 30-day month.
                    ' Example: PGR1 1500 over 15 days gives 1500 / 15 * 30 = 3000. Zero days give
                    ' a zero base rather than a division by zero. Later periods add the income
                    ' already accumulated for the month instead.
                    If mPERIODO.IsMesInicio Then
                        If mPeriodoDIAS > 0 Then
                            mBaseGravable = (.ITEM("PGR1").Total / mPeriodoDIAS) * 30
                        Else
                            mBaseGravable = 0
                        End If
                    Else
                        mBaseGravable = (.ITEM("PGR1").Total + mANUALES.ITEM("PGR1").AcumuladoMensual)
                    End If

                    ' Each lookup takes the same base; table 113 supplies the lower limit, fixed
                    ' fee and rate, and table 115 the subsidy amount.
                    Dim mGetTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravable)
                    Dim mGetTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravable)
                    Dim mGetTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravable)

                    Dim mLimiteInferior As Double = mGetTablaImpuestos113.LimiteInferior
                    Dim mCuotaFija As Double = mGetTablaImpuestos113.CuotaFija
                    Dim mExcedente As Double = mGetTablaImpuestos113.Excedente / 100
                    ' Tax is the excess over the bracket's lower limit times the rate plus the
                    ' fixed fee; Excedente is a percentage, hence the division by 100. Example:
                    ' base 3000, lower limit 2000, rate 10 and fee 100 give 1000 * 0.10 + 100 =
                    ' 200.
                    Dim mIsrMensual As Double = (mBaseGravable - mLimiteInferior) * mExcedente + mCuotaFija 'Meter el porcentaje a las cuotas fijas

                    If mPERIODO.IsMesInicio Then
                        ' First period: the monthly tax is prorated by days, e.g. 200 / 30 * 15 =
                        ' 100. Later periods: the IMP1 already accumulated this month is
                        ' subtracted, so only the difference is charged.
                        .ITEM("IMP1").Total = (mIsrMensual / 30) * mPeriodoDIAS
                    Else
                        .ITEM("IMP1").Total = mIsrMensual - mANUALES.ITEM("IMP1").AcumuladoMensual
                    End If

                    'Calcula la tabla del subsidio (credito al salario)
                    Dim mSubsidio As Double = mGetTablaImpuestos115.CuotaFija
                    ' The subsidy is prorated, or offset by the CRED accumulated this month, in
                    ' the same way as the tax.
                    If mPERIODO.IsMesInicio Then
                        .ITEM("CRED").Total = (mSubsidio / 30) * mPeriodoDIAS
                    Else
                        .ITEM("CRED").Total = mSubsidio - mANUALES.ITEM("CRED").AcumuladoMensual
                    End If

                    'Si el usuario modifico el subsidio al empleo se respeta el calculo del usuario
                    If .ITEM("CRED").Capturado Then
                        ' The caps are tested as Boolean here, which is true for any nonzero
                        ' value; a captured subsidy overrides the computed one.
                        If .ITEM("CRED").Cap1 Then
                            .ITEM("CRED").Total = .ITEM("CRED").Cap1
                        Else
                            If .ITEM("CRED").Cap2 Then
                                .ITEM("CRED").Total = .ITEM("CRED").Cap2
                            Else
                                If .ITEM("CRED").Cap3 Then
                                    .ITEM("CRED").Total = .ITEM("CRED").Cap3
                                End If
                            End If
                        End If
                    End If

                    ' Example: IMP1 100 and CRED 120 give -20, so concept 51 is set to zero; a
                    ' negative net is not carried into 51.
                    Dim mImpuestoNeto = .ITEM("IMP1").Total - .ITEM("CRED").Total

                    If mImpuestoNeto > 0 Then
                        .ITEM("51").Total = mImpuestoNeto
                        .ITEM("51A").Total = 0
                    Else
                        .ITEM("51").Total = 0
                        .ITEM("51A").Total = 0
                    End If

                    'Si el impuesto a pagar es 0 la base gravable solo se usa para calcular el subsidio
                    '*** CAMBIO DE SUBSIDIO NEGATIVO QUINCENAL 2012 INDICACION DEL 24/02/2012
                    If .ITEM("51A").Total <> 0 Then
                        .ITEM("51").Total = 0
                        .ITEM("51A").Total = 0
                        .ITEM("CRED").Total = .ITEM("IMP1").Total
                    End If

                    ' A captured 51A replaces the value set above, the first nonzero cap winning.
                    If .ITEM("51A").Capturado Then
                        If .ITEM("51A").Cap1 Then
                            .ITEM("51A").Total = .ITEM("51A").Cap1
                        Else
                            If .ITEM("51A").Cap2 Then
                                .ITEM("51A").Total = .ITEM("51A").Cap2
                            Else
                                If .ITEM("51A").Cap3 Then
                                    .ITEM("51A").Total = .ITEM("51A").Cap3
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_Ispt (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ' Función: c_DVIG_DiasTrabajados
    ' Objetivo: Número de Días Trabajados
    ' Fecha de Creación: 18/02/2008
    ' Modificaciones: --/--/----
    Public Function c_DVIG_DiasTrabajadosFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Days worked for the settlement: a captured value first, otherwise the worker's
        ' DiasTrabajados floored at zero, so -2 becomes 0.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.ITEM("DVIG")
            'Si Existe mas de una movimiento el siguiente proceso está sujeto a revisión
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mCONCEPTO.Total = mTRABAJADOR.DiasTrabajados
                mCONCEPTO.Total = IIf(mCONCEPTO.Total > 0, mCONCEPTO.Total, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosFIN : " + ex.Message)
        End Try
    End Function

    ' Función: c_DVAC_DiasVacaciones
    ' Objetivo: Número de Días de Vacaciones
    ' Fecha de Creación: 18/02/2008
    ' Modificaciones: --/--/----
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Vacation days: a captured value first; otherwise taken from the worker only when the
        ' settlement's ConsideraNomina is set, floored at zero. When it is not set and nothing is
        ' captured, Total keeps its previous value.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.ITEM("DVAC")
            'Si Existe mas de una movimiento el siguiente proceso está sujeto a revisión
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                If mFINIQUITO.ConsideraNomina Then
                    ' Example: DiasVacaciones of -1 becomes 0; 6 stays 6.
                    mCONCEPTO.Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the settlement as one fixed sequence over the shared mCONCEPTOS. Day counts come first
    ''' because d_51_Ispt reads DVIG, DVAC, DPEND and DICG. Earnings follow, several of them adding
    ''' exempt amounts to EXEN and taxed amounts to PGR1, then the earnings totals, deductions
    ''' before tax, tax, the remaining deductions, provisions and final totals. Since the steps
    ''' shown in this class catch their own errors, a failing step among them shows a message and
    ''' the sequence goes on with the next.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            With Me
                'Se usan algunos conceptos que los calcula la nomina

                'Procesos Comunes con La Nómina
                .c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)    'DVAC
                .c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'DPEND
                .c_DVIG_DiasTrabajadosFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'DVIG
                .c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'DAUS
                .c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'DIPE
                .c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'DICG
                .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)     'DDESC
                .c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'DINC
                .c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'DIMA
                .c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'DIRT

                'FINIQUITOS MODULO DESARROLLO PRIORIDAD 23/04/2012 ***
                .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_03_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Permiso Sin Goce
                .p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'Permiso Con Goce
                .p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Settlement overtime uses the capture-based version, which also fills EX17 and
                ' EX18 from captured holidays and rest days; it precedes p_17 and p_18, which then
                ' set Total, Exento and Gravado of those concepts again by their own rules while
                ' EX17 and EX18 stay as this step left them.
                .p_10_HORAS_EXTRAS_FIN2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                .p_13_TurnosDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS) 'Conceptos revisados
                .p_18_DescansoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                .p_22_AyudaTransporte(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_23_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_24_AyudaRenta(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_26_Inscentivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)  'Concepto Capturado
                .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Retirement gratuity, indemnity and seniority premium receive mFINIQUITO; the
                ' indemnity exemptions are worked out right after them.
                .p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
                .p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

                .c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .p_35_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_35A_CompensacionesAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Concept 42 must be computed before the current savings fund is settled, because
                ' p_44 and p_44A add its Total to their own.
                .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Prior-year savings, 44B and 44C, are set from captures before the current fund
                ' is settled.
                .p_44B_LiquidacionEjercicioAntFondoTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                .p_44C_LiquidacionEjercicioAntFondoEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'EL ENTEGA ACUMULADO DEL FONDO DE AHORRO AL TRABAJADOR
                .p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                'EL ENTEGA ACUMULADO DEL FONDO DE AHORRO DE lA EMPRESAAL TRABAJADOR
                .p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'Percepciones Antes del ISR (Comun con la Qna)
                .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'CONCEPTO= 50 AJUSTE AL SUELDO NETO
                .p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Called with "F", as is fnAplicaSaldoSyDeducciones below; it resolves to this
                ' instance even without the With prefix.
                fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
                ' Runs here for the earnings total and again at the totals stage, after deductions
                ' and provisions are computed.
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'CONCEPTO= EXEN EXENTOS DE NOMINA
                .c_EXEN_DEDUCIBLE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)           'CONCEPTO= EXEN EXENTOS DE ISR GENERADOS POR DEDUCCION

                ' d_51_Ispt reads PGR1 as the taxed base, so every earnings step that adds to it
                ' runs above this point.
                .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'CONCEPTO= PGR1 PERCEPCIOBES GRAVADAS


                'Deducciones Antes de ISR (Comuun con la Qna)
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                'Calcula impuesto
                .d_51_Ispt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)    'CONCEPTO = 51 IMPUESTO
                .d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'Calcula el imss
                .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS)              'CONCEPTO = 52 Imss

                'Deducciones (Comun con la Qna)
                .d_53_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)       'CONCEPTO = 53 PAGO DE VALES DE DESPENSA
                ' The savings-fund deductions also receive mSALDOS, the same balances that p_44
                ' and p_44A settled from.
                .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                .d_54E_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)  'CONCEPTO = 55 PENSION ALIMENTICIA
                .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)      'CONCEPTO = 56 CREDITO INFONAVIT
                .d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)    'CONCEPTO = 56A AJUSTE INFONAVIT
                .d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                .d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'Prestamos a Tipo Alimentos (Ayuda de Renta) 
                'PROVISIONES (Comun con la Quincena)
                .c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'CONCEPTO= PIMSP PROVISION PATRON AL IMSS
                .c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)          'CONCEPTO= PINFP PROVISION PATRON AL INFONAVIT
                'Incluidas en la quincenal
                .c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)                'CONCEPTO= AGUI PROVISION AGUINALDP
                .c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                .c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                'TOTALES (Comun con la Qna)
                .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)     'CONCEPTO= neoPERC NETO A PAGAR (APARTIR DE AQUI NO CONSIDERAR LOS PRESTAMOS
                .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)        'CONCEPTO= neoDEDU NETO A PAGAR

                'PROCESOS POST CALCULO COMUN
                .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End With

        Catch ex As Exception
            ' An error raised in this method itself, outside the steps' own handlers, ends the
            ' rest of the sequence after the message.
            MessageBox.Show("CLS_GARDAZO_fin.ProcesarCalculoFiniquito : " + ex.Message)
        End Try
    End Sub
End Class
