' Computes the Total of a series of payroll concept entries held in a CLS_COLLECTION_CONCEPTOS for
' one worker and period, each from captured values (Capturado, Cap1–Cap3), the worker's
' SueldoDiario and percentages, or gPARAMS02 settings. It then splits each Total into Exento and
' Gravado, capping the Exento part by a ceiling built from GetSalarioMinimo_ or SalarioMinimoZona.
' Where an annual collection is passed, the ceiling is reduced by what its AcumuladoAnual already
' holds. The split is also written to companion keys (EX21, EX30, EX31) and accumulated into EXEN,
' PGR1 or PGR2, so several methods share state through the same collection. Some methods read
' totals another method writes, such as concept 21 reading 20 and 20A, so call order matters.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.PROPIEDADES
Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.UTILS_CLS


Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 20 from captured data or from the DVAC day count, then marks all of it as
    ''' Gravado. Errors are shown in a message box and not rethrown, so any values written before a
    ''' failure stay in the collection.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador = mTRABAJADOR
            Dim oConceptos = mCONCEPTOS

            ' Captured with Cap1 set: Cap1 is a day count, e.g. 6 days × SueldoDiario 500 = 3000,
            ' and the count is copied into DVAC.Cap1. Captured without Cap1: Cap2 is taken as the
            ' amount itself.
            If oConceptos("20").Capturado Then
                If oConceptos("20").Cap1 <> 0 Then
                    oConceptos("20").Total = oConceptos("20").Cap1 * oTrabajador.SueldoDiario
                    oConceptos("DVAC").Cap1 = oConceptos("20").Cap1
                Else
                    oConceptos("20").Total = oConceptos("20").Cap2
                End If
            Else
                ' Not captured: DVAC.Total serves as the day count. When it is zero or negative,
                ' the existing Total of 20 is left as it was.
                If oConceptos("DVAC").Total > 0 Then
                    oConceptos("20").Total = oTrabajador.SueldoDiario * oConceptos("DVAC").Total
                    oConceptos("20").Cap1 = oConceptos("DVAC").Total
                End If
            End If

            ' No exemption applies here, so Gravado always equals Total.
            oConceptos("20").Exento = 0
            oConceptos("20").Gravado = oConceptos("20").Total - oConceptos("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured concept 21, computes and splits it here. Otherwise it delegates to one of
    ''' three methods chosen by gPARAMS02.TipoPrimaVacacional. Unlike those three methods, this
    ''' captured branch never adds to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim mCONCEPTOSANUAL = mCONCEPTOSANUALES
            ' The Exento ceiling is 15 times GetSalarioMinimo_, e.g. 100 × 15 = 1500.
            Dim mSalarioMinimoDepurado As Double = GetSalarioMinimo_(oTrabajador, oPeriodo) * 15

            If oConceptos("21").Capturado Then
                If oConceptos("21").Cap1 <> 0 Then
                    ' Cap1 is a day count, priced at SueldoDiario and scaled by the worker's
                    ' f_pvaca percentage. For example, 12 × 500 × 25 / 100 = 1500.
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oTrabajador.f_pvaca / 100)
                Else
                    If oConceptos("21").Cap2 <> 0 Then
                        oConceptos("21").Total = oConceptos("21").Cap2
                    Else
                        oConceptos("21").Total = 0
                    End If
                End If
                ' A zero Total leaves Exento, Gravado and EX21 untouched.
                If oConceptos("21").Total <> 0 Then
                    ' Strict comparison: when Total equals the ceiling, the else branch runs and
                    ' gives the same result. With Total 2000 and ceiling 1500: EX21 = 1500, Exento
                    ' = 1500, Gravado = 500.
                    If mSalarioMinimoDepurado > oConceptos("21").Total Then
                        oConceptos("EX21").Total = oConceptos("21").Total
                        oConceptos("21").Exento = oConceptos("21").Total
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    Else
                        oConceptos("EX21").Total = mSalarioMinimoDepurado
                        oConceptos("21").Exento = mSalarioMinimoDepurado
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    End If
                End If
            Else
                ' Only "P", "A" and "C" are handled. Any other value leaves concept 21 unchanged.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrabajador, oPeriodo, oConceptos, mCONCEPTOSANUAL)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTrabajador, oPeriodo, oConceptos, mCONCEPTOSANUAL)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(oTrabajador, oPeriodo, oConceptos, mCONCEPTOSANUAL)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives concept 21 from the totals of 20 and 20A. Those must therefore be computed before
    ''' this runs. It applies a ceiling that can be shared across the year through the annual EX21
    ''' accumulation.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim mCONCEPTOSANUAL = mCONCEPTOSANUALES
            Dim mSalarioMinimoDepurado As Double = GetSalarioMinimo_(oTrabajador, oPeriodo) * 15
            Dim mDiferencia As Double

            If oConceptos("21").Capturado Then
                If oConceptos("21").Cap1 <> 0 Then
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oTrabajador.f_pvaca / 100)
                Else
                    If oConceptos("21").Cap2 <> 0 Then
                        oConceptos("21").Total = oConceptos("21").Cap2
                    Else
                        If oConceptos("21").Cap3 <> 0 Then
                            ' Cap3 acts as a percentage of the 20 + 20A totals, e.g. (3000 + 0) ×
                            ' 25 / 100 = 750.
                            oConceptos("21").Total = (oConceptos("20").Total + oConceptos("20A").Total) * (oConceptos("21").Cap3 / 100)
                        Else
                            oConceptos("21").Total = 0
                        End If
                    End If
                End If
            Else
                ' Not captured: the worker's f_pvaca percentage is applied to the same base. Cap1
                ' records the combined day counts of 20 and 20A.
                oConceptos("21").Total = (oConceptos("20").Total + oConceptos("20A").Total) * (oTrabajador.f_pvaca / 100)
                oConceptos("21").Cap1 = oConceptos("20").Cap1 + oConceptos("20A").Cap1
            End If

            ' With an annual collection, the remaining room is the ceiling minus what EX21 has
            ' already accumulated this year. At the start of the year the whole ceiling is
            ' available.
            If Not mCONCEPTOSANUALES Is Nothing Then
                With mCONCEPTOSANUAL("EX21")
                    If oPeriodo.IsAnioInicio Then
                        mDiferencia = mSalarioMinimoDepurado
                    Else
                        ' The values are compared through their string forms, so two doubles that
                        ' format identically count as equal and leave no room.
                        If mSalarioMinimoDepurado.ToString = .AcumuladoAnual.ToString Then
                            mDiferencia = 0
                        Else
                            mDiferencia = mSalarioMinimoDepurado - .AcumuladoAnual
                        End If
                    End If
                    ' Accumulation beyond the ceiling would give a negative room, so it is clamped
                    ' to zero.
                    If mDiferencia < 0 Then
                        mDiferencia = 0
                    End If
                    ' Example: ceiling 1500 and AcumuladoAnual 900 give room 600. A Total of 750
                    ' then gives EX21 600, PGR1 += 150 and Gravado 150.
                    If mDiferencia > oConceptos("21").Total Then
                        oConceptos("EX21").Total = oConceptos("21").Total
                        oConceptos("21").Exento = oConceptos("21").Total
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    Else
                        If mDiferencia > 0 Then
                            oConceptos("EX21").Total = mDiferencia
                            With oConceptos("PGR1") : .Total += (oConceptos("21").Total - mDiferencia) : End With
                            oConceptos("21").Exento = mDiferencia
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        Else
                            oConceptos("EX21").Total = 0.01
                            oConceptos("21").Exento = 0.01
                            oConceptos("21").Gravado = oConceptos("21").Total
                        End If
                    End If
                End With
            Else
                ' Without an annual collection, the Total is compared with the full ceiling
                ' directly.
                If mSalarioMinimoDepurado > oConceptos("21").Total And oConceptos("21").Total >= 0 Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    With oConceptos("PGR1") : .Total += (oConceptos("21").Total - mSalarioMinimoDepurado) : End With
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    oConceptos("EX21").Total = mSalarioMinimoDepurado
                    oConceptos("21").Exento = mSalarioMinimoDepurado
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                End If
            End If

            ' EXEN is incremented, not assigned, so each call adds EX21 again.
            With oConceptos("EXEN") : .Total += oConceptos("EX21").Total : End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept 21 only when the anniversary of the worker's base date falls inside the window
    ''' chosen by gPARAMS02.Frecuencia_PrimaVac. It then splits the amount against the ceiling like
    ''' the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mFechaBase As Date
            Dim mFechaTrabAux As String
            Dim mFechaInicialPeriodo As Date
            Dim mFechaFinalPeriodo As Date
            Dim mAniversario As Double
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim mCONCEPTOSANUAL = mCONCEPTOSANUALES
            Dim mSalarioMinimoDepurado As Double = GetSalarioMinimo_(oTrabajador, oPeriodo) * 15
            Dim mDiasPrima As Integer = 0
            Dim mPorcentajePrima As Integer = 0
            Dim mEsColona As Boolean = False
            Dim mDiferencia As Double
            ' FechaIngreso is used unless it holds Date.MinValue, in which case FechaAlta is used
            ' instead.
            mFechaBase = IIf(oTrabajador.FechaIngreso = Date.MinValue, oTrabajador.FechaAlta, oTrabajador.FechaIngreso)
            ' A 29 February base date is moved to the 28th when the period's year is not a leap
            ' year. This keeps the anniversary string built next a valid date.
            If Not oPeriodo.IsBisiesto And mFechaBase.Day.ToString = "29" And mFechaBase.Month.ToString = "2" Then mFechaBase = mFechaBase.AddDays(-1)
            ' The anniversary in the period's Ejercicio year, as a day/month/year string.
            mFechaTrabAux = mFechaBase.Day.ToString & "/" & mFechaBase.Month.ToString & "/" & oPeriodo.Ejercicio.ToString.Trim
            ' With "PA", the window is the period's own dates and the period is always eligible.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                mFechaInicialPeriodo = oPeriodo.FechaInicial
                mFechaFinalPeriodo = oPeriodo.FechaFinal
                mEsColona = True
            End If
            ' With "IM" or "FM", the window is the whole month MesAcumula. Payment is allowed only
            ' in the month's first period (IM) or last period (FM). Any other setting leaves
            ' mEsColona False, so nothing is paid.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                mFechaInicialPeriodo = "1/" & oPeriodo.MesAcumula & "/" & oPeriodo.Ejercicio
                mFechaFinalPeriodo = oPeriodo.Dias_Mes & "/" & oPeriodo.MesAcumula & "/" & oPeriodo.Ejercicio
                If oPeriodo.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then mEsColona = True
                If oPeriodo.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then mEsColona = True
            End If
            mDiasPrima = oTrabajador.f_vaca
            ' Stored in an Integer, so a fractional f_pvaca is rounded to a whole percentage.
            mPorcentajePrima = oTrabajador.f_pvaca
            ' The base date must precede the window, and the anniversary must lie within it. For
            ' example, base 15/3/2015, Ejercicio 2024 and window 1/3–31/3 gives an anniversary of
            ' 15/3/2024, which is inside the window.
            If mEsColona And (mFechaBase < mFechaInicialPeriodo And mFechaInicialPeriodo <= mFechaTrabAux) And mFechaFinalPeriodo >= mFechaTrabAux Then
                mAniversario = DateDiff(DateInterval.Day, mFechaBase, oPeriodo.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365
                mAniversario = Decimal.Truncate(mAniversario)
                mAniversario += 1
                ' f_vaca days × SueldoDiario × percentage, e.g. 12 × 500 × 25 / 100 = 1500. Cap1
                ' keeps the day count.
                oConceptos("21").Total = mDiasPrima * oTrabajador.SueldoDiario * (mPorcentajePrima / 100)
                oConceptos("21").Cap1 = mDiasPrima
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUAL("EX21")
                        If oPeriodo.IsAnioInicio Then
                            mDiferencia = mSalarioMinimoDepurado
                        Else
                            If mSalarioMinimoDepurado.ToString.Trim = .AcumuladoAnual.ToString.Trim Then mDiferencia = 0 Else mDiferencia = (mSalarioMinimoDepurado - .AcumuladoAnual)
                        End If
                        ' The room is non-negative after this clamp, so the two branches below
                        ' cover every case.
                        If mDiferencia < 0 Then mDiferencia = 0
                        If mDiferencia > oConceptos("21").Total Then
                            oConceptos("EX21").Total = oConceptos("21").Total
                            oConceptos("21").Exento = oConceptos("21").Total
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        Else
                            If mDiferencia > 0 Then
                                oConceptos("EX21").Total = mDiferencia
                                oConceptos("21").Exento = mDiferencia
                                oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                            ElseIf mDiferencia = 0 Then
                                oConceptos("EX21").Total = 0.01
                                oConceptos("21").Exento = 0.01
                                oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                            End If
                        End If
                    End With
                Else
                    ' Without an annual collection, the excess over the full ceiling is added to
                    ' PGR1. For example, Total 2000 with ceiling 1500 adds 500.
                    If mSalarioMinimoDepurado <= oConceptos("21").Total Then
                        oConceptos("EX21").Total = mSalarioMinimoDepurado
                        With oConceptos("PGR1") : .Total += (oConceptos("21").Total - mSalarioMinimoDepurado) : End With
                        oConceptos("21").Exento = mSalarioMinimoDepurado
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    Else
                        oConceptos("EX21").Total = oConceptos("21").Total
                        oConceptos("21").Exento = oConceptos("21").Total
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    End If
                End If
            End If
            ' Runs even when no anniversary matched, adding whatever EX21 already holds.
            With oConceptos("EXEN") : .Total += oConceptos("EX21").Total : End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds concept 21 from captured values and splits it against the ceiling. This method never
    ''' updates PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim mCONCEPTOSANUAL = mCONCEPTOSANUALES
            Dim mSalarioMinimoDepurado As Double = GetSalarioMinimo_(oTrabajador, oPeriodo) * 15
            Dim mDiferencia As Double
            Dim mResponse As Boolean = False

            ' The Total is recomputed only when the concept is captured or Cap3 is set. Otherwise
            ' the existing Total is split as it is.
            If oConceptos("21").Capturado Or oConceptos("21").Cap3 <> 0 Then
                ' Cap1 (days) and Cap2 (percentage) are used together only when both are non-zero,
                ' e.g. 10 × 400 × 25 / 100 = 1000. Otherwise Cap3 is taken as the amount.
                mResponse = If((oConceptos("21").Cap1 <> 0 AndAlso oConceptos("21").Cap2 <> 0), True, False)
                If mResponse Then
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oConceptos("21").Cap2 / 100)
                Else
                    oConceptos("21").Total = oConceptos("21").Cap3
                End If
            End If

            If Not mCONCEPTOSANUALES Is Nothing Then
                With mCONCEPTOSANUAL("EX21")
                    If oPeriodo.IsAnioInicio Then
                        mDiferencia = mSalarioMinimoDepurado
                    Else
                        ' Unlike the other two methods, there is no string comparison here, so the
                        ' room is a plain subtraction.
                        mDiferencia = (mSalarioMinimoDepurado - .AcumuladoAnual)
                    End If
                    If mDiferencia < 0 Then mDiferencia = 0
                    ' If the room exceeds Total, the whole Total is exempt. Otherwise exactly the
                    ' room is exempt and the remainder is Gravado.
                    If mDiferencia > oConceptos("21").Total Then
                        oConceptos("EX21").Total = oConceptos("21").Total
                        oConceptos("21").Exento = oConceptos("21").Total
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    Else
                        oConceptos("EX21").Total = mDiferencia
                        oConceptos("21").Exento = mDiferencia
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    End If
                End With
            Else
                ' The `>= 0` test sends a negative Total to the else branch, where the full
                ' ceiling becomes Exento.
                If mSalarioMinimoDepurado > oConceptos("21").Total And oConceptos("21").Total >= 0 Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    oConceptos("EX21").Total = mSalarioMinimoDepurado
                    oConceptos("21").Exento = mSalarioMinimoDepurado
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                End If
            End If

            With oConceptos("EXEN") : .Total += oConceptos("EX21").Total : End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept 22 takes Cap1 as its amount. Otherwise the existing Total is kept, and
    ''' all of it is Gravado.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS
            If oConceptos("22").Capturado Then
                oConceptos("22").Total = oConceptos("22").Cap1
            End If
            oConceptos("22").Exento = 0
            oConceptos("22").Gravado = oConceptos("22").Total - oConceptos("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 22: a captured Cap1 becomes the amount, and the whole Total is
    ''' Gravado.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos = mCONCEPTOS

            If oConceptos("29").Capturado Then
                oConceptos("29").Total = oConceptos("29").Cap1
            End If

            oConceptos("29").Exento = 0
            oConceptos("29").Gravado = oConceptos("29").Total - oConceptos("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 and exempts up to 30 × SalarioMinimoZona per year, tracked through the
    ''' annual EX30 accumulation. mANUALES must not be Nothing here.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS("30").Cap2 <> 0 Then
                        mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                    Else
                        mCONCEPTOS("30").Total = 0
                    End If
                End If
            Else
                ' Not captured: Cap1 is still read as a day count.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            Dim mMOntoAux As Double
            mMOntoAux = gPARAMS02.SalarioMinimoZona * 30
            ' When the accumulated amount formats exactly like the ceiling, no room is left.
            If CStr(mMOntoAux) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                mMOntoAux = 0
            Else
                mMOntoAux -= mANUALES("EX30").AcumuladoAnual
            End If
            ' A spent or negative room becomes 0.01 instead of zero.
            mMOntoAux = IIf(mMOntoAux <= 0, 0.01, mMOntoAux)
            ' Example: SalarioMinimoZona 100 gives 3000. Accumulated 2500 leaves 500. A Total of
            ' 4000 then gives EX30 500, PGR2 += 3500 and Gravado 3500.
            If mCONCEPTOS("30").Total > mMOntoAux Then
                mCONCEPTOS("EX30").Total = mMOntoAux
                With mCONCEPTOS("PGR2")
                    .Total = .Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                End With
                mCONCEPTOS("30").Exento = mMOntoAux
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                ' In this branch Total equals EX30, so PGR2 gains zero.
                With mCONCEPTOS("PGR2")
                    .Total = .Total + (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                End With
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept 31 takes the first non-zero of Cap1, Cap2, Cap3, or else 0. The amount is
    ''' then split against a per-period ceiling with no annual tracking.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador = mTRABAJADOR
            Dim oPeriodo = mPERIODO
            Dim oConceptos = mCONCEPTOS
            If oConceptos("31").Capturado Then
                If oConceptos("31").Cap1 <> 0 Then
                    oConceptos("31").Total = oConceptos("31").Cap1
                ElseIf oConceptos("31").Cap2 <> 0 Then
                    oConceptos("31").Total = oConceptos("31").Cap2
                ElseIf oConceptos("31").Cap3 <> 0 Then
                    oConceptos("31").Total = oConceptos("31").Cap3
                Else
                    oConceptos("31").Total = 0
                End If
            End If
            ' Example: a ceiling of 1500 against a Total of 2000 gives EX31 1500, PGR2 += 500 and
            ' Gravado 500.
            Dim mMontoMinimo As Double = GetSalarioMinimo_(oTrabajador, oPeriodo) * 15
            If oConceptos("31").Total > mMontoMinimo Then
                oConceptos("EX31").Total = mMontoMinimo
                With oConceptos("PGR2")
                    .Total = .Total + (oConceptos("31").Total - oConceptos("EX31").Total)
                End With
                oConceptos("31").Exento = mMontoMinimo
                oConceptos("31").Gravado = oConceptos("31").Total - oConceptos("31").Exento
            Else
                oConceptos("EX31").Total = oConceptos("31").Total
                With oConceptos("PGR2")
                    .Total = .Total + (oConceptos("31").Total - oConceptos("EX31").Total)
                End With
                oConceptos("31").Exento = oConceptos("31").Total
                oConceptos("31").Gravado = oConceptos("31").Total - oConceptos("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 40 from day counts and gPARAMS02 rates, capped at SalarioMinimoDf times the
    ''' DNOM total, and treats it all as Gravado.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mNODias As Double
        Try
            Dim oTrabajador = mTRABAJADOR
            Dim mSalarioMinimoDF = gPARAMS02.SalarioMinimoDf
            Dim mSalarioMinimoZona = gPARAMS02.SalarioMinimoZona
            Dim mDiasNomina As Double
            Dim mDias As Double
            Dim mSalarioMinimoMensual As Double
            mDiasNomina = mCONCEPTOS("DNOM").Total
            ' The cap, e.g. 100 × 15 DNOM days = 1500.
            mSalarioMinimoMensual = mSalarioMinimoDF * mDiasNomina
            With mCONCEPTOS("40")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' Trab_p_punt is searched for the worker's Clave wrapped in commas. The list
                    ' therefore needs commas on both ends for its first and last keys to match,
                    ' e.g. ",12,45," contains ",45,". A match jumps past the Exento and Gravado
                    ' assignment, leaving concept 40 unchanged.
                    If InStr(gPARAMS02.Trab_p_punt, "," & oTrabajador.Clave.Trim & ",") <> 0 Then
                        GoTo Salir
                    End If
                    ' When PagoVigencia is "NO", DAUS days are subtracted. Any other value keeps
                    ' them.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mDias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        mDias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If
                    ' Categories not starting with Q or S use the period's days.
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        mNODias = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        mNODias = 7
                    Else
                        mNODias = mPERIODO.Dias
                    End If
                    ' Workers in category "C" use the Cp/Cc rates, and all others use Sp/Sc. A
                    ' percentage of daily pay takes precedence over a fixed amount. If both rates
                    ' are zero, the Total is not changed.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: SueldoDiario 200 × rate 0.1 × 15 days = 300.
                            .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadCp * mDias
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' A fixed amount prorated by days, e.g. 300 / 15 × 14 = 280 for a "Q"
                            ' category.
                            .Total = (gPARAMS02.PremioPuntualidadCc / mNODias) * mDias
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp * mDias
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = (gPARAMS02.PremioPuntualidadSc / mNODias) * mDias
                        End If
                    End If
                    If .Total >= mSalarioMinimoMensual Then .Total = mSalarioMinimoMensual
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
Salir:
    End Function

End Class
