' Each method computes one payroll concept inside the shared concept collection, looked up by its
' key, and writes that concept's Total, Exento and Gravado. A captured amount (Capturado with
' Cap1, Cap2 or Cap3) takes priority over any formula. Several methods also add an amount to the
' PGR1 or PGR2 totals with +=, so each method must run once per calculation; a second call adds
' the amount again. Day counts such as DNOM, DVIG, DAUS, DIAST and DPEND must already be filled
' before these methods read them. Every exception is caught and shown in a message box, and then
' the calculation continues.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO
                ' Total is reset first, so when nothing is captured the concept contributes zero
                ' to PGR1 and its exempt and taxed parts.
                .Item("27E").Total = 0

                If .Item("27E").Capturado = True Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                ' The full amount is added to the PGR1 total, and Exento is set to zero, so the
                ' whole amount is taxed.
                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function


    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO
                ' This follows the same pattern as 27E: reset Total, take Cap1 when captured, add
                ' the amount to PGR1, and tax all of it.
                .Item("28").Total = 0

                If .Item("28").Capturado = True Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function


    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO
                ' Concept 29 is also written by p_29_OTRAS_PERCEPCIONES_; if both methods run,
                ' PGR1 receives the 29 amount twice.
                .Item("29").Total = 0

                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function


    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO
                ' This follows the same reset, capture and PGR1 pattern, with no exempt portion.
                .Item("29B").Total = 0

                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function


    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The first non-zero capture slot wins, checked in the order Cap1, Cap2, Cap3. The
                ' Capturado flag is not checked, and Total is not reset. If all three slots are
                ' zero, Total keeps the value it had on entry, and that value is still added to
                ' PGR1.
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
        Catch ex As System.Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            ' When the concept is captured, Cap1 is read as a day count times SueldoDiario, and
            ' Cap2 is read as a direct amount. When it is not captured, Cap1 is still used as
            ' days.
            If mCONCEPTOS.Item("30").Capturado = True Then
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

            ' The exemption left for the year is 30 times SalarioMinimoZona, minus the EX30
            ' already accumulated in the annual collection. The string comparison treats equal
            ' values as fully used, which gives zero.
            Dim Res As Double = gPARAMS02.SalarioMinimoZona * 30
            If CStr(Res) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                Res = 0
            Else
                Res -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' A remaining limit of zero or less is raised to 0.01, so at most one cent of this
            ' payment is exempt once the annual limit is used up.
            Res = IIf(Res <= 0, 0.01, Res)
            'Exento Anual
            If mCONCEPTOS.Item("30").Total > Res Then
                mCONCEPTOS.Item("EX30").Total = Res
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = Res
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' When Total fits within the remaining limit, all of it is exempt and PGR2 gains
                ' nothing.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As System.Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function


    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc
                T = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO
                PERIODO = mPERIODO


                Dim MaximoUMA As Double
                ' Tot is the exemption ceiling for this payment, 30 times SalarioMinimoZona.
                ' Unlike p_30_AGUINALDO_, amounts exempted earlier in the year are not subtracted,
                ' and nothing is added to PGR1 or PGR2.
                MaximoUMA = gPARAMS02.SalarioMinimoZona
                Dim Tot As Double
                Tot = MaximoUMA * 30


                ' DiasMes is the length of the month in which the period starts. Only a 31-day
                ' month can trigger the extra day below.
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))


                If .Item("30").Capturado = True Then
                    ' A captured Cap1 is taken as the amount itself here, not as days. An amount
                    ' equal to Tot falls to the Else branch, which still gives Exento = Tot and
                    ' Gravado = 0.
                    .Item("30").Total = .Item("30").Cap1
                    If Tot > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Tot
                        .Item("30").Gravado = .Item("30").Total - Tot
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim DiasEx As Double = 0
                    Dim DiasExtra As Integer = 0
                    ' One extra day is paid only when all of these hold: the month has 31 days,
                    ' the period category starts with "Q", the period ends the month, the worker
                    ' type starts with "C", and PagoConfianza is set.
                    If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        DiasExtra = 1
                    End If
                    ' Completed years plus one: hired in December with the period ending the next
                    ' January gives 0 + 1 = 1.
                    Dim Anios As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' The worker type is escaped by doubling its single quotes, because
                    ' DataTable.Select parses the filter as an expression. The row is matched on
                    ' worker type and on the years value as a string.
                    Dim Ds() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Anios & "'")

                    ' When no row matches, DiasEx stays 0, so Total, Exento and EX30 all come out
                    ' as zero.
                    If Ds.Length > 0 Then
                        Dim Dias As Integer = Ds(0).Item("dias_aguinaldo")
                        DiasEx = Dias / 365
                    End If

                    ' Cap1 is overwritten with the daily factor. A later run therefore sees that
                    ' factor, not a captured value, although the Capturado flag decides which
                    ' branch runs.
                    .Item("30").Cap1 = DiasEx
                    ' Example: dias_aguinaldo 15 gives 15/365 ≈ 0.0411. With DNOM 15, DPEND 0, one
                    ' extra day and SueldoDiario 500, Total ≈ 0.0411 × 16 × 500 ≈ 328.77.
                    .Item("30").Total = DiasEx * (.Item("DNOM").Total + .Item("DPEND").Total + DiasExtra) * T.SueldoDiario

                    If Tot > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Tot
                        .Item("30").Gravado = .Item("30").Total - Tot
                    End If
                    ' EX30 always mirrors the exempt part of concept 30 computed in this call.
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function


    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    ' In the innermost With block, every .Item refers to the concept collection,
                    ' not to the worker or the period.
                    With mCONCEPTOS
                        Dim SM As Double

                        ' If the concept is not captured, Total is left as it was on entry. If it
                        ' is captured, the first non-zero slot wins, and all-zero slots give 0.
                        If .Item("31").Capturado = True Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                        ' The exempt ceiling is 15 times the minimum wage returned by
                        ' GetSalarioMinimo_ for this worker and period.
                        SM = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        'Exento
                        If .Item("31").Total > SM Then
                            .Item("EX31").Total = SM
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = SM
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function


    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Total is not reset. Without a capture, the value present on entry is added to
                ' PGR1 and taxed in full.
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As System.Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function


    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' With a capture, Cap1 wins over Cap2, and both zero gives 0. Without a capture,
                ' Total keeps its entry value.
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' This concept is added to PGR2, not PGR1, and has no exempt part.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function


    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim SUELDOMINIMO As Double = gPARAMS02.SalarioMinimoDf
                Dim UMA As Double = gPARAMS02.SalarioMinimoZona

                Dim DNOM As Double
                DNOM = mCONCEPTOS.Item("DNOM").Total
                Dim Tot As Double
                ' Tot caps the computed bonus at SalarioMinimoDf times DNOM. A captured amount
                ' skips this cap.
                Tot = SUELDOMINIMO * DNOM
                With mCONCEPTOS.Item("40")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Workers whose CategoriaFactor is "C" use the per-day factor Cp first and
                        ' then the fixed amount Cc. All others use the per-day factor Sp first and
                        ' then Sc spread over 15 days. Days paid are DVIG minus DAUS.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' Example: SalarioMinimoDf 200, Cp 0.1, DVIG 15 and DAUS 2 give
                                ' 200 × 0.1 × 13 = 260. Tot is 200 × 15 = 3000, so the cap does
                                ' not apply.
                                .Total = SUELDOMINIMO * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If

                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = SUELDOMINIMO * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            End If
                        End If

                        ' If no parameter is positive, Total keeps its entry value, which is still
                        ' subject to this cap.
                        If .Total >= Tot Then
                            .Total = Tot
                        End If

                    End If
                    ' This concept is fully taxed and, unlike 40B, is not added to PGR1.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try


    End Function


    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim faltas As Double
                    If mCONCEPTOS.Item("40B").Capturado = True Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absences are DAUS minus DIAST, floored at zero, and they only matter for
                        ' the company 001 groups below.
                        faltas = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        faltas = IIf(faltas < 0, 0, faltas)
                        '300 pesos personal mantenimiento
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        '200 pesos telefonistas
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        '200 pesos recepcionista
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        ' For company 001 positions starting 188, 187 or 32, any absence cancels
                        ' the bonus.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If faltas > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If
                        '100 pesos los guardias
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End If
                    ' Whatever Total results, captured or by rule, is added to PGR1 in full and
                    ' fully taxed.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try


    End Function


    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                Dim SUELDOMINIMO As Double = gPARAMS02.SalarioMinimoDf
                Dim UMA As Double = gPARAMS02.SalarioMinimoZona
                Dim DNOM As Double
                DNOM = mCONCEPTOS.Item("DNOM").Total
                Dim Tot As Double
                ' As in p_40_PremioPuntualidad, the computed amount is capped at SalarioMinimoDf
                ' times DNOM, and captured amounts are not capped.
                Tot = SUELDOMINIMO * DNOM


                With mCONCEPTOS.Item("41")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = SUELDOMINIMO * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If

                        Else
                            ' For non-"C" workers the order is the reverse of
                            ' p_40_PremioPuntualidad: the fixed Sc spread over 15 days is tried
                            ' before the per-day factor Sp. Example: Sc 300 with 13 days paid
                            ' gives 20 × 13 = 260.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = SUELDOMINIMO * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        If .Total >= Tot Then
                            .Total = Tot
                        End If

                    End If
                    ' The result is fully taxed and is not added to PGR1.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function


End Class
