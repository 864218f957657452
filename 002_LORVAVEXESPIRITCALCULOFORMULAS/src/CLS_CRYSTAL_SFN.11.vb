' Computes payroll concepts for one worker and one period, each method writing into a shared
' concept collection keyed by a code string. Most methods follow one rule: if the concept was
' captured by hand (Capturado), its Total becomes the captured amount Cap1, and otherwise they
' leave it alone. The day-count methods instead count matching rows in global DataTables over a
' date window chosen by global parameters, cap some counts, and store the count in both Cap1 and
' Total. The rounding method reads TOTA and writes TOTA, REDO and DEDU, so it only gives a
' meaningful result once those concepts already hold their computed totals. Every method catches
' its own exceptions and shows them in a message box, so one failing concept does not stop the
' caller from running the next.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO
    ''' <summary>
    ''' Union fee for concept 77. The function declares no return type and returns nothing, so the
    ''' caller gets Nothing and the result exists only in mCONCEPTOS. Concept 77 is also written by
    ''' d_77_HrsNoLaboradas_, so whichever of the two runs later decides the final Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured value always wins. When the concept is not captured and no branch
                    ' below matches, Total keeps whatever value it already had.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Only the first two characters of the trimmed worker type are compared,
                        ' so any type that begins with "SM" qualifies. Mid returns a shorter
                        ' string rather than failing when the type has fewer than two characters.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Reads the DNOM total, so DNOM must already be computed. Example:
                                ' SueldoDiario 400 and DNOM total 7 give 400 × 0.05 × 7 = 140.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            ' This company gets a fixed amount, independent of salary or days. Any
                            ' company key other than the three tested leaves Total unchanged.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message names the method, so the user can tell which concept failed. Anything
            ' assigned before the exception stays in the collection.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The methods from here on, each with its own key, copy a captured amount and do nothing else.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' If the concept is not captured, Total is not reset, so a value left from earlier
                ' processing survives.
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The key is alphanumeric ("78A") and must match exactly the code under which the collection
    ''' stores the concept.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The key literal appears three times in each of these methods, so renaming a
                ' concept code means changing every occurrence together.
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule, for concept 81.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule, for concept 84A.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule, for concept 69. The key does not follow the numeric order of the
    ''' surrounding methods, which has no effect on the result.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the capture-only methods, this one starts by zeroing Total, so a non-captured concept
    ''' 77 ends at 0 rather than keeping an earlier value. This includes a value written by
    ''' d_77_CUOTA_SINDICAL_MUSICOS_ if that ran first.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is treated as a number of hours, paid at one eighth of the daily
                        ' salary per hour. Example: SueldoDiario 400 and Cap1 3 give (400 / 8) × 3
                        ' = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        ' A nonzero Cap2 is taken as a direct amount and replaces the hour-based
                        ' result. With Cap1 3 and Cap2 200, Total is 200. With both at zero, Total
                        ' stays 0.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concepts 90 and 91 share a name but use separate keys, so each copies only its own captured
    ''' amount.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overdraft concept. It ignores Capturado entirely: Cap1 is overwritten from the lookup on
    ''' every run, so any manual capture is replaced.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside the innermost With, .SecuenciaActual and .Clave refer to the
                        ' period. The worker's key must therefore be written out as
                        ' mTRABAJADOR.Clave to avoid taking the period's Clave.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounding applies only to workers whose trimmed, upper-cased payment type is "EFECTIVO". All
    ''' others keep their exact TOTA and get no change to REDO or DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with 0 digits uses banker's rounding by default. Example: TOTA
                    ' 1234.40 gives tota 1234 and redo 0.40. TOTA 1234.50 gives 1234, and TOTA
                    ' 1235.50 gives 1236.
                    Dim tota = Math.Round(.Item("TOTA").Total, 0)
                    Dim redo = .Item("TOTA").Total - tota
                    ' Rounding the difference to cents removes floating-point residue from the
                    ' subtraction, such as 0.4000000000000909.
                    redo = Math.Round(redo, 2)
                    .Item("REDO").Total = redo
                    .Item("TOTA").Total = tota
                    ' The cents removed from TOTA are added to DEDU, so with TOTA 1234.40 DEDU
                    ' rises by 0.40. This line reads REDO, so it must stay after REDO is assigned.
                    ' A second run finds TOTA already whole and adds 0.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Days of the year-end bonus come only from capture. The nested With blocks add nothing,
    ''' because only the innermost collection is used.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Profit-sharing days, with the same capture-only rule as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unjustified absence days. A captured value is used as is. Otherwise, and only when
    ''' gPARAMS02.PagoVigencia is "NO", the days are the count of absence rows for the worker inside
    ''' a date window. With any other PagoVigencia value, DIASF is left untouched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vALOR As Integer = 0

                        'si la fecha ultimomov es mayor a la fecha inicial

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else


                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim FechaInicial As Date
                                Dim FechaFinal As Date

                                ' When TipoCorteAusentismo is "A", the window is the period's
                                ' cut-off dates; any other value uses the period's own start and
                                ' end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaInicial = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicial = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If


                                'si la fecha de ultimo movimiento del trabajador se encuentra dentro del
                                'periodo, considerar que el trabajador entro el dia de su movimiento, 
                                'es una supersticion que sea el primer dia el que cuente como falta, mejor
                                'que sea el day one que el trabajador no faltara
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Single quotes in the worker key are doubled so the key still
                                ' forms one string literal in the DataTable filter expression. The
                                ' row type 'F' selects absences, and both date bounds are
                                ' inclusive.
                                Dim myfilter As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                                Dim result() As DataRow = gdtFALTAS.Select(myfilter)

                                ' Each matching row counts as one day, so two rows on the same
                                ' date count twice. No match gives 0.
                                vALOR = result.Length
                                ' For payroll type "1" the count is capped at 6. Example: 8
                                ' matching rows give 6, and 4 rows stay 4.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vALOR > 6 Then vALOR = 6
                                ' Cap1 is overwritten with the computed count as well as Total.
                                mCONCEPTOS.Item("DIASF").Cap1 = vALOR
                                mCONCEPTOS.Item("DIASF").Total = vALOR

                            End If


                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity leave days. Unlike the other counting methods, it has no PagoVigencia check, so it
    ''' counts whenever the concept is not captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vALOR As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = .FechaCorteInicial
                                FechaFinal = .FechaCorteFinal
                            Else
                                FechaInicial = .FechaInicial
                                FechaFinal = .FechaFinal
                            End If

                            'si la fecha de ultimo movimiento del trabajador se encuentra dentro del
                            'periodo, considerar que el trabajador entro el dia de su movimiento, 
                            'es una supersticion que sea el primer dia el que cuente como falta, mejor
                            'que sea el day one que el trabajador no faltara
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Reads rows of type 'PP' from the absences table gdtAUSENTISMOSc, not
                            ' from gdtFALTAS, and applies no cap to the count.
                            Dim myfilter As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            Dim result() As DataRow = gdtAUSENTISMOSc.Select(myfilter)

                            vALOR = result.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = vALOR
                            mCONCEPTOS.Item("DPXP").Total = vALOR


                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General-illness disability days. It uses the same capture, PagoVigencia and start-date rules
    ''' as DIASF, but takes the window type from TipoCorteIncapacidades.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vALOR As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim FechaInicial As Date
                                Dim FechaFinal As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicial = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicial = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                'si la fecha de ultimo movimiento del trabajador se encuentra dentro del
                                'periodo, considerar que el trabajador entro el dia de su movimiento, 
                                'es una supersticion que sea el primer dia el que cuente como falta, mejor
                                'que sea el day one que el trabajador no faltara
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The disability table uses its own column names, and rows must
                                ' have tipo 'I' and clasificacion 'E' to count.
                                Dim myfilter As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                Dim result() As DataRow = gdtINCAPACIDADES.Select(myfilter)

                                vALOR = result.Length

                                ' The category is tested without trimming, so a leading space
                                ' defeats the "S" test. Categories starting with "S" are capped at
                                ' 6 days.
                                If Mid(.Categoria, 1, 1) = "S" And vALOR > 6 Then vALOR = 6
                                ' Categories starting with "Q" are capped at 15 only when
                                ' CategoriaFactor is "C" and PagoConfianza is true. Example: 20
                                ' rows under those conditions give 15, but 20 rows with
                                ' PagoConfianza false stay 20.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vALOR > 15 Then vALOR = 15

                                mCONCEPTOS.Item("DINCAP").Cap1 = vALOR
                                mCONCEPTOS.Item("DINCAP").Total = vALOR
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity disability days, computed exactly like DINCAP except for the classification filter
    ''' and the target concept DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vALOR As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim FechaInicial As Date
                                Dim FechaFinal As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaInicial = .FechaCorteInicial
                                    FechaFinal = .FechaCorteFinal
                                Else
                                    FechaInicial = .FechaInicial
                                    FechaFinal = .FechaFinal
                                End If

                                'si la fecha de ultimo movimiento del trabajador se encuentra dentro del
                                'periodo, considerar que el trabajador entro el dia de su movimiento, 
                                'es una supersticion que sea el primer dia el que cuente como falta, mejor
                                'que sea el day one que el trabajador no faltara
                                If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                    FechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Classification 'M' selects maternity rows from the same
                                ' disability table.
                                Dim myfilter As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                Dim result() As DataRow = gdtINCAPACIDADES.Select(myfilter)

                                vALOR = result.Length

                                ' The same 6-day and 15-day caps as DINCAP, with the same
                                ' untrimmed category test.
                                If Mid(.Categoria, 1, 1) = "S" And vALOR > 6 Then vALOR = 6
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vALOR > 15 Then vALOR = 15

                                mCONCEPTOS.Item("DIASM").Cap1 = vALOR
                                mCONCEPTOS.Item("DIASM").Total = vALOR
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
