' Payroll formulas that read and write concept totals in one shared concept collection, keyed by
' concept code, using worker and period data plus global parameters (gPARAMS02,
' dbTIPOSINTEGRACION). The functions return no value; results exist only as the Total fields they
' set. Call order matters: PERC and DEDU must be computed before the CHEQ and TOTA formulas read
' them, EXEN before c_EXEN_DEDUCIBLE_, and CHEQ before c_01A_DIVISAS_EXTRANJERAS_. Each routine
' catches its own exceptions and shows them in a message box, so the payroll run continues and any
' totals written before the failure stay in place.
Option Explicit On

Imports CONSOFT.CADENAS
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pro-rates the vacation premium and writes it to PROPV, using the integration-type table row
    ''' that matches the worker type and seniority year.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                ) As Object
        Dim vADO As Integer
        Dim paramCnc As CLS_COLLECTION_CONCEPTOS
        Dim vImporDiasXSueldoXFactor As Double
        Try
            paramCnc = mCONCEPTOS
            ' Completed years of service at the period end, plus one (the year in course).
            vADO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Looks up the row for this worker type and seniority. Quotes in the worker type are
            ' doubled for the DataTable filter syntax, and the seniority is compared as quoted
            ' text. With no matching row the amount stays 0, so PROPV is set to 0.
            Dim vRows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vADO & "'")
            If vRows.Length > 0 Then

                Dim vDiasVacaciones As Integer = vRows(0)("dias_vacaciones")
                Dim vPorcentaje_Prima As Double = vRows(0)("porcentaje_prima")

                'Dia vacaciones / 365 * ( DNOM + DPEND ) * sueldo diario * ( % prima / 100 )
                vImporDiasXSueldoXFactor = (vDiasVacaciones / 365 * (paramCnc.Item("DNOM").Total + paramCnc.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vPorcentaje_Prima / 100))

            End If

            paramCnc.Item("PROPV").Total = vImporDiasXSueldoXFactor

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SAR to 2% of the integrated wage times the period days, minus the absence days held in
    ''' DAUS.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                ) As Object

        Dim paramCnc As CLS_COLLECTION_CONCEPTOS
        Dim DayKadex As Double
        Dim DAUSPro As Integer
        Dim Descuento As Double

        Try
            paramCnc = mCONCEPTOS
            ' DAUSPro is an Integer, so a fractional DAUS total is rounded during assignment
            ' (banker's rounding) before it is subtracted.
            DAUSPro = paramCnc.Item("DAUS").Total
            DayKadex = mPERIODO.Dias - DAUSPro
            ' Example: 15 period days, DAUS = 2 and an integrated wage of 400 give 400 × 13 × 0.02
            ' = 104.
            Descuento = mTRABAJADOR.SueldoIntegrado * DayKadex * 0.02

            paramCnc.Item("SAR").Total = Descuento

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gives a fixed AYDE amount only to active workers of type SAB in company 003 or 005 at branch
    ''' 043. Every other worker keeps whatever AYDE already holds.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                        , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                        , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                        ) As Object

        Dim listCnc As CLS_COLLECTION_CONCEPTOS

        Try
            listCnc = mCONCEPTOS

            With mTRABAJADOR
                If .Activo = True Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If (.ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "005") And .ClaveSucursal.Trim = "043" Then
                            listCnc.Item("AYDE").Total = 210
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC as the sum of every concept whose type is "P" and that has Totaliza set.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                            , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                            ) As Object
        Dim cnc As CLS_CONCEPTO
        Try
            ' Resetting PERC first keeps a repeated call from adding onto the previous result.
            mCONCEPTOS.Item("PERC").Total = 0

            For Each cnc In mCONCEPTOS
                If cnc.TipoConcepto.Trim = "P" And cnc.Totaliza Then mCONCEPTOS.Item("PERC").Total += cnc.Total
            Next cnc

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU the same way from the concepts of type "D" that have Totaliza set, resetting
    ''' it first so repeated calls don't accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                ) As Object
        Dim cnc As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each cnc In mCONCEPTOS
                If cnc.TipoConcepto.Trim = "D" And cnc.Totaliza Then mCONCEPTOS.Item("DEDU").Total += cnc.Total
            Next cnc

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Puts the net pay (PERC − DEDU) into CHEQ for card or check payment, or into TOTA for cash,
    ''' and zeroes the other one. The payment type is compared case-insensitively. Any other payment
    ''' type leaves both CHEQ and TOTA unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                               , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                               ) As Object
        Dim listCnc As CLS_COLLECTION_CONCEPTOS
        Dim Valor As Double
        Try
            listCnc = mCONCEPTOS
            Valor = listCnc.Item("PERC").Total - listCnc.Item("DEDU").Total

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                listCnc.Item("CHEQ").Total = Valor
                listCnc.Item("TOTA").Total = 0

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                listCnc.Item("TOTA").Total = Valor
                listCnc.Item("CHEQ").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling when the worker has any
    ''' deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                               , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                               ) As Object
        Dim listCnc As CLS_COLLECTION_CONCEPTOS
        Dim Valor As Double
        Dim SecAct As Integer


        Try
            listCnc = mCONCEPTOS

            With mTRABAJADOR
                ' Inside this block, .SecuenciaActual and .Clave refer to the period, while the
                ' worker key is spelled out in full.
                With mPERIODO
                    Valor = listCnc.Item("PERC").Total - listCnc.Item("DEDU").Total

                    ' When DEDU is 0, no overdraft is created and SGIRO keeps its prior value.
                    If listCnc.Item("DEDU").Total <> 0 Then
                        SecAct = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, Valor, .Clave.Trim)
                        ' Example: PERC 1000 and DEDU 1200 give Valor = −200, so SGIRO becomes
                        ' 200. CHEQ or TOTA below still receives −200.
                        If Valor < 0 Then
                            Dim qVal As Double = Valor * -1
                            listCnc.Item("SGIRO").Total = qVal
                        Else
                            listCnc.Item("SGIRO").Total = 0
                        End If
                    End If
                End With
            End With

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                listCnc.Item("CHEQ").Total = Valor
                listCnc.Item("TOTA").Total = 0

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                listCnc.Item("TOTA").Total = Valor
                listCnc.Item("CHEQ").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or check payment only, sets CHEQ1 to PERC minus concepts 51, 59, 65 and REDO. It
    ''' does not subtract the full DEDU. For cash workers CHEQ1 is left untouched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                  ) As Object
        Dim listCnc As CLS_COLLECTION_CONCEPTOS
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                listCnc = mCONCEPTOS
                listCnc.Item("CHEQ1").Total = listCnc.Item("PERC").Total - (listCnc.Item("51").Total + listCnc.Item("59").Total + listCnc.Item("65").Total + listCnc.Item("REDO").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash payment only, writes the net PERC − DEDU to TOTA. It leaves CHEQ alone, unlike the
    ''' NOMINA_ELECTRONICA formulas.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                  ) As Object
        Dim listCnc As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                listCnc = mCONCEPTOS
                listCnc.Item("TOTA").Total = listCnc.Item("PERC").Total - listCnc.Item("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets EXEN to the sum of the Exento amounts of all concepts in the collection, with no type
    ''' or Totaliza filter.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                  ) As Object
        Dim ExttCnc As Double
        Dim cnc As CLS_CONCEPTO
        Try
            ExttCnc = 0

            For Each cnc In mCONCEPTOS
                ExttCnc += cnc.Exento

            Next cnc
            mCONCEPTOS.Item("EXEN").Total = ExttCnc


        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and a non-deductible part (EXNDE) using the
    ''' subsidy factor as a percentage. EXEN must already be computed.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                   ) As Object
        Dim listCnc As CLS_COLLECTION_CONCEPTOS
        Try
            listCnc = mCONCEPTOS

            ' With a factor of 0, EXDED and EXNDE are not written at all, so they keep their
            ' earlier values. Example: a factor of 40 and EXEN 1000 give EXDED 400 and EXNDE 600.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim fct As Double = gPARAMS02.FactorSubcidio / 100
                Dim DEDU As Double = (listCnc.Item("EXEN").Total * fct)
                Dim NDEDU As Double = (listCnc.Item("EXEN").Total - DEDU)

                listCnc.Item("EXDED").Total = DEDU
                listCnc.Item("EXNDE").Total = NDEDU
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups the Gravado amounts of all concepts by their Reglamento into three buckets: ALFA_I
    ''' goes to PGR1, ALFA_V to PGR2 and ALFA_S to PGR3. Concepts with any other Reglamento are
    ''' ignored.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                  , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                  , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                  ) As Object
        Dim nI As Double
        Dim nV As Double
        Dim nS As Double
        Dim cnc As CLS_CONCEPTO

        Try
            nI = 0
            nV = 0
            nS = 0

            For Each cnc In mCONCEPTOS

                Select Case cnc.Reglamento
                    Case MOD_TABLAS.REGLAMENTO_CONCEPTO.ALFA_I
                        nI += cnc.Gravado
                    Case MOD_TABLAS.REGLAMENTO_CONCEPTO.ALFA_V
                        nV += cnc.Gravado
                    Case MOD_TABLAS.REGLAMENTO_CONCEPTO.ALFA_S
                        nS += cnc.Gravado
                End Select

            Next cnc

            ' The buckets overwrite the earlier totals. This differs from fnREGLAMENTO_IMPUESTOS,
            ' which adds onto them.
            mCONCEPTOS.Item("PGR1").Total = nI
            mCONCEPTOS.Item("PGR2").Total = nV
            mCONCEPTOS.Item("PGR3").Total = nS

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the payroll-tax base (B2%N) and amount (2%SN) from the listed perception concepts,
    ''' and the IETU base (BIETU) from its own concept list.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                 ) As Object

        Dim mConcepto As CLS_CONCEPTO
        Dim txtFiltro As String
        Try
            ' All three results are reset first, because the loop only adds to them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            'TRABAJADOR 
            For Each mConcepto In mCONCEPTOS
                ' Whole keys are matched: the list (stored without leading or trailing comma)
                ' is wrapped in commas with spaces removed, and so is the key.
                txtFiltro = mConcepto.Clave.Trim & ","
                ' The concept counts only when the key is found and every other test holds.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & txtFiltro) > 0 And mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0 And mConcepto.Totaliza Then
                    ' The amount uses the rate parameter as stored. Example: listed perceptions of
                    ' 1000 and 500 with a rate of 0.02 give B2%N 1500 and 2%SN 30.
                    mCONCEPTOS.Item("2%SN").Total += (mConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += mConcepto.Total
                End If
                ' The IETU base matches whole keys in the comma-separated list, with no type
                ' or Totaliza filter, so listed deductions can enter BIETU too.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mConcepto.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS.Item("BIETU").Total += mConcepto.Total
                End If
            Next mConcepto

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS,
    ''' then zeroes the pay destination.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                ) As Object
        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card or check zeroes CHEQ. Every other payment type, not only cash, zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles foreign-currency pay. It converts or takes the captured 01A amount, then adjusts
    ''' concept 50 against the CHEQ total, which must already be computed.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                ) As Object
        Dim DOLped As Double

        Dim paramCnc As CLS_COLLECTION_CONCEPTOS

        Dim DivAgr As Double
        Dim mDays As Integer
        Try
            With mTRABAJADOR
                With mPERIODO
                    paramCnc = mCONCEPTOS
                    mDays = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                    ' Divisas Extranjeras 
                    DOLped = paramCnc.Item("50").Total

                    ' Nothing happens unless at least one of 01A's three captured values is
                    ' nonzero.
                    If paramCnc.Item("01A").Cap1 <> 0 Or paramCnc.Item("01A").Cap2 <> 0 Or paramCnc.Item("01A").Cap3 <> 0 Then
                        ' Cap1 is treated as a foreign amount and converted with TipoCambio. Cap3
                        ' is taken as is. When only Cap2 is set, the 01A total is not changed
                        ' here.
                        If paramCnc.Item("01A").Cap1 <> 0 Then
                            paramCnc.Item("01A").Total = paramCnc.Item("01A").Cap1 * gPARAMS02.TipoCambio
                            DivAgr = paramCnc.Item("01A").Total / 2

                        ElseIf paramCnc.Item("01A").Cap3 <> 0 Then
                            paramCnc.Item("01A").Total = paramCnc.Item("01A").Cap3
                            DivAgr = paramCnc.Item("01A").Total / 2
                        End If


                        ' A captured Cap1 is reduced by CHEQ, stored back and recorded as an
                        ' incidence for the worker. Example: Cap1 5000 and CHEQ 3000 leave Cap1
                        ' and Total at 2000. Each call subtracts CHEQ again from the stored Cap1.
                        If paramCnc.Item("50").Cap1 <> 0 Then
                            paramCnc.Item("50").Cap1 = paramCnc.Item("50").Cap1 - paramCnc.Item("CHEQ").Total
                            paramCnc.Item("50").Total = paramCnc.Item("50").Cap1
                            paramCnc.Item("50").Capturado = True
                            paramCnc.Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                        ElseIf paramCnc.Item("50").Cap2 <> 0 Then
                            paramCnc.Item("50").Total = paramCnc.Item("50").Cap2
                        Else

                            If paramCnc.Item("50").Cap3 <> 0 Then
                                paramCnc.Item("50").Total = paramCnc.Item("50").Cap3

                            Else
                                paramCnc.Item("50").Cap1 = paramCnc.Item("CHEQ").Total
                                paramCnc.Item("50").Total = paramCnc.Item("50").Cap1
                                paramCnc.Item("50").Capturado = True
                                paramCnc.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Walks the concepts against the IETU concept list.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                 ) As Object
        Dim cnc As CLS_CONCEPTO
        Try

            For Each cnc In mCONCEPTOS

                ' This InStr matches the key as a plain substring of the list. It is not the
                ' comma-wrapped whole-key match used in c_DOS_POR_CIENTO_SN_.
                If InStr(gPARAMS02.ConceptosIETU, cnc.Clave.Trim) <> 0 Then
                End If

            Next cnc

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds one concept's taxable part (Total − Exento) to PGR1, PGR2 or PGR3 according to its
    ''' Reglamento. It never resets the buckets, so the caller must clear them before summing a set
    ''' of concepts.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                Case MOD_TABLAS.REGLAMENTO_CONCEPTO.ALFA_I
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case MOD_TABLAS.REGLAMENTO_CONCEPTO.ALFA_V
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case MOD_TABLAS.REGLAMENTO_CONCEPTO.ALFA_S
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares deduction concepts (type "D", any case) before totals are taken. Captured
    ''' deductions use their first nonzero capture value. Uncaptured ones that keep a balance are
    ''' recalculated from the balances, but only when AplicaSaldos is set.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                     , ByVal mPERIODO As ESPIRIT.CLS_PERIODO _
                                                     , ByVal mCONCEPTOS As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mANUALES As ESPIRIT.CLS_COLLECTION_CONCEPTOS _
                                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                     , ByVal AplicaSaldos As Boolean _
                                                     , ByVal Operacion As String _
                                                     )
        Dim cnc As CLS_CONCEPTO
        Try

            For Each cnc In mCONCEPTOS
                If cnc.TipoConcepto.Trim.ToUpper = "D" Then
                    If cnc.Capturado Then
                        ' Priority is Cap1, then Cap2, then Cap3. A captured concept with all
                        ' three at 0 gets a total of 0.
                        If cnc.Cap1 <> 0 Then
                            cnc.Total = cnc.Cap1

                        ElseIf cnc.Cap2 <> 0 Then
                            cnc.Total = cnc.Cap2

                        ElseIf cnc.Cap3 <> 0 Then
                            cnc.Total = cnc.Cap3

                        Else
                            cnc.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If cnc.IsManejaSaldo Then
                                ' The balance routine receives only the concept, mSALDOS and
                                ' Operacion. The other collections passed into this sub are not
                                ' handed on.
                                Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(cnc, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' The Exento and Gravado amounts of every deduction are cleared, whether
                    ' captured or not. As a result, deductions add nothing to EXEN or to the PGR
                    ' buckets.
                    cnc.Exento = 0
                    cnc.Gravado = 0
                End If
            Next cnc

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

End Class
