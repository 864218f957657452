' Computes individual payroll concepts for one worker and period, each stored as an entry in a
' shared concept collection keyed by code ("01", "DVIG", "PGR1", "EX10" and so on). Each p_ method
' reads captured inputs (Capturado, Cap1..Cap3) or worker data, writes Total, Exento and Gravado,
' and usually adds its Total to the running "PGR1" entry. p_10_HORAS_EXTRAS_ also fills "EX10",
' "EX17" and "EX18" and adds them to "EXEN". It relies on the private helpers below to split each
' amount into a full amount, an exempt part and a taxable part. Because "PGR1" and "EXEN" are only
' ever added to, each concept should run once per calculation, after those entries have been
' zeroed elsewhere.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO
#Region "Conceptos"
    ''' <summary>
    ''' Pays salary for the days in "DVIG". When captured, Cap1 is a day count that overwrites
    ''' "DVIG", and Cap2 is a fixed amount used only when Cap1 is zero. Otherwise the days come from
    ''' "DVIG" and are echoed into Cap1. Like the other p_ methods, it returns no value, and any
    ''' exception is shown in a message box and then swallowed, so later concepts still run.
    ''' </summary>
    Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Sueldo_Anterior As Double
            Dim m_Sueldo_Actual As Double
            Dim m_Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim m_Periodo As CLS_PERIODO = mPERIODO

            If m_Conceptos("01").Capturado Then

                If m_Conceptos("01").Cap1 <> 0 Then
                    ' A captured day count takes priority over "DVIG", so that concepts read after
                    ' this one see the same day count.
                    m_Conceptos("DVIG").Total = m_Conceptos("01").Cap1
                    m_Conceptos("01").Total = m_Trabajador.SueldoDiario * m_Conceptos("01").Cap1
                ElseIf m_Conceptos("01").Cap2 <> 0 Then
                    m_Conceptos("01").Total = m_Conceptos("01").Cap2
                Else
                    m_Conceptos("01").Total = 0
                End If
            Else
                m_Conceptos("01").Cap1 = m_Conceptos("DVIG").Total
                ' If the worker had a movement inside the period, pay is split. DiasMovimiento
                ' days are paid at the current daily wage and the remaining "DVIG" days at
                ' SalarioAnterior. Example: 15 days, 5 movement days, 300 current and 250 previous
                ' gives 5*300 + 10*250 = 4000.
                If m_Trabajador.MovimientoEnPeriodoActual(m_Trabajador, m_Periodo.FechaInicial, m_Periodo.FechaFinal) Then
                    m_Sueldo_Actual = m_Trabajador.SueldoDiario * (m_Trabajador.DiasMovimiento)
                    m_Sueldo_Anterior = m_Trabajador.SalarioAnterior * (m_Conceptos("DVIG").Total - m_Trabajador.DiasMovimiento)
                    m_Conceptos("01").Total = m_Sueldo_Actual + m_Sueldo_Anterior
                Else
                    m_Conceptos("01").Total = m_Trabajador.SueldoDiario * m_Conceptos("DVIG").Total
                End If
            End If
            ' Salary is fully taxable: Exento is zero, so Gravado equals Total.
            m_Conceptos("01").Exento = 0
            m_Conceptos("01").Gravado = m_Conceptos("01").Total - m_Conceptos("01").Exento
            With m_Conceptos("PGR1")
                .Total += m_Conceptos("01").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept "02P" from the day count in "DPXP" times the daily wage, unless a captured
    ''' Cap1 amount is used directly. Unlike most concepts here, it does not add to "PGR1". The
    ''' extra collection parameters are accepted but not read.
    ''' </summary>
    Function p_02P_PermisoPaternidad( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 records the day count so the days paid appear next to the amount.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes Total from the first non-zero of Cap1, Cap2 and Cap3, in that order. If all three are
    ''' zero, Total keeps whatever value it already had, and that value is still added to "PGR1".
    ''' </summary>
    Function p_03_BONIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not m_Conceptos("03").Cap1 = 0 Then
                m_Conceptos("03").Total = m_Conceptos("03").Cap1
            ElseIf Not m_Conceptos("03").Cap2 = 0 Then
                m_Conceptos("03").Total = m_Conceptos("03").Cap2
            ElseIf Not m_Conceptos("03").Cap3 = 0 Then
                m_Conceptos("03").Total = m_Conceptos("03").Cap3
            End If
            With m_Conceptos("PGR1")
                .Total += m_Conceptos("03").Total
            End With
            m_Conceptos("03").Exento = 0
            m_Conceptos("03").Gravado = m_Conceptos("03").Total - m_Conceptos("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function 'p_03_BONIFICACION_ANUAL_

    ''' <summary>
    ''' Writes the same concept "03" with the same Cap1/Cap2/Cap3 priority as
    ''' p_03_BONIFICACION_ANUAL_. Running both in one calculation would add "03" to "PGR1" twice.
    ''' </summary>
    Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not m_Conceptos("03").Cap1 = 0 Then
                m_Conceptos("03").Total = m_Conceptos("03").Cap1
            ElseIf Not m_Conceptos("03").Cap2 = 0 Then
                m_Conceptos("03").Total = m_Conceptos("03").Cap2
            ElseIf Not m_Conceptos("03").Cap3 = 0 Then
                m_Conceptos("03").Total = m_Conceptos("03").Cap3
            End If
            With m_Conceptos("PGR1")
                .Total += m_Conceptos("03").Total
            End With
            m_Conceptos("03").Exento = 0
            m_Conceptos("03").Gravado = m_Conceptos("03").Total - m_Conceptos("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function 'p_03_COMISIONES_

    ''' <summary>
    ''' Total is Cap1 times gPARAMS02.CuartosExtras, only when captured and Cap1 is non-zero. In
    ''' other cases Total is left unchanged but still added to "PGR1".
    ''' </summary>
    Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If m_Conceptos("04").Capturado Then
                If m_Conceptos("04").Cap1 <> 0 Then
                    m_Conceptos("04").Total = m_Conceptos("04").Cap1 * gPARAMS02.CuartosExtras
                End If
            End If
            With m_Conceptos("PGR1")
                .Total += m_Conceptos("04").Total
            End With
            m_Conceptos("04").Exento = 0
            m_Conceptos("04").Gravado = m_Conceptos("04").Total - m_Conceptos("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function 'p_04_CUARTOS_EXTRAS_

    ''' <summary>
    ''' Copies captured Cap1 into Total. The amount is fully taxable and, unlike the neighbouring
    ''' concepts, is not added to "PGR1".
    ''' </summary>
    Function p_04A_BINIFICACION_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If m_Conceptos("04A").Capturado Then
                m_Conceptos("04A").Total = m_Conceptos("04A").Cap1
            End If
            m_Conceptos("04A").Exento = 0
            m_Conceptos("04A").Gravado = m_Conceptos("04A").Total - m_Conceptos("04A").Exento
        Catch ex As Exception
            MessageBox.Show("p_04A_BINIFICACION_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays pending days, stored in "DPEND", at the current daily wage into concept "05". A
    ''' captured non-zero "DPEND".Cap1 is used directly. Otherwise days are derived only when
    ''' nothing was paid in the previous period (PercPeriodoAnt = 0) and the last movement was "A"
    ''' or "R" and fell inside the previous period's dates.
    ''' </summary>
    Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If m_Conceptos("DPEND").Capturado Then
                If Not m_Conceptos("DPEND").Cap1 = 0 Then
                    m_Conceptos("DPEND").Total = m_Conceptos("DPEND").Cap1
                    m_Conceptos("05").Cap1 = m_Conceptos("DPEND").Total
                    m_Conceptos("05").Total = m_Conceptos("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            Else
                If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                    If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                        ' DateDiff with DayOfYear counts calendar days from the movement date to
                        ' the start of the current period. Example: a movement on the 10th and a
                        ' period starting on the 16th gives 6 days.
                        m_Conceptos("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        m_Conceptos("05").Cap1 = m_Conceptos("DPEND").Total
                        m_Conceptos("05").Total = m_Conceptos("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End If
            ' "PGR1" receives "05".Total even when neither branch set it, so a stale value from
            ' earlier would be counted.
            With m_Conceptos("PGR1")
                .Total += m_Conceptos("05").Total
            End With
            m_Conceptos("05").Exento = 0
            m_Conceptos("05").Gravado = m_Conceptos("05").Total - m_Conceptos("05").Exento
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function 'p_05_DIAS_PENDIENTES_

    ''' <summary>
    ''' Turns the rows of overtime, festive-day and rest-day data into concepts "10", "11", "17" and
    ''' "18", plus their exempt mirrors "EX10", "EX17" and "EX18". The rows are first summed into
    ''' one CLS_TIEMPoEXTRA. IsSemanaTrunca then chooses between the current-period fields
    ''' (…Actual/…Actuales) and the previous-period fields (…Anteriores). A Nothing row collection
    ''' exits before anything is reset, so earlier values of these concepts remain.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' These concepts are accumulated with += below, so they are zeroed first. "EX17",
            ' "EX18", "17" and "18" are not reset here.
            m_Conceptos("10").Cap1 = 0
            m_Conceptos("10").Total = 0
            m_Conceptos("EX10").Total = 0

            Dim mCaptura_11 As Double = 0
            ' The captured "11" hours must be saved before Cap1 is cleared, because they later
            ' override the computed triple hours.
            If m_Conceptos("11").Capturado Then mCaptura_11 = m_Conceptos("11").Cap1
            m_Conceptos("11").Cap1 = 0
            m_Conceptos("11").Total = 0

            m_Conceptos("BIMS").Total = 0
            Dim mHora_Proc As Double

            Dim mMontoExtras_Anteriores As Double
            Dim mMontoExtras_Actual As Double
            Dim mMontoGravado_Actual As Double
            Dim mTimepoExtra As New CLS_TIEMPoEXTRA

            Dim mMontoExentas_Anteriores As Double
            Dim mMontoExentas_Actual As Double

            Dim mMontoFestivo_Anteriores As Double
            Dim mMontoFestivo_Exento As Double

            Dim mFestivo_PrimeraPrima As Double

            Dim mPrima_Aplicada As Double
            Dim mSemanaTruncada As Double
            Dim mResultados_Extras() As Double
            Dim mResultados_Triples() As Double
            Dim mResultados_Descanso() As Double
            ' Unlike the other result arrays, this one starts as four zeros. Branches that skip
            ' SUB_FESTIVO_ therefore still read 0 from it.
            Dim mResultados_Festivo(3) As Double

            Dim mPrimeraFila As Boolean = True
            For Each ltiempoExtra As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                With ltiempoExtra
                    mTimepoExtra.DescansoActuales += .DescansoActuales
                    mTimepoExtra.DescansoAnteriores += .DescansoAnteriores
                    mTimepoExtra.DescansoTotal += .DescansoTotal
                    mTimepoExtra.FestivoActual += .FestivoActual
                    mTimepoExtra.FestivoAnteriores += .FestivoAnteriores
                    mTimepoExtra.FestivoTotal += .FestivoTotal
                    mTimepoExtra.HorasExtraActuales += .HorasExtraActuales
                    mTimepoExtra.HorasExtraAnteriores += .HorasExtraAnteriores
                    mTimepoExtra.HorasExtraTotales += .HorasExtraTotales
                    mTimepoExtra.ClavePeriodo = .ClavePeriodo
                    ' Counts how many times the week changes between consecutive rows. The first
                    ' row never counts. Example: rows for weeks 1, 1 and 2 give Total = 1. Total
                    ' is used only as a counter here and is reset after it is read.
                    mTimepoExtra.Total += IIf(mPrimeraFila OrElse mTimepoExtra.Semana = .Semana, 0, 1)
                    mPrimeraFila = False
                    mTimepoExtra.Semana = .Semana
                End With
            Next
            mSemanaTruncada = 0
            ' 18 is the cut-off in hours. Hours up to it are paid as doubles in "10", and any
            ' excess is paid as triples in "11".
            Dim mDias_a_Pagar As Integer = 18
            ' A second prime is applied when the rows span more than one week. That factor
            ' multiplies the exempt ceiling in the helpers.
            mPrima_Aplicada = IIf(mTimepoExtra.Total > 0, 2, 1)
            mTimepoExtra.Total = 0
            If Not mTimepoExtra.IsSemanaTrunca Then
                ' Example: 20 current hours gives 18 hours to "10" and 2 hours to "11", unless a
                ' captured "11" value replaces the 2.
                If mTimepoExtra.HorasExtraActuales > mDias_a_Pagar Then
                    mHora_Proc = mDias_a_Pagar
                    mResultados_Extras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHora_Proc, 0, CInt(mPrima_Aplicada))

                    m_Conceptos("10").Cap1 += mHora_Proc
                    m_Conceptos("10").Total += mResultados_Extras(0)
                    m_Conceptos("EX10").Total += mResultados_Extras(1)
                    m_Conceptos("PGR1").Total += mResultados_Extras(2)
                    m_Conceptos("10").Exento += mResultados_Extras(1)
                    ' Gravado is recomputed after each exempt addition so that it always equals
                    ' Total minus the accumulated Exento.
                    m_Conceptos("10").Gravado = m_Conceptos("10").Total - m_Conceptos("10").Exento

                    mHora_Proc = mTimepoExtra.HorasExtraActuales - mDias_a_Pagar
                    If Not mCaptura_11 = 0 Then
                        mHora_Proc = mCaptura_11
                    End If
                    mResultados_Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHora_Proc)


                    m_Conceptos("11").Cap1 += mHora_Proc
                    m_Conceptos("11").Total += mResultados_Triples(0)
                    m_Conceptos("PGR1").Total += mResultados_Triples(2)
                    ' Triple hours carry no exempt part. The helper leaves slot 1 at zero, and
                    ' Exento is forced to 0.
                    m_Conceptos("11").Exento = 0
                    m_Conceptos("11").Gravado = m_Conceptos("11").Total - m_Conceptos("11").Exento
                Else
                    mHora_Proc = mTimepoExtra.HorasExtraActuales
                    mResultados_Extras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHora_Proc, 0, CInt(mPrima_Aplicada))

                    m_Conceptos("10").Cap1 += mHora_Proc
                    m_Conceptos("10").Total += mResultados_Extras(0)
                    m_Conceptos("EX10").Total += mResultados_Extras(1)
                    m_Conceptos("PGR1").Total += mResultados_Extras(2)
                    m_Conceptos("10").Exento += mResultados_Extras(1)
                    m_Conceptos("10").Gravado = m_Conceptos("10").Total - m_Conceptos("10").Exento

                    ' At or below the cut-off, triples are paid only if "11" hours were captured.
                    If Not mCaptura_11 = 0 Then
                        mHora_Proc = mCaptura_11
                        mResultados_Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHora_Proc)


                        m_Conceptos("11").Cap1 += mHora_Proc
                        m_Conceptos("11").Total += mResultados_Triples(0)
                        m_Conceptos("PGR1").Total += mResultados_Triples(2)
                        m_Conceptos("11").Exento = 0
                        m_Conceptos("11").Gravado = m_Conceptos("11").Total - m_Conceptos("11").Exento
                    End If
                End If
                ' A captured "17".Cap2 amount replaces the computed festive total. The exempt part
                ' is still computed from the festive days and added.
                If Not m_Conceptos("17").Cap2 = 0 Then
                    mHora_Proc = mTimepoExtra.FestivoActual
                    mResultados_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHora_Proc, mResultados_Extras(1), mPrima_Aplicada)


                    m_Conceptos("17").Total = m_Conceptos("17").Cap2
                    m_Conceptos("EX17").Total += mResultados_Festivo(1)
                    m_Conceptos("PGR1").Total += mResultados_Festivo(2)
                    m_Conceptos("17").Exento += mResultados_Festivo(1)
                    m_Conceptos("17").Gravado = m_Conceptos("17").Total - m_Conceptos("17").Exento
                Else
                    mHora_Proc = mTimepoExtra.FestivoActual
                    mResultados_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHora_Proc, mResultados_Extras(1), mPrima_Aplicada)


                    m_Conceptos("17").Cap1 += mHora_Proc
                    m_Conceptos("17").Total += mResultados_Festivo(0)
                    m_Conceptos("EX17").Total += mResultados_Festivo(1)
                    m_Conceptos("PGR1").Total += mResultados_Festivo(2)
                    m_Conceptos("17").Exento += mResultados_Festivo(1)
                    m_Conceptos("17").Gravado = m_Conceptos("17").Total - (m_Conceptos("17").Exento)
                End If
                mHora_Proc = mTimepoExtra.DescansoActuales
                ' The exempt amounts already produced by doubles and festive days are passed in as
                ' the prior amount for rest days.
                mResultados_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHora_Proc, (mResultados_Extras(1) + mResultados_Festivo(1)), mPrima_Aplicada)


                m_Conceptos("18").Cap1 += mHora_Proc
                m_Conceptos("18").Total += mResultados_Descanso(0)
                m_Conceptos("EX18").Total += mResultados_Descanso(1)
                m_Conceptos("PGR1").Total += mResultados_Descanso(2)
                m_Conceptos("18").Exento += mResultados_Descanso(1)
                m_Conceptos("18").Gravado = m_Conceptos("18").Total - m_Conceptos("18").Exento
            Else
                'pago horas extras con el dia anterior
                If mTimepoExtra.HorasExtraAnteriores > mDias_a_Pagar Then
                    ' The doubles helper runs twice. The exempt amount from the first call is fed
                    ' into the second as the prior amount, and only the second call's results are
                    ' posted.
                    mHora_Proc = mDias_a_Pagar
                    mResultados_Extras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHora_Proc, 0, CInt(mPrima_Aplicada))
                    mMontoExtras_Actual = mResultados_Extras(0)
                    mMontoExentas_Actual = mResultados_Extras(1)
                    mMontoGravado_Actual = mResultados_Extras(2)

                    mResultados_Extras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHora_Proc, mMontoExentas_Actual, CInt(mPrima_Aplicada))


                    m_Conceptos("10").Cap1 += mHora_Proc
                    m_Conceptos("10").Total += mResultados_Extras(0)
                    m_Conceptos("EX10").Total += mResultados_Extras(1)
                    m_Conceptos("PGR1").Total += mResultados_Extras(2)

                    ' The excess over 18 previous-period hours goes to triples. This branch has no
                    ' captured "11" override.
                    mHora_Proc = mTimepoExtra.HorasExtraAnteriores - mDias_a_Pagar

                    mResultados_Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHora_Proc)

                    mMontoExtras_Anteriores = mResultados_Triples(0)
                    mMontoExentas_Anteriores = mResultados_Triples(1)
                    mFestivo_PrimeraPrima = mResultados_Triples(2)

                    m_Conceptos("11").Cap1 += mHora_Proc
                    m_Conceptos("11").Total += mResultados_Triples(0)
                    m_Conceptos("PGR1").Total += mResultados_Triples(2)
                    m_Conceptos("11").Exento = 0
                    m_Conceptos("11").Gravado = m_Conceptos("11").Total - m_Conceptos("11").Exento
                Else
                    mHora_Proc = mTimepoExtra.HorasExtraAnteriores
                    mResultados_Extras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHora_Proc, 0, CInt(mPrima_Aplicada))
                    mMontoExtras_Actual = mResultados_Extras(0)
                    mMontoExentas_Actual = mResultados_Extras(1)
                    mMontoGravado_Actual = mResultados_Extras(2)

                    mResultados_Extras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHora_Proc, mMontoExentas_Actual, CInt(mPrima_Aplicada))


                    m_Conceptos("10").Cap1 += mHora_Proc
                    m_Conceptos("10").Total += mResultados_Extras(0)
                    m_Conceptos("EX10").Total += mResultados_Extras(1)
                    m_Conceptos("PGR1").Total += mResultados_Extras(2)

                End If
                ' This applies to both sub-branches above, since neither one updates "10".Exento
                ' itself.
                m_Conceptos("10").Exento += mResultados_Extras(1)
                m_Conceptos("10").Gravado = m_Conceptos("10").Total - m_Conceptos("10").Exento
                ' With a captured Cap2, no festive helper call is made. mResultados_Festivo keeps
                ' its initial zeros, so the following lines and the rest-day call add zero exempt
                ' from festive days.
                If Not m_Conceptos("17").Cap2 = 0 Then
                    m_Conceptos("17").Total = m_Conceptos("17").Cap2
                Else
                    mHora_Proc = mTimepoExtra.FestivoAnteriores
                    mResultados_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHora_Proc, mResultados_Extras(1), mPrima_Aplicada)
                    mMontoFestivo_Anteriores = mResultados_Festivo(0)
                    mMontoFestivo_Exento = mResultados_Festivo(1)
                    mFestivo_PrimeraPrima = mResultados_Festivo(2)

                    ' The second festive call receives the first call's full amount as the prior
                    ' amount. Its results are the ones posted.
                    mResultados_Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHora_Proc, mMontoFestivo_Anteriores, mPrima_Aplicada)


                    m_Conceptos("17").Cap1 += mHora_Proc
                    m_Conceptos("17").Total += mResultados_Festivo(0)
                    m_Conceptos("EX17").Total += mResultados_Festivo(1)
                    m_Conceptos("PGR1").Total += mResultados_Festivo(2)
                End If
                m_Conceptos("17").Exento += mResultados_Festivo(1)
                m_Conceptos("17").Gravado = m_Conceptos("17").Total - m_Conceptos("17").Exento
                'dias de descanso
                mHora_Proc = mTimepoExtra.DescansoAnteriores
                ' As with doubles, rest days are computed twice. The first call's slot 0 is passed
                ' as the prior amount into the second, whose results are posted.
                mResultados_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHora_Proc, (mResultados_Extras(1) + mResultados_Festivo(1)), mPrima_Aplicada)
                mMontoExentas_Anteriores = mResultados_Descanso(0)
                mMontoExentas_Actual = mResultados_Descanso(1)
                mMontoGravado_Actual = mResultados_Descanso(2)

                mResultados_Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHora_Proc, mMontoExentas_Anteriores, mPrima_Aplicada)


                m_Conceptos("18").Cap1 += mHora_Proc
                m_Conceptos("18").Total += mResultados_Descanso(0)
                m_Conceptos("EX18").Total += mResultados_Descanso(1)
                m_Conceptos("PGR1").Total += mResultados_Descanso(2)
                m_Conceptos("18").Exento += mResultados_Descanso(1)
                m_Conceptos("18").Gravado = m_Conceptos("18").Total - m_Conceptos("18").Exento
            End If
            ' "EXEN" accumulates the three exempt mirrors. Because it is only added to, repeated
            ' runs without an outside reset would count them again.
            m_Conceptos("EXEN").Total += m_Conceptos("EX10").Total
            m_Conceptos("EXEN").Total += m_Conceptos("EX17").Total
            m_Conceptos("EXEN").Total += m_Conceptos("EX18").Total

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function 'p_10_HORAS_EXTRAS_
    ''' <summary>
    ''' Pays triple time as SueldoDiario / 8 * 3 * Horas in slots 0 and 2. Slot 1 is left zero, so
    ''' nothing is exempt. Example: a daily wage of 400 and 2 hours gives 300. For zero or negative
    ''' hours, all four slots stay zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Resultados(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Resultados(0) = .SueldoDiario / 8 * 3 * Horas
                    Resultados(2) = Resultados(0)
                    Resultados(2) = Resultados(0)
                End If
            End With
            Return Resultados
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function 'SUB_HORAS_EXTRAS_TRIPLES_01_

    ''' <summary>
    ''' Returns {amount, exempt, taxable, unused} for double-time hours. The amount is SueldoDiario
    ''' / 8 * 2 * Horas. The exempt ceiling is the GetSalarioMinimo_ value times 5 times nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim Res(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim mSalAux As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim salrdiExento As Double = mSalAux * 5 * nExentos

                    Res(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                    ' When the daily wage does not exceed the GetSalarioMinimo_ value, the whole
                    ' amount is exempt and slot 2 stays zero.
                    If mTRABAJADOR.SueldoDiario <= mSalAux Then
                        Res(1) = Res(0)
                    Else
                        ' Otherwise half the amount is exempt, up to the ceiling. Example: a wage
                        ' of 400 for 4 hours gives 400. With a GetSalarioMinimo_ value of 200 and
                        ' nExentos 1, the ceiling is 1000. Since 200 ≤ 1000, the split is 200
                        ' exempt and 200 taxable. If half the amount exceeded 1000, exactly 1000
                        ' would be exempt and the rest taxable.
                        If Res(0) / 2 <= salrdiExento Then
                            Res(1) = Res(0) / 2
                            Res(2) = Res(0) / 2
                        Else
                            Res(1) = salrdiExento
                            Res(2) = Res(0) - salrdiExento
                        End If
                    End If
                End If
            End With
            Return Res
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function 'SUB_HORAS_EXTRAS_DOBLES_P_

    ''' <summary>
    ''' Same split as the double-time helper, but the amount is SueldoDiario * 2 * Dias, with no
    ''' division by 8. Example: 1 day at 400 gives 800. The exempt/taxable split then follows the
    ''' same ceiling rules.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim Res(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mSalAux As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim salrdiExento As Double = mSalAux * 5 * nExentos

                    Res(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                    If mTRABAJADOR.SueldoDiario <= mSalAux Then
                        Res(1) = Res(0)
                    Else
                        If Res(0) / 2 <= salrdiExento Then
                            Res(1) = Res(0) / 2
                            Res(2) = Res(0) / 2
                        Else
                            Res(1) = salrdiExento
                            Res(2) = Res(0) - salrdiExento
                        End If
                    End If
                End If
            End With
            Return Res
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function 'SUB_DESCANSO_

    ''' <summary>
    ''' Same split again for festive days, with the amount SueldoDiario * 2 * Dias. The caller's
    ''' nExentos is ignored: it is replaced by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim Res(3) As Double
        Try
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim mSalAux As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' A fractional day count rounds up to the next whole number, and whole counts
                    ' stay as they are. Example: 1.5 days gives 2 and 2 days gives 2. With a
                    ' GetSalarioMinimo_ value of 200, a count of 2 gives an exempt ceiling of
                    ' 200*5*2 = 2000.
                    nExentos = IIf(Dias - CDbl(Decimal.Truncate(CDec(Dias))) > 0, Decimal.Truncate(CDec(Dias)) + 1D, Decimal.Truncate(CDec(Dias)))
                    Dim salrdiExento As Double = mSalAux * 5 * nExentos

                    Res(0) = mTRABAJADOR.SueldoDiario * 2 * Dias
                    If mTRABAJADOR.SueldoDiario <= mSalAux Then
                        Res(1) = Res(0)
                    Else
                        If Res(0) / 2 <= salrdiExento Then
                            Res(1) = Res(0) / 2
                            Res(2) = Res(0) / 2
                        Else
                            Res(1) = salrdiExento
                            Res(2) = Res(0) - salrdiExento
                        End If
                    End If
                End If
            End With
            Return Res
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function 'SUB_FESTIVO_

    ''' <summary>
    ''' Takes the first non-zero value of Cap1, Cap2 and Cap3 as Total and adds it to "PGR1". If all
    ''' are zero, Total keeps its prior value. The amount is fully taxable.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not m_Conceptos("12").Cap1 = 0 Then
                m_Conceptos("12").Total = m_Conceptos("12").Cap1
            ElseIf Not m_Conceptos("12").Cap2 = 0 Then
                m_Conceptos("12").Total = m_Conceptos("12").Cap2
            ElseIf Not m_Conceptos("12").Cap3 = 0 Then
                m_Conceptos("12").Total = m_Conceptos("12").Cap3
            End If
            With m_Conceptos("PGR1")
                .Total += m_Conceptos("12").Total
            End With
            m_Conceptos("12").Exento = 0
            m_Conceptos("12").Gravado = m_Conceptos("12").Total - m_Conceptos("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function 'p_12_ANTICIPO_SUELDO_

    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 priority for concept "13". The result is added to "PGR1" and is fully
    ''' taxable. If all three are zero, the existing Total is kept.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not m_Conceptos("13").Cap1 = 0 Then
                m_Conceptos("13").Total = m_Conceptos("13").Cap1
            ElseIf Not m_Conceptos("13").Cap2 = 0 Then
                m_Conceptos("13").Total = m_Conceptos("13").Cap2
            ElseIf Not m_Conceptos("13").Cap3 = 0 Then
                m_Conceptos("13").Total = m_Conceptos("13").Cap3
            End If
            With m_Conceptos("PGR1")
                .Total += m_Conceptos("13").Total
            End With
            m_Conceptos("13").Exento = 0
            m_Conceptos("13").Gravado = m_Conceptos("13").Total - m_Conceptos("13").Exento
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function 'p_13_GRATIFICACIONES_

    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 priority for concept "13A", which is also added to "PGR1" with no
    ''' exempt part.
    ''' </summary>
    Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim m_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not m_Conceptos("13A").Cap1 = 0 Then
                m_Conceptos("13A").Total = m_Conceptos("13A").Cap1
            ElseIf Not m_Conceptos("13A").Cap2 = 0 Then
                m_Conceptos("13A").Total = m_Conceptos("13A").Cap2
            ElseIf Not m_Conceptos("13A").Cap3 = 0 Then
                m_Conceptos("13A").Total = m_Conceptos("13A").Cap3
            End If
            With m_Conceptos("PGR1")
                .Total += m_Conceptos("13A").Total
            End With
            m_Conceptos("13A").Exento = 0
            m_Conceptos("13A").Gravado = m_Conceptos("13A").Total - m_Conceptos("13A").Exento
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function 'p_13A_GRATIFICACION_ESPECIAL_
#End Region
End Class
