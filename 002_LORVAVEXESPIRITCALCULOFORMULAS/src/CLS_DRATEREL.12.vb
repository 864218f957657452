' Payroll formulas that each work out one or more concept totals for a worker in a pay period.
' Every formula takes the worker, the period and the shared CLS_COLLECTION_CONCEPTOS, reads and
' writes Item(key).Total by concept code, and swallows any exception after showing it in a message
' box. Many formulas depend on totals that others have already written. The net-pay formulas read
' PERC and DEDU, EXDED and EXNDE split EXEN, and the SAR provision subtracts the DAUS that
' c_NO_CALCULADO_INCAPACITADO fills, so the caller must run the producers first in each pass. The
' vacation provisions look up days and premium percentage in dbTIPOSINTEGRACION by worker type and
' seniority year, and shared settings come from gPARAMS02.
Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO


    ' -----------------------------------------------------------------
    ' Formula desarrollada 11/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO

            ' Month length comes from the period's start date, so a period starting in January
            ' gives 31 even if it ends in February.
            Dim dias_mes As Integer = DateTime.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))

            Dim dia_adicional As Integer = 0

            ' The extra day applies only when all five conditions hold: a 31-day month, a category
            ' starting with "Q", a month-closing period, a worker type starting with "C" and
            ' PagoConfianza on. VB's And does not short-circuit, so every operand is evaluated
            ' even after one is false.
            If dias_mes = 31 And Mid(periodo.Categoria, 1, 1) = "Q" And periodo.IsMesFin And Mid(trabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                dia_adicional = 1
            End If

            ' Seniority counts full anniversaries reached by the period end, not calendar-year
            ' boundaries. An entry on Dec 31 and a period ending Jan 1 gives 0, so antiguedad is 1.
            Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dias_vacaciones As Integer
            Dim dias_disfrutables As Double = 0
            ' The filter compares both columns as quoted text, with the trimmed worker type as the
            ' key. When no row matches, the provision stays at 0.
            Dim rs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(antiguedad) & "'")
            If rs.Length > 0 Then
                dias_vacaciones = CInt(rs(0)("dias_vacaciones"))
                ' The / operator gives floating-point division, so 12/365 is not truncated. With
                ' 12 days, DNOM 15, DPEND 0, the extra day and a daily salary of 300, the result
                ' is 12/365 × 16 × 300 ≈ 157.81.
                dias_disfrutables = ((dias_vacaciones / 365) * (c.Item("DNOM").Total + c.Item("DPEND").Total + dia_adicional)) * mTRABAJADOR.SueldoDiario
            End If


            ' PVAC is written even when the lookup found nothing, which resets it to 0. If an
            ' exception happens earlier, PVAC keeps its previous value.
            c.Item("PVAC").Total = dias_disfrutables

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 11/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO

            ' DateDiff by year counts calendar-year boundaries crossed, not full anniversaries. An
            ' entry on Dec 31 and a period ending Jan 1 give 1, so antiguedad is 2 for this
            ' lookup.
            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            Dim dias_vacaciones As Integer
            Dim prima_vacacional As Double
            Dim dias_disfrutables As Double = 0
            Dim rs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(antiguedad) & "'")
            If rs.Length > 0 Then
                dias_vacaciones = CInt(rs(0)("dias_vacaciones"))
                ' porcentaje_prima is a percentage and is divided by 100 below.
                prima_vacacional = CDbl(rs(0)("porcentaje_prima"))
                ' With no extra day here: 12 days, DNOM 15, DPEND 0, salary 300 and a 25 percent
                ' premium give 12/365 × 15 × 300 × 0.25 ≈ 36.99.
                dias_disfrutables = ((dias_vacaciones / 365) * (c.Item("DNOM").Total + c.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (prima_vacacional / 100)
            End If


            ' As with PVAC, a missing table row writes 0 rather than leaving the old value.
            c.Item("PROPV").Total = dias_disfrutables

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 11/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' *******************************************************************************************
        '  Desarrollada 29/02/2008
        ' *******************************************************************************************
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO

            Dim dias_mes As Integer = DateTime.DaysInMonth(Year(periodo.FechaInicial), Month(periodo.FechaInicial))

            Dim dia_adicional As Integer = 0

            If dias_mes = 31 And Mid(periodo.Categoria, 1, 1) = "Q" And periodo.IsMesFin And Mid(trabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                dia_adicional = 1
            End If

            ' CInt rounds a fractional absence total to the nearest integer, with halves going to
            ' the even number. DAUS must already hold the worker's absences, as set by
            ' c_NO_CALCULADO_INCAPACITADO.
            Dim dias_ausentismo As Integer = CInt(c.Item("DAUS").Total)

            ' The integrated salary is applied to the days actually worked at 2 percent. For
            ' example, 400 × (15 + 1 − 2) × 0.02 = 112. Absences above the period days make the
            ' result negative.
            Dim dias_sar As Double = (mTRABAJADOR.SueldoIntegrado * (periodo.Dias + dia_adicional - dias_ausentismo)) * 0.02

            c.Item("SAR").Total = dias_sar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function


    ' -----------------------------------------------------------------
    ' Formula desarrollada 24/06/2009
    ' -----------------------------------------------------------------
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '*********************************************************************************************
        ' Desarrollada el 24/06/2009 
        '*********************************************************************************************
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS
            With mTRABAJADOR
                ' AYDE is set to 210 only for an active SAB worker in company 003, branch 043. In
                ' every other case AYDE is not touched, so it keeps any value it already had.
                If .Activo Then
                    If .TipoTrabajador.Trim() = "SAB" Then
                        If .ClaveCompania.Trim() = "003" And .ClaveSucursal.Trim() = "043" Then
                            c.Item("AYDE").Total = 210
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 09/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO
            ' Both accumulators are zeroed first so that running the formula again in the same
            ' pass recomputes the sums instead of adding onto them.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            
            For Each c In mCONCEPTOS
                ' Only perception concepts flagged Totaliza add to PERC. For example, perceptions
                ' of 3000 and 500 with the flag, plus 200 without it, give PERC 3500.
                If c.TipoConcepto.Trim() = "P" And c.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += c.Total
                End If

                ' NOGR gathers every AJUSTE-class perception whatever its Totaliza flag, so one
                ' concept can count in both PERC and NOGR.
                If c.TipoConcepto.Trim() = "P" And c.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += c.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 09/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO
            ' DEDU is reset before summing for the same reason as PERC. Only deduction concepts
            ' ("D") flagged Totaliza add to it.
            mCONCEPTOS.Item("DEDU").Total = 0

            For Each c In mCONCEPTOS
                If c.TipoConcepto.Trim() = "D" And c.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += c.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    ' -----------------------------------------------------------------
    ' Formula desarrollada 10/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS
            ' neto depends on c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ having run earlier in
            ' the same pass. Otherwise it uses stale totals.
            Dim neto As Double = (c.Item("PERC").Total - c.Item("DEDU").Total)

            ' All three payment concepts are cleared so that only the one matching TipoPago
            ' carries the net. An unrecognised or blank TipoPago leaves all three at 0.
            c.Item("CHEQ").Total = 0
            c.Item("TOTA").Total = 0
            c.Item("TARJ").Total = 0

            ' UCase makes the payment-type comparison case-insensitive, so "Tarjeta" and "TARJETA"
            ' match alike.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                c.Item("TARJ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                c.Item("CHEQ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                c.Item("TOTA").Total = neto
            End If


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 09/04/2010, revisada para su correcto uso.
    ' Se agrego el Sobre giro para evitar perdida de recursos por parte de la empresa cuando el trabajador rebasa el limite
    ' permitido, se creo el concepto sobre giro y genera este concepto cuando la nomina es negativa
    ' -----------------------------------------------------------------
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            ' **************************************************************************************************************
            ' **************************************************************************************************************
            c = mCONCEPTOS
            With mTRABAJADOR
                ' Inside the inner With, leading-dot members refer to mPERIODO, so
                ' .SecuenciaActual and .Clave below are the period's. The worker's key is
                ' therefore written out in full.
                With mPERIODO
                    Dim neto As Double = (c.Item("PERC").Total - c.Item("DEDU").Total)
                    Dim clave_concepto As Integer
                    Dim val_neg As Double
                    ' The overdraft step runs only when some deduction exists. When DEDU is 0,
                    ' SGIRO keeps whatever value it already had.
                    If c.Item("DEDU").Total <> 0 Then

                        ' Aqui deberia de utilizar el modulo que genera de nuevo el concepto
                        ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        clave_concepto = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim(), .SecuenciaActual, neto, .Clave.Trim())

                        ' A negative net is stored as a positive overdraft. For example, PERC 1000
                        ' and DEDU 1150 give neto −150 and SGIRO 150.
                        If neto < 0 Then
                            val_neg = (neto * -1)
                            c.Item("SGIRO").Total = val_neg
                        Else
                            c.Item("SGIRO").Total = 0
                        End If

                    End If


                    c.Item("CHEQ").Total = 0
                    c.Item("TOTA").Total = 0
                    c.Item("TARJ").Total = 0

                    ' The payment concept still receives the raw neto, negative values included,
                    ' as in c_CHEQ_NOMINA_ELECTRONICA_.
                    If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                        c.Item("TARJ").Total = neto
                    ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                        c.Item("CHEQ").Total = neto
                    ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                        c.Item("TOTA").Total = neto
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 09/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            ' CHEQ1 is computed only for card or cheque payment. For cash workers it is not reset,
            ' so it keeps any earlier value.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                c = mCONCEPTOS
                ' Concepts 51, 59, 65 and REDO are subtracted from total perceptions. For example,
                ' PERC 5000 minus (200 + 100 + 50 + 0.5) gives 4649.5.
                c.Item("CHEQ1").Total = c.Item("PERC").Total - (c.Item("51").Total + c.Item("59").Total + c.Item("65").Total + c.Item("REDO").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 09/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            ' TOTA is written only for cash payment, as perceptions minus deductions. For other
            ' payment types it is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                c = mCONCEPTOS
                c.Item("TOTA").Total = c.Item("PERC").Total - c.Item("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function


    ' -----------------------------------------------------------------
    ' Formula desarrollada 05/10/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO
            ' The local total is written once after the loop, so EXEN is replaced on each run
            ' rather than accumulated.
            Dim total As Double = 0

            For Each c In mCONCEPTOS
                ' Exempt amounts are taken from every perception with a non-zero total, plus
                ' concept 49 whatever its type or total. For example, perceptions exempting 100
                ' and 50 plus concept 49 exempting 30 give EXEN 180.
                If (c.TipoConcepto.Trim() = "P" And c.Total <> 0) Or (c.Clave.Trim() = "49") Then
                    total += c.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = total
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 09/09/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            c = mCONCEPTOS
            ' FactorSubcidio is a percentage of EXEN treated as deductible, and the rest is
            ' non-deductible. With 60 and EXEN 1000, EXDED is 600 and EXNDE is 400. When the
            ' factor is 0, both concepts are left untouched.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim factor As Double = gPARAMS02.FactorSubcidio / 100
                Dim exento_deducible As Double = c.Item("EXEN").Total * factor
                Dim exento_no_deducible As Double = c.Item("EXEN").Total - exento_deducible

                c.Item("EXDED").Total = exento_deducible
                c.Item("EXNDE").Total = exento_no_deducible

            End If


        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 05/10/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Dim c1 As CLS_CONCEPTO

        Try
            Dim total As Double = 0
            Dim total2 As Double = 0
            Dim total3 As Double = 0

            For Each c1 In mCONCEPTOS

                With c1
                    ' Each concept's Reglamento code sends its taxable amount to one of three
                    ' buckets: 80 to PGR1, 86 to PGR2 and 79 to PGR3. Concepts with any other code
                    ' add nothing.
                    Select Case .Reglamento
                        Case 80
                            total += .Gravado
                        Case 86
                            total2 += .Gravado
                        Case 79
                            total3 += .Gravado
                    End Select
                End With
            Next

            ' All three buckets are assigned even when they are zero, so each run fully replaces
            ' the previous values.
            mCONCEPTOS.Item("PGR1").Total = total
            mCONCEPTOS.Item("PGR2").Total = total2
            mCONCEPTOS.Item("PGR3").Total = total3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 18/12/2009, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try

            Dim cc As CLS_CONCEPTO
            Dim clave As String
            ' The three accumulators are reset before the loop so that repeated runs do not add up
            ' across passes.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each cc In mCONCEPTOS

                ' The list is wrapped in commas and searched for ",key,", so only a whole entry of
                ' Conceptos2pSn such as "01,02" matches, the last one included.
                clave = (cc.Clave.Trim() + ",")
                ' InStr returns the match position, or 0 when the key is absent. Combining it with
                ' And and a Boolean True (−1) keeps that position, so the If is true only when the
                ' key is listed and the concept is a non-zero, totalising perception.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & clave) And (cc.TipoConcepto.Trim() = "P") And (cc.Total <> 0) And (cc.Totaliza) Then
                    ' 2%SN accumulates each qualifying total times the factor from
                    ' _2PorcientoSobreNomina, while B2%N keeps the untaxed base. With a factor of
                    ' 0.025, a total of 1000 adds 25 and 1000 respectively.
                    mCONCEPTOS.Item("2%SN").Total += cc.Total * gPARAMS02._2PorcientoSobreNomina()
                    mCONCEPTOS.Item("B2%N").Total += cc.Total
                End If
                ' BIETU takes any concept listed whole in ConceptosIETU, regardless of its type,
                ' Totaliza or a zero total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU(), " ", "") & ",", "," & cc.Clave.Trim() & ",") <> 0 Then
                    mCONCEPTOS.Item("BIETU").Total += cc.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 16/04/2010, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The day counts are copied straight from the worker record. DAUS is later read by
            ' c_SAR_PROVISION_SAR_ to reduce the days it provides for.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque workers get CHEQ cleared. Any other TipoPago, including blank,
            ' clears TOTA instead, and TARJ is not touched in either case.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 06/12/2010, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c As CLS_COLLECTION_CONCEPTOS
        Try
            With mTRABAJADOR
            End With

            With mPERIODO
            End With

            c = mCONCEPTOS
            Dim dias_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim dolares As Double = c.Item("50").Total
            Dim semidolares As Double

            ' The whole conversion runs only when concept 01A has an amount in at least one of its
            ' three capture slots. Otherwise none of 01A, 61 or 50 is changed.
            If (c.Item("01A").Cap1 <> 0) Or (c.Item("01A").Cap2 <> 0) Or (c.Item("01A").Cap3 <> 0) Then

                ' Cap1 is converted with TipoCambio: 100 at 20 gives 2000, and semidolares is
                ' 1000. Cap2 or Cap3 is taken directly as the total.
                If c.Item("01A").Cap1 <> 0 Then
                    c.Item("01A").Total = c.Item("01A").Cap1 * gPARAMS02.TipoCambio
                ElseIf c.Item("01A").Cap2 <> 0 Then
                    c.Item("01A").Total = c.Item("01A").Cap2
                ElseIf c.Item("01A").Cap3 <> 0 Then
                    c.Item("01A").Total = c.Item("01A").Cap3
                End If
                ' semidolares is half of the final 01A total, whichever capture slot it came from.
                semidolares = c.Item("01A").Total / 2

                ' Concept 61 takes its own captured value first, in the same Cap1, Cap2, Cap3
                ' order. Only when none is set is it derived from the converted amount.
                If c.Item("61").Cap1 <> 0 Then
                    c.Item("61").Total = c.Item("61").Cap1
                ElseIf c.Item("61").Cap2 <> 0 Then
                    c.Item("61").Total = c.Item("61").Cap2
                ElseIf c.Item("61").Cap3 <> 0 Then
                    c.Item("61").Total = c.Item("61").Cap3
                Else
                    ' For example, semidolares 1000 and 65A 150 give 61 = 850.
                    c.Item("61").Total = semidolares - c.Item("65A").Total
                    ' Storing the derived value as Cap1 and marking it captured with an incidence
                    ' freezes it. Later runs take the Cap1 branch and keep 850 even if 01A or 65A
                    ' change.
                    c.Item("61").Cap1 = c.Item("61").Total
                    c.Item("61").Capturado = True
                    c.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If c.Item("50").Cap1 <> 0 Then
                    ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ from it into
                    ' Total.
                    c.Item("50").Total = c.Item("50").Cap1 - c.Item("CHEQ").Total
                    c.Item("50").Capturado = True
                    c.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf c.Item("50").Cap2 <> 0 Then
                    ' Cap2 and Cap3 are taken as the final amount, without subtracting CHEQ and
                    ' without recording an incidence.
                    c.Item("50").Total = c.Item("50").Cap2
                ElseIf c.Item("50").Cap3 <> 0 Then
                    c.Item("50").Total = c.Item("50").Cap3
                Else
                    ' With 61 at 850 and CHEQ at 300, 50 becomes 550 and Cap1 keeps the 850. It is
                    ' then recorded as captured, so later runs take the branch above.
                    c.Item("50").Cap1 = c.Item("61").Total
                    c.Item("50").Total = c.Item("50").Cap1 - c.Item("CHEQ").Total
                    c.Item("50").Capturado = True
                    c.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    ' -----------------------------------------------------------------
    ' Formula desarrollada 08/02/2010, revisada para su correcto uso.
    ' -----------------------------------------------------------------
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c As CLS_CONCEPTO
            For Each c In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU(), c.Clave.Trim()) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

End Class
