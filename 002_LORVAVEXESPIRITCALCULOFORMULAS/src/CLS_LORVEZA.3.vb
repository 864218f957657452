' Computes the per-period amounts of a group of payroll perception concepts for one worker, each
' method reading and writing entries of the shared concept collection keyed by concept code. Most
' methods take the first nonzero of Cap1, Cap2 and Cap3 as the concept's Total, add it to a group
' accumulator such as PGR1, PGR2 or PGR3, then set Exento and Gravado so that Gravado equals Total
' minus Exento. The 30, 40, 41 and 42 methods instead derive amounts from the worker's daily wage,
' the GetSalarioMinimo_ value, gPARAMS02 settings and day concepts (DVIG, DVAC, DPEND, 05A, 01,
' 20, 05, 14) that must already hold their values, so call order matters. Accumulators are only
' incremented here, so each method is meant to run once per calculation. Every method catches its
' own exceptions and shows the message in a MessageBox instead of rethrowing.
Imports System.Windows.Forms

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

    '________________________________________________________________________________________________________________
    'Cap.24
    '________________________________________________________________________________________________________________
    'LIDER DE CALIDAD
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total takes the first nonzero of Cap1, Cap2 and Cap3. If all three are zero, Total keeps
        ' whatever it held before, and that prior value is still added to PGR1. For example, Cap1
        ' = 0 and Cap2 = 850 give Total 850, PGR1 grows by 850, Exento is 0 and Gravado is 850.
        ' The method returns nothing; all results live in the collection.
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                ' PGR1 is incremented, not set, so a second call in the same calculation counts
                ' 24A twice.
                .Item("PGR1").Total += .Item("24A").Total
                ' Forcing Exento to zero makes the whole Total taxable.
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento

            End With
        Catch ex As Exception
            ' A failure shows the method name and message and returns without rethrowing, so the
            ' collection can be left partly updated, for example with Total set but PGR1 not yet
            ' increased.
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
    '________________________________________________________________________________________________________________
    'Cap.27
    '________________________________________________________________________________________________________________
    'AYUDA DE RENTA
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-nonzero selection as 24A, applied to concept 27 and summed into PGR1 as fully
        ' taxed.
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    'OTRAS PERCEPCIONES
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same selection for concept 29; with all caps zero the earlier Total is kept and re-added
        ' to PGR1.
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    'NOMINA NO COBRADA
    Public Function p_29A_NOMINA_NO_COBRADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same selection for concept 29A, summed into PGR1 with no exempt part.
        Try
            With mCONCEPTOS
                If .Item("29A").Cap1 <> 0 Then
                    .Item("29A").Total = .Item("29A").Cap1
                ElseIf .Item("29A").Cap2 <> 0 Then
                    .Item("29A").Total = .Item("29A").Cap2
                ElseIf .Item("29A").Cap3 <> 0 Then
                    .Item("29A").Total = .Item("29A").Cap3
                End If

                .Item("PGR1").Total += .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29A_NOMINA_NO_COBRADA_() : " & ex.Message)
        End Try
    End Function
    'AGUINALDO
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim actExento As Double
            'Manda llamar primero los campos capturables antes de calcular "30"
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt ceiling is thirty times the GetSalarioMinimo_ value, less what EX30
            ' already accumulated this year in the annual collection, floored at zero so a used-up
            ' ceiling never goes negative. With 200 and 1500 already exempted: 6000 - 1500 = 4500.
            actExento = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            actExento -= mANUALES.Item("EX30").AcumuladoAnual
            actExento = IIf(actExento < 0, 0, actExento)

            'Estructura condicional que determina la forma de calculo del exento de la percepcion "30"
            If mCONCEPTOS.Item("30").Total >= actExento Then
                ' A Total at or above the ceiling is exempt only up to the ceiling and the excess
                ' goes to PGR2. A Total of 5000 against 4500 sets EX30 and Exento to 4500, adds
                ' 500 to PGR2 and leaves Gravado at 500.
                mCONCEPTOS.Item("EX30").Total = actExento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = actExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            ElseIf mCONCEPTOS.Item("30").Total > 0 And actExento > 0 And mCONCEPTOS.Item("30").Total <= actExento Then
                ' A positive Total under the ceiling is fully exempt, so EX30 equals Total and
                ' both the PGR2 increment and Gravado are zero; 3000 against 4500 leaves all 3000
                ' exempt.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total

                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            ElseIf mCONCEPTOS.Item("30").Total > 0 And actExento <= 0 Then

                ' With no ceiling left the whole Total goes to PGR2 and is taxed. A negative Total
                ' matches no branch at all and leaves EX30, Exento, Gravado and PGR2 untouched.
                mCONCEPTOS.Item("EX30").Total = 0
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Exento = 0
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total

            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    'PTU_PAGO_PARTE_PROPORCIONAL
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike the other simple concepts, 31 is summed into PGR3, keeping it apart from the PGR1
        ' and PGR2 groups.
        Try
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If

                .Item("PGR3").Total += .Item("31").Total
                .Item("31").Exento = 0
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function
    'COMPENSACION PTU
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' First-nonzero selection for 31A; it goes to PGR1, not to PGR3 as 31 does.
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    'GARANTIA_PTU_30_UMAS
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' First-nonzero selection for 31B, summed into PGR1 and fully taxed.
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    'GRATIF_RETIRO_P/INABILIT_PERMANENTE
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is recalculated only for a captured 32B; otherwise the Total already held
                ' is used unchanged. A captured entry with Cap1 and Cap2 both zero gets Total
                ' zero, and Cap3 is not consulted.
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                ' Added to PGR2, the same group that receives the taxed excess of 30.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    'PREMIO PUNTUALIDAD
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cPuntualidad As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim sd, faltas As Double
            ' The count from fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2 for the worker's key
            ' and the period's cut-off dates matters only on the calculated path, where two or
            ' more zero the premium.
            faltas = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(cTrabajador.Clave, cPeriodo.FechaCorteInicial, cPeriodo.FechaCorteFinal)
            If cPuntualidad.Item("40").Capturado Then
                ' A captured 40 takes Cap1 as its Total whatever its value, zero included.
                If cPuntualidad.Item("40").Cap1 <> 0 Or cPuntualidad.Item("40").Cap1 = 0 Then
                    cPuntualidad.Item("40").Total = cPuntualidad.Item("40").Cap1
                ElseIf cPuntualidad.Item("40").Cap2 <> 0 Then
                    cPuntualidad.Item("40").Total = cPuntualidad.Item("40").Cap2
                ElseIf cPuntualidad.Item("40").Cap3 <> 0 Then
                    cPuntualidad.Item("40").Total = cPuntualidad.Item("40").Cap3
                End If
            Else
                If faltas >= 2 Then
                    cPuntualidad.Item("40").Total = 0
                Else
                    ' sd holds the GetSalarioMinimo_ value, not the worker's own daily wage.
                    sd = MOD_FUNCIONES.GetSalarioMinimo_(cTrabajador, cPeriodo)
                    ' The first character of the trimmed worker type picks the parameter set: S
                    ' uses PremioPuntualidadSc and Sp, anything else Cc and Cp. Within a set a
                    ' nonzero fixed amount wins over the per-day factor, and if both are zero
                    ' Total keeps its prior value.
                    If Mid(cTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        If gPARAMS02.PremioPuntualidadSc <> 0 Then
                            cPuntualidad.Item("40").Total = gPARAMS02.PremioPuntualidadSc
                            ' A fixed amount is prorated by counted days over period days. For
                            ' example, 300 / 15 * 14 = 280.
                            cPuntualidad.Item("40").Total = (cPuntualidad.Item("40").Total / cPeriodo.Dias) * (cPuntualidad.Item("DVIG").Total + cPuntualidad.Item("DVAC").Total + cPuntualidad.Item("DPEND").Total + cPuntualidad.Item("05A").Cap1)
                        ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                            ' The factor path pays sd times the factor per counted day: with sd
                            ' 200, factor 0.1 and 15 counted days, 200 × 0.1 × 15 = 300. DVIG,
                            ' DVAC, DPEND and 05A Cap1 must already be filled when this runs.
                            cPuntualidad.Item("40").Total = sd * gPARAMS02.PremioPuntualidadSp * (cPuntualidad.Item("DVIG").Total + cPuntualidad.Item("DVAC").Total + cPuntualidad.Item("DPEND").Total + cPuntualidad.Item("05A").Cap1)
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadCc <> 0 Then
                            cPuntualidad.Item("40").Total = gPARAMS02.PremioPuntualidadCc
                            ' Same proration as the S branch, using the Cc amount.
                            cPuntualidad.Item("40").Total = (cPuntualidad.Item("40").Total / cPeriodo.Dias) * (cPuntualidad.Item("DVIG").Total + cPuntualidad.Item("DVAC").Total + cPuntualidad.Item("DPEND").Total + cPuntualidad.Item("05A").Cap1)
                        ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                            cPuntualidad.Item("40").Total = sd * gPARAMS02.PremioPuntualidadCp * (cPuntualidad.Item("DVIG").Total + cPuntualidad.Item("DVAC").Total + cPuntualidad.Item("DPEND").Total + cPuntualidad.Item("05A").Cap1)
                        End If
                    End If
                End If
            End If
            ' Unlike the simple concepts, 40 is added to both PGR1 and PERC, and it is fully
            ' taxed.
            cPuntualidad.Item("PGR1").Total += cPuntualidad.Item("40").Total
            cPuntualidad.Item("PERC").Total += cPuntualidad.Item("40").Total
            cPuntualidad.Item("40").Exento = 0
            cPuntualidad.Item("40").Gravado = cPuntualidad.Item("40").Total - cPuntualidad.Item("40").Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
    'PREMIO asistencia
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cAsistencia As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim sd, faltas As Double
            cAsistencia = mCONCEPTOS
            ' Uses the same absence count and rule as 40, so when neither is captured two or more
            ' absences zero both premiums.
            faltas = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(cTrabajador.Clave, cPeriodo.FechaCorteInicial, cPeriodo.FechaCorteFinal)
            If cAsistencia.Item("41").Capturado Then
                ' A captured 41 takes Cap1 as its Total whatever its value, zero included.
                If cAsistencia.Item("41").Cap1 <> 0 Or cAsistencia.Item("41").Cap1 = 0 Then
                    cAsistencia.Item("41").Total = cAsistencia.Item("41").Cap1
                ElseIf cAsistencia.Item("41").Cap2 <> 0 Then
                    cAsistencia.Item("41").Total = cAsistencia.Item("41").Cap2
                ElseIf cAsistencia.Item("41").Cap3 <> 0 Then
                    cAsistencia.Item("41").Total = cAsistencia.Item("41").Cap3
                End If
            Else
                If faltas >= 2 Then
                    cAsistencia.Item("41").Total = 0
                Else
                    sd = MOD_FUNCIONES.GetSalarioMinimo_(cTrabajador, cPeriodo)
                    ' Same S versus other choice as 40, reading the PremioAsistencia settings
                    ' instead.
                    If Mid(cTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                        If gPARAMS02.PremioAsistenciaSc <> 0 Then
                            cAsistencia.Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            ' A fixed attendance amount is prorated by counted days over period days.
                            cAsistencia.Item("41").Total = (cAsistencia.Item("41").Total / cPeriodo.Dias) * (cAsistencia.Item("DVIG").Total + cAsistencia.Item("DVAC").Total + cAsistencia.Item("DPEND").Total + cAsistencia.Item("05A").Cap1)
                        ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                            cAsistencia.Item("41").Total = sd * gPARAMS02.PremioAsistenciaSp * (cAsistencia.Item("DVIG").Total + cAsistencia.Item("DVAC").Total + cAsistencia.Item("DPEND").Total + cAsistencia.Item("05A").Cap1)
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaCc <> 0 Then
                            ' Fixed amount 400 over a 15-day period with 12 counted days gives 400
                            ' / 15 × 12 = 320.
                            cAsistencia.Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            cAsistencia.Item("41").Total = (cAsistencia.Item("41").Total / cPeriodo.Dias) * (cAsistencia.Item("DVIG").Total + cAsistencia.Item("DVAC").Total + cAsistencia.Item("DPEND").Total + cAsistencia.Item("05A").Cap1)
                        ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                            cAsistencia.Item("41").Total = sd * gPARAMS02.PremioAsistenciaCp * (cAsistencia.Item("DVIG").Total + cAsistencia.Item("DVAC").Total + cAsistencia.Item("DPEND").Total + cAsistencia.Item("05A").Cap1)
                        End If
                    End If
                End If
            End If
            ' Added to PGR1 and PERC exactly like 40, with no exempt part.
            cAsistencia.Item("PGR1").Total += cAsistencia.Item("41").Total
            cAsistencia.Item("PERC").Total += cAsistencia.Item("41").Total
            cAsistencia.Item("41").Exento = 0
            cAsistencia.Item("41").Gravado = cAsistencia.Item("41").Total - cAsistencia.Item("41").Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
    'FONDO DE AHORRO
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cPeriodo As CLS_PERIODO = mPERIODO
            Dim cTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim CS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Total As Double
            Dim ForzosaVacaciones As Double
            Dim ForzosaIncapacidad As Double

            Dim SalarioMinimo As Double
            Dim ExentoFondoAhorro As Double
            Dim DiasDelMes As Integer
            Dim DiasDelPeriodo As Integer
            Dim Faltas As Integer

            SalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(cTrabajador, cPeriodo)
            ' The exempt cap multiplies the GetSalarioMinimo_ value by 30.4, 10 and 0.13; with 200
            ' that is 7904 per month.
            ExentoFondoAhorro = SalarioMinimo * 30.4 * 10 * 0.13
            DiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            DiasDelPeriodo = cPeriodo.Dias
            ' Prorated by the calendar days of the month holding FechaInicial: 7904 / 31 × 15 ≈
            ' 3824.52 for a 15-day period in a 31-day month.
            ExentoFondoAhorro = ExentoFondoAhorro / DiasDelMes * cPeriodo.Dias
            ' Faltas holds the summed DVIG, DVAC and DPEND day totals, rounded by CInt to the
            ' nearest integer with ties going to even.
            Faltas = CInt(CS.Item("DVIG").Total + CS.Item("DVAC").Total + CS.Item("DPEND").Total)
            ' A captured 42 takes the first nonzero of Cap1, Cap2 and Cap3, or zero, and skips
            ' every cap calculation.
            If CS.Item("42").Capturado Then
                'Manda llamar primero los campos capturables antes de calcular "42"
                If CS.Item("42").Cap1 <> 0 Then
                    CS.Item("42").Total = CS.Item("42").Cap1
                ElseIf CS.Item("42").Cap2 <> 0 Then
                    CS.Item("42").Total = CS.Item("42").Cap2
                ElseIf CS.Item("42").Cap3 <> 0 Then
                    CS.Item("42").Total = CS.Item("42").Cap3
                Else
                    CS.Item("42").Total = 0
                End If
                Total = CS.Item("42").Total
            Else
                Dim factor As Double
                ' The S type uses FondoAhorroSp as the contribution rate, any other type
                ' FondoAhorroCp.
                If Mid(cTrabajador.TipoTrabajador.Trim, 1, 1) = "S" Then
                    factor = gPARAMS02.FondoAhorroSp
                Else
                    factor = gPARAMS02.FondoAhorroCp
                End If
                ' Wage times period days times rate only tests against the cap: under it the
                ' contribution is the rate times the 01 and 20 totals, otherwise the cap per
                ' period day times Faltas. With wage 500, 15 days and rate 0.13, 975 is under
                ' 3824.52, so 01 and 20 decide.
                Total = cTrabajador.SueldoDiario * DiasDelPeriodo * factor
                If Total <= ExentoFondoAhorro Then
                    Total = (CS.Item("01").Total + CS.Item("20").Total) * factor
                Else
                    Total = ((ExentoFondoAhorro / cPeriodo.Dias) * Faltas)
                End If
                ' The condition admits zero, giving a zero vacation part. A vacation part above
                ' the cap is replaced by the cap per period day times the vacation days implied by
                ' the 05 Total divided by the daily wage.
                If CS.Item("05").Total >= 0 Then
                    ForzosaVacaciones = CS.Item("05").Total * factor

                    If ForzosaVacaciones > ExentoFondoAhorro Then
                        ForzosaVacaciones = ExentoFondoAhorro / DiasDelPeriodo * (CS.Item("05").Total / cTrabajador.SueldoDiario)
                    End If

                End If
                ' The disability part is the rate times the 14 Total; it stays zero when 14 is
                ' zero since the local starts at zero.
                If CS.Item("14").Total <> 0 Then
                    ForzosaIncapacidad = CS.Item("14").Total * factor
                End If

                Total += ForzosaVacaciones
                Total += ForzosaIncapacidad
            End If

            ' One Total feeds 42, 54A, 54 and EX42, and EX42 is accumulated into EXEN. Because
            ' Exento equals Total, Gravado for 42 is always zero, captured or not.
            CS.Item("42").Total = Total
            CS.Item("54A").Total = Total
            CS.Item("54").Total = Total
            CS.Item("EX42").Total = Total
            CS.Item("EXEN").Total += CS.Item("EX42").Total
            CS.Item("42").Exento = Total
            CS.Item("42").Gravado = CS.Item("42").Total - CS.Item("42").Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    'FONDO DE AHORRO DICIEMBRE
    Public Function p_42A_FONDO_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' First-nonzero selection for 42A, summed into PGR1 and fully taxed.
                If .Item("42A").Cap1 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap1
                ElseIf .Item("42A").Cap2 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap2
                ElseIf .Item("42A").Cap3 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap3
                End If

                .Item("PGR1").Total += .Item("42A").Total
                .Item("42A").Exento = 0
                .Item("42A").Gravado = .Item("42A").Total - .Item("42A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_FONDO_AHORRO_DIC_() : " & ex.Message)
        End Try
    End Function
    'INTERES FONDO DE AHORRO
    Public Function p_42A_INTERES_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("42A").Cap1 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap1
                ElseIf .Item("42A").Cap2 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap2
                ElseIf .Item("42A").Cap3 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap3
                End If

                .Item("PGR1").Total += .Item("42A").Total
                .Item("42A").Exento = 0
                .Item("42A").Gravado = .Item("42A").Total - .Item("42A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_INTERES_FONDO_AHORRO_() : " & ex.Message)
        End Try
    End Function
    'DEVOLUCION EMPRESA-FONDO AHORRO
    Public Function p_43_DevolucionFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_CONCEPTO
            c = mCONCEPTOS.Item("43")
            ' Only a captured 43 gets a new Total; otherwise the existing Total stays. No group
            ' accumulator is touched, and both Exento and Gravado are zeroed.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            End If
            c.Exento = 0
            c.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_43_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    'DEVOLUCION TRABAJADOR-FONDO AHORRO
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim c As CLS_CONCEPTO
            c = mCONCEPTOS.Item("44")
            ' A captured 44 takes the first nonzero cap and leaves Total untouched if all three
            ' are zero.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                End If
            Else
                ' Division binds before subtraction, so this is the annual 54 minus half the
                ' annual 71: 10000 - 8000 / 2 = 6000.
                c.Total = mANUALES.Item("54").AcumuladoAnual - mANUALES.Item("71").AcumuladoAnual / 2

            End If
            ' As with 43, nothing is added to a group and neither Exento nor Gravado carries an
            ' amount.
            c.Exento = 0
            c.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


End Class
