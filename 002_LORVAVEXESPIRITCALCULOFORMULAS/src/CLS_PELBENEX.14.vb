' Holds payroll formula routines that take a worker, a period and the concept collection, read
' other concepts' totals by key, and write results back into named concept totals. Routines share
' results only through those totals. PERC and DEDU feed the net-payment routines, EXEN feeds the
' deducible split, CHEQ feeds concept 50, and the day counts copied by c_NO_CALCULADO_INCAPACITADO
' feed SAR. A routine that reads a total must therefore run after the routine that writes it.
' Every routine catches its own exception, shows the message and returns, so totals not yet
' written keep their earlier values.
Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

#Region " PritaZo/Pelbenex "

    ''' <summary>
    ''' Reads the dias_vacaciones factor for the worker's type and seniority row, and pro-rates it
    ''' over the year by the paid days. No Return statement is reached, so the Function yields
    ''' Nothing; its only output is the PVAC total.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Completed years plus one. Hired in December with a period ending the next
                ' January gives 0, plus 1 = 1, which is the antiguedad row looked up.
                Dim ffANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                '
                Dim dv() As DataRow
                ' Both the trimmed worker type and the seniority row must match. When no row
                ' matches, PVAC stays at its default 0 and 0 is still written, which clears any
                ' earlier value.
                dv = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ffANTIGUEDAD & "'")
                Dim ffDIAS_DE_VACACIONES As Integer
                Dim PVAC As Double
                If dv.Length > 0 Then
                    ' The column value converts implicitly to Integer. A DBNull here fails the
                    ' conversion and goes to the Catch, leaving PVAC as it was.
                    ffDIAS_DE_VACACIONES = dv(0)("dias_vacaciones")
                    ' VB's / is floating division, so the Integer days are not truncated. Example:
                    ' 12 days, DNOM+DPEND+SEPD = 15, SueldoDiario 300 gives 12/365*15*300 ≈
                    ' 147.95.
                    PVAC = ffDIAS_DE_VACACIONES / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                '
                .Item("PVAC").Total = PVAC
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed rather than rethrown, so the caller goes on to
            ' the next formula with PVAC unchanged.
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Uses the same seniority row as c_PVAC_PROVISION_VACACIONES_, so both provisions
                ' stay on one table row.
                Dim ffANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                '
                Dim dv() As DataRow
                dv = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ffANTIGUEDAD & "'")
                Dim ffDIAS_DE_VACACIONES As Integer
                Dim PROPV As Double
                If dv.Length > 0 Then
                    ffDIAS_DE_VACACIONES = dv(0)("dias_vacaciones")
                    ' porcentaje_prima is a percentage and is divided by 100 below.
                    Dim ffPORCENTAJE_DE_PRIMA As Double = dv(0)("porcentaje_prima")
                    ' This is the PVAC amount scaled by the premium percentage. Example: with the
                    ' PVAC figures above and 25%, 147.95 * 0.25 ≈ 36.99.
                    PROPV = ffDIAS_DE_VACACIONES / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario * (ffPORCENTAJE_DE_PRIMA / 100)
                End If

                .Item("PROPV").Total = PROPV
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Multiplies the integrated salary by the net payable days at a fixed 2% rate. It takes no
    ''' table lookup.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SAR As Double
                ' DAUS is copied from the worker by c_NO_CALCULADO_INCAPACITADO, which must run
                ' earlier in the pass for absences to count.
                Dim ffDIAS_AUSENTISMO As Integer = .Item("DAUS").Total
                Dim ffDIAS_NOMINA As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                ' Example: SueldoIntegrado 400, payable days 15, absences 1 gives 400 * 14 * 0.02
                ' = 112.
                SAR = mTRABAJADOR.SueldoIntegrado * (ffDIAS_NOMINA - ffDIAS_AUSENTISMO) * 0.02
                '
                .Item("SAR").Total = SAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both sums are reset first so a rerun on the same collection does not add onto the
            ' previous pass.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' VB's And evaluates both sides, so each concept needs non-Nothing TipoConcepto
                ' and ClaseCon, or the loop stops in the Catch.
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += oCONCEPTO.Total
                End If

                ' NOGR ignores Totaliza. An AJUSTE perception that also totalizes is counted in
                ' both PERC and NOGR.
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += oCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reset before summing for the same rerun reason as PERC. Only deductions flagged
            ' Totaliza are added.
            mCONCEPTOS.Item("DEDU").Total = 0

            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza Then mCONCEPTOS.Item("DEDU").Total += oCONCEPTO.Total

            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts the net of PERC minus DEDU into the one payment slot that matches the worker's
    ''' TipoPago. It relies on c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ having run first.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ffTotal As Double
                ffTotal = .Item("PERC").Total - .Item("DEDU").Total


                ' All three slots are cleared before one is filled. Afterwards at most one holds
                ' the net, and none does when TipoPago is some other value.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' Trim plus UCase makes the match case-insensitive. For example, "tarjeta "
                ' matches "TARJETA".
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = ffTotal

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = ffTotal

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = ffTotal

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_, and also records an overdraft through
    ''' CLS_CONCEPTO.CreaSobreGiro when there are deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Total As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' The overdraft step runs only with nonzero DEDU. Otherwise SGIRO keeps whatever
                ' value it had.
                If .Item("DEDU").Total <> 0 Then

                    '---------------CONFIGURAR SOBRE GIROS---------------
                    Dim Res As Integer = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Total, mPERIODO.Clave.Trim)
                    '--------------------------------------------

                    If Total < 0 Then
                        ' Example: PERC 800, DEDU 1050 gives Total -250 and SGIRO 250. Total
                        ' itself is not changed, so the payment slot below receives -250.
                        Dim SGIRO As Double = Total * -1
                        .Item("SGIRO").Total = SGIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                '----
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Total

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card or cheque payment writes CHEQ1. For cash, CHEQ1 keeps its earlier value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Subtracts concepts 51, 59, 65 and REDO from PERC instead of using DEDU.
                    ' Example: PERC 1000, 51=100, 59=50, 65=0, REDO=20 gives 830.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Unlike c_CHEQ_NOMINA_ELECTRONICA_, this does not clear TOTA for other payment types.
            ' TOTA is left untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The sum is built in a local and then assigned, so EXEN is replaced each run, never
            ' accumulated.
            Dim ffEXEN As Double = 0
            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Only perceptions with a nonzero Total contribute their Exento.
                If oCONCEPTO.TipoConcepto.Trim = "P" And (oCONCEPTO.Total <> 0) Then
                    ffEXEN += oCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = ffEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' With a zero factor, EXDED and EXNDE are not written and keep earlier values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Porcentaje As Double = gPARAMS02.FactorSubcidio / 100
                    ' The factor is a percentage. Example: factor 30, EXEN 500 gives EXDED 150 and
                    ' EXNDE 350, so the two always add back to EXEN.
                    Dim EXDED As Double = .Item("EXEN").Total * Porcentaje
                    Dim EXNDE As Double = .Item("EXEN").Total - EXDED

                    .Item("EXDED").Total = EXDED
                    .Item("EXNDE").Total = EXNDE
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All work is done by GENERA_PERCEPCION_GRAVADA_. This wrapper only catches what
            ' escapes from it.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three accumulators are reset because the loop adds into them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The trailing comma plus the leading comma added in the test brackets the key.
                ' With the list "10, 12", spaces are removed to give ",10,12,", and key 1 is
                ' searched as ",1,", so it does not match 10.
                Dim Cve As String = oCONCEPTO.Clave.Trim & ","

                ' InStr returns a position, not a Boolean. Bitwise And with True (-1) keeps a
                ' nonzero position nonzero, so the test holds only while the other operands are
                ' real Booleans. The key is searched between commas, so only a whole entry of the
                ' list matches.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & Cve) And oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Total <> 0 And oCONCEPTO.Totaliza Then
                    ' _2PorcientoSobreNomina is multiplied in as a fraction, not divided by 100 as
                    ' FactorSubcidio is. Example: qualifying totals 1000 and 500 at 0.02 give 2%SN
                    ' 30 and B2%N 1500.
                    mCONCEPTOS.Item("2%SN").Total += oCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += oCONCEPTO.Total
                End If

                ' The IETU list is searched for the whole key with no type, total or Totaliza
                ' filter, so any concept whose key is in the list adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Cve) Then
                    mCONCEPTOS.Item("BIETU").Total += oCONCEPTO.Total
                End If



            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' These copies feed later formulas: SAR subtracts DAUS and adds DVAC, so this must run
            ' before c_SAR_PROVISION_SAR_.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque payment clear both CHEQ and TARJ. Any TipoPago other than card or
            ' cheque clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
                mCONCEPTOS.Item("TARJ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the 01A, 61 and 50 amounts when 01A has a capture. For each concept, a nonzero Cap1
    ''' wins over Cap2, and Cap2 wins over Cap3.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim ffDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim DIVI As Double = .Item("50").Total

                        Dim TOT As Double

                        ' With no nonzero capture on 01A, nothing in 01A, 61 or 50 is changed.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                            If .Item("01A").Cap1 <> 0 Then
                                ' Cap1 is converted with TipoCambio, while Cap2 or Cap3 is taken
                                ' as already converted. Example: 100 * 20 = 2000, so TOT = 1000.
                                .Item("01A").Total = CDbl(.Item("01A").Cap1 * gPARAMS02.TipoCambio)
                                ' TOT is half of the 01A total. It stays 0 only if no branch above
                                ' ran, which the outer test rules out.
                                TOT = CDbl(.Item("01A").Total / 2)
                            ElseIf .Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap2
                                TOT = CDbl(.Item("01A").Total / 2)
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                TOT = CDbl(.Item("01A").Total / 2)
                            End If

                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1

                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2

                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3

                            Else
                                ' Example: TOT 1000, 65A 150 gives 61 = 850.
                                .Item("61").Total = CDbl(TOT - .Item("65A").Total)
                                ' Storing the result in Cap1 and flagging it captured means later
                                ' runs take the Cap1 branch. There, 61 keeps 850 even if 01A
                                ' changes.
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If


                            If .Item("50").Cap1 <> 0 Then
                                ' CHEQ must already be set by a payment routine. Example: Cap1
                                ' 850, CHEQ 300 gives 50 = 550.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                            ElseIf .Item("50").Cap2 <> 0 Then
                                ' A Cap2 or Cap3 value is used as is, with no CHEQ subtraction.
                                .Item("50").Total = .Item("50").Cap2

                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3

                            Else
                                ' Seeds Cap1 from 61 so the Cap1 branch reproduces the same figure
                                ' on later runs.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, oCONCEPTO.Clave.Trim) Then


                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles perceptions that still have a zero Total. A captured concept takes its first nonzero
    ''' capture; any other concept stays 0. Every concept handled here gets Exento 0.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Perceptions that already carry a total are skipped entirely, including their
                ' Exento and Gravado.
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    '-----------------------------------------------------------------------------------
                    '------------------------Aplica Cantidad Capturada----------------------------------
                    '-----------------------------------------------------------------------------------

                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            ' A captured concept whose three captures are all 0 is explicitly
                            ' given 0.
                            Concepto.Total = 0
                        End If

                    End If
                    Concepto.Exento = 0
                    ' ClaseCon is compared exactly, without Trim or case folding. Only the literal
                    ' "NORMAL" makes the total taxable; every other class gets Gravado 0.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a concept's taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 by its Reglamento
    ''' value. Example: Total 1000, Exento 300, Reglamento 86 adds 700 to PGR2.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'REGLAMENTO_IMPUESTOS        NCHAR(1)    (11)	(3)	1	(0)	(116)
        'VALOR	6	ART. 80 Fracción I. Contraprestaciones percibidas de instituciones de seguridad social.
        'Valor	7	ART. 86 Fracción I. Pagos provenientes de jubilación, retiro, cesantía y vejez.
        'Valor	8	ART. 79 Fracción XVI. Pagos por devengada de salario, remuneraciones u otros conceptos.
        Try
            ' Reglamento values other than 80, 86 and 79 add nothing. The targets accumulate, so
            ' the caller must clear them before a new pass.
            Select Case mCONCEPTO.Reglamento
                Case 80 : mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 : mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 : mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current Total. A capture
    ''' overrides the total; otherwise the saldo routine may set it.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    '-----------------------------------------------------------------------------------
                    '------------------------Aplica Cantidad Capturada----------------------------------
                    '-----------------------------------------------------------------------------------
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            ' A captured deduction with no nonzero capture is forced to 0 and does
                            ' not fall through to the saldo calculation.
                            Concepto.Total = 0
                        End If

                    Else
                        ' Saldo handling needs both the AplicaSaldos switch and the concept's
                        ' IsManejaSaldo flag. mSALDOS and Operacion are passed through to
                        ' fnCALCULaSALDoCONCEPTo.
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If

                        End If
                    End If
                    ' Deductions are never split into exempt and taxable parts, so both are zeroed
                    ' on every call.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
