' Computes vacation-premium concept "21" and a run of simpler per-period concepts ("21A" through
' "27D") for one worker and period. Results are written into the shared concept collection as
' Total, Cap, Exento and Gravado fields rather than returned. p_21_PRIMA_VACACIONAL_ is the entry
' point for "21": it prices a captured amount itself, or routes by company, CategoriaFactor and
' gPARAMS02.TipoPrimaVacacional to the proportional, anniversary or captured variant. Those
' variants split "21" into an exempt part, capped by GetSalarioMinimo_ times 15 less what the
' annual EX21 has accumulated, and a taxable part, then add EX21 into EXEN. Several methods add
' into PGR1 and EXEN with +=, so calling a method twice in one run adds twice. Every method
' catches its own exceptions, shows the message in a MessageBox and returns Nothing.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_SQL
Imports LORVAVEX.DATOS.ENG_SQL
Imports LORVAVEX.NEGOCIO.DATOS

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Entry point for concept "21". A captured "21" is priced here and split against the cap
    ''' without consulting the annual collection; otherwise one variant is chosen. For company "003"
    ''' only a trimmed CategoriaFactor of "C" reaches the anniversary variant. For other companies,
    ''' a TipoPrimaVacacional other than "P", "A" or "C" calls nothing and leaves "21" as it was.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' Exemption cap: the GetSalarioMinimo_ result for this worker and period times 15, so
            ' 100 gives 1500.
            Dim m_SALARIO_MINIMO_ As Double = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_) * 15
            ' Cap1 is a day count priced at SueldoDiario and the f_pvaca percentage; Cap2 is a
            ' direct amount used only when Cap1 is zero. Example: Cap1 6, SueldoDiario 500,
            ' f_pvaca 25 gives 6 × 500 × 0.25 = 750.
            If mCONCEPTOS_.Item("21").Capturado Then
                If mCONCEPTOS_.Item("21").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("21").Total = mCONCEPTOS_.Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
                ElseIf mCONCEPTOS_.Item("21").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("21").Total = mCONCEPTOS_.Item("21").Cap2
                Else
                    mCONCEPTOS_.Item("21").Total = 0
                End If
                ' A zero total skips the split, so EX21, Exento and Gravado keep whatever values
                ' they had.
                If mCONCEPTOS_.Item("21").Total <> 0 Then
                    ' Below the cap the whole premium is exempt; at or above it the cap is exempt
                    ' and the rest is taxable. With cap 1500, a total of 750 gives Exento 750 and
                    ' Gravado 0, and a total of 2000 gives Exento 1500 and Gravado 500.
                    If m_SALARIO_MINIMO_ > mCONCEPTOS_.Item("21").Total Then
                        mCONCEPTOS_.Item("EX21").Total = mCONCEPTOS_.Item("21").Total
                        mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + (mCONCEPTOS_.Item("21").Total - m_SALARIO_MINIMO_)
                        mCONCEPTOS_.Item("21").Exento = mCONCEPTOS_.Item("21").Total
                        mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                    Else
                        mCONCEPTOS_.Item("EX21").Total = m_SALARIO_MINIMO_
                        mCONCEPTOS_.Item("21").Exento = m_SALARIO_MINIMO_
                        mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                    End If
                End If
            Else
                If mTRABAJADOR_.ClaveCompania.Trim = "003" And mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                    ' es la constructora nuevo el 21 es aniversario
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
                End If

                ' Company "003" never reaches the configured dispatch below; its only route is the
                ' anniversary call above.
                If mTRABAJADOR_.ClaveCompania.Trim <> "003" Then
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Fields assigned before the exception keep their new values, so the collection can be
            ' left partly updated.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional variant. The premium is the f_pvaca percentage of whatever concepts "20" and
    ''' "20A" already hold, so those must be computed earlier in the same run. The exempt part is
    ''' the yearly cap less the annual EX21 accumulation when an annual collection is passed, or the
    ''' full cap when it is Nothing.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mSALARIO_EXENTO As Double

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim m_SALARIO_MINIMO_ As Double = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_) * 15

            If mCONCEPTOS_.Item("21").Capturado Then
                ' Captured values are tried in order: Cap1 (days priced at SueldoDiario), then
                ' Cap2 (an amount), then Cap3 (a percentage of "20" plus "20A"). Example: Cap3 25
                ' with "20" at 3000 and "20A" at 0 gives 750.
                If mCONCEPTOS_.Item("21").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("21").Total = mCONCEPTOS_.Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
                ElseIf mCONCEPTOS_.Item("21").Cap2 <> 0 Then
                    mCONCEPTOS_.Item("21").Total = mCONCEPTOS_.Item("21").Cap2
                ElseIf mCONCEPTOS_.Item("21").Cap3 <> 0 Then
                    mCONCEPTOS_.Item("21").Total = (mCONCEPTOS_.Item("20").Total + mCONCEPTOS_.Item("20A").Total) * (mCONCEPTOS_.Item("21").Cap3 / 100)
                Else
                    mCONCEPTOS_.Item("21").Total = 0
                End If
            Else
                ' Example: "20" at 3000, "20A" at 1000 and f_pvaca 25 give 1000. Cap1 records the
                ' summed days of the two concepts.
                mCONCEPTOS_.Item("21").Total = (mCONCEPTOS_.Item("20").Total + mCONCEPTOS_.Item("20A").Total) * (mTRABAJADOR_.f_pvaca / 100)
                mCONCEPTOS_.Item("21").Cap1 = mCONCEPTOS_.Item("20").Cap1 + mCONCEPTOS_.Item("20A").Cap1
            End If

            If Not mCONCEPTOSANUALES_ Is Nothing Then
                With mCONCEPTOSANUALES_.Item("EX21")
                    ' The first period of the year starts from the full cap. Later periods take
                    ' what is left after the yearly EX21 accumulation, so cap 1500 with 1000
                    ' accumulated leaves 500.
                    If mPERIODO_.IsAnioInicio Then
                        mSALARIO_EXENTO = m_SALARIO_MINIMO_
                    Else
                        ' Equality is tested on the ToString forms of the two Doubles; matching
                        ' text means the cap is used up.
                        If m_SALARIO_MINIMO_.ToString = .AcumuladoAnual.ToString Then
                            mSALARIO_EXENTO = 0
                        Else
                            mSALARIO_EXENTO = m_SALARIO_MINIMO_ - .AcumuladoAnual
                        End If
                    End If
                    ' Accumulation above the cap would give a negative remainder, so it is clamped
                    ' to 0.
                    If mSALARIO_EXENTO < 0 Then
                        mSALARIO_EXENTO = 0
                    End If

                    ' A remainder above the total makes the whole total exempt. A positive
                    ' remainder not above it is exempt, and the excess goes to Gravado and into
                    ' PGR1: remainder 500 with total 750 gives Exento 500, Gravado 250 and PGR1
                    ' +250. No remainder leaves the whole total in Gravado, with EX21 and Exento
                    ' set to 0.01.
                    If mSALARIO_EXENTO > mCONCEPTOS_.Item("21").Total Then
                        mCONCEPTOS_.Item("EX21").Total = mCONCEPTOS_.Item("21").Total
                        mCONCEPTOS_.Item("21").Exento = mCONCEPTOS_.Item("21").Total
                        mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                    ElseIf mSALARIO_EXENTO > 0 Then
                        mCONCEPTOS_.Item("EX21").Total = mSALARIO_EXENTO
                        mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + (mCONCEPTOS_.Item("21").Total - mSALARIO_EXENTO)
                        mCONCEPTOS_.Item("21").Exento = mSALARIO_EXENTO
                        mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                    Else
                        mCONCEPTOS_.Item("EX21").Total = 0.01
                        mCONCEPTOS_.Item("21").Exento = 0.01
                        mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total
                    End If
                End With
            Else
                ' Without an annual collection the full cap applies to this period alone. A
                ' negative total falls into the second branch.
                If (m_SALARIO_MINIMO_ > mCONCEPTOS_.Item("21").Total) And (mCONCEPTOS_.Item("21").Total >= 0) Then
                    mCONCEPTOS_.Item("EX21").Total = mCONCEPTOS_.Item("21").Total
                    mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + (mCONCEPTOS_.Item("21").Total - m_SALARIO_MINIMO_)
                    mCONCEPTOS_.Item("21").Exento = mCONCEPTOS_.Item("21").Total
                    mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                Else
                    mCONCEPTOS_.Item("EX21").Total = m_SALARIO_MINIMO_
                    mCONCEPTOS_.Item("21").Exento = m_SALARIO_MINIMO_
                    mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                End If
            End If
            ' Runs on every path that does not throw, adding EX21 to EXEN once per call.
            mCONCEPTOS_.Item("EXEN").Total = mCONCEPTOS_.Item("EXEN").Total + mCONCEPTOS_.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary variant. It pays the premium only when the hire-date anniversary in the period's
    ''' year falls inside the payment window and the worker was hired before that window starts.
    ''' Company "003" with CategoriaFactor exactly "S", untrimmed, is sent to the proportional
    ''' variant instead.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim ii As Integer = 0
        Dim mDIAS_MES As Integer = 0
        Dim mSALARIO_MINIMO_ As Double
        Dim mFECHA_ALTA_ As Date
        Dim mFECHA_HOY As String
        Dim mFECHA_VAL_INICIO As DateTime
        Dim mFECHA_VAL_FIN As DateTime
        Dim mDIAS_AHORA_ As Double
        Dim mSALARIO_EXENTO As Double
        Dim v_FECHA_Inicio_vacaciones_ As Boolean = False
        Dim mLinfExt As System.Data.DataRow()
        Dim mBisiesto As Boolean
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            If mTRABAJADOR_.ClaveCompania.Trim = "003" And mTRABAJADOR_.CategoriaFactor = "S" Then
                ' es la construtora estructura si es punta de iceberg
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
            Else
                mSALARIO_MINIMO_ = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_) * 15

                ' A FechaIngreso equal to the default Date counts as unset, so FechaAlta is used.
                ' IIf evaluates both properties either way.
                mFECHA_ALTA_ = IIf(mTRABAJADOR_.FechaIngreso = Nothing, mTRABAJADOR_.FechaAlta, mTRABAJADOR_.FechaIngreso)

                ' mBisiesto is True when the period's year is not a leap year. A 29 February hire
                ' date is then moved to 28 February, so the anniversary text below names a real
                ' date and ParseExact does not throw.
                mBisiesto = Not (mPERIODO_.IsBisiesto)

                If mBisiesto And (mFECHA_ALTA_.Day.ToString = "29" And mFECHA_ALTA_.Month.ToString = "2") Then
                    mFECHA_ALTA_ = mFECHA_ALTA_.AddDays(-1)
                End If

                ' Builds the anniversary in the period's year as day/month/year text, read back
                ' with that fixed order whatever the culture.
                mFECHA_HOY = mFECHA_ALTA_.Day.ToString & "/" & mFECHA_ALTA_.Month.ToString & "/" & mPERIODO_.Ejercicio.ToString.Trim

                ' Frecuencia_PrimaVac picks the window. "PA" uses the period itself and is always
                ' eligible. "IM" and "FM" use the whole month MesAcumula of Ejercicio, but only in
                ' that month's first or last period respectively. Any other value leaves the flag
                ' False, and no premium is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    mFECHA_VAL_INICIO = mPERIODO_.FechaInicial
                    mFECHA_VAL_FIN = mPERIODO_.FechaFinal
                    v_FECHA_Inicio_vacaciones_ = True
                End If


                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mFECHA_VAL_INICIO = New Date(mPERIODO_.Ejercicio, mPERIODO_.MesAcumula, 1)
                    ' Dias_Mes supplies the last day of the month.
                    mFECHA_VAL_FIN = New Date(mPERIODO_.Ejercicio, mPERIODO_.MesAcumula, mPERIODO_.Dias_Mes)

                    If mPERIODO_.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        v_FECHA_Inicio_vacaciones_ = True
                    End If

                    If mPERIODO_.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        v_FECHA_Inicio_vacaciones_ = True
                    End If
                End If

                ' ii holds the f_vaca days. mDIAS_MES holds the f_pvaca percentage until the "009"
                ' branch reuses it as a day count.
                ii = mTRABAJADOR_.f_vaca
                mDIAS_MES = mTRABAJADOR_.f_pvaca

                Dim dAniversario As Date = Date.ParseExact(mFECHA_HOY, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                ' Example under "PA": an anniversary on the 10th of a month is paid in the period
                ' running from the 1st to the 15th of that month, provided the hire date is
                ' earlier than that 1st.
                If v_FECHA_Inicio_vacaciones_ And (mFECHA_ALTA_ < mFECHA_VAL_INICIO) And (mFECHA_VAL_INICIO <= dAniversario) And (mFECHA_VAL_FIN >= dAniversario) Then

                    mDIAS_AHORA_ = (DateDiff(DateInterval.Day, mFECHA_ALTA_, mPERIODO_.FechaInicial.AddMonths(-2))) / 365
                    mDIAS_AHORA_ = System.Convert.ToDouble(Decimal.Truncate(mDIAS_AHORA_))
                    mDIAS_AHORA_ += 1
                    ' Example: f_vaca 12, SueldoDiario 500 and f_pvaca 25 give 12 × 500 × 0.25 =
                    ' 1500. Cap1 records the 12 days.
                    mCONCEPTOS_.Item("21").Total = (ii * mTRABAJADOR_.SueldoDiario) * (mDIAS_MES / 100)
                    mCONCEPTOS_.Item("21").Cap1 = ii

                    ' Company "009" replaces that total with a daily share, Cap3 = total / 365,
                    ' times the days from the fixed start date to the anniversary, capped at 365.
                    ' Example: a total of 3650 gives Cap3 10; an anniversary 166 days after the
                    ' start date pays 1660, and one a full year or more later pays 3650.
                    If mTRABAJADOR_.ClaveCompania.Trim = "009" Then
                        mCONCEPTOS_.Item("21").Cap3 = (mCONCEPTOS_.Item("21").Total) / 365
                        Dim dfecha As Date = New Date(2014, 1, 16)
                        ' Days from 16/01/2014 to this period year's anniversary, at most a full year.
                        Dim rdfecha As Long = Math.Min(365, DateDiff(DateInterval.Day, dfecha, dAniversario))
                        Dim v1 As Boolean = mPERIODO_.FechaFinal >= dAniversario
                        ' And on a Long and a Boolean is bitwise. True converts to -1, which keeps
                        ' rdfecha unchanged; False gives 0, so a period ending before the
                        ' anniversary pays nothing.
                        mDIAS_MES = rdfecha And v1

                        mCONCEPTOS_.Item("21").Total = mCONCEPTOS_.Item("21").Cap3 * mDIAS_MES
                    End If


                    ' Same remaining-cap computation as the proportional variant, read from the
                    ' annual EX21 accumulation.
                    If Not mCONCEPTOSANUALES_ Is Nothing Then
                        With mCONCEPTOSANUALES_.Item("EX21")
                            If mPERIODO_.IsAnioInicio Then
                                mSALARIO_EXENTO = mSALARIO_MINIMO_
                            Else
                                If mSALARIO_MINIMO_.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    mSALARIO_EXENTO = 0
                                Else
                                    mSALARIO_EXENTO = mSALARIO_MINIMO_ - .AcumuladoAnual
                                End If
                            End If
                        End With


                        If mSALARIO_EXENTO < 0 Then
                            mSALARIO_EXENTO = 0
                        End If

                        ' A positive remainder not above the total splits Exento and Gravado
                        ' without touching PGR1: remainder 500 with total 1500 gives Exento 500
                        ' and Gravado 1000. A zero remainder sets EX21 and Exento to 0.01 and
                        ' Gravado to the total less 0.01.
                        If mSALARIO_EXENTO > mCONCEPTOS_.Item("21").Total Then
                            mCONCEPTOS_.Item("EX21").Total = mCONCEPTOS_.Item("21").Total
                            mCONCEPTOS_.Item("21").Exento = mCONCEPTOS_.Item("21").Total
                            mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                        ElseIf mSALARIO_EXENTO > 0 Then
                            mCONCEPTOS_.Item("EX21").Total = mSALARIO_EXENTO
                            mCONCEPTOS_.Item("21").Exento = mSALARIO_EXENTO
                            mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                        ElseIf mSALARIO_EXENTO = 0 Then
                            mCONCEPTOS_.Item("EX21").Total = 0.01
                            mCONCEPTOS_.Item("21").Exento = 0.01
                            mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                        End If
                    Else
                        ' Without an annual collection, a total below the full cap is wholly
                        ' exempt. Otherwise the cap is exempt and the excess, such as 2000 − 1500
                        ' = 500, is also added to PGR1.
                        If (mSALARIO_MINIMO_ > mCONCEPTOS_.Item("21").Total) And (mCONCEPTOS_.Item("21").Total >= 0) Then
                            mCONCEPTOS_.Item("EX21").Total = mCONCEPTOS_.Item("21").Total
                            mCONCEPTOS_.Item("21").Exento = mCONCEPTOS_.Item("21").Total
                            mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                        Else
                            mCONCEPTOS_.Item("EX21").Total = mSALARIO_MINIMO_
                            mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + (mCONCEPTOS_.Item("21").Total - mSALARIO_MINIMO_)
                            mCONCEPTOS_.Item("21").Exento = mSALARIO_MINIMO_
                            mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when no anniversary fell in the window, adding whatever EX21 already
                ' holds.
                mCONCEPTOS_.Item("EXEN").Total = mCONCEPTOS_.Item("EXEN").Total + mCONCEPTOS_.Item("EX21").Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured variant. With Cap1 days, the rate is copied from f_pvaca into Cap2 and the premium
    ''' is Cap1 × SueldoDiario × Cap2 / 100; otherwise Cap3 is the amount. An uncaptured "21" keeps
    ''' its existing Total, and only the exemption split runs.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mSALARIO_MINIMO_ As Double
        Dim mSALARIO_EXENTO As Double

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            mSALARIO_MINIMO_ = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_) * 15

            ' ESTO SE HACE PARA QUE PUEDA CAPTURAR LOS DIAS PARA DIAS PADRE Y DARLE UN VALOR NO IMPORTA SI LOS DIAS PADRE LOS PERSONALIZO
            If mCONCEPTOS_.Item("21").Capturado Then
                If mCONCEPTOS_.Item("21").Cap1 <> 0 Then
                    mCONCEPTOS_.Item("21").Cap2 = mTRABAJADOR_.f_pvaca
                    mCONCEPTOS_.Item("21").Total = mCONCEPTOS_.Item("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mCONCEPTOS_.Item("21").Cap2 / 100)
                Else
                    mCONCEPTOS_.Item("21").Total = mCONCEPTOS_.Item("21").Cap3
                End If
            End If


            ' The remainder is the cap less the annual EX21 accumulation, with no text equality
            ' test, clamped at 0. For example, cap 1500 with 1500 accumulated gives 0.
            If Not mCONCEPTOSANUALES_ Is Nothing Then
                With mCONCEPTOSANUALES_.Item("EX21")
                    If mPERIODO_.IsAnioInicio Then
                        mSALARIO_EXENTO = mSALARIO_MINIMO_
                    Else
                        mSALARIO_EXENTO = mSALARIO_MINIMO_ - .AcumuladoAnual
                    End If
                End With


                If mSALARIO_EXENTO < 0 Then
                    mSALARIO_EXENTO = 0
                End If

                ' A remainder not above the total, zero included, becomes Exento, and the taxable
                ' excess is added to PGR1. For example, remainder 500 with total 750 adds 250.
                If mSALARIO_EXENTO > mCONCEPTOS_.Item("21").Total Then
                    mCONCEPTOS_.Item("EX21").Total = mCONCEPTOS_.Item("21").Total
                    mCONCEPTOS_.Item("21").Exento = mCONCEPTOS_.Item("21").Total
                    mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                Else
                    mCONCEPTOS_.Item("EX21").Total = mSALARIO_EXENTO
                    mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + (mCONCEPTOS_.Item("21").Total - mSALARIO_EXENTO)
                    mCONCEPTOS_.Item("21").Exento = mSALARIO_EXENTO
                    mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                End If
            Else
                ' Without an annual collection the full cap applies to this period alone.
                If (mSALARIO_MINIMO_ > mCONCEPTOS_.Item("21").Total) And (mCONCEPTOS_.Item("21").Total >= 0) Then
                    mCONCEPTOS_.Item("EX21").Total = mCONCEPTOS_.Item("21").Total
                    mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + (mCONCEPTOS_.Item("21").Total - mSALARIO_MINIMO_)
                    mCONCEPTOS_.Item("21").Exento = mCONCEPTOS_.Item("21").Total
                    mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                Else
                    mCONCEPTOS_.Item("EX21").Total = mSALARIO_MINIMO_
                    mCONCEPTOS_.Item("21").Exento = mSALARIO_MINIMO_
                    mCONCEPTOS_.Item("21").Gravado = mCONCEPTOS_.Item("21").Total - mCONCEPTOS_.Item("21").Exento
                End If
            End If

            ' EXEN accumulates EX21 on every call that does not throw.
            mCONCEPTOS_.Item("EXEN").Total = mCONCEPTOS_.Item("EXEN").Total + mCONCEPTOS_.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured "21A", Cap1 becomes the total. The total is added to PGR1 even when not
    ''' captured, using its existing value, and is fully taxable.
    ''' </summary>
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("21A").Capturado Then
                mCONCEPTOS_.Item("21A").Total = mCONCEPTOS_.Item("21A").Cap1
            End If
            mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + mCONCEPTOS_.Item("21A").Total

            mCONCEPTOS_.Item("21A").Exento = 0
            mCONCEPTOS_.Item("21A").Gravado = mCONCEPTOS_.Item("21A").Total - mCONCEPTOS_.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes the total, whatever Capturado says. If all
    ''' three are zero, the previous Total stays and is still added to PGR1.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("22").Cap1 <> 0 Then
                mCONCEPTOS_.Item("22").Total = mCONCEPTOS_.Item("22").Cap1
            ElseIf mCONCEPTOS_.Item("22").Cap2 <> 0 Then
                mCONCEPTOS_.Item("22").Total = mCONCEPTOS_.Item("22").Cap2
            ElseIf mCONCEPTOS_.Item("22").Cap3 <> 0 Then
                mCONCEPTOS_.Item("22").Total = mCONCEPTOS_.Item("22").Cap3
            End If
            mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + mCONCEPTOS_.Item("22").Total

            mCONCEPTOS_.Item("22").Exento = 0
            mCONCEPTOS_.Item("22").Gravado = mCONCEPTOS_.Item("22").Total - mCONCEPTOS_.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as "21A": a captured Cap1 is the amount, which is added in full to PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("23").Capturado Then
                mCONCEPTOS_.Item("23").Total = mCONCEPTOS_.Item("23").Cap1
            End If
            mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + mCONCEPTOS_.Item("23").Total

            mCONCEPTOS_.Item("23").Exento = 0
            mCONCEPTOS_.Item("23").Gravado = mCONCEPTOS_.Item("23").Total - mCONCEPTOS_.Item("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is stored negated, so 200 becomes −200 and Gravado is negative too. This concept is not
    ''' added to PGR1.
    ''' </summary>
    Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("24").Capturado Then
                mCONCEPTOS_.Item("24").Total = mCONCEPTOS_.Item("24").Cap1 * -1
            End If

            mCONCEPTOS_.Item("24").Exento = 0
            mCONCEPTOS_.Item("24").Gravado = mCONCEPTOS_.Item("24").Total - mCONCEPTOS_.Item("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as "22"; the result is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("25").Cap1 <> 0 Then
                mCONCEPTOS_.Item("25").Total = mCONCEPTOS_.Item("25").Cap1
            ElseIf mCONCEPTOS_.Item("25").Cap2 <> 0 Then
                mCONCEPTOS_.Item("25").Total = mCONCEPTOS_.Item("25").Cap2
            ElseIf mCONCEPTOS_.Item("25").Cap3 <> 0 Then
                mCONCEPTOS_.Item("25").Total = mCONCEPTOS_.Item("25").Cap3
            End If
            mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + mCONCEPTOS_.Item("25").Total

            mCONCEPTOS_.Item("25").Exento = 0
            mCONCEPTOS_.Item("25").Gravado = mCONCEPTOS_.Item("25").Total - mCONCEPTOS_.Item("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prorates the captured amount Cap1 by payable days, using a divisor that depends on company
    ''' and CategoriaFactor.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIASD_ As Double = 0

        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR

            ' Taken from the month of FechaInicial, so a period spanning two months uses the first
            ' month.
            Dim m_DIAS_DEL_MES_ As Integer = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

            ' Payable days are DVIG + DVAC + SEPD + DPEND minus DIASF + DIASP + DIASS, all read
            ' from concepts that must already hold their values. Example: 15 + 0 + 0 + 0 − (1 + 0
            ' + 0) = 14.
            DIASD_ = mCONCEPTOS_.Item("DVIG").Total + mCONCEPTOS_.Item("DVAC").Total + mCONCEPTOS_.Item("SEPD").Total + mCONCEPTOS_.Item("DPEND").Total
            DIASD_ = DIASD_ - (mCONCEPTOS_.Item("DIASF").Total + mCONCEPTOS_.Item("DIASP").Total + mCONCEPTOS_.Item("DIASS").Total)

            If mCONCEPTOS_.Item("27").Capturado Then
                ' The divisor is 30 for company "008", 15 for CategoriaFactor "C", and otherwise
                ' the days in FechaInicial's month. Example: Cap1 3000 with 14 days in a non-leap
                ' February gives 3000 / 28 × 14 = 1500; company "008" would give 1400.
                If mTRABAJADOR_.ClaveCompania.Trim = "008" Then
                    mCONCEPTOS_.Item("27").Total = mCONCEPTOS_.Item("27").Cap1 / 30 * DIASD_
                Else
                    If mTRABAJADOR_.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOS_.Item("27").Total = mCONCEPTOS_.Item("27").Cap1 / 15 * DIASD_
                    Else
                        mCONCEPTOS_.Item("27").Total = mCONCEPTOS_.Item("27").Cap1 / m_DIAS_DEL_MES_ * DIASD_
                    End If
                End If
            End If

            mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + mCONCEPTOS_.Item("27").Total

            mCONCEPTOS_.Item("27").Exento = 0
            mCONCEPTOS_.Item("27").Gravado = mCONCEPTOS_.Item("27").Total - mCONCEPTOS_.Item("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is the amount. The total is added to PGR1 whether or not it was captured,
    ''' and is fully taxable.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS_.Item("27B").Capturado Then
                mCONCEPTOS_.Item("27B").Total = mCONCEPTOS_.Item("27B").Cap1
            End If
            mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + mCONCEPTOS_.Item("27B").Total

            mCONCEPTOS_.Item("27B").Exento = 0
            mCONCEPTOS_.Item("27B").Gravado = mCONCEPTOS_.Item("27B").Total - mCONCEPTOS_.Item("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function


    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            ' Reset to 0 first, so an uncaptured transport aid adds nothing to PGR1 instead of a
            ' leftover Total.
            mCONCEPTOS_.Item("27D").Total = 0
            If mCONCEPTOS_.Item("27D").Capturado Then
                mCONCEPTOS_.Item("27D").Total = mCONCEPTOS_.Item("27D").Cap1
            End If
            mCONCEPTOS_.Item("PGR1").Total = mCONCEPTOS_.Item("PGR1").Total + mCONCEPTOS_.Item("27D").Total
            mCONCEPTOS_.Item("27D").Exento = 0
            mCONCEPTOS_.Item("27D").Gravado = mCONCEPTOS_.Item("27D").Total - mCONCEPTOS_.Item("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function


End Class
