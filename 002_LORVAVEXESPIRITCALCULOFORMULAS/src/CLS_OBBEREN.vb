' Computes one worker's payroll for a period by writing Total, Exento, Gravado and Cap values into
' a concept collection keyed by short codes such as "01", "DVIG" or "PGR1". The ProcesarCalculo*
' subs at the end fix the order: day counts first, then perceptions, then rebuilt sums (PERC,
' EXEN, PGR1 to PGR3), then ISR, deductions and provisions, and finally net pay and rounding.
' Steps pass results to one another through that collection, so a later step reads what an earlier
' one wrote, and several steps add into shared sums that c_PERC_PERCEPCIONES_,
' c_EXEN_ExentosNomina and c_PGR1_PERCEPCION_GRAVADA_ later rebuild from zero. Captured values
' (Capturado with Cap1, Cap2, Cap3) override computed amounts in many steps, and rates come from
' gPARAMS02, GetSalarioMinimo_ and the dbPORCIMSS and dbTIPOSINTEGRACION tables. Calculation
' errors are shown in a message box and swallowed, so a run continues with whatever totals were
' already written.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.Consoft_Logic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


''' <summary>
''' The Procesar* subs implement I_FORMULARIO and call the steps through Me, so a subclass that
''' overrides one of the Overridable steps (p_10_HORAS_EXTRAS_, p_21_PRIMA_VACACIONAL_,
''' p_42_FONDO_AHORRO_, d_51_ISPT_ and others) changes that step inside the shared sequence.
''' </summary>
Public Class CLS_OBBEREN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept "01" is days × SueldoDiario. Without a capture the days are DVIG.Total and are
    ''' copied into Cap1, e.g. 15 days at 350 give 5250; with a capture Cap1 is the day count, else
    ''' Cap2 is a direct amount, else the total is 0.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc
            Dim c As CLS_COLLECTION_CONCEPTOS
            t = mTRABAJADOR
            c = mCONCEPTOS
            If c("01").Capturado = True Then 'SI EXISTE MOVIMIENTO DE INGRESO TOMAR EL SUELDOS MENSUAL SIN IMPORTAR LOS DIAS DEL PERIODO
                If c("01").Cap1 <> 0 Then 'DIAS A PAGAR
                    ' This replaces the DVIG left by c_DVIG_DIAS_TRABAJADOR_,
                    ' c_DAUS_DIAS_AUSENTISMO_ and c_DINCAP_DIAS_INCAPACIDAD_, so later readers of
                    ' DVIG (the "40" and "41" bonuses, "42", "45", ISR days, provisions) see the
                    ' captured days; e.g. Cap1 10 at 350 gives DVIG 10 and 3500.
                    c("DVIG").Total = c("01").Cap1
                    c("01").Total = t.SueldoDiario * c("01").Cap1
                Else
                    If c("01").Cap2 <> 0 Then 'MONTO DIRECTO
                        c("01").Total = c("01").Cap2
                    Else
                        c("01").Total = 0
                    End If
                End If
            Else
                c("01").Cap1 = c("DVIG").Total
                c("01").Total = t.SueldoDiario * c("DVIG").Total
            End If
            ' No exempt share, so Gravado equals Total. The PGR1 addition is working state:
            ' c_PGR1_PERCEPCION_GRAVADA_ later replaces PGR1 with the sum of Gravado over
            ' Reglamento-80 concepts, and the ISR steps read that rebuilt value.
            c("01").Exento = 0
            c("01").Gravado = c("01").Total - c("01").Exento
            c("PGR1").Total += c("01").Total
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02" is the worker's DiasDescanso × SueldoDiario, e.g. 2 days at 350 give 700.
    ''' </summary>
    Public Function p_02_SEPTIMO_DIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc
            Dim c As CLS_COLLECTION_CONCEPTOS
            Dim difdias As Integer
            Dim fecha As Date
            Dim i As Integer
            Dim mPER As CLS_PERIODO
            Dim ndays As Integer
            t = mTRABAJADOR
            c = mCONCEPTOS
            mPER = mPERIODO
            difdias = DateDiff(DateInterval.Day, mPER.FechaInicial, mPER.FechaFinal)
            fecha = mPER.FechaInicial
            For i = 0 To difdias
                fecha = fecha.AddDays(1)
                If fecha.DayOfWeek = DayOfWeek.Sunday Then
                    ndays = ndays + 1
                End If
            Next i

            c("02").Total = mTRABAJADOR.DiasDescanso * t.SueldoDiario
        Catch ex As Exception
            MessageBox.Show("p_02_SEPTIMO_DIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "03" takes a captured nonzero Cap1 as its amount; otherwise Total keeps the value
    ''' the collection already held, and that value is still added to PGR1 and treated as fully
    ''' taxable.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            c = mCONCEPTOS

            If c("03").Capturado = True Then

                If c("03").Cap1 <> 0 Then
                    c("03").Total = c("03").Cap1
                End If
            End If

            c("PGR1").Total += c("03").Total
            c("03").Exento = 0
            c("03").Gravado = c("03").Total - c("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "04" is captured units Cap1 × gPARAMS02.CuartosExtras, e.g. 3 × 120 = 360; without a
    ''' nonzero capture the existing Total is kept and posted as fully taxable.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            c = mCONCEPTOS
            If c("04").Capturado = True Then
                If c("04").Cap1 <> 0 Then
                    c("04").Total = c("04").Cap1 * gPARAMS02.CuartosExtras
                End If
            End If
            c("PGR1").Total += c("04").Total
            c("04").Exento = 0
            c("04").Gravado = c("04").Total - c("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The DPEND capture drives this step: Cap1 becomes both DPEND.Total and "05".Cap1, and "05" is
    ''' priced at SueldoDiario per day (4 days at 350 give 1400). DPEND.Total is read later by
    ''' p_40_, p_41_, p_42_, p_45_, d_51_ISPT_ and the provisions, so this must run before them, as
    ''' ProcesarCalculoNomina does.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            c = mCONCEPTOS
            If c("DPEND").Capturado = True Then
                If c("DPEND").Cap1 <> 0 Then
                    c("DPEND").Total = c("DPEND").Cap1
                    c("05").Cap1 = c("DPEND").Total
                    c("05").Total = c("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            End If
            c("PGR1").Total += c("05").Total
            c("05").Exento = 0
            c("05").Gravado = c("05").Total - c("05").Exento
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices overtime from the CLS_TIEMPoEXTRA rows: the rows are summed into one record, the
    ''' hours are split at horasmenor into doubles ("10") and triples ("11") or, for types other
    ''' than "SA", hours handed to "15", and then holiday ("17") and rest ("18") days are priced.
    ''' The exempt shares of "10", "17" and "18" draw on one cap of 5 × salarioMinimo ×
    ''' nExentosFactorMinimo, passed along through the MontoAnterior argument. A Nothing collection
    ''' or a type "CA" worker leaves the concepts untouched.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then Exit Function
        Try
            If mTRABAJADOR.TipoTrabajador.Trim <> "CA" Then

                Dim c As CLS_COLLECTION_CONCEPTOS
                c = mCONCEPTOS
                ' Totals of "10", "EX10", "11" and "BIMS" are zeroed first because the pricing
                ' below adds to them with +=.
                c("10").Total = 0
                c("EX10").Total = 0
                c("11").Total = 0
                c("BIMS").Total = 0

                'SEPARAR PERCEPCIONES
                Dim mhe As New CLS_TIEMPoEXTRA
                ' Folds the rows into mhe by summing the hour and day fields; ClavePeriodo and
                ' Semana end up holding the last row's values.
                For Each u As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    With mhe
                        .DescansoActuales += u.DescansoActuales
                        .DescansoAnteriores += u.DescansoAnteriores
                        .DescansoTotal += u.DescansoTotal
                        .FestivoActual += u.FestivoActual
                        .FestivoAnteriores += u.FestivoAnteriores
                        .FestivoTotal += u.FestivoTotal
                        .HorasExtraActuales += u.HorasExtraActuales
                        .HorasExtraAnteriores += u.HorasExtraAnteriores
                        .HorasExtraTotales += u.HorasExtraTotales
                        mhe.ClavePeriodo = u.ClavePeriodo
                        ' Total works as a counter here: it grows by one whenever a row's Semana
                        ' differs from the previous row's, the first row being compared with a
                        ' fresh CLS_TIEMPoEXTRA; rows for weeks 14, 14, 15 add 1 at the change to
                        ' 15, plus 1 at the first row if it differs from the fresh value.
                        .Total += IIf(mhe.Semana <> u.Semana, 1, 0)
                        mhe.Semana = u.Semana
                    End With
                    u = Nothing
                Next

                'CALCULO DE HORAS EXTRAS
                Dim hemonto As Double = 0
                Dim hesemana, nExentosFactorMinimo As Integer
                ' horasmenor is the split point: hours up to it are priced as doubles, hours above
                ' it go to triples or to "15". 18 is the starting value.
                Dim horasmenor As Integer = 18
                ' For types other than "SA" horasmenor is lowered so the hours above it form a
                ' multiple of 4: 21 hours give (21 − 18) Mod 4 = 3, then 4 − 3 = 1, so horasmenor
                ' becomes 17 with 4 hours above; 25 hours give 17 with 8 above. At or below 18
                ' hours the Mod result is 0 or negative and nothing changes.
                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" Then
                    hesemana = (mhe.HorasExtraActuales - horasmenor) Mod 4
                    If hesemana > 0 Then
                        hesemana = 4 - hesemana
                        horasmenor = horasmenor - hesemana
                    End If
                End If

                ' The exemption multiplier is 2 when the week counter passed 1 and 1 otherwise,
                ' doubling ExentoMinimo inside the pricing helpers; mhe.Total is then cleared
                ' because it only served as that counter.
                nExentosFactorMinimo = IIf(mhe.Total > 1, 2, 1)

                '---- PASO NUMERO 1--- HORAS EXTRAS ACTUALES----------------------------------------------
                '--------APLICANDO FORMULA NUEVA DE HORAS DOBLES Y TRIPLES--------------------------------
                mhe.Total = 0
                Dim HorasDobles(), HorasTriples(), DeDescanso(), DeFestivos() As Double
                Dim hedhoras, MontoExentoHD As Double

                ' Normal weeks price the current fields (HorasExtraActuales, FestivoActual,
                ' DescansoActuales); a week flagged IsSemanaTrunca prices the …Anteriores fields
                ' in the Else branch.
                If Not mhe.IsSemanaTrunca Then 'normal
                    '----MONTO HORAS DOBLES------------
                    If mhe.HorasExtraActuales > horasmenor Then 'SI HorasExtras dobles > 18(default)
                        hedhoras = horasmenor 'HorasExtras dobles
                        '---------HORAS EXTRAS DOBLES------
                        HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, hedhoras, 0, nExentosFactorMinimo)      'nexentos factor minimo
                        ' The helper returns {total, exempt, taxable}; the exempt part is also
                        ' kept in the separate "EX10" concept, and Gravado is recomputed from the
                        ' accumulated Total and Exento. E.g. 18 hours at SueldoDiario 400 price at
                        ' 400 / 8 × 2 × 18 = 3600.
                        c("10").Cap1 += hedhoras
                        c("10").Total += HorasDobles(0)
                        c("EX10").Total += HorasDobles(1)
                        c("PGR1").Total += HorasDobles(2)
                        c("10").Exento += HorasDobles(1)
                        c("10").Gravado = c("10").Total - c("10").Exento

                        'HORAS TRIPLES
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            hedhoras = mhe.HorasExtraActuales - horasmenor
                            If c("11").Cap1 <> 0 Then hedhoras = c("11").Cap1
                            HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, hedhoras)
                            c("11").Cap1 += hedhoras
                            c("11").Total += HorasTriples(0)
                            c("PGR1").Total += HorasTriples(2)
                            c("11").Exento = 0
                            c("11").Gravado = c("11").Total - c("11").Exento
                        Else
                            ' Other types get no triples here: the excess goes into "15".Cap1
                            ' unless hours were already captured there, and p_15_TURNOS_DOBLES_,
                            ' which runs later, prices them at double rate; e.g. 22 hours with
                            ' horasmenor 18 put 4 hours into "15".
                            If c("15").Cap1 = 0 Then
                                c("15").Cap1 += (mhe.HorasExtraActuales - horasmenor)
                            End If
                        End If
                    Else 'SI no hay horas extras dobles > 18(default) y SI hay horas triples extras
                        'HORAS DOBLES--- SI no tiene 18horas -----
                        hedhoras = mhe.HorasExtraActuales
                        ' With hours at or below horasmenor every hour is a double; triples are
                        ' priced only from a captured "11".Cap1.
                        HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, hedhoras, 0, nExentosFactorMinimo)      'nexentos factor minimo
                        c("10").Cap1 += hedhoras
                        c("10").Total += HorasDobles(0)
                        c("EX10").Total += HorasDobles(1)
                        c("PGR1").Total += HorasDobles(2)
                        c("10").Exento += HorasDobles(1)
                        c("10").Gravado = c("10").Total - c("10").Exento

                        'HORAS TRIPLES
                        If c("11").Cap1 <> 0 Then
                            hedhoras = c("11").Cap1
                            HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, hedhoras)
                            c("11").Cap1 += hedhoras
                            c("11").Total += HorasTriples(0)
                            c("PGR1").Total += HorasTriples(2)
                            c("11").Exento = 0
                            c("11").Gravado = c("11").Total - c("11").Exento
                        End If

                    End If

                    'CALCULA CONCEPTOS RELACIONADOS CON HORAS EXTRAS DOBLES
                    '------------HORAS FESTIVAS------
                    hedhoras = mhe.FestivoActual
                    ' Holiday days are priced with the doubles' exempt amount as MontoAnterior, so
                    ' they can use only what is left of the shared cap.
                    DeFestivos = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, hedhoras, HorasDobles(1), nExentosFactorMinimo)
                    c("17").Cap1 += hedhoras
                    c("17").Total += DeFestivos(0)
                    c("EX17").Total += DeFestivos(1)
                    c("PGR1").Total += DeFestivos(2)
                    c("17").Exento += DeFestivos(1)
                    c("17").Gravado = c("17").Total - c("17").Exento

                    '-----------HORAS DE DESCANSO----
                    hedhoras = mhe.DescansoActuales
                    ' Rest days come last and receive the exempt amounts of doubles plus holidays;
                    ' e.g. a cap of 1000 with 450 used by doubles and 300 by holidays leaves rest
                    ' days at most 250 exempt.
                    DeDescanso = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, hedhoras, HorasDobles(1) + DeFestivos(1), nExentosFactorMinimo)
                    c("18").Cap1 += hedhoras
                    c("18").Total += DeDescanso(0)
                    c("EX18").Total += DeDescanso(1)
                    c("PGR1").Total += DeDescanso(2)
                    c("18").Exento += DeDescanso(1)
                    c("18").Gravado = c("18").Total - c("18").Exento
                Else 'Aplica cuando periodo 
                    Dim MontoNoExento As Double
                    Dim MontoExento As Double
                    Dim MontoGravado As Double
                    If mhe.HorasExtraAnteriores > horasmenor Then 'SI HorasExtras dobles > 18(default) y substituye las horas de descanso, festivos y vacaciones en trabajador templado
                        hedhoras = horasmenor 'HorasExtras dobles
                        '---- HORAS EXTRAS DOBLES-----PAGO DE NSNE--------------------------------------------------------
                        HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, hedhoras, 0, nExentosFactorMinimo)      'nexentos factor minimo
                        MontoNoExento = HorasDobles(0)
                        MontoExento = HorasDobles(1)
                        MontoGravado = HorasDobles(2)

                        '---- HORAS EXTRAS DOBLES--------------------------------------------------------------- 
                        HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, hedhoras, MontoExento, nExentosFactorMinimo)      'nexentos factor minimo

                        c("10").Cap1 += hedhoras
                        c("10").Total += HorasDobles(0)
                        c("EX10").Total += HorasDobles(1)
                        c("PGR1").Total += HorasDobles(2)

                        'HORAS TRIPLES ANTERIORES
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            hedhoras = mhe.HorasExtraAnteriores - horasmenor
                            HorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, hedhoras)
                            MontoNoExento = HorasTriples(0)
                            MontoExento = HorasTriples(1)
                            MontoGravado = HorasTriples(2)
                        Else
                            ' Types other than "SA" again move the hours above horasmenor into
                            ' "15".Cap1, here added to whatever it already held.
                            c("15").Cap1 += (mhe.HorasExtraAnteriores - horasmenor)
                        End If
                    Else 'SI no hay horas extras dobles > 18(default) y SI hay horas triples extras
                        'HORAS DOBLES---
                        hedhoras = mhe.HorasExtraAnteriores
                        '---- HORAS EXTRAS DOBLES-----------------------------------
                        HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, hedhoras, 0, nExentosFactorMinimo)      'nexentos factor minimo
                        MontoNoExento = HorasDobles(0)
                        MontoExento = HorasDobles(1)
                        MontoGravado = HorasDobles(2)

                        '---- HORAS EXTRAS DOBLES--------------------------------------------------------------- 
                        HorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, hedhoras, MontoExento, nExentosFactorMinimo)      'nexentos factor minimo
                        c("10").Cap1 += hedhoras
                        c("10").Total += HorasDobles(0)
                        c("EX10").Total += HorasDobles(1)
                        c("PGR1").Total += HorasDobles(2)
                    End If

                    '------------HORAS FESTIVAS------
                    hedhoras = mhe.FestivoAnteriores
                    DeFestivos = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, hedhoras, HorasDobles(1), nExentosFactorMinimo)
                    MontoNoExento = DeFestivos(0)
                    MontoExento = DeFestivos(1)
                    MontoGravado = DeFestivos(2)

                    DeFestivos = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, hedhoras, MontoNoExento, nExentosFactorMinimo)
                    c("17").Cap1 += hedhoras
                    c("17").Total += DeFestivos(0)
                    c("EX17").Total += DeFestivos(1)
                    c("PGR1").Total += DeFestivos(2)

                    'dias de descanso
                    hedhoras = mhe.DescansoAnteriores
                    DeDescanso = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, hedhoras, HorasDobles(1) + DeFestivos(1), nExentosFactorMinimo)
                    MontoNoExento = DeDescanso(0)
                    MontoExento = DeDescanso(1)
                    MontoGravado = DeDescanso(2)

                    DeDescanso = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, hedhoras, MontoNoExento, nExentosFactorMinimo)
                    c("18").Cap1 += hedhoras
                    c("18").Total += DeDescanso(0)
                    c("EX18").Total += DeDescanso(1)
                    c("PGR1").Total += DeDescanso(2)

                End If
                ' EXEN gathers the three overtime exempt concepts; c_EXEN_ExentosNomina later
                ' replaces EXEN with the sum of Exento fields.
                c("EXEN").Total += c("EX10").Total
                c("EXEN").Total += c("EX17").Total
                c("EXEN").Total += c("EX18").Total
            End If

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices Horas double hours as SueldoDiario / 8 × 2 × Horas and returns {0: total, 1: exempt,
    ''' 2: taxable}, index 3 staying 0. At or below salarioMinimo the whole total is exempt and
    ''' taxable stays 0; otherwise half is exempt while half plus MontoAnterior fits under
    ''' ExentoMinimo = salarioMinimo × 5 × nExentos. E.g. SueldoDiario 400, 9 hours, salarioMinimo
    ''' 200, nExentos 1: total 900, cap 1000; MontoAnterior 0 gives 450/450. Horas of 0 or less
    ''' returns zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim horasDobles(3) As Double
        Try
            Dim t As CLS_TRABAJADORc
            Dim p As CLS_PERIODO
            Dim salarioMinimo, ExentoMinimo As Double
            t = mTRABAJADOR
            p = mPERIODO
            If Horas > 0 Then
                salarioMinimo = GetSalarioMinimo_(t, p)
                ExentoMinimo = salarioMinimo * 5 * nExentos    'Exento minimo basado en 5 (smvdp) x Num. Exentos.
                '---------HORAS EXTRAS DOBLES-----------------------------------------------------------------------

                horasDobles(0) = t.SueldoDiario / 8 * 2 * Horas

                If t.SueldoDiario <= salarioMinimo Then
                    horasDobles(1) = horasDobles(0)
                Else
                    If horasDobles(0) / 2 + MontoAnterior <= ExentoMinimo Then
                        horasDobles(1) = horasDobles(0) / 2
                        horasDobles(2) = horasDobles(0) / 2
                    Else
                        ' Past the cap the exemption is what remains of ExentoMinimo after
                        ' MontoAnterior and the rest is taxable, so exempt plus taxable still
                        ' equals the total: with MontoAnterior 700, 450 + 700 exceeds 1000, giving
                        ' 300 exempt and 600 taxable.
                        horasDobles(1) = ExentoMinimo - MontoAnterior
                        horasDobles(2) = horasDobles(0) - ExentoMinimo + MontoAnterior
                    End If
                End If
            End If
            Return horasDobles
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices triple hours as SueldoDiario / 8 × 3 × Horas, e.g. 4 hours at 400 give 600, returned
    ''' as {total, 0, total}: no exemption applies. Horas of 0 or less returns zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim HorasTriples(3) As Double
        Try
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            '--------------------------------------------------------
            If Horas > 0 Then
                HorasTriples(0) = t.SueldoDiario / 8 * 3 * Horas
                HorasTriples(2) = HorasTriples(0)
                HorasTriples(2) = HorasTriples(0)
            End If
            Return HorasTriples

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same exemption split as SUB_HORAS_EXTRAS_DOBLES_P_, priced per day as SueldoDiario × 2 ×
    ''' Dias. E.g. 1 day at 400 is 800; with a cap of 1000 and MontoAnterior 450 the half (400)
    ''' fits, giving 400 exempt and 400 taxable; with MontoAnterior 700 it gives 300 exempt and 500
    ''' taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim dias_descanso(3) As Double
        Try
            Dim t As CLS_TRABAJADORc
            Dim p As CLS_PERIODO
            Dim salarioMinimo As Double
            Dim ExentoMinimo As Double

            t = mTRABAJADOR
            p = mPERIODO


            If Dias > 0 Then
                salarioMinimo = GetSalarioMinimo_(t, p)
                ExentoMinimo = salarioMinimo * 5 * nExentos    'Exento minimo basado en 5 (smvdp) x Num. Exentos.
                '---------DIAS FESTIVOS------ y----Horas de descanso-----------------------------------------------------------------------

                dias_descanso(0) = t.SueldoDiario * 2 * Dias

                ' At or below salarioMinimo the amount is wholly exempt and taxable is set to 0
                ' explicitly.
                If t.SueldoDiario <= salarioMinimo Then '-------MONTO EXENTO------
                    dias_descanso(1) = dias_descanso(0)
                    dias_descanso(2) = 0
                Else
                    If dias_descanso(0) / 2 + MontoAnterior <= ExentoMinimo Then
                        dias_descanso(1) = dias_descanso(0) / 2
                        dias_descanso(2) = dias_descanso(0) / 2
                    Else
                        dias_descanso(1) = ExentoMinimo - MontoAnterior
                        dias_descanso(2) = dias_descanso(0) - ExentoMinimo + MontoAnterior
                    End If
                End If
            End If
            Return dias_descanso
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "13" takes the first nonzero of Cap1, Cap2, Cap3; with none the existing Total is
    ''' kept. It is posted as fully taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            c = mCONCEPTOS
            If c("13").Cap1 <> 0 Then
                c("13").Total = c("13").Cap1
            ElseIf c("13").Cap2 <> 0 Then
                c("13").Total = c("13").Cap2
            ElseIf c("13").Cap3 <> 0 Then
                c("13").Total = c("13").Cap3
            End If
            c("PGR1").Total += c("13").Total
            c("13").Exento = 0
            c("13").Gravado = c("13").Total - c("13").Exento
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is the taxable part and Cap2 the exempt part, kept apart: Cap1 1000 and Cap2 200 give
    ''' Total 1200, Gravado 1000 and Exento 200, with 1000 added to PGR1 and 200 to EXEN. Without
    ''' captures both parts are 0, so Total becomes 0.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            Dim r_g As Double
            Dim r_e As Double
            c = mCONCEPTOS
            If c("14").Cap1 <> 0 Then
                r_g = c("14").Cap1
            End If
            If c("14").Cap2 <> 0 Then
                r_e = c("14").Cap2
            End If
            c("14").Total = r_g + r_e
            c("PGR1").Total += r_g
            c("EXEN").Total += r_e
            c("14").Exento = r_e
            c("14").Gravado = r_g
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "15" is hours × SueldoDiario / 8 × 2, e.g. 4 hours at 400 give 400. Captured, Cap1
    ''' hours win over a Cap2 direct amount, and both at 0 give 0. Not captured, Cap1 may hold the
    ''' hours p_10_HORAS_EXTRAS_ moved here, which is why this step runs after it.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS

            c = mCONCEPTOS
            If c("15").Capturado = True Then
                If c("15").Cap1 <> 0 Then
                    c("15").Total = (c("15").Cap1 * (mTRABAJADOR.SueldoDiario / 8)) * 2
                Else
                    If c("15").Cap2 <> 0 Then
                        c("15").Total = c("15").Cap2
                    Else
                        c("15").Total = 0
                    End If
                End If
            Else
                c("15").Total = (c("15").Cap1 * (mTRABAJADOR.SueldoDiario / 8)) * 2
            End If

            c("PGR1").Total += c("15").Total
            c("15").Exento = 0
            c("15").Gravado = c("15").Total - c("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "16": first nonzero of Cap1..Cap3, otherwise the existing Total; fully taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            c = mCONCEPTOS
            If c("16").Cap1 <> 0 Then
                c("16").Total = c("16").Cap1
            ElseIf c("16").Cap2 <> 0 Then
                c("16").Total = c("16").Cap2
            ElseIf c("16").Cap3 <> 0 Then
                c("16").Total = c("16").Cap3
            End If
            c("PGR1").Total += c("16").Total
            c("16").Exento = 0
            c("16").Gravado = c("16").Total - c("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "19" is Cap1 Sundays × SueldoDiario × gPARAMS02.PrimaDominical, exempt up to one
    ''' salarioMinimo per Sunday. E.g. 2 Sundays at 1200 with a factor of 0.25 give 600;
    ''' salarioMinimo 250 caps the exemption at 500, leaving 100 taxable. At 400 per day the 200 is
    ''' under the cap and wholly exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim p As CLS_PERIODO : p = mPERIODO
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS

            If c("19").Cap1 <> 0 Or c("19").Capturado = True Then
                c("19").Total = c("19").Cap1 * t.SueldoDiario * gPARAMS02.PrimaDominical
                Dim salarioMinimo As Double = GetSalarioMinimo_(t, p)
                If c("19").Total > salarioMinimo * c("19").Cap1 Then
                    c("EX19").Total = salarioMinimo * c("19").Cap1
                    c("PGR1").Total += c("19").Total - salarioMinimo * c("19").Cap1
                    c("19").Exento = salarioMinimo * c("19").Cap1
                    c("19").Gravado = c("19").Total - c("19").Exento
                Else
                    c("EX19").Total = c("19").Total
                    c("19").Exento = c("19").Total
                    c("19").Gravado = c("19").Total - c("19").Exento
                End If
            End If
            c("EXEN").Total += c("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "20" is days × SueldoDiario from the first nonzero capture, and a Cap1 capture is
    ''' also written to DIAS.Cap1. Without captures the days in DIAS.Total from
    ''' c_DIAS_DIAS_VACACIONES_ are priced, e.g. 6 at 400 give 2400; p_21_PRIMA_VACACIONAL_ reads
    ''' this total next.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS

            If c("20").Cap1 <> 0 Then
                c("20").Total = c("20").Cap1 * t.SueldoDiario
                c("DIAS").Cap1 = c("20").Cap1
            ElseIf c("20").Cap2 <> 0 Then
                c("20").Total = c("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf c("20").Cap3 <> 0 Then
                c("20").Total = c("20").Cap3 * mTRABAJADOR.SueldoDiario
            Else
                If c("DIAS").Total > 0 Then c("20").Total = t.SueldoDiario * c("DIAS").Total
            End If
            c("PGR1").Total += c("20").Total
            c("20").Exento = 0
            c("20").Gravado = c("20").Total - c("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Not captured, concept "21" is 25% of the "20" total; captured, Cap1 is days at a quarter of
    ''' SueldoDiario, Cap2 a direct amount and Cap3 a percentage of "20". The exemption is 15 ×
    ''' salarioMinimo, less the EX21 already accumulated this year when annual concepts are given,
    ''' floored at 0. E.g. salarioMinimo 250 gives 3750; with 3000 used, 750 remain, so 1000 splits
    ''' into 750 exempt and 250 taxable.
    ''' </summary>
    Public Overridable Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim p As CLS_PERIODO : p = mPERIODO
            Dim m As CLS_COLLECTION_CONCEPTOS : m = mCONCEPTOSANUALES
            Dim v As CLS_CONCEPTO
            Dim exentomin As Double = GetSalarioMinimo_(t, p) * 15
            If c("21").Capturado = True Then
                If c("21").Cap1 <> 0 Then
                    c("21").Total = c("21").Cap1 * t.SueldoDiario * 0.25
                Else
                    If c("21").Cap2 <> 0 Then
                        c("21").Total = c("21").Cap2
                    Else
                        If c("21").Cap3 <> 0 Then
                            c("21").Total = (c("20").Total) * (c("21").Cap3 / 100)
                        Else
                            c("21").Total = 0
                        End If
                    End If
                End If
            Else
                c("21").Total = (c("20").Total) * 0.25
            End If
            If Not m Is Nothing Then
                v = m("EX21")
                exentomin -= v.AcumuladoAnual
                If exentomin < 0 Then exentomin = 0
                If exentomin > c("21").Total Then
                    c("EX21").Total = c("21").Total
                    c("21").Exento = c("21").Total
                    c("21").Gravado = c("21").Total - c("21").Exento
                Else
                    c("EX21").Total = exentomin
                    v = c("PGR1")
                    v.Total += c("21").Total - exentomin
                    c("21").Exento = exentomin
                    c("21").Gravado = c("21").Total - c("21").Exento
                End If
            Else
                ' Without annual data the full 15-wage cap applies to this period alone; a total
                ' of 0 or less goes through the Else and is recorded as its own exempt amount.
                If exentomin < c("21").Total And c("21").Total > 0 Then
                    c("EX21").Total = exentomin
                    v = c("PGR1")
                    v.Total += c("21").Total - exentomin
                    c("21").Exento = exentomin
                    c("21").Gravado = c("21").Total - c("21").Exento
                Else
                    c("EX21").Total = c("21").Total
                    c("21").Exento = c("21").Total
                    c("21").Gravado = c("21").Total - c("21").Exento
                End If
            End If
            c("EXEN").Total += c("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "22": first nonzero of Cap1..Cap3, otherwise the existing Total; fully taxable.
    ''' </summary>
    Public Function p_22_BONOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            c = mCONCEPTOS
            If c("22").Cap1 <> 0 Then
                c("22").Total = c("22").Cap1
            ElseIf c("22").Cap2 <> 0 Then
                c("22").Total = c("22").Cap2
            ElseIf c("22").Cap3 <> 0 Then
                c("22").Total = c("22").Cap3
            End If
            c("PGR1").Total += c("22").Total
            c("22").Exento = 0
            c("22").Gravado = c("22").Total - c("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_BONOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "23" is the first nonzero captured day count × SueldoDiario, e.g. 10 days at 400
    ''' give 4000; this step sets only Total.
    ''' </summary>
    Public Function p_23_GRATIFICACION_POR_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            Dim t As CLS_TRABAJADOR : t = mTRABAJADOR

            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("23").Capturado = True Then
                If c("23").Cap1 <> 0 Then
                    c("23").Total = c("23").Cap1 * t.SueldoDiario
                ElseIf c("23").Cap2 <> 0 Then
                    c("23").Total = c("23").Cap2 * t.SueldoDiario
                ElseIf c("23").Cap3 <> 0 Then
                    c("23").Total = c("23").Cap3 * t.SueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_POR_RETIRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "29": first nonzero of Cap1..Cap3, otherwise the existing Total; fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim c As CLS_COLLECTION_CONCEPTOS
            c = mCONCEPTOS
            If c("29").Cap1 <> 0 Then
                c("29").Total = c("29").Cap1
            ElseIf c("29").Cap2 <> 0 Then
                c("29").Total = c("29").Cap2
            ElseIf c("29").Cap3 <> 0 Then
                c("29").Total = c("29").Cap3
            End If
            c("PGR1").Total += c("29").Total
            c("29").Exento = 0
            c("29").Gravado = c("29").Total - c("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "30" is Cap1 days × SueldoDiario; a capture with Cap1 at 0 gives 0. Up to 30 ×
    ''' salarioMinimo is exempt in EX30 and the excess is added to PGR2. E.g. 30 days at 400 = 12000
    ''' with salarioMinimo 250: cap 7500, so 7500 exempt and 4500 taxable; 15 days (6000) would be
    ''' wholly exempt. d_51B_REGLAMENTO_86 later taxes Total − EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim exentomin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            If mCONCEPTOS("30").Total > exentomin Then
                mCONCEPTOS("EX30").Total = exentomin
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = exentomin
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capturado or a nonzero Cap1 take Cap1 (a capture of 0 pays 0), then Cap2, then Cap3.
    ''' Otherwise "40" is paid when nsfaltas, DiasAusentismo − DiasDescansoVacaciones − DiasPermiso,
    ''' is below 2, as salarioMinimo × gPARAMS02.PremioPuntualidadSp × (DVIG + DPEND). E.g. 3 − 1 −
    ''' 1 = 1 qualifies; 250 × 0.1 × 15 days = 375. A branch that sets Total also adds it to PGR1
    ''' and PERC, both rebuilt later.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            c = mCONCEPTOS
            If c("40").Cap1 <> 0 Or c("40").Capturado = True Then
                c("40").Total = c("40").Cap1
                c("PGR1").Total += c("40").Total
                c("PERC").Total += c("40").Total
                c("40").Exento = 0
                c("40").Gravado = c("40").Total - c("40").Exento
            ElseIf c("40").Cap2 <> 0 Then
                c("40").Total = c("40").Cap2
                c("PGR1").Total += c("40").Total
                c("PERC").Total += c("40").Total
                c("40").Exento = 0
                c("40").Gravado = c("40").Total - c("40").Exento
            ElseIf c("40").Cap3 <> 0 Then
                c("40").Total = c("40").Cap3
                c("PGR1").Total += c("40").Total
                c("PERC").Total += c("40").Total
                c("40").Exento = 0
                c("40").Gravado = c("40").Total - c("40").Exento
            Else
                Dim nsfaltas As Integer
                nsfaltas = mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasDescansoVacaciones - mTRABAJADOR.DiasPermiso
                If nsfaltas < 2 Then
                    Dim salarioMinimo As Double
                    salarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    c("40").Total = salarioMinimo * gPARAMS02.PremioPuntualidadSp * (c("DVIG").Total + c("DPEND").Total)
                    c("PGR1").Total += c("40").Total
                    c("PERC").Total += c("40").Total
                    c("40").Exento = 0
                    c("40").Gravado = c("40").Total - c("40").Exento
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows p_40_PREMIO_PUNTUALIDAD_ line for line with gPARAMS02.PremioAsistenciaSp as the
    ''' factor; with nsfaltas of 2 or more and no capture, "41" keeps its existing Total.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("41").Cap1 <> 0 Or c("41").Capturado = True Then
                c("41").Total = c("41").Cap1
                c("PGR1").Total += c("41").Total
                c("PERC").Total += c("41").Total
                c("41").Exento = 0
                c("41").Gravado = c("41").Total - c("41").Exento
            ElseIf c("41").Cap2 <> 0 Then
                c("41").Total = c("41").Cap2
                c("PGR1").Total += c("41").Total
                c("PERC").Total += c("41").Total
                c("41").Exento = 0
                c("41").Gravado = c("41").Total - c("41").Exento
            ElseIf c("41").Cap3 <> 0 Then
                c("41").Total = c("41").Cap3
                c("PGR1").Total += c("41").Total
                c("PERC").Total += c("41").Total
                c("41").Exento = 0
                c("41").Gravado = c("41").Total - c("41").Exento
            Else
                Dim nsfaltas As Integer
                nsfaltas = mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasDescansoVacaciones - mTRABAJADOR.DiasPermiso
                If nsfaltas < 2 Then
                    Dim salarioMinimo As Double
                    salarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    c("41").Total = salarioMinimo * gPARAMS02.PremioAsistenciaSp * (c("DVIG").Total + c("DPEND").Total)
                    c("PGR1").Total += c("41").Total
                    c("PERC").Total += c("41").Total
                    c("41").Exento = 0
                    c("41").Gravado = c("41").Total - c("41").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured, concept "42" is Cap1 (0 when Cap1 is 0). Otherwise listed departments and
    ''' positions are skipped and the amount is SueldoDiario × the type's rate, capped per day at
    ''' Exento30, times DVIG + DIAS + DPEND. The same amount goes to "42", "67A", "67" and "EX42"
    ''' and is wholly exempt, so the PGR1 addition is 0; p_44_ and p_44A_ read "67" and "67A" back
    ''' from the annual collection.
    ''' </summary>
    Public Overridable Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t As CLS_TRABAJADORc
        Try
            Dim p As CLS_PERIODO : p = mPERIODO
            t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim nDiasFondoAhorro As Integer
            Dim montoPctFA As Double
            If c("42").Capturado = True Then
                If c("42").Cap1 <> 0 Then
                    montoPctFA = c("42").Cap1
                Else
                    montoPctFA = 0
                End If
            Else
                ' Only a whole listed key excludes the worker, and a blank key never does; the
                ' method then returns without writing any concept.
                If t.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & t.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                ' E.g. NoPagaFondoPuesto "12, 30" becomes ",12,30,", so position "30" (",30,") is
                ' excluded while "3" (",3,") is not.
                If t.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & t.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                '-----  nuevo calculo de fa
                Dim salarioMinimo As Double
                Dim Exento30, porcjeFa As Double
                Dim ndiasperiodo As Integer

                salarioMinimo = GetSalarioMinimo_(t, p)
                ' Exento30 ends as a per-day cap of salarioMinimo × 30 × 10 × 0.13 / 30:
                ' salarioMinimo 250 gives 75000, × 0.13 = 9750, / 30 = 325.
                Exento30 = salarioMinimo * 30 * 10
                Exento30 = Exento30 * 0.13

                '------OBTENER EL = DA???------------
                Exento30 = Exento30 / 30

                'DEFINIR LOS DIAS DE PAGO FA POR RENGLON
                ndiasperiodo = p.Dias

                ' Type "SA" uses FondoAhorroSp and other types FondoAhorroCp; department keys
                ' "2001" and "2002" then get rate 0 and so an amount of 0.
                If t.TipoTrabajador.Trim = "SA" Then
                    porcjeFa = gPARAMS02.FondoAhorroSp
                Else
                    porcjeFa = gPARAMS02.FondoAhorroCp
                End If

                If t.ClaveDepartamento.Trim = "2001" Or t.ClaveDepartamento.Trim = "2002" Then
                    porcjeFa = 0
                End If

                montoPctFA = t.SueldoDiario * porcjeFa
                ' The cap is tested on the daily figure: SueldoDiario 400 at 0.13 is 52, under
                ' 325, so 15 days give 780; SueldoDiario 3000 gives 390, over 325, so 15 days give
                ' 325 × 15 = 4875.
                If montoPctFA > Exento30 Then
                    montoPctFA = Exento30 * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total)
                Else
                    montoPctFA = t.SueldoDiario * porcjeFa * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total)
                End If
                '-------------------------------------Fin del calculo de fa
            End If
            c("42").Total = montoPctFA
            c("67A").Total = montoPctFA
            c("67").Total = montoPctFA
            c("EX42").Total = montoPctFA
            c("EXEN").Total += c("EX42").Total
            c("PGR1").Total += c("42").Total - c("EX42").Total
            c("42").Exento = montoPctFA
            c("42").Gravado = c("42").Total - c("42").Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured, Cap1 becomes the "44" total even when it is 0. Otherwise it is the annual
    ''' accumulation of "67" less half the annual "71"; division binds first, so 5000 and 4000 give
    ''' 5000 − 2000 = 3000. Exento and Gravado are set to 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim v As CLS_CONCEPTO : v = mCONCEPTOS("44")
            If v.Capturado Then
                If v.Cap1 <> 0 Or v.Cap1 = 0 Then
                    v.Total = v.Cap1
                ElseIf v.Cap2 <> 0 Then
                    v.Total = v.Cap2
                ElseIf v.Cap3 <> 0 Then
                    v.Total = v.Cap3
                Else
                    v.Total = 0
                End If
            Else
                v.Total = mANUALES("67").AcumuladoAnual - mANUALES("71").AcumuladoAnual / 2
            End If

            v.Exento = 0
            v.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador with the annual "67A" accumulation less half
    ''' the annual "71"; Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim v As CLS_CONCEPTO : v = mCONCEPTOS("44A")
            If v.Capturado Then
                If v.Cap1 <> 0 Or v.Cap1 = 0 Then
                    v.Total = v.Cap1
                ElseIf v.Cap2 <> 0 Then
                    v.Total = v.Cap2
                ElseIf v.Cap3 <> 0 Then
                    v.Total = v.Cap3
                Else
                    v.Total = 0
                End If
            Else
                v.Total = mANUALES("67A").AcumuladoAnual - mANUALES("71").AcumuladoAnual / 2
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For DVIG + DIAS + DPEND days, type "SA" gets days × ValesDespensaSp and other types
    ''' SueldoDiario × days × ValesDespensaCp; a capture replaces both. The result is capped at
    ''' salarioMinimo × days (truncated), rounded to whole units and copied to "68";
    ''' c_49_PREVISION_SOCIAL_ takes it from "45". E.g. 15 days at 248.93 cap at 3733; 400 × 15 ×
    ''' 0.1 = 600 stays 600.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t As CLS_TRABAJADORc
        Try

            Dim p As CLS_PERIODO : p = mPERIODO
            t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim ndiasperiodo As Integer
            Dim salarioMinimo As Double
            Dim montoPctVales, dias_vales, nVales As Double
            Dim montoExento As Double

            ' ndiasperiodo is an Integer, so the sum of day totals is rounded when assigned; a
            ' fractional day count does not reach the formulas unchanged.
            ndiasperiodo = c("DVIG").Total + c("DIAS").Total + c("DPEND").Total
            salarioMinimo = GetSalarioMinimo_(t, p)
            montoExento = salarioMinimo * ndiasperiodo
            montoExento = Convert.ToDouble(Decimal.Truncate(montoExento))

            If c("45").Capturado Then
                If c("45").Cap1 <> 0 Then
                    montoPctVales = c("45").Cap1
                Else
                    montoPctVales = 0
                End If
            Else
                If t.TipoTrabajador.Trim = "SA" Then
                    nVales = gPARAMS02.ValesDespensaSp
                    montoPctVales = ndiasperiodo * nVales
                Else
                    nVales = gPARAMS02.ValesDespensaCp
                    montoPctVales = t.SueldoDiario * ndiasperiodo * nVales
                End If
            End If

            If montoPctVales > montoExento Then
                montoPctVales = montoExento
            End If

            ' Math.Round with no mode rounds halves to even, so 600.5 becomes 600 and 601.5
            ' becomes 602.
            montoPctVales = Math.Round(montoPctVales, 0)

            c("45").Total = montoPctVales
            c("68").Total = montoPctVales

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "47" is its Cap1, or 0 when Cap1 is 0; no amount is computed.
    ''' </summary>
    Public Overridable Function p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t As CLS_TRABAJADORc
        Try
            Dim p As CLS_PERIODO : p = mPERIODO
            t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("47").Cap1 <> 0 Then
                c("47").Total = c("47").Cap1
            Else
                c("47").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "47A" is its Cap1, or 0 when Cap1 is 0; no amount is computed.
    ''' </summary>
    Public Overridable Function p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t As CLS_TRABAJADORc
        Try
            Dim p As CLS_PERIODO : p = mPERIODO
            t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("47A").Cap1 <> 0 Then
                c("47A").Total = c("47A").Cap1
            Else
                c("47A").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "71" is set only when captured, to Cap1 or 0; otherwise its Total stays as loaded.
    ''' </summary>
    Public Function p_71_DEVOLUCION_FONDO_AHORRO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("71").Capturado = True Then
                If mCONCEPTOS("71").Cap1 <> 0 Then
                    mCONCEPTOS("71").Total = mCONCEPTOS("71").Cap1
                Else
                    mCONCEPTOS("71").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as p_71_DEVOLUCION_FONDO_AHORRO_NOMINA_; without a capture "71" is twice
    ''' the annual "42" less the annual "71": 3000 and 1000 give 5000.
    ''' </summary>
    Public Function p_71_DEVOLUCION_FONDO_AHORRO_LIQ_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS("71").Capturado = True Then
                If mCONCEPTOS("71").Cap1 <> 0 Then
                    mCONCEPTOS("71").Total = mCONCEPTOS("71").Cap1
                Else
                    mCONCEPTOS("71").Total = 0
                End If
            Else
                mCONCEPTOS("71").Total = mANUALES("42").AcumuladoAnual * 2 - mANUALES("71").AcumuladoAnual
            End If

        Catch ex As Exception
            MessageBox.Show("p_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tax and subsidy come from CLS_IMPUESTOS for the table key in Tabla_Ispt, applied to PGR1 as
    ''' rebuilt by c_PGR1_PERCEPCION_GRAVADA_; a base of 0 or less gives zero tax and credit. A
    ''' positive IMP1 − CRED is tax payable in "51"; a negative one goes to "51A" with its sign.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim p As CLS_PERIODO : p = mPERIODO
            Dim baseGravableMensualizada As Double = c("PGR1").Total
            Dim impuesto_mensualizado, cred_anterior, credito_mensualizado, monto_isr As Double

            impuesto_mensualizado = 0
            credito_mensualizado = 0

            If baseGravableMensualizada > 0 Then

                impuesto_mensualizado = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, baseGravableMensualizada)
                credito_mensualizado = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, baseGravableMensualizada)

            End If

            c("IMP1").Total = impuesto_mensualizado
            c("CRED").Total = credito_mensualizado

            monto_isr = c("IMP1").Total - c("CRED").Total

            If monto_isr > 0 Then
                c("51").Total = monto_isr
                c("51A").Total = 0
            ElseIf monto_isr < 0 Then
                c("51").Total = 0
                c("51A").Total = monto_isr
            End If

            ' Captures override the table result: a captured "51" clears "51A" and takes its first
            ' nonzero Cap; a captured "51A" then clears "51", so when both are captured "51" ends
            ' at 0.
            If c("51").Capturado Then
                c("51A").Total = 0
                If c("51").Cap1 <> 0 Then
                    c("51").Total = c("51").Cap1
                ElseIf c("51").Cap2 <> 0 Then
                    c("51").Total = c("51").Cap2
                ElseIf c("51").Cap3 <> 0 Then
                    c("51").Total = c("51").Cap3
                End If
            End If

            If c("51A").Capturado Then
                c("51").Total = 0
                If c("51A").Cap1 <> 0 Then
                    c("51A").Total = c("51A").Cap1
                ElseIf c("51A").Cap2 <> 0 Then
                    c("51A").Total = c("51A").Cap2
                ElseIf c("51A").Cap3 <> 0 Then
                    c("51A").Total = c("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Used when Tabla_Ispt is "99". PGR1, plus this month's accumulation unless the period opens
    ''' the month, becomes a daily rate scaled by 30.4166; tax, subsidy and credit for that base
    ''' come from three tables and are scaled back to the days paid, less what earlier periods this
    ''' month recorded. The net goes to "51" when positive and to "51A" otherwise. A captured "51"
    ''' replaces the whole calculation with Cap1.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim m As CLS_COLLECTION_CONCEPTOS = mANUALES

            If c("51").Capturado Then
                If c("51").Cap1 < 0 Or c("51").Cap1 > 0 Or c("51").Cap1 = 0 Then
                    c("51").Total = c("51").Cap1
                End If
            Else
                Dim baseGravableMensualizada As Double
                Dim dias, dias_acumulado As Double

                dias = c("DVIG").Total + c("DIAS").Total + c("DPEND").Total
                dias_acumulado = m("DVIG").AcumuladoMensual + m("DPEND").AcumuladoMensual + m("DIAS").AcumuladoMensual

                ' First period of the month: base = PGR1 / dias × 30.4166, e.g. 5000 over 15 days
                ' gives 10138.87. Later periods add the month's accumulated PGR1 and days, so 5000
                ' + 5000 over 15 + 15 days gives the same base. With no days the base is 0.
                If p.IsMesInicio Then
                    If dias > 0 Then
                        baseGravableMensualizada = (c("PGR1").Total / dias) * 30.4166
                    Else
                        baseGravableMensualizada = 0
                    End If
                Else
                    baseGravableMensualizada = c("PGR1").Total + m("PGR1").AcumuladoMensual
                    If dias + dias_acumulado <> 0 Then
                        baseGravableMensualizada /= dias + dias_acumulado

                        baseGravableMensualizada *= 30.4166
                    Else
                        baseGravableMensualizada = 0
                    End If
                End If

                ' A captured PGR1 replaces the period's taxable income, and the base is recomputed
                ' from the current period's days alone, without the monthly accumulation.
                If c("PGR1").Cap1 <> 0 Then
                    c("PGR1").Total = c("PGR1").Cap1
                    baseGravableMensualizada = (c("PGR1").Total / dias) * 30.4166
                ElseIf c("PGR1").Cap2 <> 0 Then
                    c("PGR1").Total = c("PGR1").Cap2
                    baseGravableMensualizada = (c("PGR1").Total / dias) * 30.4166
                ElseIf c("PGR1").Cap3 <> 0 Then
                    c("PGR1").Total = c("PGR1").Cap3
                    baseGravableMensualizada = (c("PGR1").Total / dias) * 30.4166
                End If

                Dim t1, t2, t3 As CLS_TABLAS_IMPUESTOS
                ' The three lookups take the base; from their results only LimiteInferior,
                ' CuotaFija and Excedente are read, Excedente being a percentage and hence divided
                ' by 100.
                t1 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseGravableMensualizada)
                t2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseGravableMensualizada)
                t3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseGravableMensualizada)

                Dim LimInf1, CuotaFija1, Excedente1 As Double
                Dim impuesto_mensualizado, impuesto_neto_mensualizado, credito_mensualizado As Double
                Dim LimInf2, CuotaFija2, Excedente2 As Double
                Dim subsidio_mensualizado As Double
                Dim CuotaFija3 As Double
                Dim credito_mes, credito_bim As Double

                LimInf1 = t1.LimiteInferior
                CuotaFija1 = t1.CuotaFija
                Excedente1 = t1.Excedente / 100
                ' Tax = (base − LimiteInferior) × Excedente + CuotaFija, e.g. (10138.87 − 9000) ×
                ' 0.1 + 1000 = 1113.89. The first period records tax / 30.4166 × dias (549.31 for
                ' 15 days); later periods prorate to the month's days so far and subtract the IMP1
                ' already accumulated, so the month's periods add up to the projected tax.
                impuesto_mensualizado = ((baseGravableMensualizada - LimInf1) * Excedente1) + CuotaFija1
                If p.IsMesInicio Then
                    c("IMP1").Total = impuesto_mensualizado / 30.4166 * dias
                Else
                    c("IMP1").Total = impuesto_mensualizado / 30.4166 * (dias + dias_acumulado) - m("IMP1").AcumuladoMensual
                End If


                LimInf2 = t2.LimiteInferior
                CuotaFija2 = t2.CuotaFija
                Excedente2 = t2.Excedente / 100
                ' Subsidy uses both excess rates, (base − LimInf2) × Excedente1 × Excedente2 +
                ' CuotaFija2, and gPARAMS02.FactorSubcidio scales it into SUBS; SUBN records the
                ' part removed by that scaling. Later periods subtract the worker's SUBS_anterior
                ' from SUBS.
                subsidio_mensualizado = (((baseGravableMensualizada - LimInf2) * Excedente1 * Excedente2) + CuotaFija2) * gPARAMS02.FactorSubcidio
                If p.IsMesInicio Then
                    c("SUBS").Total = subsidio_mensualizado / 30.4166 * dias
                    c("SUBN").Total = (((baseGravableMensualizada - LimInf2) * Excedente1 * Excedente2) + CuotaFija2 - subsidio_mensualizado) / 30.4166 * dias
                Else
                    c("SUBS").Total = (subsidio_mensualizado) / 30.4166 * (dias + dias_acumulado) - t.SUBS_anterior
                    c("SUBN").Total = (((baseGravableMensualizada - LimInf2) * Excedente1 * Excedente2) + CuotaFija2 - subsidio_mensualizado) / 30.4166 * (dias + dias_acumulado)
                End If

                CuotaFija3 = t3.CuotaFija
                ' The credit is the third lookup's CuotaFija, prorated to days like the tax and
                ' net of the month's accumulated CRED.
                credito_mensualizado = CuotaFija3
                If p.IsMesInicio Then
                    c("CRED").Total = credito_mensualizado / 30.4166 * dias
                Else
                    c("CRED").Total = ((credito_mensualizado) / 30.4166 * (dias + dias_acumulado)) - m("CRED").AcumuladoMensual
                End If

                Dim imp51 As Double
                ' Net = IMP1 − (SUBS + CRED); zero or negative lands in "51A" with its sign, e.g.
                ' 549.31 − 600 gives −50.69.
                imp51 = c("IMP1").Total - (c("SUBS").Total + c("CRED").Total)

                If imp51 > 0 Then
                    c("51").Total = imp51
                    c("51A").Total = 0
                Else
                    c("51").Total = 0
                    c("51A").Total = imp51
                End If
            End If
            
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "51B" for concepts "30" and "21" when their Reglamento is 86. For each, the taxable
    ''' amount (Total − exempt) gives a 30-day share (amount / 365 × 30); tax is computed on
    ''' SueldoDiario × 30 with and without that share, and the extra tax divided by the share gives
    ''' a rate applied to the whole taxable amount. E.g. 400 × 30 = 12000 and a taxable 4500 give a
    ''' share of 369.86; a tax rise of 80 gives a rate of 0.2163, so 973.35.
    ''' </summary>
    Public Function d_51B_REGLAMENTO_86(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objImpuesto0 As New CLS_IMPUESTOS
        Dim objImpuesto As New CLS_IMPUESTOS
        Dim objImpuesto1 As New CLS_IMPUESTOS
        Try
            Dim t As CLS_TRABAJADOR : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO

            ' ndiasbimestre is fixed at 30 and serves both for the monthly salary and for the
            ' share of the taxable amount.
            Dim ndiasbimestre As Integer = 30

            Dim salarioMensualMinimo As Double = t.SueldoDiario * ndiasbimestre
            objImpuesto0.CalculoReglamento113_(salarioMensualMinimo)

            Dim aguinaldo As Double
            Dim parteExenta As Double
            Dim tasaISR As Double
            Dim ISRparte0 As Double
            Dim baseCalculo As Double
            Dim cantidadCalculo As Double

            Dim bruto0 As Double
            Dim parteExenta0 As Double
            Dim baseCalculo0 As Double
            Dim cantidadCalculo0 As Double

            If c("30").Reglamento = 86 Then

                ' A captured "51B" replaces only the "30" part; the "21" part is still computed
                ' and added.
                If c("51B").Capturado Then
                    cantidadCalculo = c("51B").Cap1
                Else

                    aguinaldo = c("30").Total - c("EX30").Total
                    parteExenta = (aguinaldo / 365) * ndiasbimestre

                    '-----------
                    baseCalculo = salarioMensualMinimo + parteExenta

                    objImpuesto.CalculoReglamento113_(baseCalculo)

                    ISRparte0 = objImpuesto.ISPT - objImpuesto0.ISPT

                    ' A zero share, meaning no taxable amount, gives 0 instead of dividing by
                    ' zero.
                    If parteExenta <> 0 Then
                        tasaISR = ISRparte0 / parteExenta
                        cantidadCalculo = aguinaldo * tasaISR
                    Else
                        cantidadCalculo = 0
                    End If
                End If

            Else
                cantidadCalculo = 0
            End If

            If c("21").Reglamento = 86 Then

                bruto0 = c("21").Total - c("EX21").Total
                parteExenta0 = (bruto0 / 365) * ndiasbimestre

                '-----------
                baseCalculo0 = salarioMensualMinimo + parteExenta0

                objImpuesto1.CalculoReglamento113_(baseCalculo0)

                ISRparte0 = objImpuesto1.ISPT - objImpuesto0.ISPT

                If parteExenta0 <> 0 Then
                    tasaISR = ISRparte0 / parteExenta0
                    cantidadCalculo0 = bruto0 * tasaISR
                Else
                    cantidadCalculo0 = 0
                End If

            Else
                cantidadCalculo0 = 0

            End If

            c("51B").Total = cantidadCalculo + cantidadCalculo0

            ' In periods flagged IsEspecial but not IsEspecial2, "51", "51A", "IMP1" and "CRED"
            ' are cleared so that "51B" carries the tax.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                c("51A").Total = 0
                c("51").Total = 0
                c("IMP1").Total = 0
                c("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN.d_51B_REGLAMENTO_86 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' In ProcesarCalculoAguinaldo this runs after d_51B_REGLAMENTO_86: a captured "51D" puts its
    ''' Cap1 into "51B", replacing the computed amount, and sets "51D" itself to 0.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim v As CLS_CONCEPTO : v = mCONCEPTOS("51D")
            If v.Capturado Then
                mCONCEPTOS("51B").Total = v.Cap1
                v.Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "51C" is PGR3, the Gravado of Reglamento-79 concepts, taxed at the effective rate of a
    ''' month's salary: SueldoDiario × days in the month, tax from CalculoReglamento113_, rate = tax
    ''' / salary. E.g. 400 × 31 = 12400 with a tax of 1500 gives 0.121, so PGR3 2000 yields 241.94.
    ''' </summary>
    Public Function d_51C_REGLAMENTO_79(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objISPT As New CLS_IMPUESTOS
        Try
            Dim t As CLS_TRABAJADOR : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim p As CLS_PERIODO : p = mPERIODO

            Dim tasaISR As Double

            Dim nDiasMesNomina As Integer
            Dim salarioMensualMinino As Double

            ' Days in the calendar month of FechaInicial, 28 to 31, so the salary base changes
            ' from month to month.
            nDiasMesNomina = DateTime.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))

            salarioMensualMinino = t.SueldoDiario * nDiasMesNomina
            objISPT.CalculoReglamento113_(salarioMensualMinino)
            tasaISR = objISPT.ISPT / salarioMensualMinino

            Dim prestacionesgr As Double
            Dim prima_gra As Double

            prestacionesgr = c("PGR3").Total
            prima_gra = prestacionesgr * tasaISR
            c("51C").Total = prima_gra

        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN.d_51C_REGLAMENTO_79 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "51D" becomes its captured Cap1, or 0 when Cap1 is 0; without a capture or a "51D"
    ''' entry it is left alone.
    ''' </summary>
    Public Function d_51D_AJUSTE_ISR_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If Not mCONCEPTOS("51D") Is Nothing Then
                If mCONCEPTOS("51D").Capturado = True Then
                    If mCONCEPTOS("51D").Cap1 <> 0 Then
                        mCONCEPTOS("51D").Total = mCONCEPTOS("51D").Cap1
                    Else
                        mCONCEPTOS("51D").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AJUSTE_ISR_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "52" is the first nonzero capture or, when SueldoDiario exceeds
    ''' gPARAMS02.SalarioMinimoDf, the sum of five contributions from SueldoIntegrado and the rates
    ''' of the dbPORCIMSS row; "52A" is cleared when computed. At or below that salary with no
    ''' capture the existing total stays.
    ''' </summary>
    Public Function d_52_IMSS_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim p As CLS_PERIODO : p = mPERIODO
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim salarioMinimo As Double : salarioMinimo = gPARAMS02.SalarioMinimoDf
            If c("52").Cap1 <> 0 Then
                c("52").Total = c("52").Cap1
            ElseIf c("52").Cap2 <> 0 Then
                c("52").Total = c("52").Cap2
            ElseIf c("52").Cap3 <> 0 Then
                c("52").Total = c("52").Cap3
            Else
                If t.SueldoDiario > salarioMinimo Then
                    Dim base_prima_vac_dias, ips_, cesantia_vejez_dias, cuotavariable_dias As Double
                    base_prima_vac_dias = ((c("DIAS").Total * c("21").Total) / 365)
                    Dim base_retiro_, gmp, prima_variable_prestaciones, ivp_gps, base_guardvper As Double
                    base_retiro_ = ((c("10").Total + c("19").Total + c("18").Total + c("17").Total + c("45").Total) / t.DiasTrabajados)

                    Dim montosueldointegradoIMSS As Double
                    Dim actual_tablaPorcentajesIMSS As String
                    montosueldointegradoIMSS = t.SueldoIntegrado
                    actual_tablaPorcentajesIMSS = "select * from dbporcimss where datepart(yyyy,FECHA)=datepart(yyyy,GETDATE()) AND FECHA<=GETDATE()"
                    Dim gvites As Integer
                    Dim ivsalariominimo As Integer
                    ' Takes the most recent rate row whose FECHA is not after the period start.
                    ' With no rows, every rate stays 0 and the result is 0.
                    Dim drs() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If drs.Length > 0 Then
                        Dim dr As DataRow = drs(0)


                        ips_ = CDbl(dr("cpt"))
                        prima_variable_prestaciones = CDbl(dr("pdt"))
                        gmp = CDbl(dr("crpt"))
                        ivp_gps = CDbl(dr("ivt"))
                        cuotavariable_dias = CDbl(dr("cvt"))

                        gvites = CInt(dr("cvst"))
                        ivsalariominimo = CInt(dr("ivst"))
                    End If


                    ' Days are DVIG + DPEND + DIAS; the DAUS total is added for the first three
                    ' contributions, which therefore also charge those days, while the two capped
                    ' contributions use the base days alone.
                    Dim ndiasastrabajadosbimestre, ndiasincapbimestre, ndiasdescansobimestre As Integer
                    ndiasastrabajadosbimestre = c("DVIG").Total + c("DPEND").Total + c("DIAS").Total
                    ndiasincapbimestre = c("DAUS").Total 'se pidio que sea de ausentismo en lugar de incapacitado
                    ndiasdescansobimestre = c("DINCAP").Total

                    Dim ivsubsidioDVyag As Double
                    ' The first contribution applies only to SueldoIntegrado above 3 ×
                    ' salarioMinimo, floored at 0: 1000 with salarioMinimo 250 leaves 250, × 0.4%
                    ' × 15 days = 15; SueldoIntegrado 500 gives 0.
                    ivsubsidioDVyag = (((montosueldointegradoIMSS - (salarioMinimo * 3)) * (ips_ / 100)) * (ndiasastrabajadosbimestre + ndiasincapbimestre))
                    If ivsubsidioDVyag < 0 Then ivsubsidioDVyag = 0
                    Dim ivsubsidioDVygmp As Double
                    ivsubsidioDVygmp = (montosueldointegradoIMSS * (prima_variable_prestaciones / 100)) * (ndiasastrabajadosbimestre + ndiasincapbimestre)
                    Dim ivsubsidioDVygrgps As Double
                    ivsubsidioDVygrgps = (montosueldointegradoIMSS * (gmp / 100)) * (ndiasastrabajadosbimestre + ndiasincapbimestre)

                    Dim ivsubsidioDVyivgps As Double
                    ' The ivt and cvt contributions cap the salary at the row's ivst and cvst
                    ' multiples of salarioMinimo; CInt has already rounded those multiples to
                    ' whole numbers.
                    If (t.SueldoIntegrado >= (ivsalariominimo * salarioMinimo)) Then
                        ivsubsidioDVyivgps = ((salarioMinimo * ivsalariominimo * (ivp_gps / 100)) * ndiasastrabajadosbimestre)
                    Else
                        ivsubsidioDVyivgps = ((t.SueldoIntegrado * (ivp_gps / 100)) * ndiasastrabajadosbimestre)
                    End If

                    Dim ivsubsidioDVyivgvp As Double
                    If (t.SueldoIntegrado >= (gvites * salarioMinimo)) Then
                        ivsubsidioDVyivgvp = ((salarioMinimo * gvites * (cuotavariable_dias / 100)) * ndiasastrabajadosbimestre)
                    Else
                        ivsubsidioDVyivgvp = ((t.SueldoIntegrado * (cuotavariable_dias / 100)) * ndiasastrabajadosbimestre)
                    End If

                    If ivsubsidioDVyag < 0 Then
                        ivsubsidioDVyag = 0
                    End If

                    c("52").Total = ivsubsidioDVyag + ivsubsidioDVygmp + ivsubsidioDVygrgps + ivsubsidioDVyivgps + ivsubsidioDVyivgvp
                    c("52A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_01_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "53" is charged only to type "SA" workers with CuotaSindical set: the first nonzero
    ''' capture, otherwise gPARAMS02.CuotaSindicalMonto. For other workers Total is left as it was.
    ''' </summary>
    Public Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim vSindicalizado As Integer
            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" Then
                vSindicalizado = 0
            Else
                If mTRABAJADOR.CuotaSindical = False Then
                    vSindicalizado = 0
                Else
                    vSindicalizado = 1

                End If

            End If
            If vSindicalizado <> 0 Then
                'SI PAGA CUOTA SINDICAL
                If c("53").Cap1 <> 0 Then
                    c("53").Total = c("53").Cap1
                ElseIf c("53").Cap2 <> 0 Then
                    c("53").Total = c("53").Cap2
                ElseIf c("53").Cap3 <> 0 Then
                    c("53").Total = c("53").Cap3
                Else
                    c("53").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "53C" applies to types starting with "S": first nonzero capture, otherwise a fixed
    ''' 2.
    ''' </summary>
    Public Function d_53C_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                'SI PAGA CUOTA SINDICAL
                If c("53C").Cap1 <> 0 Then
                    c("53C").Total = c("53C").Cap1
                ElseIf c("53C").Cap2 <> 0 Then
                    c("53C").Total = c("53C").Cap2
                ElseIf c("53C").Cap3 <> 0 Then
                    c("53C").Total = c("53C").Cap3
                Else
                    c("53C").Total = 2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_EXTRAORDINARIA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "53A" comes only from captures; without one Total is unchanged.
    ''' </summary>
    Public Function d_53A_POLIZA_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("53A").Cap1 <> 0 Then
                c("53A").Total = c("53A").Cap1
            ElseIf c("53A").Cap2 <> 0 Then
                c("53A").Total = c("53A").Cap2
            ElseIf c("53A").Cap3 <> 0 Then
                c("53A").Total = c("53A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_53A_POLIZA_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "53B": first nonzero capture, otherwise gPARAMS02.InscripcionSindical for an "SA"
    ''' worker whose UltimoMovimiento is "A" in either case, a Nothing movement counting as no
    ''' match.
    ''' </summary>
    Public Function d_53B_CUOTA_INSCRIPCION_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("53B").Cap1 <> 0 Then
                c("53B").Total = c("53B").Cap1
            ElseIf c("53B").Cap2 <> 0 Then
                c("53B").Total = c("53B").Cap2
            ElseIf c("53B").Cap3 <> 0 Then
                c("53B").Total = c("53B").Cap3
            Else
                Dim bajaSindical As Integer = If(mTRABAJADOR.UltimoMovimiento Is Nothing, 0, If(mTRABAJADOR.UltimoMovimiento.ToUpper = "A", 1, 0))

                ' And binds tighter than Or, so inside the parentheses the two date tests pair up:
                ' the fee applies when FechaUltimoMov lies within FechaInicial to FechaFinal, or
                ' when DPEND is above 0.
                If bajaSindical = 1 And mTRABAJADOR.TipoTrabajador.Trim = "SA" And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or c("DPEND").Total > 0) Then
                    c("53B").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_INSCRIPCION_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "54" is charged only when gPARAMS02.DescuentoComedor is on: first nonzero capture,
    ''' otherwise gPARAMS02.Alimentos × (DVIG + DPEND − DDESC), floored at 0; e.g. 15 + 0 − 2 = 13
    ''' days at 40 give 520.
    ''' </summary>
    Public Function d_54_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vdias_descanso, vDias_Vigente_Pend As Integer
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim p As CLS_PERIODO : p = mPERIODO
            If gPARAMS02.DescuentoComedor = True Then
                If c("54").Cap1 <> 0 Then
                    c("54").Total = c("54").Cap1
                ElseIf c("54").Cap2 <> 0 Then
                    c("54").Total = c("54").Cap2
                ElseIf c("54").Cap3 <> 0 Then
                    c("54").Total = c("54").Cap3
                Else
                    vdias_descanso = c("DDESC").Total
                    vDias_Vigente_Pend = c("DVIG").Total + c("DPEND").Total
                    c("54").Total = gPARAMS02.Alimentos * (vDias_Vigente_Pend - vdias_descanso)
                    c("54").Total = IIf(c("54").Total < 0, 0, c("54").Total)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "55" comes only from captures, the first nonzero of Cap1..Cap3.
    ''' </summary>
    Public Function d_55_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("55").Cap1 <> 0 Then
                c("55").Total = c("55").Cap1
            ElseIf c("55").Cap2 <> 0 Then
                c("55").Total = c("55").Cap2
            ElseIf c("55").Cap3 <> 0 Then
                c("55").Total = c("55").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "56": Cap1 is a day count priced at SueldoDiario (3 days at 400 = 1200); Cap2 or
    ''' Cap3 are direct amounts.
    ''' </summary>
    Public Function d_56_ANTICIPO_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("56").Cap1 <> 0 Then
                c("56").Total = c("56").Cap1 * t.SueldoDiario
            ElseIf c("56").Cap2 <> 0 Then
                c("56").Total = c("56").Cap2
            ElseIf c("56").Cap3 <> 0 Then
                c("56").Total = c("56").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_ANTICIPO_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured "57": Cap1 is a percentage of the "56" total (50 on 1200 gives 600), Cap2 a direct
    ''' amount. It reads "56", so d_56_ANTICIPO_VACACIONES_ must have run first.
    ''' </summary>
    Public Function d_57_ANTICIPO_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADOR : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim pctje As Double
            If c("57").Capturado Then
                If c("57").Cap1 <> 0 Then
                    pctje = c("57").Cap1 / 100
                    c("57").Total = c("56").Total * pctje
                ElseIf c("57").Cap2 <> 0 Then
                    c("57").Total = c("57").Cap2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_ANTICIPO_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' After the department exclusion, concept "61" takes the first nonzero capture, else
    ''' gPARAMS02.SeguroVidaSindicato for type "SA" and a fixed 30 for types starting with "C";
    ''' other types keep their Total.
    ''' </summary>
    Public Function d_61_SEGURO_DE_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS

            ' Same whole-key exclusion as the savings fund. Excluded departments leave 61
            ' untouched.
            If t.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & t.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
            If c("61").Cap1 <> 0 Then
                c("61").Total = c("61").Cap1
            ElseIf c("61").Cap2 <> 0 Then
                c("61").Total = c("61").Cap2
            ElseIf c("61").Cap3 <> 0 Then
                c("61").Total = c("61").Cap3
            Else
                If t.TipoTrabajador.Trim = "SA" Then
                    c("61").Total = gPARAMS02.SeguroVidaSindicato
                ElseIf Mid(t.TipoTrabajador, 1, 1) = "C" Then
                    c("61").Total = 30
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_SEGURO_DE_VIDA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capturado or a nonzero Cap1 take Cap1, then Cap2, then Cap3. This runs after
    ''' d_64_SALDOS_FONACOT_, so a capture replaces the instalments summed there, while without one
    ''' those sums stay.
    ''' </summary>
    Public Function d_64_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("64").Cap1 <> 0 Or c("64").Capturado = True Then
                c("64").Total = c("64").Cap1
            ElseIf c("64").Cap2 <> 0 Then
                c("64").Total = c("64").Cap2
            ElseIf c("64").Cap3 <> 0 Then
                c("64").Total = c("64").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_64_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds each "64" balance's Descuento to concept "64" and the balance left after it to "SDO64",
    ''' e.g. Saldo 1000 and Descuento 200 add 200 and 800. A Nothing collection leaves both
    ''' untouched.
    ''' </summary>
    Public Function d_64_SALDOS_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTO_SALDO As CLS_SALDOS_COLLECTION)
        If mCONCEPTO_SALDO Is Nothing Then Exit Function
        Try
            For Each s As CLS_SALDOS In mCONCEPTO_SALDO
                If s.ClaveConcepto.Trim = "64" Then
                    mCONCEPTOS("64").Total += s.Descuento
                    mCONCEPTOS("SDO64").Total += (s.Saldo - s.Descuento)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_64_SALDOS_FONACOT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "65": first nonzero capture, else by TipoCredito over DVIG + DPEND + DIAS. Types 1
    ''' and 4 charge ValorCredito percent of SueldoIntegrado × days (20 × 500 × 15 / 100 = 1500).
    ''' Type 2 divides ValorCredito by the days in FechaInicial's month, multiplies by days less
    ''' DINCAP and adds 2 (3000 / 30 × 15 + 2 = 1502). Type 3 uses SalarioMinimoDf × ValorCredito
    ''' the same way and adds 3.5. Other types leave Total unchanged.
    ''' </summary>
    Public Function d_65_PRESTAMOS_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim p As CLS_PERIODO : p = mPERIODO
            Dim ndiasmes As Integer
            Dim ndiasbimestre As Integer
            If c("65").Cap1 <> 0 Then
                c("65").Total = c("65").Cap1
            ElseIf c("65").Cap2 <> 0 Then
                c("65").Total = c("65").Cap2
            ElseIf c("65").Cap3 <> 0 Then
                c("65").Total = c("65").Cap3
                'Deducciones Infonavit fija
            Else
                If t.TipoCredito = 1 Or t.TipoCredito = 4 Then
                    c("65").Total = (t.ValorCredito * (t.SueldoIntegrado * (c("DVIG").Total + c("DPEND").Total + c("DIAS").Total))) / 100
                ElseIf t.TipoCredito = 2 Then
                    'cuota fija
                    ndiasmes = DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month)
                    ndiasbimestre = DiasBimestre_(p.FechaInicial)
                    c("65").Total = (t.ValorCredito / ndiasmes) * (c("DVIG").Total + c("DPEND").Total + c("DIAS").Total - c("DINCAP").Total) + 2
                ElseIf t.TipoCredito = 3 Then
                    'veces el smdf
                    ndiasmes = DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month)
                    ndiasbimestre = DiasBimestre_(p.FechaInicial)
                    Dim smdf As Double = gPARAMS02.SalarioMinimoDf
                    c("65").Total = ((smdf * t.ValorCredito) / ndiasmes) * (c("DVIG").Total + c("DPEND").Total + c("DIAS").Total - c("DINCAP").Total) + 3.5
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_PRESTAMOS_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "69" comes only from captures, the first nonzero of Cap1..Cap3; otherwise Total
    ''' stands.
    ''' </summary>
    Public Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("69").Cap1 <> 0 Then
                c("69").Total = c("69").Cap1
            ElseIf c("69").Cap2 <> 0 Then
                c("69").Total = c("69").Cap2
            ElseIf c("69").Cap3 <> 0 Then
                c("69").Total = c("69").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "70": first nonzero of Cap1..Cap3, otherwise the existing Total stands.
    ''' </summary>
    Public Function d_70_CXC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("70").Cap1 <> 0 Then
                c("70").Total = c("70").Cap1
            ElseIf c("70").Cap2 <> 0 Then
                c("70").Total = c("70").Cap2
            ElseIf c("70").Cap3 <> 0 Then
                c("70").Total = c("70").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_70_CXC_EMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "70A": first nonzero of Cap1..Cap3, otherwise the existing Total stands.
    ''' </summary>
    Public Function d_70A_DEDUCCION_BLANCOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("70A").Cap1 <> 0 Then
                c("70A").Total = c("70A").Cap1
            ElseIf c("70A").Cap2 <> 0 Then
                c("70A").Total = c("70A").Cap2
            ElseIf c("70A").Cap3 <> 0 Then
                c("70A").Total = c("70A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_70A_DEDUCCION_BLANCOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "70B": first nonzero of Cap1..Cap3, otherwise the existing Total stands.
    ''' </summary>
    Public Function d_70B_DEDUCCION_MOBILIARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("70B").Cap1 <> 0 Then
                c("70B").Total = c("70B").Cap1
            ElseIf c("70B").Cap2 <> 0 Then
                c("70B").Total = c("70B").Cap2
            ElseIf c("70B").Cap3 <> 0 Then
                c("70B").Total = c("70B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_70B_DEDUCCION_MOBILIARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "70C": first nonzero of Cap1..Cap3, otherwise the existing Total stands.
    ''' </summary>
    Public Function d_70C_DEDUCCION_ROPERIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("70C").Cap1 <> 0 Then
                c("70C").Total = c("70C").Cap1
            ElseIf c("70C").Cap2 <> 0 Then
                c("70C").Total = c("70C").Cap2
            ElseIf c("70C").Cap3 <> 0 Then
                c("70C").Total = c("70C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_70C_DEDUCCION_ROPERIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "70D": first nonzero of Cap1..Cap3, otherwise the existing Total stands.
    ''' </summary>
    Public Function d_70D_DEDUCCION_EQUIPO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("70D").Cap1 <> 0 Then
                c("70D").Total = c("70D").Cap1
            ElseIf c("70D").Cap2 <> 0 Then
                c("70D").Total = c("70D").Cap2
            ElseIf c("70D").Cap3 <> 0 Then
                c("70D").Total = c("70D").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_70D_DEDUCCION_EQUIPO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "70E": first nonzero of Cap1..Cap3, otherwise the existing Total stands.
    ''' </summary>
    Public Function d_70E_DEDUCCION_CERRAJERIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("70E").Cap1 <> 0 Then
                c("70E").Total = c("70E").Cap1
            ElseIf c("70E").Cap2 <> 0 Then
                c("70E").Total = c("70E").Cap2
            ElseIf c("70E").Cap3 <> 0 Then
                c("70E").Total = c("70E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_70E_DEDUCCION_CERRAJERIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "70F": first nonzero capture; otherwise the Descuento of each "70F" balance is added
    ''' to the existing Total. A Nothing balance collection exits with no change.
    ''' </summary>
    Public Function d_70F_DESCUENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTO_SALDO As CLS_SALDOS_COLLECTION)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("70F").Cap1 <> 0 Then
                c("70F").Total = c("70F").Cap1
            ElseIf c("70F").Cap2 <> 0 Then
                c("70F").Total = c("70F").Cap2
            ElseIf c("70F").Cap3 <> 0 Then
                c("70F").Total = c("70F").Cap3
            Else
                If mCONCEPTO_SALDO Is Nothing Then Exit Function
                For Each s As CLS_SALDOS In mCONCEPTO_SALDO
                    If s.ClaveConcepto.Trim = "70F" Then
                        mCONCEPTOS("70F").Total += s.Descuento
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_70F_DESCUENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "72": first nonzero of Cap1..Cap3, otherwise the existing Total stands.
    ''' </summary>
    Public Function d_72_DESC_TELEFONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("72").Cap1 <> 0 Then
                c("72").Total = c("72").Cap1
            ElseIf c("72").Cap2 <> 0 Then
                c("72").Total = c("72").Cap2
            ElseIf c("72").Cap3 <> 0 Then
                c("72").Total = c("72").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_72_DESC_TELEFONOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "73": captured Cap1, otherwise CLS_CONCEPTO.CalculaPensionAlimenticia computes it
    ''' from PERC, "51", "51A" and "52", so it must run after those are set; LoadKardexBasico is
    ''' called on the worker first.
    ''' </summary>
    Public Function d_73_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim p As CLS_PERIODO : p = mPERIODO

            If c("73").Capturado Then
                c("73").Total = c("73").Cap1
            Else
                t.LoadKardexBasico()
                c("73").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(t.ClaveCompania, t.Clave, p.TipoNomina, p.Clave, c("PERC").Total, c("51").Total, c("51A").Total, c("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_73_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured "74": the first nonzero of Cap1..Cap3 is a day count × SueldoDiario, e.g. 2 days at
    ''' 400 give 800, and no nonzero value gives 0.
    ''' </summary>
    Public Function d_74_FALTAS_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer
        Try
            Dim t As CLS_TRABAJADOR : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("74").Capturado = True Then
                If c("74").Cap1 <> 0 Then
                    c("74").Total = c("74").Cap1 * t.SueldoDiario
                ElseIf c("74").Cap2 <> 0 Then
                    c("74").Total = c("74").Cap2 * t.SueldoDiario
                ElseIf c("74").Cap3 <> 0 Then
                    c("74").Total = c("74").Cap3 * t.SueldoDiario
                Else
                    c("74").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_74_FALTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Truncates net pay to a whole amount and books the cut as "AJUS": cash workers use TOTA,
    ''' others CHEQ, plus the worker's AJUSTE_anterior. Truncation goes toward zero, e.g. 1234.56 +
    ''' 0.30 = 1234.86 leaves 1234 and AJUS 0.86, which is also added to DEDU.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim totnomF As Integer
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                totnomF = Convert.ToInt32(Decimal.Truncate(c("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                c("AJUS").Total = c("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - totnomF
                c("TOTA").Total = totnomF
                c("DEDU").Total += c("AJUS").Total
            Else
                totnomF = Convert.ToInt32(Decimal.Truncate(c("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                c("AJUS").Total = c("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - totnomF
                c("CHEQ").Total = totnomF
                c("DEDU").Total += c("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rounds net pay (TOTA for cash, CHEQ otherwise) to a whole amount and books the difference,
    ''' rounded to cents, as "REDO" added to DEDU. Halves round to even: 1234.67 becomes 1235 with
    ''' REDO −0.33; 1234.50 becomes 1234 with REDO 0.50. c_DEDU_DEDUCCIONES_ skips REDO, so a later
    ''' DEDU rebuild leaves it out.
    ''' </summary>
    Public Overridable Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            Dim totnomF, redondeo As Double
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                totnomF = Math.Round(c("TOTA").Total, 0)
                redondeo = c("TOTA").Total - totnomF
                redondeo = Math.Round(redondeo, 2)
                c("REDO").Total = redondeo
                c("TOTA").Total = totnomF
                c("DEDU").Total += c("REDO").Total
            Else
                totnomF = Math.Round(c("CHEQ").Total, 0)
                redondeo = c("CHEQ").Total - totnomF
                redondeo = Math.Round(redondeo, 2)
                c("REDO").Total = redondeo
                c("CHEQ").Total = totnomF
                c("DEDU").Total += c("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "49" copies the "45" total and splits it: exempt up to salarioMinimo × (DVIG + DIAS
    ''' + DPEND), truncated, the rest taxable. E.g. 600 against a cap of 3733 is wholly exempt; 4000
    ''' would give 3733 exempt and 267 taxable.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim p As CLS_PERIODO : p = mPERIODO
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS

            Dim TotalDias As Integer
            Dim salarioMinimo, ExentoMinimo As Double
            TotalDias = c("DVIG").Total + c("DIAS").Total + c("DPEND").Total
            salarioMinimo = GetSalarioMinimo_(t, p)


            Dim exentomin, betotal, bepart, bextra, bmon As Double
            exentomin = salarioMinimo * TotalDias
            exentomin = Convert.ToDouble(Decimal.Truncate(exentomin))
            c("49").Total = c("45").Total
            bmon = IIf(c("49").Total <= exentomin, c("49").Total, exentomin)
            c("EX49").Total = bmon
            c("EXEN").Total += c("EX49").Total
            c("PGR1").Total += c("49").Total - c("EX49").Total
            c("49").Exento = bmon
            c("49").Gravado = c("49").Total - c("49").Exento


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "DVIG": captured Cap1, otherwise DiasTrabajados less DIAS, so
    ''' c_DIAS_DIAS_VACACIONES_ must run first. With PagoConfianza, types "CA", "CB", "CC" in a
    ''' month-end period get 15 when the period has at least 15 days and more than 15 were worked.
    ''' Negatives become 0. E.g. 12 worked with 3 in DIAS gives 9; 16 worked in a 16-day month-end
    ''' period gives 15.
    ''' </summary>
    Public Overridable Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dfaltas As Integer = 0
        Dim t As CLS_TRABAJADORc
        Try
            t = mTRABAJADOR
            Dim p As CLS_PERIODO : p = mPERIODO
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("DVIG").Cap1 <> 0 Or c("DVIG").Capturado = True Then
                c("DVIG").Total = c("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then

                    If (t.TipoTrabajador.Trim = "CA" Or t.TipoTrabajador.Trim = "CB" Or t.TipoTrabajador.Trim = "CC") And p.IsMesFin Then


                        If p.Dias >= 15 And t.DiasTrabajados > 15 Then
                            c("DVIG").Total = 15
                        Else
                            c("DVIG").Total = t.DiasTrabajados - c("DIAS").Total
                        End If
                    Else
                        c("DVIG").Total = t.DiasTrabajados - c("DIAS").Total
                    End If
                Else
                    c("DVIG").Total = t.DiasTrabajados - c("DIAS").Total
                End If


            End If
            If c("DVIG").Total < 0 Then
                c("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "DIAS": captured Cap1, otherwise DiasVacaciones when positive; a count of 0 or less
    ''' leaves Total as loaded.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dias_vacac As Integer = 0
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim p As CLS_PERIODO : p = mPERIODO
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS


            If c("DIAS").Cap1 <> 0 Or c("DIAS").Capturado = True Then
                c("DIAS").Total = c("DIAS").Cap1

            Else
                dias_vacac = t.DiasVacaciones

                If dias_vacac > 0 Then
                    c("DIAS").Total = dias_vacac
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture adds Cap1 to the worker's DiasAusentismo (2 + 1 = 3) and takes Cap1 off DVIG (15 →
    ''' 13), so this must follow c_DVIG_DIAS_TRABAJADOR_; without a capture "DAUS" is
    ''' DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim t As CLS_TRABAJADORc : t = mTRABAJADOR
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS

            If c("DAUS").Cap1 <> 0 Or c("DAUS").Capturado Then
                c("DAUS").Total = c("DAUS").Cap1 + t.DiasAusentismo
                c("DVIG").Total -= c("DAUS").Cap1
            Else
                c("DAUS").Total = t.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies DiasDescanso into "DDESC", which d_54_ALIMENTOS_ subtracts from the charged days.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            c("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "DINCAP": captured Cap1, which is also taken off DVIG, otherwise DiasIncapacidad;
    ''' d_65_PRESTAMOS_INFONAVIT_ subtracts it for credit types 2 and 3.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS : c = mCONCEPTOS
            If c("DINCAP").Cap1 <> 0 Or c("DINCAP").Capturado Then
                c("DINCAP").Total = c("DINCAP").Cap1
                c("DVIG").Total -= c("DINCAP").Cap1
            Else
                c("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "PIMSP" sums seven parts over DVIG + DIAS + DPEND, using the latest dbPORCIMSS row not after
    ''' FechaInicial and the worker's RIESGO_TRABAJO from gdtREgPATRONALES (0 without a row).
    ''' "PROIV" receives the ivst part and "PROCV" is cleared. With no rate row every rate stays 0.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            Dim porc_csp As Double
            Dim porc_cpp As Double
            Dim porc_pdp As Double
            Dim porc_crpp As Double
            Dim porc_ivp As Double
            Dim porc_gps As Double
            Dim ivst As Double
            Dim riesgotrabajo As Double
            Dim salarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            Dim cpp, cpd As Double
            Dim Cpnd, crpnd, ivpnd, gpsnd As Double
            Dim ivsalariomin As Double
            Dim smdf As Double = salarioMinimo * 25
            Dim smdfpnd As Double = salarioMinimo * 3
            c = mCONCEPTOS
            ' Same latest-row rule as d_52_IMSS_01_: rows sorted by FECHA descending, first taken.
            Dim drs() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If drs.Length > 0 Then
                Dim dr As DataRow = drs(0)

                porc_csp = CDbl(dr("cfp"))
                porc_cpp = CDbl(dr("cpp"))
                porc_pdp = CDbl(dr("pdp"))
                porc_crpp = CDbl(dr("crpp"))
                porc_ivp = CDbl(dr("ivp"))
                porc_gps = CDbl(dr("guard"))
                ivsalariomin = CDbl(dr("ivst"))

            End If
            ' Quotes in the worker key are doubled so the filter expression stays well formed.
            Dim drs2() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")

            If drs2.Length > 0 Then

                Dim dr2 As DataRow = drs2(0)

                riesgotrabajo = CDbl(dr2("RIESGO_TRABAJO"))

            Else
                riesgotrabajo = 0

            End If

            ' The first part is based on salarioMinimo, not the worker's salary; the second
            ' applies only to SueldoIntegrado above 3 × salarioMinimo, e.g. 1000 over 750 leaves
            ' 250 × 15 days × the cpp rate.
            cpp = salarioMinimo * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_csp / 100)

            If mTRABAJADOR.SueldoIntegrado > smdfpnd Then
                cpd = (mTRABAJADOR.SueldoIntegrado - smdfpnd) * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_cpp / 100)
            Else
                cpd = 0
            End If

            Cpnd = mTRABAJADOR.SueldoIntegrado * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_pdp / 100)
            crpnd = mTRABAJADOR.SueldoIntegrado * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_crpp / 100)

            ivpnd = mTRABAJADOR.SueldoIntegrado * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (riesgotrabajo / 100)

            ' At or above 25 × salarioMinimo the ivp part uses salarioMinimo × the row's ivst
            ' multiple in place of SueldoIntegrado.
            If mTRABAJADOR.SueldoIntegrado >= smdf Then
                ivst = salarioMinimo * ivsalariomin * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_ivp / 100)
            Else
                ivst = mTRABAJADOR.SueldoIntegrado * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_ivp / 100)
            End If

            gpsnd = mTRABAJADOR.SueldoIntegrado * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_gps / 100)

            c("PROIV").Total = ivst
            c("PROCV").Total = 0
            c("PIMSP").Total = cpp + cpd + Cpnd + crpnd + ivpnd + ivst + gpsnd


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "PINFP" adds three parts over DVIG + DIAS + DPEND: SueldoIntegrado × the retiro rate, and
    ''' the cvp and APINF rates, the last two based on salarioMinimo × the ivst multiple when
    ''' SueldoIntegrado is at least 25 × salarioMinimo. Null columns read as 0.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            Dim pinf As Double
            Dim apinf As Double
            Dim spinf As Double
            Dim vri As Double
            Dim porc_apinf As Double
            Dim salarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            Dim impuestodesempleo As Double
            Dim smdf As Double = salarioMinimo * 25
            Dim smdfpnd As Double = salarioMinimo * 3
            c = mCONCEPTOS

            Dim drs() As DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If drs.Length > 0 Then

                Dim dr As DataRow = drs(0)

                If Not IsDBNull(dr("retiro")) Then vri = CDbl(dr("retiro"))
                If Not IsDBNull(dr("cvp")) Then spinf = CDbl(dr("cvp"))
                If Not IsDBNull(dr("APINF")) Then porc_apinf = CDbl(dr("APINF"))

                impuestodesempleo = CDbl(IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0))

            End If

            ' vri first holds the rate and is then replaced by the amount, e.g. 2% of 500 × 15
            ' days = 150.
            vri = mTRABAJADOR.SueldoIntegrado * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (vri / 100)

            If mTRABAJADOR.SueldoIntegrado >= smdf Then
                pinf = salarioMinimo * impuestodesempleo * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (spinf / 100)
                apinf = salarioMinimo * impuestodesempleo * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_apinf / 100)
            Else
                pinf = mTRABAJADOR.SueldoIntegrado * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (spinf / 100)
                apinf = mTRABAJADOR.SueldoIntegrado * (c("DVIG").Total + c("DIAS").Total + c("DPEND").Total) * (porc_apinf / 100)
            End If

            c("PINFP").Total = vri + pinf + apinf


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "PROAG" takes dias_aguinaldo for the worker's type and seniority from dbTIPOSINTEGRACION,
    ''' spreads it over 365 days and applies it to DVIG + DIAS + DPEND at SueldoDiario, e.g. 15 /
    ''' 365 × 15 × 400 = 246.58. With no matching row the provision is 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_COLLECTION_CONCEPTOS
            Dim antiguedad As Integer
            c = mCONCEPTOS

            ' Completed years plus one. Hired in a December and paid the next January gives
            ' 0 + 1 = 1.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dias_aguinaldo As Integer
            Dim ndias1 As Double
            Dim valor, montoaguinaldo As Double

            Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & antiguedad & "'")

            If drs.Length > 0 Then

                Dim dr As DataRow = drs(0)

                dias_aguinaldo = dr("dias_aguinaldo")

                montoaguinaldo = dias_aguinaldo / 365

                'ventana dias

                ndias1 = c("DVIG").Total + c("DIAS").Total + c("DPEND").Total

                valor = (montoaguinaldo * ndias1) * mTRABAJADOR.SueldoDiario

            End If

            c("PROAG").Total = valor


        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "PROPV" follows c_PROAG_PROVISION_AGUINALDO_ with dias_vacaciones, seniority again being
    ''' completed years plus one: 12 / 365 × 15 × 400 = 197.26. With no matching row the provision
    ''' is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim antiguedad As Integer
            Dim c As CLS_COLLECTION_CONCEPTOS

            c = mCONCEPTOS

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dias_vacaciones As Integer
            Dim ndias2 As Double
            Dim montovacaciones, valor As Double

            Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & antiguedad & "'")

            If drs.Length > 0 Then

                Dim dr As DataRow = drs(0)

                dias_vacaciones = dr("dias_vacaciones")

                montovacaciones = dias_vacaciones / 365
                'ventana dias

                ndias2 = c("DVIG").Total + c("DIAS").Total + c("DPEND").Total

                valor = (montovacaciones * ndias2) * mTRABAJADOR.SueldoDiario

            End If

            c("PROPV").Total = valor


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC from zero as the sum of Total over type "P" concepts with Totaliza set,
    ''' discarding amounts earlier steps added to PERC directly.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            For Each c As CLS_CONCEPTO In mCONCEPTOS
                If c.TipoConcepto.Trim = "P" And c.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += c.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU from type "D" concepts with Totaliza, leaving out "REDO"; d_REDO_REDONDEO_
    ''' adds the rounding to DEDU itself after this runs.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each c As CLS_CONCEPTO In mCONCEPTOS
                If c.TipoConcepto.Trim = "D" And c.Totaliza = True Then
                    If Not c.Clave.Trim = "REDO" Then
                        mCONCEPTOS("DEDU").Total += c.Total
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For TipoPago "TARJETA" or "CHEQUE" in any case, CHEQ = PERC − DEDU; "EFECTIVO" workers are
    ''' handled by c_TOTA_NOMINA_EN_EFECTIVO_.
    ''' </summary>
    Public Overridable Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                Dim c As CLS_COLLECTION_CONCEPTOS
                c = mCONCEPTOS
                c("CHEQ").Total = c("PERC").Total - c("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For TipoPago "EFECTIVO" in any case, TOTA = PERC − DEDU.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim c As CLS_COLLECTION_CONCEPTOS
                c = mCONCEPTOS
                c("TOTA").Total = c("PERC").Total - c("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces EXEN with the sum of Exento over concepts with Totaliza set, of whatever type, so
    ''' EXEN additions made by earlier steps do not carry over.
    ''' </summary>
    Public Function c_EXEN_ExentosNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mexentos As Double = 0
            For Each c As CLS_CONCEPTO In mCONCEPTOS
                If c.Totaliza = True Then
                    mexentos += c.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = mexentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_ExentosNomina : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the three taxable sums from Gravado by Reglamento: 80 into PGR1, 86 into PGR2, 79
    ''' into PGR3; concepts with other Reglamento values are not counted. The ISR steps that follow
    ''' read these.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PGR1 As Double = 0
            Dim PGR2 As Double = 0
            Dim PGR3 As Double = 0
            For Each c As CLS_CONCEPTO In mCONCEPTOS
                Select Case c.Reglamento
                    Case 80
                        PGR1 += c.Gravado
                    Case 86
                        PGR2 += c.Gravado
                    Case 79
                        PGR3 += c.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1").Total = PGR1
            mCONCEPTOS("PGR2").Total = PGR2
            mCONCEPTOS("PGR3").Total = PGR3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Recomputes "2%SN" as Total × gPARAMS02._2PorcientoSobreNomina over listed type "P" concepts
    ''' with a nonzero Total and Totaliza set. E.g. a list "01, 03" becomes ",01,03,", key "01" is
    ''' found as ",01,", and 3500 at 0.02 adds 70.
    ''' </summary>
    Public Function c_2pSn_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim s As String
            mCONCEPTOS("2%SN").Total = 0
            For Each c As CLS_CONCEPTO In mCONCEPTOS
                ' Only a whole key listed in Conceptos2pSn matches.
                s = c.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & s) And c.TipoConcepto.Trim = "P" And c.Total <> 0 And c.Totaliza = True Then
                    mCONCEPTOS("2%SN").Total += c.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When CalcularNomina is off: copies DiasIncapacidad, DiasVacaciones and DiasAusentismo into
    ''' DINCAP, DIAS and DAUS and zeroes net pay, CHEQ for "TARJETA" or "CHEQUE", TOTA otherwise.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DIAS").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Day counts go first because perceptions price from them; perceptions run in an order where
    ''' each reads totals set before it ("10" before "15", "20" before "21", "45" before "49");
    ''' PERC, EXEN and PGR1 to PGR3 are then rebuilt for the ISR step; deductions, provisions, a
    ''' second rebuild of PERC and DEDU, net pay and rounding close the run, with "2%SN" last.
    ''' Workers with CalcularNomina off get c_NO_CALCULADO_INCAPACITADO instead.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_02_SEPTIMO_DIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .p_22_BONOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_71_DEVOLUCION_FONDO_AHORRO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_ExentosNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Table key "99" selects the monthly projection in d_51_ISPT_; any other key
                    ' uses d_51_ISPT_SegunTabla.
                    Dim ret As Boolean = mPERIODO.Tabla_Ispt.Trim = "99"
                    If ret Then
                        .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    .d_51B_REGLAMENTO_86(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51C_REGLAMENTO_79(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51D_AJUSTE_ISR_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_52_IMSS_01_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53C_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53A_POLIZA_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_53B_CUOTA_INSCRIPCION_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_54_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_ANTICIPO_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_SEGURO_DE_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' The balance step runs before d_64_FONACOT_ so that a captured "64" replaces
                    ' the summed instalments.
                    .d_64_SALDOS_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65_PRESTAMOS_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70_CXC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70A_DEDUCCION_BLANCOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70B_DEDUCCION_MOBILIARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70C_DEDUCCION_ROPERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70D_DEDUCCION_EQUIPO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70E_DEDUCCION_CERRAJERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70F_DESCUENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_72_DESC_TELEFONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_73_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PROPV_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' PERC and DEDU are rebuilt again because the deduction steps wrote their
                    ' totals after the first rebuild; CHEQ and TOTA need the final figures.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Rounding comes after net pay is set and DEDU rebuilt, because
                    ' c_DEDU_DEDUCCIONES_ does not carry REDO.
                    .d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_2pSn_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs concept "30" alone: prices it, rebuilds the sums, taxes it through d_51B_REGLAMENTO_86,
    ''' which a captured "51D" can replace, applies "70F" and "73", rebuilds totals, then truncates
    ''' net pay with d_AJUS_AJUSTES_ in place of the rounding step.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_ExentosNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51B_REGLAMENTO_86(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    '-------------------------------------------------------------------------
                    .d_70F_DESCUENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_73_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '------------------------------------------------------------
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_AJUS_AJUSTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_2pSn_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS) 'calculador del 2% sobre nomina

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pays out "47", "47A", "44" and "44A", rebuilds PERC, EXEN and PGR1 to PGR3, takes the "70"
    ''' to "70F" and "72" deductions and sets net pay; no ISR or rounding step is called.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_ExentosNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    '-------------------------------------------------------------------------

                    .d_70_CXC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70A_DEDUCCION_BLANCOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70B_DEDUCCION_MOBILIARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70C_DEDUCCION_ROPERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70D_DEDUCCION_EQUIPO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70E_DEDUCCION_CERRAJERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_70F_DESCUENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    .d_72_DESC_TELEFONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    'Esto va por ultimo
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_OBBEREN.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

    End Sub

    ''' <summary>
    ''' Rebuilds PERC, PGR1 to PGR3 and DEDU and sets CHEQ for "TARJETA" or "CHEQUE" workers from
    ''' concept values already in place; with CalcularNomina off it does nothing.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
End Class
