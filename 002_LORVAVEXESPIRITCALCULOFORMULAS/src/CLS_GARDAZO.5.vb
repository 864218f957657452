' Computes payroll deduction concepts for one worker and period by writing the Total (for some
' concepts also Saldo, Exento or Gravado) of entries in a concept collection keyed by code. Most
' functions follow one pattern: when the concept is marked Capturado, the captured amounts Cap1,
' Cap2 and Cap3 are tried in that order and the first non-zero one wins; otherwise a rule derives
' the amount from the worker type, the period, balances, gPARAMS02 parameters or other concepts.
' Some rules read totals of PERC, DPEND, DVIG, DVAC or 60, so those must be computed earlier in
' the same pass. Errors are shown in a message box instead of being raised.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Minetra.AccesoLogica.SQL
Imports System.Windows

Partial Public Class CLS_GARDAZO

#Region "LISTA DE CONCEPTOS"

    ''' <summary>
    ''' Sets concept 57 from the captured amounts or, when it is not captured, from matching balance
    ''' rows. Like every function here it has no Return, so callers get Nothing and must read the
    ''' result from mCONCEPTOS.
    ''' </summary>
    Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                ' Captured path: the first non-zero of Cap1, Cap2, Cap3 wins. If all three are
                ' zero, the Total is left as it was and is not reset.
                If .Item("57").Capturado Then

                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If

                Else

                    ' Reset before accumulating, because the balance loop adds with += and would
                    ' otherwise stack onto a Total left by an earlier run.
                    .Item("57").Total = 0

                    'ASIGNA SALDO si existe el concepto entre los saldos
                    If mSALDOS IsNot Nothing Then
                        ' Each balance row whose ClaveConcepto is 57 adds one installment. With
                        ' several matching rows the Totals add up, while Saldo keeps only the last
                        ' row's remainder.
                        Const CODE = "57"
                        Dim SALDO As Double
                        Dim Xsaldo As CLS_SALDOS
                        For Each Xsaldo In mSALDOS
                            If Xsaldo.ClaveConcepto = CODE Then
                                ' SALDO is what would remain after this period's discount.
                                ' Example: Saldo 500 and Descuento 200 give 300, so Total gains
                                ' 200 and Saldo becomes 300. Saldo 150 and Descuento 200 give -50,
                                ' so only the 150 left is charged and Saldo becomes 0. When SALDO
                                ' is exactly 0, the whole balance is charged, which equals the
                                ' discount.
                                SALDO = Xsaldo.Saldo - Xsaldo.Descuento
                                ' IIf evaluates both Descuento and Saldo and returns Object, so
                                ' the addition is resolved at run time.
                                .Item(CODE).Total += IIf(SALDO > 0, Xsaldo.Descuento, Xsaldo.Saldo)
                                .Item(CODE).Saldo = IIf(SALDO > 0, SALDO, 0)
                            End If
                        Next
                    End If

                End If

            End With
        Catch ex As Exception
            ' Any failure only shows this message with the function name; whatever Total or Saldo
            ' was written before the failure stays in the collection.
            System.Windows.Forms.MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues for concept 58. Overridable, so a derived calculator can replace this rule.
    ''' </summary>
    Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Captured: Cap1 or zero. Cap2 and Cap3 are ignored here.
                If .Item("58").Capturado Then

                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If

                Else

                    ' Not captured: charged only when the PERC total is positive and the trimmed
                    ' TipoTrabajador is SA or SB, at the flat CuotaSindicalMonto. In every other
                    ' case the existing Total is kept, not zeroed. PERC must therefore be computed
                    ' before this runs.
                    If mCONCEPTOS("PERC").Total > 0 Then
                        ' Or evaluates both sides, so a Nothing TipoTrabajador throws on Trim and
                        ' ends in the catch below.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union enrollment fee for concept 58A. When it is not captured, it is charged at the flat
    ''' InscripcionSindical amount, and only under the entry conditions tested below.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim xManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' *******************************************************
                ' Unicamente en el mes se aplica total
                ' .- Si se captura manual
                ' .- Si es de alta en el mes
                ' *******************************************************

                If .Item("58A").Capturado Then

                    ' Captured: Cap1 or zero.
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If

                Else

                    ' And binds tighter than Or, so the last group reads (FechaUltimoMov within
                    ' FechaInicial..FechaFinal, inclusive) Or (DPEND above zero). AndAlso only
                    ' guards ToUpper against a Nothing UltimoMovimiento. Example: in a period from
                    ' day 1 to 15, a last movement A on day 10 for type SA gets the fee. A last
                    ' movement A dated before the period with DPEND 0 keeps the Total as it was.
                    If mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dining-room deduction for concept 59, charged at 20% of the SalarioMinimoDf parameter per
    ''' day.
    ''' </summary>
    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DIAS As Double
            With mCONCEPTOS
                ' Days charged: when concept 50 is captured, DiasTrabajados minus the vacation
                ' days in DVAC; otherwise the DVIG total.
                If .Item("50").Capturado Then
                    DIAS = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                Else
                    DIAS = .Item("DVIG").Total
                End If
                ' Runs before the capture check, so it is called even when 59 is captured. If it
                ' throws, the catch ends the calculation before any Total is set.
                Dim faltas As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                Dim faltaspchas As Double = faltas * 0.1666
                Dim SDMINDF As Double = gPARAMS02.SalarioMinimoDf
                Dim USMIN As Double = SDMINDF * 0.2 ' USO SALARIO MINIMO
                ' Threshold on the daily salary. Example: SalarioMinimoDf 100 gives USMIN 20 and
                ' XDIAS 20 / 8.33 * 100, about 240.10, so only workers earning more than that per
                ' day are charged.
                Dim XDIAS As Double = USMIN / 8.33 * 100 ' PROPORCIONALMENTE 100 PESOS CADA SEMANA DE FALTAS

                ' Captured: Cap1 or zero.
                If .Item("59").Capturado Then

                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If

                ElseIf mTRABAJADOR.SueldoDiario > XDIAS AndAlso gPARAMS02.DescuentoComedor Then

                    ' Pending days in DPEND are added to the days charged. Example: DIAS 6, DPEND
                    ' 1 and USMIN 20 give a Total of 140. When the salary is at or below XDIAS, or
                    ' DescuentoComedor is off, the Total keeps its previous value.
                    Dim DD = DIAS + .Item("DPEND").Total
                    .Item("59").Total = USMIN * DD

                End If

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union life insurance for concept 60. Overridable, so a derived calculator can change the
    ''' rule.
    ''' </summary>
    Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Captured: the first non-zero of Cap1 to Cap3. If all are zero, the Total is left
                ' untouched.
                If .Item("60").Capturado Then

                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If

                Else

                    ' Not captured: zeroed first, so that only the branches below can charge the
                    ' flat SeguroVidaSindicato.
                    .Item("60").Total = 0

                    ' *******************************************************
                    ' Unicamente en el mes se aplica total
                    ' .- Si el trabajador es de nuevo ingreso
                    ' .- Si ya estaba activo durante todo el mes
                    ' *******************************************************

                    If mTRABAJADOR.AltaEnPeriodo Then
                        ' Workers with AltaEnPeriodo are charged in the period they enter,
                        ' provided PERC is positive and the type is SA or SB.
                        If mCONCEPTOS("PERC").Total > 0 Then
                            If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    Else
                        ' Other workers are charged only in periods where IsMesInicio is true,
                        ' under the same PERC and type conditions.
                        If mPERIODO.IsMesInicio Then
                            If mCONCEPTOS("PERC").Total > 0 Then
                                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                    .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                                End If
                            End If
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60A mirrors concept 60 unless it is captured.
    ''' </summary>
    Overridable Function d_60A_SEG_VIDA_CROC_EMP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Captured: the first non-zero of Cap1 to Cap3. If all are zero, the Total is left
                ' untouched.
                If .Item("60A").Capturado Then

                    If .Item("60A").Cap1 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    ElseIf .Item("60A").Cap2 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap2
                    ElseIf .Item("60A").Cap3 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap3
                    End If

                Else
                    ' Copies 60's Total as it stands at this moment. d_60_SEG_VIDA_CROC_ must
                    ' therefore run first in the same pass, or 60A takes a stale or zero value.
                    .Item("60A").Total = .Item("60").Total
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_60A_SEG_VIDA_CROC_EMP_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund concept 64 is set only from capture: Cap1, or zero. When it is not captured,
    ''' the Total stays as the caller left it, and neither mSALDOS nor mANUALES affects the result.
    ''' </summary>
    Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                 , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("64").Capturado Then

                If mCONCEPTOS.Item("64").Cap1 <> 0 Then
                    mCONCEPTOS.Item("64").Total = mCONCEPTOS.Item("64").Cap1
                Else
                    mCONCEPTOS.Item("64").Total = 0
                End If

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 64A works the same way: when captured it takes Cap1 or zero; otherwise the Total is
    ''' left as found.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("64A").Capturado Then

                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    Function d_65_DescuentoGafete(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' With targets the concept object itself, so each unqualified member below refers to
            ' concept 65.
            With mCONCEPTOS.Item("65")

                ' Captured: the first non-zero of Cap1, Cap2, Cap3, or zero if all three are zero.
                ' When not captured, the Total is left as found.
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

                Else

                End If

                ' Exento and Gravado are cleared on every run that reaches this point, whether or
                ' not the concept is captured, so no exempt or taxable split survives this
                ' function.
                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65_DescuentoGafete : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65A follows the same pattern as d_65_DescuentoGafete, including clearing Exento and
    ''' Gravado. d_65F_TARJETA_SALUD_ writes a different code, 65F.
    ''' </summary>
    Function d_65A_TarjetaSalud(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS.Item("65A")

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

                Else

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            ' The message reads d_65_TarjetaSalud rather than this function's exact name, so
            ' search for that text when tracing an error back here.
            System.Windows.Forms.MessageBox.Show("d_65_TarjetaSalud : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65B uses the same pattern: captured amounts in order, then Exento and Gravado
    ''' cleared.
    ''' </summary>
    Function d_65B_AnticipoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS.Item("65B")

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

                Else

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65B_AnticipoNomina : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 66, the same code that d_66_FUNCIONARIOS_Y_EMPLEADO_ writes below, so
    ''' whichever runs later decides the Total. Only this one clears Exento and Gravado.
    ''' </summary>
    Function d_66_Responsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS.Item("66")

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

                Else

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_66_Responsabilidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 66A, which d_66A_CURSO_INGLES_ also writes; the later call decides the Total.
    ''' </summary>
    Function d_66A_Uniformes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS.Item("66A")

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

                Else

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_66A_Uniformes : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No Capturado check here: whenever any captured amount is set, the first non-zero of Cap1 to
    ''' Cap3 becomes the Total. If all are zero, the Total is left unchanged. The same holds for
    ''' 65E, 65F, 65G, 65H, 66A, 66B and 66C below.
    ''' </summary>
    Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only pattern as 65D, for code 65E.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes code 65F, which is separate from the 65A written by d_65A_TarjetaSalud.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes code 65G, which is separate from the 66A written by d_66A_Uniformes.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Code 65H follows the same capture-only pattern.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65I is set only when captured, to Cap1 or zero. mSALDOS is not read, so balances do
    ''' not drive this amount.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65I").Capturado Then

                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65J follows the same rule as 65I.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("65J").Capturado Then

                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Second writer of concept 66. When captured it takes Cap1 or zero; otherwise the Total is
    ''' left as found. Unlike d_66_Responsabilidad, it ignores Cap2 and Cap3 and leaves Exento and
    ''' Gravado alone.
    ''' </summary>
    Function d_66_FUNCIONARIOS_Y_EMPLEADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("66").Capturado Then

                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                Else
                    mCONCEPTOS.Item("66").Total = 0
                End If

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Second writer of 66A, with no Capturado check. A non-zero Cap overwrites whatever
    ''' d_66A_Uniformes set, while all-zero captures leave that value in place.
    ''' </summary>
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Code 66B follows the same capture-only pattern.
    ''' </summary>
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Code 66C follows the capture-only pattern. Any exception is shown with this function's name,
    ''' and the Total keeps its prior value.
    ''' </summary>
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function


#End Region

End Class
