' Payroll formulas of CLS_ALMEVEL: each public function receives a worker, a period and the run's
' concept collection, reads other concepts' totals by key and writes its result into a concept's
' Total rather than returning it. Because the collection is the only channel between formulas, the
' order of calls matters: perceptions and deductions must be totalled into PERC and DEDU before
' net pay is split into CHEQ, TOTA and CHEQ1, EXEN before its deductible split, DAUS before the
' SAR provision, and CHEQ before concept 50 in the foreign-currency formula. The provision
' formulas read day counts and a premium percentage from dbTIPOSINTEGRACION by worker type and
' seniority, and several formulas read rates and concept lists from gPARAMS02. Each function
' catches its own exceptions and shows them in a message box, so a failure keeps the totals
' written up to that point and the function returns normally.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.FORMULAS.STRING_FUNCTIONS
Imports MINETRA.FORMULAS.NET_CALL

Imports MINETRA.FORMULAS.MATH_FUNCTIONS
Imports MINETRA.FORMULAS.PRORATE_FUNCS
Imports MINETRA.FORMULAS.DB_FUNCTIONS
Imports MINETRA.FORMULAS.DATE_FUNCTIONS
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.TRABAJADOR
Imports LORVAVEX.ESPIRIT.PERIODOS
Imports LORVAVEX.ESPIRIT.REGIMENES_CONCEPTOS
Imports LORVAVEX.ESPIRIT.FORMULARIO
Imports LORVAVEX.ESPIRIT.CONCEPTOS

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

#Region "PROVISIONES QUINCENALES"
    ''' <summary>
    ''' Provisions the year-end bonus for the period. It looks up the bonus days for the worker's
    ''' type and seniority, scales them by the days paid this period and the daily wage, and writes
    ''' the result to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _antiguedad As Integer
        Dim dre_diasAguinaldo() As DataRow
        Dim diasAguinaldo As Integer
        Dim total As Double
        Try
            g_CONCEPTOS = mCONCEPTOS
            ' Completed years at the period end, plus 1. A hire in December and a period ending in
            ' January of the next year give 0 + 1 = 1 here.
            _antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            _antiguedad += 1
            ' The row is keyed on the trimmed worker type and the seniority year computed above;
            ' when several rows match, only the first is used.
            dre_diasAguinaldo = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _antiguedad & "'")
            If dre_diasAguinaldo.Length > 0 Then
                diasAguinaldo = dre_diasAguinaldo(0)("dias_aguinaldo")
                ' VB's / yields a Double, so days/365 keeps its fraction. Example: 15 bonus days,
                ' DNOM 15, DPEND 0 and a daily wage of 300 give 15/365 × 15 × 300 ≈ 184.93.
                total = (diasAguinaldo / 365) * (g_CONCEPTOS("DNOM").Total + g_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' When no table row matches, total keeps its default 0, so AGUI is overwritten with 0
            ' instead of keeping an older value.
            g_CONCEPTOS("AGUI").Total = total
        Catch ex As Exception
            ' An exception ends the method early and is only shown to the user, so AGUI keeps
            ' whatever it held before.
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same lookup and proration as the bonus provision, but reads the vacation days
    ''' column and writes PVAC. A worker in the first year of service reads the row for antiguedad
    ''' 1.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _antiguedad As Integer
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dre_diasVacaciones() As DataRow
        Dim diasVacaciones As Integer
        Dim total As Double
        Try
            g_CONCEPTOS = mCONCEPTOS
            _antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            _antiguedad += 1
            dre_diasVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _antiguedad & "'")
            If dre_diasVacaciones.Length > 0 Then
                diasVacaciones = dre_diasVacaciones(0)("dias_vacaciones")
                total = (diasVacaciones / 365) * (g_CONCEPTOS("DNOM").Total + g_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' Set to 0 when the worker type and seniority have no table row.
            g_CONCEPTOS("PVAC").Total = total
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium provision: the PVAC amount multiplied by the table's premium percentage,
    ''' written to PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _antiguedad As Integer
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dre_diasVacaciones() As DataRow
        Dim diasVacaciones As Integer
        Dim total As Double
        Dim primavacaciones As Double
        Try
            g_CONCEPTOS = mCONCEPTOS
            _antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            _antiguedad += 1
            dre_diasVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _antiguedad & "'")
            If dre_diasVacaciones.Length > 0 Then
                diasVacaciones = dre_diasVacaciones(0)("dias_vacaciones")
                primavacaciones = dre_diasVacaciones(0)("porcentaje_prima")
                ' Example: 6 vacation days, a 25 percent premium, 15 days paid (DNOM + DPEND) and
                ' a daily wage of 200 give 6/365 × 15 × 200 ≈ 49.32, and 49.32 × 0.25 ≈ 12.33.
                total = ((diasVacaciones / 365) * (g_CONCEPTOS("DNOM").Total + g_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (primavacaciones / 100)
            End If
            g_CONCEPTOS("PROPV").Total = total
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement-savings provision: 2% of the integrated wage over the period's days less absent
    ''' days, written to SAR.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _diasAusentismo As Integer
        Dim total As Double
        Try
            g_CONCEPTOS = mCONCEPTOS
            ' DAUS must already be filled for this run, for example by
            ' c_NO_CALCULADO_INCAPACITADO. Assigning it to an Integer rounds any fractional total.
            _diasAusentismo = g_CONCEPTOS("DAUS").Total
            ' Example: an integrated wage of 400, a 15-day period and 2 absences give 400 × 13 ×
            ' 0.02 = 104.
            total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - _diasAusentismo) * 0.02
            g_CONCEPTOS("SAR").Total = total
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets SAR to a fixed 210 only for active workers of type SAB in company 003 and branch 043.
    ''' Every other worker keeps the SAR total already present, so running this after
    ''' c_SAR_PROVISION_SAR_ replaces that result for the matching workers.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim totalAyuda As Double
        Try
            g_CONCEPTOS = mCONCEPTOS

            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        ' Company and branch keys are trimmed before the comparison, so padded
                        ' codes still match.
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then

                            g_CONCEPTOS("SAR").Total = 210
                        End If

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "TOTALIZADORES"
    ''' <summary>
    ''' Sums the Total of every concept of type P that has Totaliza set into PERC. PERC is reset
    ''' first, so repeated runs do not accumulate. It must run after the perception formulas for
    ''' PERC to include them.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            For Each conc As CLS_CONCEPTO In mCONCEPTOS
                If conc.TipoConcepto.Trim = "P" And conc.Totaliza Then
                    mCONCEPTOS("PERC").Total += conc.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the same kind of total for deduction concepts (type D) into DEDU, which is also
    ''' reset first.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each conc As CLS_CONCEPTO In mCONCEPTOS
                If conc.TipoConcepto.Trim = "D" And conc.Totaliza Then
                    mCONCEPTOS("DEDU").Total += conc.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "MANEJO DE CHEQUES CON CONCEPTO TOTA"
    ''' <summary>
    ''' Splits net pay (PERC minus DEDU) by payment method. Card or cheque puts it in CHEQ and
    ''' zeroes TOTA; cash puts it in TOTA and zeroes CHEQ.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Neto As Double
        Try
            g_CONCEPTOS = mCONCEPTOS
            Neto = g_CONCEPTOS("PERC").Total - g_CONCEPTOS("DEDU").Total
            ' TipoPago is trimmed and upper-cased, so " tarjeta" matches. Any other method matches
            ' neither branch and leaves CHEQ and TOTA unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                g_CONCEPTOS("CHEQ").Total = Neto
                g_CONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                g_CONCEPTOS("TOTA").Total = Neto
                g_CONCEPTOS("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Does the same split as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling when the worker
    ''' has any deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vNeto As Double
        Dim _secuencia As Integer
        Dim g_PERIODO As CLS_PERIODO
        Dim g_TRABAJADOR As CLS_TRABAJADORc
        Dim dNeto As Double

        Try
            g_CONCEPTOS = mCONCEPTOS
            g_TRABAJADOR = mTRABAJADOR
            g_PERIODO = mPERIODO

            vNeto = g_CONCEPTOS("PERC").Total - g_CONCEPTOS("DEDU").Total

            ' When DEDU is 0, the overdraft step is skipped and SGIRO keeps its previous total.
            If g_CONCEPTOS("DEDU").Total <> 0 Then
                ' CreaSobreGiro is called with the net even when it is positive. It also receives
                ' the trimmed worker key, the period's current sequence and the trimmed period
                ' key.
                _secuencia = CLS_CONCEPTO.CreaSobreGiro(g_TRABAJADOR.Clave.Trim, g_PERIODO.SecuenciaActual, vNeto, g_PERIODO.Clave.Trim)
                ' SGIRO holds the shortfall as a positive amount: a net of -250 gives SGIRO 250,
                ' and a net of 0 or more gives 0. CHEQ or TOTA still receive the negative net
                ' below.
                If vNeto < 0 Then
                    dNeto = vNeto * -1
                    g_CONCEPTOS("SGIRO").Total = dNeto
                Else
                    g_CONCEPTOS("SGIRO").Total = 0
                End If
            End If

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                g_CONCEPTOS("CHEQ").Total = vNeto
                g_CONCEPTOS("TOTA").Total = 0
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                g_CONCEPTOS("TOTA").Total = vNeto
                g_CONCEPTOS("CHEQ").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' For card or cheque workers only, CHEQ1 is perceptions minus concepts 51, 59, 65 and REDO.
    ''' Cash workers keep their previous CHEQ1.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                g_CONCEPTOS = mCONCEPTOS
                ' Example: PERC 10000, with 51 at 800, 59 at 200, 65 at 1000 and REDO at 0, gives
                ' CHEQ1 8000.
                g_CONCEPTOS("CHEQ1").Total = g_CONCEPTOS("PERC").Total - (g_CONCEPTOS("51").Total + g_CONCEPTOS("59").Total + g_CONCEPTOS("65").Total + g_CONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cash-only counterpart: TOTA becomes net pay for EFECTIVO workers, and no concept changes for
    ''' any other method.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                g_CONCEPTOS = mCONCEPTOS
                g_CONCEPTOS("TOTA").Total = g_CONCEPTOS("PERC").Total - g_CONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "I_SUEL"
    'CALCULO DEL ISR  - 
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Sums the Exento amount of every concept in the collection into EXEN, with no filter on
        ' type or Totaliza. The accumulator starts at 0, so earlier runs do not carry over.
        Dim total As Double
        Dim conc As CLS_CONCEPTO

        Try

            total = 0

            For Each conc In mCONCEPTOS
                total = total + conc.Exento
            Next

            mCONCEPTOS("EXEN").Total = total

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and the rest (EXNDE) using the FactorSubcidio
    ''' percentage. EXEN must be computed first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim porcededucible As Double
        Dim total As Double
        Dim EXENDEDU As Double
        Dim EXNDE As Double
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            g_CONCEPTOS = mCONCEPTOS
            ' A factor of 0 skips the split, so EXDED and EXNDE keep their previous totals.
            If gPARAMS02.FactorSubcidio <> 0 Then
                porcededucible = gPARAMS02.FactorSubcidio / 100

                ' Example: EXEN 1000 and a factor of 30 give EXDED 300 and EXNDE 700, which add
                ' back to EXEN.
                EXENDEDU = g_CONCEPTOS("EXEN").Total * porcededucible
                EXNDE = g_CONCEPTOS("EXEN").Total - EXENDEDU

                g_CONCEPTOS("EXDED").Total = EXENDEDU
                g_CONCEPTOS("EXNDE").Total = EXNDE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Groups the taxable (Gravado) amount of every concept by its Reglamento: annual into PGR1,
    ''' per-period into PGR2 and subsidy into PGR3. Concepts with any other Reglamento are left out.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim pgr1 As Double
        Dim pgr2 As Double
        Dim pgr3 As Double
        Dim conc As CLS_CONCEPTO
        Dim _reglamento As enuREGLAMENTO
        Try
            ' The local sums start at 0 and overwrite the three totals, so this recomputes them
            ' from scratch. fnREGLAMENTO_IMPUESTOS, by contrast, adds to them.
            pgr1 = 0
            pgr2 = 0
            pgr3 = 0
            For Each conc In mCONCEPTOS

                With conc
                    Select Case .Reglamento
                        Case enuREGLAMENTO.R_ANUAL
                            pgr1 += .Gravado
                        Case enuREGLAMENTO.R_QUINCENAL
                            pgr2 += .Gravado
                        Case enuREGLAMENTO.R_SUBSIDIO
                            pgr3 += .Gravado
                    End Select
                End With
            Next

            mCONCEPTOS("PGR1").Total = pgr1
            mCONCEPTOS("PGR2").Total = pgr2
            mCONCEPTOS("PGR3").Total = pgr3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "V CALCULOS ADICIONALES"
    'OTROS CÁLCULOS - 
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim sConceptoAux As String
        Dim conc As CLS_CONCEPTO
        Try
            ' Accumulates the payroll charge (2%SN), its base (B2%N) and the IETU base (BIETU)
            ' across all concepts. All three are zeroed first because the loop only adds to them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each conc In mCONCEPTOS

                sConceptoAux = conc.Clave.Trim & ","

                ' The list is wrapped in commas and searched for ",key,", so a key matches only a
                ' whole entry of Conceptos2pSn, the last one included. InStr returns 0 when the key
                ' is absent, so any position counts as found.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & sConceptoAux) And conc.TipoConcepto.Trim = "P" And conc.Total <> 0 And conc.Totaliza Then
                    ' The parameter rate is used directly as a multiplier. Example: a concept
                    ' total of 1000 with a rate of 0.02 adds 20 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += conc.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += conc.Total
                End If

                ' ConceptosIETU is also matched on whole entries, and BIETU adds the concept
                ' whatever its type or Totaliza flag.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & conc.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += conc.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS.
    ''' It then zeroes the pay destination: CHEQ for card or cheque, and TOTA for every other
    ''' method, cash or not.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            ' Later formulas such as c_SAR_PROVISION_SAR_ read DAUS, so this must run before them
            ' for the current absence count to be used.
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo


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
    ''' Foreign-currency pay: converts concept 01A, then derives concepts 61 and 50 from it.
    ''' Captured values (Cap1 to Cap3) take priority. Computed values are stored back as Cap1,
    ''' marked captured and recorded with InsertIncidencia, so later runs read them as captures.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _NETO1 As Double
        Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim _days As Integer
        Dim _netoQ1 As Double
        Dim g_PERIODO As CLS_PERIODO
        Dim g_TRABAJADOR As CLS_TRABAJADORc

        Try
            g_TRABAJADOR = mTRABAJADOR
            g_PERIODO = mPERIODO
            g_CONCEPTOS = mCONCEPTOS

            _days = Date.DaysInMonth(Year(g_PERIODO.FechaInicial), Month(g_PERIODO.FechaInicial))
            _NETO1 = g_CONCEPTOS("50").Total

            ' Nothing happens unless 01A has a captured value in at least one slot.
            If g_CONCEPTOS("01A").Cap1 <> 0 Or g_CONCEPTOS("01A").Cap2 <> 0 Or g_CONCEPTOS("01A").Cap3 <> 0 Then
                If g_CONCEPTOS("01A").Cap1 <> 0 Then
                    ' Cap1 is converted at the global exchange rate, while Cap3 is taken as is.
                    ' Example: Cap1 500 at a rate of 17 gives 8500, and half of it, 4250, becomes
                    ' _netoQ1.
                    g_CONCEPTOS("01A").Total = g_CONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    _netoQ1 = g_CONCEPTOS("01A").Total / 2
                ElseIf g_CONCEPTOS("01A").Cap3 <> 0 Then
                    g_CONCEPTOS("01A").Total = g_CONCEPTOS("01A").Cap3
                    _netoQ1 = g_CONCEPTOS("01A").Total / 2
                End If

                If g_CONCEPTOS("61").Cap1 <> 0 Then
                    g_CONCEPTOS("61").Total = g_CONCEPTOS("61").Cap1
                ElseIf g_CONCEPTOS("61").Cap2 <> 0 Then
                    g_CONCEPTOS("61").Total = g_CONCEPTOS("61").Cap2
                ElseIf g_CONCEPTOS("61").Cap3 <> 0 Then
                    g_CONCEPTOS("61").Total = g_CONCEPTOS("61").Cap3
                Else
                    ' Without a capture, 61 is half of 01A less 65A: 4250 - 250 = 4000 in the
                    ' example. Storing it in Cap1 makes later runs take the first branch and keep
                    ' this amount even if 01A changes.
                    g_CONCEPTOS("61").Total = _netoQ1 - g_CONCEPTOS("65A").Total
                    g_CONCEPTOS("61").Cap1 = g_CONCEPTOS("61").Total
                    g_CONCEPTOS("61").Capturado = True
                    g_CONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If g_CONCEPTOS("50").Cap1 <> 0 Then
                    ' CHEQ must already hold this run's value. Cap1 keeps the amount before
                    ' CHEQ, and each run subtracts CHEQ from it into Total.
                    g_CONCEPTOS("50").Total = g_CONCEPTOS("50").Cap1 - g_CONCEPTOS("CHEQ").Total
                    g_CONCEPTOS("50").Capturado = True
                    g_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf g_CONCEPTOS("50").Cap2 <> 0 Then
                    g_CONCEPTOS("50").Total = g_CONCEPTOS("50").Cap2
                ElseIf g_CONCEPTOS("50").Cap3 <> 0 Then
                    g_CONCEPTOS("50").Total = g_CONCEPTOS("50").Cap3
                Else
                    ' Without a capture, 50 starts from 61's total. With 61 at 4000 and CHEQ at
                    ' 1500, Cap1 becomes 4000 and Total becomes 2500. Later runs take the Cap1
                    ' branch above and subtract the CHEQ of that run.
                    g_CONCEPTOS("50").Cap1 = g_CONCEPTOS("61").Total
                    g_CONCEPTOS("50").Total = g_CONCEPTOS("50").Cap1 - g_CONCEPTOS("CHEQ").Total
                    g_CONCEPTOS("50").Capturado = True
                    g_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Calculos de Articulo 174"

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conc As CLS_CONCEPTO

        Try
            For Each conc In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, conc.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds one concept's taxable part, Total minus Exento, to the PGR bucket for its Reglamento.
    ''' Any other Reglamento value changes nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Select Case mCONCEPTO.Reglamento
                Case enuREGLAMENTO.R_ANUAL
                    ' Nothing is reset here and Gravado is not read, so the buckets grow with each
                    ' call. Example: Total 1200 and Exento 200 add 1000 to PGR1.
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case enuREGLAMENTO.R_QUINCENAL
                    mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case enuREGLAMENTO.R_SUBSIDIO
                    mCONCEPTOS("PGR3").Total = mCONCEPTOS("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
