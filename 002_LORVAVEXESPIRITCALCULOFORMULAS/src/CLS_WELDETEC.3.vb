' Computes payroll earnings concepts for one worker in one period. Each method reads the captured
' inputs (Capturado, Cap1 to Cap3) of one concept code in mCONCEPTOS and sets its Total, Exento
' and Gravado. Most methods also add to running accumulators in the same collection: "PGR1",
' "PGR2", "PERC" or "EXEN". Because these use +=, each call adds again, so each method is meant to
' run once per collection. Premiums 40 and 41 and the savings fund 42 read the Totals of other
' concepts ("01", "02P", "05", "14", "20", "DINCAP", "DVIG", "DVAC", "DPXP"), so those must
' already be computed, along with settings from the global gPARAMS02.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System
Imports System.Windows.Forms


Partial Public Class CLS_WELDETEC : Implements FORMULAS.I_FORMULARIO


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount. For example, Cap1 0, Cap2 350
    ''' and Cap3 100 give Total 350. If all three are zero, Total keeps whatever value it held
    ''' before the call. The amount is added whole to "PGR1" and is fully taxable. The method
    ''' returns no value, so callers see results only through mCONCEPTOS.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                ' Adds to the running "PGR1" sum rather than assigning it, so the order of calls
                ' among concepts does not change the sum, but a repeated call counts the concept
                ' twice.
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            ' The exception is swallowed after it is shown, so any fields updated before the
            ' failure stay updated. A missing concept code in the collection would surface here.
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function ' p_24_LIDER_DE_SERVICIO_
    ''' <summary>
    ''' Uses the same first-nonzero capture rule, "PGR1" accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, applied to concept "24A".
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function ' p_24A_LIDER_DE_CALIDAD

    ''' <summary>
    ''' Uses the same first-nonzero capture rule as p_24_LIDER_DE_SERVICIO_ for concept "27": the
    ''' amount goes to "PGR1" with no exempt part.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    End Function ' p_27_AYUDA_RENTA_
    ''' <summary>
    ''' Uses only Cap1, and only when the concept is flagged as captured; otherwise the prior Total
    ''' is kept. Unlike its neighbours, concept "28" is not added to any accumulator.
    ''' </summary>
    Public Function p_28_Remuneracion_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_Remuneracion_ : " & ex.Message)
        End Try
    End Function ' p_28_Remuneracion_
    ''' <summary>
    ''' Uses the same first-nonzero capture rule, "PGR1" accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, for concept "29".
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    End Function ' p_29_OTRAS_PERCEPCIONES_
    ''' <summary>
    ''' When captured, a nonzero Cap1 counts days and is multiplied by the daily salary, a nonzero
    ''' Cap2 is a direct amount, and otherwise the total is 0. When not captured, Cap1 is always
    ''' treated as days, so a zero Cap1 gives 0. The exempt part is capped by a yearly limit reduced
    ''' by the exemption already used this year (annual "EX30"). Only the taxable excess goes to
    ''' "PGR2".
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Sets the annual exemption ceiling at 30 times the zone minimum wage taken from
                ' global parameters, not from the worker-specific minimum used elsewhere.
                Dim mLIMITE_EXENTO As Double = gPARAMS02.SalarioMinimoZona * 30

                ' Compares the two values by their string form, so the limit becomes exactly 0
                ' only when the text of both numbers matches. Otherwise the remaining limit is the
                ' ceiling minus the accumulated amount. For example, minimum 100 gives a ceiling
                ' of 3000, and 2000 already used leaves 1000.
                If CStr(mLIMITE_EXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mLIMITE_EXENTO = 0
                Else
                    mLIMITE_EXENTO = (mLIMITE_EXENTO - mANUALES.Item("EX30").AcumuladoAnual)
                End If
                ' A used-up or overspent limit is floored to 0.01, so the exempt part is never
                ' zero. For example, with nothing left, a Total of 1500 yields Exento 0.01 and
                ' Gravado 1499.99.
                mLIMITE_EXENTO = IIf(mLIMITE_EXENTO <= 0, 0.01, mLIMITE_EXENTO)

                ' Example: a remaining limit of 1000 and a Total of 1500 give "EX30" 1000, add 500
                ' to "PGR2", and set Exento 1000 and Gravado 500. In the Else branch everything is
                ' exempt and "PGR2" grows by 0.
                If .Item("30").Total > mLIMITE_EXENTO Then
                    .Item("EX30").Total = mLIMITE_EXENTO
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mLIMITE_EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function ' p_30_AGUINALDO_
    ''' <summary>
    ''' The amount comes from the same first-nonzero rule as p_24_LIDER_DE_SERVICIO_. The exempt cap
    ''' is 15 times the worker's minimum wage from GetSalarioMinimo_, with no yearly accumulation
    ''' taken into account. For example, a minimum of 100 gives a cap of 1500, and a Total of 2000
    ''' is split into Exento 1500, Gravado 500, with 500 added to "PGR2".
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If
                Dim mLIMITE_EXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("31").Total > mLIMITE_EXENTO Then
                    .Item("EX31").Total = mLIMITE_EXENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mLIMITE_EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function ' p_31_PTU_PAGO_

    ''' <summary>
    ''' Uses the same first-nonzero capture rule, "PGR1" accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, for concept "31A".
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    End Function ' p_31A_COMPENSACION_PTU_

    ''' <summary>
    ''' Uses the same first-nonzero capture rule, "PGR1" accumulation and fully taxable split as
    ''' p_24_LIDER_DE_SERVICIO_, for concept "31B".
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    End Function ' p_31B_GARANTIA_PTU_

    ''' <summary>
    ''' Uses Cap1 only when the concept is flagged as captured, keeping the prior Total otherwise.
    ''' The amount is added to "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function ' p_31C_COMPENSACION_PTU_
    ''' <summary>
    ''' When captured, uses Cap1, else Cap2, else 0; when not captured, the prior Total stands.
    ''' Unlike most concepts here, the whole amount goes to "PGR2" instead of "PGR1", and none of it
    ''' is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function ' p_32B_GRATIF_RETIRO_
    ''' <summary>
    ''' A captured Cap1 is paid as is, regardless of absences. Otherwise, any absence count of 1 or
    ''' more zeroes the premium and skips the accumulators. With no absences, the premium is a fixed
    ''' amount or a percentage of "01" + "02P" + "05". Which pair of parameters applies depends on
    ''' whether the worker type is "SA" or "SB".
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim FaltasAlDia As Double = 0


                FaltasAlDia = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                ' Adds the "DINCAP" total to the absence count, so fractions can combine. For
                ' example, 0.5 absences plus 0.6 in "DINCAP" reach 1.1 and cancel the premium,
                ' while 0.5 plus 0.4 does not.
                FaltasAlDia += .Item("DINCAP").Total


                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1

                    .Item("PGR1").Total += .Item("40").Total

                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                Else
                    If FaltasAlDia >= 1 Then
                        .Item("40").Total = 0
                    Else
                        Dim mSALARIO_MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            ' The fixed amount takes priority over the percentage. For example, a
                            ' fixed amount of 0 and a percentage of 0.1 with "01" 1000, "02P" 200
                            ' and "05" 300 give 150. If both parameters are zero, Total keeps its
                            ' prior value and that value is still accumulated below.
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadSc
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadSp
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadCc
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If

                        .Item("PGR1").Total += .Item("40").Total

                        .Item("PERC").Total += .Item("40").Total
                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function ' p_40_PREMIO_PUNTUALIDAD_
    ''' <summary>
    ''' Checks captured inputs in this order: a nonzero Cap1 or the Capturado flag uses Cap1, so a
    ''' captured entry with Cap1 of 0 pays 0; then Cap2; then Cap3. Any captured amount bypasses the
    ''' absence check. Otherwise it follows the same absence and parameter rules as
    ''' p_40_PREMIO_PUNTUALIDAD_, using the attendance parameters.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Counts absences with the same helper as the punctuality premium, so both
                ' premiums are lost on the same absence days.
                Dim FaltasAlDia As Double = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                FaltasAlDia += .Item("DINCAP").Total


                If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1

                    .Item("PGR1").Total += .Item("41").Total

                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap2 <> 0 Then
                    .Item("41").Total = .Item("41").Cap2

                    .Item("PGR1").Total += .Item("41").Total

                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                ElseIf .Item("41").Cap3 <> 0 Then
                    .Item("41").Total = .Item("41").Cap3

                    .Item("PGR1").Total += .Item("41").Total

                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                Else
                    If FaltasAlDia >= 1 Then
                        .Item("41").Total = 0
                    Else
                        Dim mSALARIO_MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Same fixed-then-percentage priority as the punctuality premium: if both
                        ' attendance parameters are zero, the prior Total is kept and still added
                        ' to "PGR1" and "PERC".
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If

                        .Item("PGR1").Total += .Item("41").Total

                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function ' p_41_PREMIO_ASISTENCIA_
    ''' <summary>
    ''' Computes the savings fund contribution either from captured values or from salary concepts
    ''' times a percentage chosen by worker type. The result is capped against a limit and copied to
    ''' concepts "42", "54A", "54" and "EX42". The whole amount is treated as exempt and added to
    ''' "EXEN", so Gravado always ends at 0.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mDIAS As Integer, mDIAS_PAGO As Integer
                Dim mTotal As Double, mAportaSalarios As Double, mAportaTiempoExt As Double, mTotalNeto As Double
                Dim mSALARIO_MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' The limit is minimum wage × 30 × 10 × 0.13, then halved. For example, a minimum
                ' of 100 gives 30000 × 0.13 = 3900, halved to 1950.
                Dim mLIMITE_EXENTO As Double = (mSALARIO_MINIMO * 30 * 10) * 0.13
                mLIMITE_EXENTO /= 2 'Para bimestral
                mDIAS_PAGO = mPERIODO.Dias
                ' The sum of the three day counts is converted to Integer, so a fractional total
                ' is rounded to a whole day.
                mDIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total
                Dim mPorcPTU As Double
                ' A captured value is the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
                ' zero. It is taken as the net result directly, skipping all percentage and limit
                ' logic.
                If .Item("42").Capturado Then
                    If .Item("42").Cap1 <> 0 Then
                        .Item("42").Total = .Item("42").Cap1
                    ElseIf .Item("42").Cap2 <> 0 Then
                        .Item("42").Total = .Item("42").Cap2
                    ElseIf .Item("42").Cap3 <> 0 Then
                        .Item("42").Total = .Item("42").Cap3
                    Else
                        .Item("42").Total = 0
                    End If
                    mTotalNeto = .Item("42").Total
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        mPorcPTU = gPARAMS02.FondoAhorroSp
                    Else
                        mPorcPTU = gPARAMS02.FondoAhorroCp
                    End If

                    ' Estimates the contribution as daily salary × period days × percentage. If
                    ' the estimate is within the limit, the actual figure is recomputed from "01"
                    ' + "02P" + "20". If not, the limit is spread per day: limit / 15 × counted
                    ' days. For example, a salary of 1200, 15 days and 0.13 give 2340, which
                    ' exceeds 1950, so the result is 1950 / 15 × 14 = 1820 for 14 days.
                    mTotalNeto = mTRABAJADOR.SueldoDiario * mDIAS_PAGO * mPorcPTU
                    If mTotalNeto <= mLIMITE_EXENTO Then
                        mTotalNeto = ((.Item("01").Total + .Item("02P").Total + .Item("20").Total) * mPorcPTU)
                    Else
                        mTotalNeto = (mLIMITE_EXENTO / 15) * mDIAS
                    End If
                    ' The overtime share is "05" × percentage. When it exceeds the limit, it is
                    ' rescaled to the per-day limit times the overtime expressed in salary days:
                    ' "05" / SueldoDiario.
                    If .Item("05").Total >= 0 Then
                        mAportaTiempoExt = (.Item("05").Total * mPorcPTU)

                        If mAportaTiempoExt > mLIMITE_EXENTO Then

                            mAportaTiempoExt = mLIMITE_EXENTO / mDIAS_PAGO * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                        End If
                    End If
                    ' Concept "14" adds its own percentage share, and that share is not checked
                    ' against any limit.
                    If .Item("14").Total <> 0 Then
                        mAportaSalarios = .Item("14").Total * mPorcPTU
                    End If
                    mTotalNeto += mAportaTiempoExt
                    mTotalNeto += mAportaSalarios
                End If
                ' The same net amount is written to several concepts, including when it came from
                ' captured values. Only "EXEN" accumulates; the other targets are overwritten.
                .Item("42").Total = mTotalNeto
                .Item("54A").Total = mTotalNeto
                .Item("54").Total = mTotalNeto
                .Item("EX42").Total = mTotalNeto
                .Item("EXEN").Total += .Item("EX42").Total
                .Item("42").Exento = mTotalNeto
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function ' p_42_FONDO_AHORRO_
    ''' <summary>
    ''' Works directly on concept "42A". When captured, it uses the first nonzero of Cap1, Cap2 and
    ''' Cap3, or 0 if all are zero. When not captured, the prior Total is kept. Both Exento and
    ''' Gravado are forced to 0, and no accumulator is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro( _
       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function ' p_42A_InteresesFondoAhorro
    ''' <summary>
    ''' Same capture rule and zeroed Exento and Gravado as p_42A_InteresesFondoAhorro, applied to
    ''' concept "42B".
    ''' </summary>
    Public Function p_42B_InteresesFondoAhorro( _
      ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42B_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function ' p_42B_InteresesFondoAhorro

End Class
