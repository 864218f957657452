' Computes payroll concept totals for one worker in one period, writing each result into the Total
' of a concept in the shared collection keyed by concept code. Provision functions look up days
' and premium percentages in dbTIPOSINTEGRACION by worker type and seniority. The summary
' functions read totals that other functions wrote earlier, so the calling order matters: PERC and
' DEDU before the net-pay splits, CHEQ before 01A settles concept 50, and EXEN before its
' deductible split. Every function catches its own exception and shows it in a message box, so
' totals written before the failure stay in place.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.PERCEPCION.CLS_PERIODO
Imports LORVAVEX.ESPIRIT.CALCULO.TRABAJADORES.CLS_TRABAJADORc

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO

#Region "FUNCIONES CLIENTE ELLAVO"

#Region "PROVISIONES"

    ''' <summary>
    ''' Provisions the Christmas bonus for the days paid this period. The yearly bonus days are
    ''' prorated over 365 and multiplied by the paid days (DNOM plus DPEND) and by the daily wage.
    ''' For example, 15 bonus days, DNOM 7, DPEND 0 and a wage of 300 give 15/365 × 7 × 300 ≈ 86.30.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            fCONCEPTOS = mCONCEPTOS
            Dim source(0) As DataRow
            Dim antiguedad, dias_agui As Integer
            Dim resultado As Double

            ' Seniority counts completed years of service up to the period end, plus 1, so the
            ' first year of service is 1. Being hired in December with a period ending the next
            ' January gives 1.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Only the first row matching the trimmed worker type and the seniority year is used.
            ' Seniority is written into the filter as a quoted literal.
            source = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If source.Length > 0 Then
                dias_agui = source(0).Item("dias_aguinaldo")
                ' The / operator divides in floating point, so a figure such as 15/365 keeps its
                ' fraction instead of truncating to 0.
                resultado = ((dias_agui / 365) * (fCONCEPTOS("DNOM").Total + fCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            End If

            ' A Double local starts at 0, so when no table row matches, AGUI is overwritten with 0
            ' and does not keep an earlier value.
            fCONCEPTOS("AGUI").Total = resultado

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as the bonus provision, but it uses the vacation days from the same seniority
    ''' row. For example, 12 vacation days, 15 paid days and a wage of 200 give 12/365 × 15 × 200 ≈
    ''' 98.63. PVAC is set to 0 when no row matches.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            fCONCEPTOS = mCONCEPTOS
            Dim source(0) As DataRow
            Dim antiguedad, dias_vaca As Integer
            Dim resultado As Double

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            source = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If source.Length > 0 Then
                dias_vaca = source(0).Item("dias_vacaciones")
                resultado = ((dias_vaca / 365) * (fCONCEPTOS("DNOM").Total + fCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario)
            End If

            fCONCEPTOS("PVAC").Total = resultado
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision scaled by the vacation premium percentage from the same row. For example,
    ''' 12 days, 7 paid days, a wage of 300 and a 25% premium give 12/365 × 7 × 300 ≈ 69.04, and ×
    ''' 0.25 ≈ 17.26.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            fCONCEPTOS = mCONCEPTOS
            Dim source(0) As DataRow
            Dim antiguedad, dias_vaca As Integer
            Dim porc_prima As Double
            Dim resultado As Double

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            source = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If source.Length > 0 Then
                dias_vaca = source(0).Item("dias_vacaciones")
                porc_prima = source(0).Item("porcentaje_prima")
                ' porcentaje_prima is stored as a whole percentage, so it is divided by 100 before
                ' it is applied.
                resultado = ((dias_vaca / 365) * (fCONCEPTOS("DNOM").Total + fCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (porc_prima / 100)
            End If

            fCONCEPTOS("PROPV").Total = resultado

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Provisions 2% of the integrated daily wage over the days worked, meaning period days minus
    ''' the absence days held in DAUS. For example, a wage of 400, 15 period days and 2 absences
    ''' give 400 × 13 × 0.02 = 104.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            fCONCEPTOS = mCONCEPTOS

            Dim sar, faltas As Integer
            Dim provi As Double

            ' faltas is an Integer, so a fractional DAUS total is rounded to a whole number when
            ' it is assigned. Absences above the period's days make the provision negative.
            faltas = fCONCEPTOS("DAUS").Total
            provi = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - faltas) * 0.02

            fCONCEPTOS("SAR").Total = provi

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Sets a fixed 210 for AYDE only when the worker is active, of type SAB, and in company 003
    ''' and branch 043. In every other case AYDE keeps whatever total it already had.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ayude As Double
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            fCONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                            fCONCEPTOS("AYDE").Total = 210
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC as the sum of every concept with type P and Totaliza set.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Aqui va el codigo que hace el calculo del concepto
        Try
            ' Resetting PERC first keeps a repeated run from adding onto the previous sum.
            mCONCEPTOS("PERC").Total = 0

            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza) Then
                    With mCONCEPTOS("PERC")
                        .Total = .Total + Concepto.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU the same way from concepts with type D and Totaliza set. It is reset first for
    ''' the same reason.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Aqui va el codigo que hace el calculo del concepto
        Try
            mCONCEPTOS("DEDU").Total = 0

            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza) Then
                    With mCONCEPTOS("DEDU")
                        .Total = .Total + Concepto.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits net pay (PERC minus DEDU) by payment type. Card or cheque puts it in CHEQ and zeroes
    ''' TOTA, and cash does the reverse. For example, PERC 5000 and DEDU 1200 give 3800. A payment
    ''' type that is neither leaves both totals untouched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tmp As Double
        Try
            fCONCEPTOS = mCONCEPTOS
            tmp = fCONCEPTOS("PERC").Total - fCONCEPTOS("DEDU").Total

            ' UCase and Trim make the payment type match regardless of case or padding.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                fCONCEPTOS("CHEQ").Total = tmp
                fCONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                fCONCEPTOS("TOTA").Total = tmp
                fCONCEPTOS("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same net-pay split as the previous function, plus overdraft handling. When DEDU is non-zero,
    ''' an overdraft record is created through CLS_CONCEPTO.CreaSobreGiro with the worker key, the
    ''' current sequence, the net and the period key.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim tmp As Double
        Dim folio As Integer
        Try
            fCONCEPTOS = mCONCEPTOS
            tmp = fCONCEPTOS("PERC").Total - fCONCEPTOS("DEDU").Total

            If Not fCONCEPTOS("DEDU").Total() = 0 Then
                folio = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, tmp, mPERIODO.Clave.Trim)
                ' SGIRO holds a negative net as a positive amount. For example, PERC 1000 and DEDU
                ' 1300 give a net of −300, so SGIRO is 300, while CHEQ or TOTA still receives
                ' −300. When DEDU is 0, SGIRO is not touched.
                If (tmp < 0) Then
                    Dim x As Double
                    x = (tmp * (-1))
                    fCONCEPTOS("SGIRO").Total = x
                Else
                    fCONCEPTOS("SGIRO").Total = 0
                End If
            End If

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                fCONCEPTOS("CHEQ").Total = tmp
                fCONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                fCONCEPTOS("TOTA").Total = tmp
                fCONCEPTOS("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque workers only, CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and
    ''' REDO, and not minus all of DEDU. Cash workers keep their previous CHEQ1.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                fCONCEPTOS = mCONCEPTOS
                fCONCEPTOS("CHEQ1").Total = fCONCEPTOS("PERC").Total - (fCONCEPTOS("51").Total + fCONCEPTOS("59").Total + fCONCEPTOS("65").Total + fCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU for cash workers only. Unlike the net-pay split functions, it
    ''' does not zero CHEQ.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                fCONCEPTOS = mCONCEPTOS
                fCONCEPTOS("TOTA").Total = fCONCEPTOS("PERC").Total - fCONCEPTOS("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Exento amount of every concept in the collection, with no filter on type or
    ''' Totaliza. The running sum is kept in a local, so EXEN is overwritten rather than
    ''' accumulated.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim tmp As Double = 0
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                tmp = tmp + Concepto.Exento
            Next
            mCONCEPTOS("EXEN").Total = tmp
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, read as a percentage, into a deductible part (EXDED) and the
    ''' remainder (EXNDE). For example, EXEN 1000 with a factor of 30 gives EXDED 300 and EXNDE 700.
    ''' With a factor of 0, both keep their previous totals. EXEN must be computed first.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim tmp As Double
        Dim tmp1 As Double
        Dim tmp2 As Double

        Try
            Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            fCONCEPTOS = mCONCEPTOS

            If gPARAMS02.FactorSubcidio <> 0 Then
                tmp = gPARAMS02.FactorSubcidio / 100
                tmp1 = fCONCEPTOS("EXEN").Total * tmp
                tmp2 = fCONCEPTOS("EXEN").Total - tmp1
                fCONCEPTOS.Item("EXDED").Total = tmp1
                fCONCEPTOS.Item("EXNDE").Total = tmp2

            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates all work to GENERA_PERCEPCION_GRAVADA_. Any exception from it is reported under
    ''' this function's name.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reglamento holds a character code; codes other than P, V or O are left out of every
            ' base, and the three totals are overwritten.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the 2% payroll-tax amount and its base from the concepts listed in Conceptos2pSn, and
    ''' the IETU base from those listed in ConceptosIETU.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim str As String
            'Sobre nomina 2 %

            mCONCEPTOS("2%SN").Total = 0
            ' All three totals are cleared before the loop, so a repeated run rebuilds them
            ' instead of adding to old sums.
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                str = Concepto.Clave.Trim & ","
                ' The key and the list, its spaces dropped, are wrapped in commas, so only a
                ' whole key matches. InStr returns 0 when absent and a position otherwise. And
                ' with True keeps that position non-zero.
                If ((InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & str)) And (Concepto.TipoConcepto.Trim = "P") And (Not Concepto.Total = 0) And Concepto.Totaliza) Then
                    With mCONCEPTOS("2%SN")
                        ' The rate is multiplied as it stands, so 0.02 means 2%. A listed
                        ' perception of 1000 adds 20 to 2%SN and 1000 to B2%N.
                        .Total = .Total + (Concepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    End With
                    With mCONCEPTOS("B2%N")
                        .Total = .Total + Concepto.Total
                    End With
                End If
                ' Keys are matched whole between commas, and there is no type, zero or Totaliza
                ' filter, so every listed concept adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Concepto.Clave.Trim & ",") > 0 Then
                    With mCONCEPTOS("BIETU")
                        .Total = .Total + Concepto.Total
                    End With
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS. SAR
    ''' reads DAUS, so these days feed it when SAR runs afterwards.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Payable is zeroed in CHEQ for card or cheque. Any other payment type, not only cash,
            ' zeroes TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles foreign-currency pay. Nothing happens unless 01A has a captured value. 01A becomes
    ''' Cap1 converted at TipoCambio, or Cap3 taken as is. Half of 01A, less 65A, becomes concept
    ''' 61. Concept 50 then receives 61 minus CHEQ.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmp As Double
        Dim tmp2 As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim ndias As Integer
                        ndias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        tmp = mCONCEPTOS("50").Total
                        ' When only Cap2 is set, neither branch assigns 01A and tmp2 stays 0, so a
                        ' derived 61 would be 0 minus 65A.
                        If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then
                            If mCONCEPTOS("01A").Cap1 <> 0 Then
                                mCONCEPTOS("01A").Total = (mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio)
                                ' For example, Cap1 100 at a rate of 20 gives 01A = 2000 and tmp2
                                ' = 1000. With 65A at 150, a derived 61 is 850.
                                tmp2 = mCONCEPTOS("01A").Total / 2
                            ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                                mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                                tmp2 = mCONCEPTOS("01A").Total / 2
                            End If

                            ' A captured Cap1, Cap2 or Cap3 on 61 wins in that order over the
                            ' derived half of 01A.
                            If mCONCEPTOS("61").Cap1 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                            ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                            ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                                mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                            Else
                                mCONCEPTOS("61").Total() = tmp2 - mCONCEPTOS("65A").Total
                                ' The derived value is stored in Cap1, marked as captured and
                                ' recorded as an incidence for the worker. Later runs therefore
                                ' take the Cap1 branch and keep this amount.
                                mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("61").Capturado = True
                                mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            If mCONCEPTOS("50").Cap1 <> 0 Then
                                ' A Cap1 on 50, whether entered or stored by the fallback below,
                                ' is treated as a gross amount, and the current CHEQ is subtracted
                                ' from it on each run. For example, a stored Cap1 of 850 with CHEQ
                                ' at 600 gives 250.
                                mCONCEPTOS("50").Total() = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                            ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                                mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                            Else
                                ' CHEQ must already be computed for this period. 50 is the
                                ' remainder of 61 after what is paid by card or cheque; Cap1
                                ' keeps 61, so a later run does not take CHEQ off twice.
                                mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total
                                mCONCEPTOS("50").Total() = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                                mCONCEPTOS("50").Capturado = True
                                mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part of one concept, its Total minus its Exento, to PGR1, PGR2 or PGR3
    ''' according to the Reglamento code P, V or O. For example, Total 1000 with Exento 300 and code
    ''' V adds 700 to PGR2. The three totals only accumulate here, so whoever loops over concepts
    ''' must clear them first.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            '******************
            'REGLAMENTO IMPUESTOS
            '******************
            '
            Select Case mCONCEPTO.Reglamento

                Case "P"
                    With mCONCEPTOS("PGR1")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case Is = "V"
                    With mCONCEPTOS("PGR2")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case Is = "O"
                    With mCONCEPTOS("PGR3")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
