' Computes a worker's payroll concepts for one period by reading and writing entries of a concept
' collection keyed by code such as "40" or "DVIG". Most methods share one pattern: a captured
' value, the first non-zero of Cap1, Cap2 and Cap3, overrides any formula, and Exento and Gravado
' are then split from Total. Several methods also feed shared totals such as PGR1, PERC, EXEN,
' EX42 and EX44, so call order matters: p_42_FONDO_AHORRO_ assigns EX42 before
' p_42B_FONDO_AHORRO_ESPECIAL_ adds to it, and p_44 assigns EX44 before p_44A adds to it. Formulas
' draw on gPARAMS02 rates, GetSalarioMinimo_ and day counts held as concepts. Errors are shown in
' a message box and swallowed, leaving the collection partly updated, and no method assigns a
' return value, so results exist only as changes to the collection.
Imports Microsoft.VisualBasic
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT_CALCULOS
Imports MINETRA.CLASES_MODELO
Imports MINETRA.CLASES_SERVICIOS
Imports Lorvavex
Imports NOMINAS.PROCNASA.FUNCIONES
Imports NOMINAS.PROCNASA.FUNCIONES.MOD_FERIADOS

Partial Public Class CLS_NORBEREX : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 32B from captured input only: when Capturado is true, Total takes Cap1, else
    ''' Cap2, else zero, and Cap3 is not consulted. When not captured, Total keeps whatever value
    ''' the collection already held.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            mANUALES = mCONCEPTOS

            If mCONCEPTOS.Item("32B").Capturado = True Then
                If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                Else
                    If mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
            End If

            ' Exento is forced to zero before Gravado is derived, so Gravado always equals Total;
            ' a captured 1500 gives Exento 0 and Gravado 1500.
            mCONCEPTOS.Item("32B").Exento = 0
            mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

        Catch ex As Exception
            ' Any failure, such as a missing "32B" key, is reported and swallowed, so the caller
            ' continues with whatever fields were already written.
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured concept 35 takes the first non-zero of Cap1, Cap2 and Cap3, and zero when all three
    ''' are zero; when not captured, Total is left as it was. The whole amount is taxable.
    ''' </summary>
    Public Function p_35_Compensaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con01 As CLS_CONCEPTO

        Try
            con01 = mCONCEPTOS.Item("35")

            If mCONCEPTOS.Item("35").Capturado = True Then
                If mCONCEPTOS.Item("35").Cap1 <> 0 Then
                    mCONCEPTOS.Item("35").Total = mCONCEPTOS.Item("35").Cap1
                Else
                    If mCONCEPTOS.Item("35").Cap2 <> 0 Then
                        mCONCEPTOS.Item("35").Total = mCONCEPTOS.Item("35").Cap2
                    Else
                        If mCONCEPTOS.Item("35").Cap3 <> 0 Then
                            mCONCEPTOS.Item("35").Total = mCONCEPTOS.Item("35").Cap3
                        Else
                            mCONCEPTOS.Item("35").Total = 0
                        End If
                    End If
                End If
            End If

            mCONCEPTOS.Item("35").Exento = 0
            mCONCEPTOS.Item("35").Gravado = mCONCEPTOS.Item("35").Total - mCONCEPTOS.Item("35").Exento

        Catch ex As Exception
            MessageBox.Show("p_35_Compensaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule and fully taxable split as p_35_Compensaciones, applied to code 35A.
    ''' </summary>
    Public Function p_35A_CompensacionesAnterior(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim con01 As CLS_CONCEPTO

        Try
            con01 = mCONCEPTOS.Item("35A")

            If mCONCEPTOS.Item("35A").Capturado = True Then
                If mCONCEPTOS.Item("35A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("35A").Total = mCONCEPTOS.Item("35A").Cap1
                Else
                    If mCONCEPTOS.Item("35A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("35A").Total = mCONCEPTOS.Item("35A").Cap2
                    Else
                        If mCONCEPTOS.Item("35A").Cap3 <> 0 Then
                            mCONCEPTOS.Item("35A").Total = mCONCEPTOS.Item("35A").Cap3
                        Else
                            mCONCEPTOS.Item("35A").Total = 0
                        End If
                    End If
                End If
            End If

            mCONCEPTOS.Item("35A").Exento = 0
            mCONCEPTOS.Item("35A").Gravado = mCONCEPTOS.Item("35A").Total - mCONCEPTOS.Item("35A").Exento

        Catch ex As Exception
            MessageBox.Show("p_35A_CompensacionesAnterior : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 40. Captured values win, but if all three Cap fields are zero Total is left
    ''' as it was. Otherwise any absence recorded in DAUS or DIPE cancels the amount; if there is
    ''' none, it is a fixed parameter or a percentage of concepts 01, 05 and 20, chosen by worker
    ''' type. Every outcome is also added to PGR1 and PERC.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSTRING01 As String
        Dim dr As System.Data.DataRow()
        Dim mANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mFaltas As Double
        Dim mPeriodo2 As CLS_PERIODO
        Dim msueldoMinimo_ As Double
        Dim mTrabajador2 As CLS_TRABAJADORc

        Try
            mANUALES = mCONCEPTOS
            mTrabajador2 = mTRABAJADOR
            mPeriodo2 = mPERIODO

            ' mANUALES is assigned from mCONCEPTOS above, so these are totals from the collection
            ' passed in; a combined value of 1 or more, such as 0.5 + 0.5, zeroes the amount.
            mFaltas = mANUALES.Item("DAUS").Total + mANUALES.Item("DIPE").Total

            If mCONCEPTOS.Item("40").Capturado = True Then
                If mCONCEPTOS.Item("40").Cap1 <> 0 Then
                    mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap1
                Else
                    If mCONCEPTOS.Item("40").Cap2 <> 0 Then
                        mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap2
                    Else
                        If mCONCEPTOS.Item("40").Cap3 <> 0 Then
                            mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap3
                        End If
                    End If
                End If
            Else
                If mFaltas >= 1 Then
                    mCONCEPTOS.Item("40").Total = 0
                Else
                    msueldoMinimo_ = GetSalarioMinimo_(mTrabajador2, mPeriodo2)

                    ' Worker types SA and SB use the Sc/Sp pair and every other type uses Cc/Cp.
                    ' In each pair the fixed amount takes precedence and the rate applies only
                    ' when the fixed amount is zero; if both are zero, Total is not assigned here.
                    If mTrabajador2.TipoTrabajador.Trim() = "SA" Or mTrabajador2.TipoTrabajador.Trim() = "SB" Then
                        If gPARAMS02.PremioPuntualidadSc <> 0 Then
                            mCONCEPTOS.Item("40").Total = gPARAMS02.PremioPuntualidadSc
                        ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                            ' Rate example: with 01 = 2500, 05 = 300, 20 = 200 and a rate of 0.05,
                            ' the amount is 3000 * 0.05 = 150.
                            mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadCc <> 0 Then
                            mCONCEPTOS.Item("40").Total = gPARAMS02.PremioPuntualidadCc
                        ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                            mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                        End If
                    End If

                    ' Proration divides by the period's days and multiplies by DVIG plus DVAC; a
                    ' fixed 300 in a 15-day period with 12 DVIG and 0 DVAC becomes 300 / 15 * 12 =
                    ' 240. The test checks both fixed parameters regardless of worker type, so a
                    ' rate-based result is also prorated when the other group's fixed amount is
                    ' non-zero.
                    If gPARAMS02.PremioPuntualidadSc <> 0 Or gPARAMS02.PremioPuntualidadCc <> 0 Then
                        mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("40").Total / mPeriodo2.Dias) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total)
                    End If

                End If
            End If

            ' PGR1 and PERC are running sums built with +=, so each call adds concept 40 again;
            ' captured, zeroed and calculated amounts are all added.
            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40").Total
            mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("40").Total

            mCONCEPTOS.Item("40").Exento = 0
            mCONCEPTOS.Item("40").Gravado = mCONCEPTOS.Item("40").Total - mCONCEPTOS.Item("40").Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 41 with the same capture and absence rules as p_40_PREMIO_PUNTUALIDAD_, but
    ''' one parameter pair serves every worker type: the fixed PremioAsistenciaCc first, otherwise
    ''' PremioAsistenciaCp times a wider base. The fixed amount is not prorated by days, and nothing
    ''' is added to PGR1 or PERC.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mSTRING01 As String
        Dim dr As System.Data.DataRow()
        Dim mANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mFaltas As Double
        Dim mPeriodo2 As CLS_PERIODO
        Dim mTemporal As Double
        Dim mSueldoMinimo_ As Double
        Dim mTrabajador2 As CLS_TRABAJADORc

        Try
            mANUALES = mCONCEPTOS
            mTrabajador2 = mTRABAJADOR
            mPeriodo2 = mPERIODO

            mFaltas = mANUALES.Item("DAUS").Total + mANUALES.Item("DIPE").Total

            If mCONCEPTOS.Item("41").Capturado = True Then
                If mCONCEPTOS.Item("41").Cap1 <> 0 Then
                    mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap1
                Else
                    If mCONCEPTOS.Item("41").Cap2 <> 0 Then
                        mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap2
                    Else
                        If mCONCEPTOS.Item("41").Cap3 <> 0 Then
                            mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap3
                        End If
                    End If
                End If
            Else
                If mFaltas >= 1 Then
                    mCONCEPTOS.Item("41").Total = 0
                Else
                    mSueldoMinimo_ = GetSalarioMinimo_(mTrabajador2, mPeriodo2)

                    If gPARAMS02.PremioAsistenciaCc <> 0 Then
                        mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaCc
                    ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                        ' Base example: 01 = 2500, 05 = 300, 20 = 200 and the other six codes at
                        ' zero give 3000; with a rate of 0.04 the amount is 120.
                        mTemporal = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("06").Total + mCONCEPTOS.Item("06B").Total + mCONCEPTOS.Item("06A").Total + mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("02B").Total + mCONCEPTOS.Item("02C").Total + mCONCEPTOS.Item("02D").Total
                        mCONCEPTOS.Item("41").Total = mTemporal * gPARAMS02.PremioAsistenciaCp
                    End If

                End If
            End If

            mCONCEPTOS.Item("41").Exento = 0
            mCONCEPTOS.Item("41").Gravado = mCONCEPTOS.Item("41").Total - mCONCEPTOS.Item("41").Exento


        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 42, either from captured values or from a daily rate held under ceilings
    ''' derived from the minimum wage, with separate rules for branch-code prefixes 25, 34 and 29.
    ''' The resulting amount is written to 42, 54, 54A and EX42, added to EXEN, and recorded as
    ''' fully exempt.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mWHERE As String
        Dim MENSAJE_ESPIRIT As String
        Dim mANUALES As CLS_COLLECTION_CONCEPTOS

        Dim mPeriodo2 As CLS_PERIODO

        Dim mDias As Integer
        Dim mInicial As Date
        Dim mTemporal As Double
        ''' Sueldos Minimo
        Dim mMinimoA As Double
        Dim mMinimoB As Double
        ''' Aportacion
        Dim mAporta As Double
        Dim mAportacion As Double
        Dim msueldoMinimo_ As Double
        Dim mAcumulado As Double
        Dim mClave As String
        Dim mAportacion2 As Double
        Dim mAcumuladoMensual As Double
        Dim mTrabajador2 As CLS_TRABAJADORc


        Try
            mPeriodo2 = mPERIODO
            mTrabajador2 = mTRABAJADOR

            mANUALES = mCONCEPTOS

            ' The minimum wage feeds three period ceilings computed before any branch is chosen.
            ' With a minimum of 100 and a 15-day period: mMinimoA = 100 * 10 * 0.12 * 15 = 1800
            ' (prefix 25), mMinimoB = 100 * 30 * 10 * 0.13 / 2 = 1950 (prefix 29), and
            ' mAportacion2 = 100 * 12 * 0.12 * 15 = 2160 (prefix 34).
            msueldoMinimo_ = GetSalarioMinimo_(mTrabajador2, mPeriodo2)

            '' Calculo de los Resultados 
            mMinimoA = msueldoMinimo_ * 10 * 0.12
            mMinimoA = mMinimoA * mPeriodo2.Dias
            mMinimoB = msueldoMinimo_ * 30 * 10 * 0.13
            mMinimoB = mMinimoB / 2
            mAportacion2 = msueldoMinimo_ * 12 * 0.12
            mAportacion2 = mAportacion2 * mPeriodo2.Dias

            Dim mdiasPeriodo_ As Integer

            mdiasPeriodo_ = mPERIODO.Dias

            mInicial = mPeriodo2.FechaInicial

            mClave = mPeriodo2.Clave

            ' Contributing days are DVIG + DVAC + DICG minus the worker's DiasIncapacidad and
            ' DiasAusentismo, held as an Integer so a fractional sum is rounded; 15 + 0 + 0 - 1 -
            ' 0 gives 14.
            mDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DICG").Total
            mDias = mDias - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo


            If mCONCEPTOS.Item("42").Capturado = True Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                Else
                    If mCONCEPTOS.Item("42").Cap2 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap2
                    Else
                        If mCONCEPTOS.Item("42").Cap3 <> 0 Then
                            mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap3
                        Else
                            mCONCEPTOS.Item("42").Total = 0
                        End If
                    End If
                End If
                mAportacion = mCONCEPTOS.Item("42").Total
            Else
                ' Worker types beginning with "S" use FondoAhorroSp as the rate and all others
                ' FondoAhorroCp.
                If Mid(mTrabajador2.TipoTrabajador.Trim(), 1, 1) = "S" Then
                    mAporta = gPARAMS02.FondoAhorroSp
                Else
                    mAporta = gPARAMS02.FondoAhorroCp
                End If

                ' The daily ceiling depends on the first two characters of ClaveSucursal: 25 gives
                ' minimum * 10 * rate, 34 gives minimum * 12 * rate, and 29 gives minimum * 10 *
                ' 30 * rate / 30, which equals the 25 case. For any other prefix mTemporal stays
                ' at its default of zero.
                If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "25" Then
                    mTemporal = msueldoMinimo_ * 10 * mAporta
                ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "34" Then
                    mTemporal = msueldoMinimo_ * 12 * mAporta
                ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                    mTemporal = msueldoMinimo_ * 10 * 30 * mAporta
                    If mTemporal <> 0 Then
                        mTemporal = mTemporal / 30
                    End If
                End If

                ' When the worker's daily wage times the rate exceeds the daily ceiling, the
                ' ceiling times mDias is used; otherwise the wage times mDias times the rate.
                ' Prefix 25, minimum 100, rate 0.13: ceiling 130; a wage of 1500 gives 195 > 130,
                ' so 130 * 14 = 1820. For an unlisted prefix the ceiling is zero, so the result is
                ' zero either way.
                If mTrabajador2.SueldoDiario * mAporta > mTemporal Then
                    mAportacion = mTemporal * mDias
                Else

                    If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "25" Then
                        mAportacion = mTrabajador2.SueldoDiario * mDias * mAporta
                    ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "34" Then
                        mAportacion = mTrabajador2.SueldoDiario * mDias * mAporta
                    ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                        mAportacion = mTrabajador2.SueldoDiario * mDias * mAporta
                    End If
                End If


                ' Period ceilings by prefix: 25 clips to mMinimoA and 34 to mAportacion2.
                ' Continuing the example, 1820 exceeds mMinimoA of 1800 and is clipped to 1800.
                If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "25" Then
                    If mAportacion > mMinimoA Then
                        mAportacion = mMinimoA
                    End If
                ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "34" Then
                    If mAportacion > mAportacion2 Then
                        mAportacion = mAportacion2
                    End If
                ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                    ' For prefix 29 the half-month ceiling is rescaled to the period's days, and
                    ' an excess is replaced by the daily ceiling times mDias rather than by the
                    ' full ceiling; 1950 / 15 * 15 stays 1950 for a 15-day period, and with 14
                    ' worked days an excess becomes 1950 / 15 * 14 = 1820.
                    mMinimoB = mMinimoB / 15 * mdiasPeriodo_
                    If mAportacion > mMinimoB Then
                        mAportacion = mMinimoB / mdiasPeriodo_ * mDias
                    End If
                End If
            End If
            ' The captured and calculated paths meet here. EX42 is assigned rather than added to,
            ' so p_42B_FONDO_AHORRO_ESPECIAL_, which adds to EX42, must run after this method for
            ' EX42 to hold both amounts.
            mCONCEPTOS.Item("42").Total = mAportacion

            mCONCEPTOS.Item("54A").Total = mAportacion
            mCONCEPTOS.Item("54").Total = mAportacion

            mCONCEPTOS.Item("EX42").Total = mAportacion
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total

            ' Exento equals the whole amount, so Gravado is always zero.
            mCONCEPTOS.Item("42").Exento = mAportacion
            mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 42B comes only from captured values. When not captured, mTemporal keeps its default
    ''' of zero, so Total is set to zero. The amount is copied to 54E and 54F, added to EX42 and
    ''' EXEN, and recorded as fully exempt.
    ''' </summary>
    Public Function p_42B_FONDO_AHORRO_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mWHERE As String
        Dim MENSAJE_ESPIRIT As String
        Dim mANUALES As CLS_COLLECTION_CONCEPTOS

        Dim mPeriodo2 As CLS_PERIODO
        Dim mDiasPeriodo As Integer

        Dim mDias As Integer
        Dim mInicial As Date
        Dim mTemporal As Double
        ''' Sueldos Minimo
        Dim mMinimoA As Double
        Dim mMinimoB As Double
        ''' Aportacion
        Dim mAporta As Double
        Dim mAportacion As Double
        Dim msueldoMinimo_ As Double
        Dim mAcumulado As Double
        Dim mClave As String
        Dim mAportacion2 As Double
        Dim mAcumuladoMensual As Double
        Dim mTrabajador2 As CLS_TRABAJADORc


        Try

            mPeriodo2 = mPERIODO
            mTrabajador2 = mTRABAJADOR

            mANUALES = mCONCEPTOS

            If mCONCEPTOS.Item("42B").Capturado = True Then
                If mCONCEPTOS.Item("42B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42B").Total = mCONCEPTOS.Item("42B").Cap1
                Else
                    If mCONCEPTOS.Item("42B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("42B").Total = mCONCEPTOS.Item("42B").Cap2
                    Else
                        If mCONCEPTOS.Item("42B").Cap3 <> 0 Then
                            mCONCEPTOS.Item("42B").Total = mCONCEPTOS.Item("42B").Cap3
                        Else
                            mCONCEPTOS.Item("42B").Total = 0
                        End If
                    End If
                End If
                mTemporal = mCONCEPTOS.Item("42B").Total
            Else

            End If
            mCONCEPTOS.Item("42B").Total = mTemporal

            mCONCEPTOS.Item("54E").Total = mCONCEPTOS.Item("42B").Total
            mCONCEPTOS.Item("54F").Total = mCONCEPTOS.Item("42B").Total

            ' These are additions, so EX42 holds 42 plus 42B only when p_42_FONDO_AHORRO_ has
            ' already assigned its part, while EXEN accumulates both.
            mCONCEPTOS.Item("EX42").Total += mCONCEPTOS.Item("42B").Total
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("42B").Total

            mCONCEPTOS.Item("42B").Exento = mCONCEPTOS.Item("42B").Total
            mCONCEPTOS.Item("42B").Gravado = mCONCEPTOS.Item("42B").Total - mCONCEPTOS.Item("42B").Exento
        Catch ex As Exception
            MessageBox.Show("p_42B_FONDO_AHORRO_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 pays out a balance. Captured values win; otherwise, when the period is flagged
    ''' IsFondoAhorro, Total takes the Saldo of the balance keyed "54", the same code
    ''' p_42_FONDO_AHORRO_ writes each period. Without the flag, Total keeps its existing value. The
    ''' amount is fully exempt.
    ''' </summary>
    Public Overridable Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            If mCONCEPTOS.Item("44").Capturado = True Then
                If mCONCEPTOS.Item("44").Cap1 <> 0 Then
                    mCONCEPTOS.Item("44").Total = mCONCEPTOS.Item("44").Cap1
                Else
                    If mCONCEPTOS.Item("44").Cap2 <> 0 Then
                        mCONCEPTOS.Item("44").Total = mCONCEPTOS.Item("44").Cap2
                    Else
                        If mCONCEPTOS.Item("44").Cap3 <> 0 Then
                            mCONCEPTOS.Item("44").Total = mCONCEPTOS.Item("44").Cap3
                        Else
                            mCONCEPTOS.Item("44").Total = 0
                        End If
                    End If
                End If
            ElseIf mPERIODO.IsFondoAhorro Then
                ' When no entry comes back for "54", Total is left unchanged instead of reading
                ' Saldo from Nothing.
                If Not mSALDOS("54") Is Nothing Then
                    mCONCEPTOS.Item("44").Total = mSALDOS("54").Saldo
                End If
            End If
            mCONCEPTOS.Item("44").Exento = mCONCEPTOS.Item("44").Total
            mCONCEPTOS.Item("44").Gravado = mCONCEPTOS.Item("44").Total - mCONCEPTOS.Item("44").Exento
            ' EX44 is assigned here and later added to by p_44A_LiquidacionFondoAhorroEmpresa, so
            ' this method must run first for EX44 to hold both amounts.
            mCONCEPTOS.Item("EX44").Total = mCONCEPTOS.Item("44").Exento
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_44_LiquidacionFondoAhorroTrabajador for code 44A, using the balance keyed
    ''' "54A", which p_42_FONDO_AHORRO_ also writes. Its exempt amount is added to EX44 rather than
    ''' assigned.
    ''' </summary>
    Public Overridable Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            If mCONCEPTOS.Item("44A").Capturado = True Then
                If mCONCEPTOS.Item("44A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("44A").Total = mCONCEPTOS.Item("44A").Cap1
                Else
                    If mCONCEPTOS.Item("44A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("44A").Total = mCONCEPTOS.Item("44A").Cap2
                    Else
                        If mCONCEPTOS.Item("44A").Cap3 <> 0 Then
                            mCONCEPTOS.Item("44A").Total = mCONCEPTOS.Item("44A").Cap3
                        Else
                            mCONCEPTOS.Item("44A").Total = 0
                        End If
                    End If
                End If
            ElseIf mPERIODO.IsFondoAhorro Then
                If Not mSALDOS("54A") Is Nothing Then
                    mCONCEPTOS.Item("44A").Total = mSALDOS("54A").Saldo
                End If
            End If
            mCONCEPTOS.Item("44A").Exento = mCONCEPTOS.Item("44A").Total
            mCONCEPTOS.Item("44A").Gravado = mCONCEPTOS.Item("44A").Total - mCONCEPTOS.Item("44A").Exento
            mCONCEPTOS.Item("EX44").Total += mCONCEPTOS.Item("44A").Exento

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A, either from captured values or, only in a month-end period, from a
    ''' daily amount held under a ceiling based on a reference wage. Branch prefix 29 always gets
    ''' zero, and other results of 19 or less leave Total untouched. The amount is fully taxable.
    ''' </summary>
    Public Overridable Function p_45A_DESPENSA_EFECTIVO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mDAYS45A As Double
        Dim mDescuento As Double
        Dim mEFECTIVO As Double
        Dim mDespensa As Double
        Dim mTemporalEfectivo As Double
        Dim mNeto As Double
        Dim mInfonavit As Double
        Dim mCobrar As Double
        Dim mSueldoFinal As Double
        Dim mProporcional As Double
        Dim mSueldoDespensa As Double
        Dim mSueldoAcumulado As Double
        Dim mSueldoMinimo As Double
        Dim mPeriodo2 As CLS_PERIODO
        Dim mTrabajador2 As CLS_TRABAJADORc
        Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS


        Try
            mPeriodo2 = mPERIODO
            mTrabajador2 = mTRABAJADOR
            mCONCEPTOS2 = mCONCEPTOS

            ' Days here include DPEND and stay a Double, unlike the Integer day count in
            ' p_42_FONDO_AHORRO_; the worker's DiasIncapacidad and DiasAusentismo are subtracted.
            mDAYS45A = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DICG").Total

            mDAYS45A = mDAYS45A - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo

            ' Both references resolve to the same parameter: UMA_Diario when Aplica_Uma is exactly
            ' "SI", otherwise SalarioMinimoDf. IIf evaluates both arguments, so both parameters
            ' are read either way.
            mSueldoMinimo = IIf(mTrabajador2.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mSueldoDespensa = IIf(mTrabajador2.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("45A").Capturado = True Then
                If mCONCEPTOS.Item("45A").Cap1 <> 0 Then
                    mDespensa = mCONCEPTOS.Item("45A").Cap1
                Else
                    If mCONCEPTOS.Item("45A").Cap2 <> 0 Then
                        mDespensa = mCONCEPTOS.Item("45A").Cap2
                    Else
                        If mCONCEPTOS.Item("45A").Cap3 <> 0 Then
                            mDespensa = mCONCEPTOS.Item("45A").Cap3
                        Else
                            mDespensa = 0
                        End If
                    End If
                End If
            Else
                ' Worker types beginning with "S" use ValesDespensaSp and all others
                ' ValesDespensaCp.
                If Mid(mTrabajador2.TipoTrabajador.Trim(), 1, 1) = "S" Then
                    mProporcional = gPARAMS02.ValesDespensaSp
                Else
                    mProporcional = gPARAMS02.ValesDespensaCp
                End If
                ' Sums AcumuladoMensual of eight day concepts taken from the separate mANUALES
                ' collection; this day count is added to the current days in every formula below.
                mSueldoAcumulado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DICG").AcumuladoMensual + mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIPE").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual + mANUALES.Item("DINCAP").AcumuladoMensual
                ' Only a month-end period computes an amount; in other periods mDespensa stays
                ' zero, so Total becomes zero for prefix 29 and is otherwise left unchanged.
                If mPERIODO.IsMesFin = True Then
                    ' Example with reference 100 and rate 0.1: a wage of 500 gives 50 > 40, so 40
                    ' per day is used, and 15 current plus 15 accumulated days give 40 * 30 =
                    ' 1200. A wage of 300 gives 30, not above 40, so 300 * 30 * 0.1 = 900.
                    If mTRABAJADOR.SueldoDiario * mProporcional > mSueldoDespensa * 0.4 Then

                        mDespensa = mSueldoDespensa * 0.4 * (mDAYS45A + mSueldoAcumulado)
                    Else
                        mDespensa = mTRABAJADOR.SueldoDiario * (mDAYS45A + mSueldoAcumulado) * mProporcional

                    End If
                End If
                ' The cap is a 30-day month of the reference amount spread over the calendar
                ' days of the period's starting month, times current plus accumulated days.
                ' Example: a reference of 100 in a 31-day month with 30 days gives 3000 / 31 * 30.
                mSueldoFinal = mSueldoMinimo * 30 / Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                mSueldoFinal = mSueldoFinal * (mDAYS45A + mSueldoAcumulado)

                ' Continuing the example, the ceiling for a 31-day month is 100 * 30 / 31 * 30,
                ' about 2903.23, so 1200 is kept.
                If mDespensa > mSueldoFinal Then
                    mDespensa = mSueldoFinal
                End If

            End If
            ' Either branch truncates toward zero, so 1200.7 and 1200.2 both become 1200.
            If mDespensa - Convert.ToDouble(Decimal.Truncate(mDespensa)) > 0.5 Then
                mDespensa = Convert.ToDouble(Decimal.Truncate(mDespensa))

            Else
                mDespensa = Convert.ToDouble(Decimal.Truncate(mDespensa))
            End If

            ' Prefix 29 always gets zero. Other branches receive the amount only when it is above
            ' 19; a computed 15 or 0 does not overwrite the Total already in the collection.
            If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                mCONCEPTOS.Item("45A").Total = 0

            ElseIf mDespensa > 19 Then
                mCONCEPTOS.Item("45A").Total = mDespensa
            End If

            mCONCEPTOS.Item("45A").Exento = 0
            mCONCEPTOS.Item("45A").Gravado = mCONCEPTOS.Item("45A").Total - mCONCEPTOS.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_DESPENSA_EFECTIVO (" & mTrabajador2.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 46 takes captured values only; when not captured Total is left as it was. Gravado is
    ''' set to zero directly rather than derived, so the whole Total counts as exempt.
    ''' </summary>
    Public Overridable Function p_46_Percepcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            If mCONCEPTOS.Item("46").Capturado = True Then
                If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                    mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap1
                Else
                    If mCONCEPTOS.Item("46").Cap2 <> 0 Then
                        mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap2
                    Else
                        If mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        Else
                            mCONCEPTOS.Item("46").Total = 0
                        End If
                    End If
                End If
            Else

            End If
            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
            mCONCEPTOS.Item("46").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_46_Percepcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46A has no Capturado check, so any non-zero Cap1, Cap2 or Cap3 sets Total even when
    ''' the flag is false; all three at zero leave Total unchanged. The whole amount is exempt.
    ''' </summary>
    Public Overridable Function p_46A_Becas_Escolares(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            mANUALES = mCONCEPTOS

            If mCONCEPTOS.Item("46A").Cap1 <> 0 Then
                mCONCEPTOS.Item("46A").Total = mCONCEPTOS.Item("46A").Cap1
            Else
                If mCONCEPTOS.Item("46A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("46A").Total = mCONCEPTOS.Item("46A").Cap2
                Else
                    If mCONCEPTOS.Item("46A").Cap3 <> 0 Then
                        mCONCEPTOS.Item("46A").Total = mCONCEPTOS.Item("46A").Cap3
                    End If
                End If
            End If


            mCONCEPTOS.Item("46A").Exento = mCONCEPTOS.Item("46A").Total
            mCONCEPTOS.Item("46A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_46A_Percepcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 follows the same Cap1, Cap2, Cap3 order without a Capturado check, leaving Total
    ''' unchanged when all are zero. The amount is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MSDiasMes As Double
        Dim mANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mDias As Integer
        Dim mTemporal As Double
        Dim mTemporalSueldoCalculado As Double

        Try
            mANUALES = mCONCEPTOS


            If mCONCEPTOS.Item("50").Cap1 <> 0 Then
                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
            Else
                If mCONCEPTOS.Item("50").Cap2 <> 0 Then
                    mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                Else
                    If mCONCEPTOS.Item("50").Cap3 <> 0 Then
                        mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                    End If
                End If
            End If

            ' PGR1 is a running sum, so calling this method twice in one calculation adds concept
            ' 50 twice.
            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("50").Total
            mCONCEPTOS.Item("50").Exento = 0

            mCONCEPTOS.Item("50").Gravado = mCONCEPTOS.Item("50").Total - mCONCEPTOS.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept PSGR takes the first non-zero captured value, or zero, only when Capturado is true;
    ''' otherwise Total is left as it was. Exento is zero, so the whole amount is taxable.
    ''' </summary>
    Public Function p_PSGR_PrevisionSocialGravable(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS.Item("PSGR").Capturado = True Then
                If mCONCEPTOS.Item("PSGR").Cap1 <> 0 Then
                    mCONCEPTOS.Item("PSGR").Total = mCONCEPTOS.Item("PSGR").Cap1
                Else
                    If mCONCEPTOS.Item("PSGR").Cap2 <> 0 Then
                        mCONCEPTOS.Item("PSGR").Total = mCONCEPTOS.Item("PSGR").Cap2
                    Else
                        If mCONCEPTOS.Item("PSGR").Cap3 <> 0 Then
                            mCONCEPTOS.Item("PSGR").Total = mCONCEPTOS.Item("PSGR").Cap3
                        Else
                            mCONCEPTOS.Item("PSGR").Total = 0
                        End If
                    End If
                End If
            End If

            mCONCEPTOS.Item("PSGR").Exento = 0
            mCONCEPTOS.Item("PSGR").Gravado = mCONCEPTOS.Item("PSGR").Total - mCONCEPTOS.Item("PSGR").Exento

        Catch ex As Exception
            MessageBox.Show("p_PSGR_PrevisionSocialGravable : " & ex.Message)
        End Try

    End Function

End Class
