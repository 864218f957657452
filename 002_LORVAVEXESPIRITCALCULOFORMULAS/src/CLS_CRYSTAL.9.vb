' Payroll formulas that each take a worker, a period and the period's concept collection, read
' other concepts' Total by key and write results back into named concepts. The functions read
' totals that other formulas write, so order matters: DAUS before SAR, PERC and DEDU before the
' CHEQ and TOTA formulas, EXEN before EXDED, and CHEQ before the 01A formula. Settings such as the
' exchange rate, percentage factor and concept key lists come from the shared gPARAMS02 object.
' Each formula catches its own exceptions and shows them in a message box instead of rethrowing,
' so a failure leaves any totals already written in place. Two protected helpers work on single
' concepts or deductions, and fnUltimoAniversario is a standalone date helper.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "FORMULAS SAR"

    ''' <summary>
    ''' Writes the SAR provision as 2% of the integrated salary times the days worked in the period,
    ''' where one extra day may be added and the DAUS total is subtracted.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim trabajador As CLS_TRABAJADORc, per As CLS_PERIODO, Total_SAR As Double
                Dim DIASMES As Integer, bisiesto As Integer, faltas As Integer
                trabajador = mTRABAJADOR
                per = mPERIODO
                ' DIASMES counts the days of the month in which the period starts, so a period
                ' that starts in one month and ends in the next is judged by the first month only.
                DIASMES = DateTime.DaysInMonth(Year(per.FechaInicial), Month(per.FechaInicial))
                bisiesto = 0
                ' One extra day is added only when all five conditions hold: a 31-day month, a
                ' category starting with "Q", the month-end period, a worker type starting with
                ' "C", and the PagoConfianza setting on.
                If DIASMES = 31 And Mid(per.Categoria, 1, 1) = "Q" And per.IsMesFin And Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    bisiesto = 1
                End If
                ' DAUS must already be filled for this period, for example by
                ' c_NO_CALCULADO_INCAPACITADO. CInt rounds a fractional day count to the nearest
                ' integer.
                faltas = CInt(.Item("DAUS").Total)
                ' Example: SueldoIntegrado 500, Dias 15, extra day 1 and 2 absences gives 500 × 14
                ' × 0.02 = 140.
                Total_SAR = mTRABAJADOR.SueldoIntegrado * ((per.Dias + bisiesto) - faltas) * 0.02
                .Item("SAR").Total = Total_SAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "FORMULAS AYDE"

    ''' <summary>
    ''' Sets AYDE to a fixed amount, but only for an active worker of type "SAB" in company "003",
    ''' branch "043". Every other worker keeps whatever AYDE already holds.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Total_NOM As Double
                With mTRABAJADOR
                    If .Activo = True Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210 'precio de la membresia nuevo
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FORMULAS PERC"
    ''' <summary>
    ''' Rebuilds PERC as the sum of every concept of type "P" whose Totaliza flag is on.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            ' PERC is reset before the loop so that running the formula again does not add onto
            ' the previous result.
            mCONCEPTOS.Item("PERC").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza = True Then
                    With mCONCEPTOS.Item("PERC")
                        .Total = .Total + Concepto.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS DEDU"
    ''' <summary>
    ''' Rebuilds DEDU the same way as PERC, summing the concepts of type "D" with Totaliza on, after
    ''' first resetting DEDU to zero.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza = True Then
                    With mCONCEPTOS.Item("DEDU")
                        .Total = .Total + Concepto.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS CHEQ"
    ''' <summary>
    ''' Puts the net pay (PERC minus DEDU) into CHEQ for card or cheque payment, or into TOTA for
    ''' cash, and zeroes the other one.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total_PER As Double
            With mCONCEPTOS
                ' Example: PERC 5000 and DEDU 1200 give 3800. No floor is applied, so the net can
                ' be negative.
                Total_PER = .Item("PERC").Total - .Item("DEDU").Total

                ' The payment type is trimmed and upper-cased before comparing. A type other than
                ' these three leaves both CHEQ and TOTA unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total_PER
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total_PER
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Does the same net-pay split as c_CHEQ_NOMINA_ELECTRONICA_, and when there are deductions it
    ''' also records an overdraft through CreaSobreGiro and stores the shortfall in SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Total_PER As Double
                Dim trabajador As CLS_TRABAJADORc, per As CLS_PERIODO, res As Integer
                Dim sobregiro As Double

                trabajador = mTRABAJADOR
                per = mPERIODO

                Total_PER = .Item("PERC").Total - .Item("DEDU").Total

                ' With DEDU at zero neither CreaSobreGiro nor SGIRO is touched, so SGIRO keeps its
                ' earlier value.
                If .Item("DEDU").Total <> 0 Then
                    res = CLS_CONCEPTO.CreaSobreGiro(trabajador.Clave.Trim, per.SecuenciaActual, Total_PER, per.Clave.Trim)
                    ' Example: PERC 1000 and DEDU 1300 give a net of -300, so SGIRO becomes 300.
                    ' CHEQ or TOTA below still receives the negative -300.
                    If Total_PER < 0 Then
                        sobregiro = Total_PER * (-1)
                        .Item("SGIRO").Total = sobregiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Total_PER
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Total_PER
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function
    'CHEQ1*
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try

            ' Only card and cheque payments get a value. Cash workers keep CHEQ1 as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                With mCONCEPTOS
                    ' CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and REDO. Every one of
                    ' those keys must exist in the collection, otherwise the lookup throws and the
                    ' message box is shown.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FORMULAS TOTA"
    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU only for cash payment. For any other type TOTA is left
    ''' unchanged and CHEQ is not touched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS EXEN   IMERSS"
    ''' <summary>
    ''' EXEN is recomputed from scratch as the sum of the Exento amounts of every concept,
    ''' regardless of its type or Totaliza flag.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim exen As Double
            Dim Concepto As CLS_CONCEPTO

            exen = 0
            For Each Concepto In mCONCEPTOS
                exen = exen + Concepto.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = exen
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS EXDED   EXENTOS DEDUCIBLES"
    'EXDED:   Exentos x %
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)

        ' Splits EXEN into a deductible part EXDED and a remainder EXNDE, using FactorSubcidio as
        ' a percentage.
        Try
            Dim exded As Double 'exento deducible
            Dim exned As Double 'exento no deducible
            Dim porcent As Double

            With mCONCEPTOS
                ' With a factor of zero both EXDED and EXNDE keep their previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    porcent = gPARAMS02.FactorSubcidio / 100
                    ' Example: a factor of 60 gives 0.6, so an EXEN of 1000 splits into EXDED 600
                    ' and EXNDE 400.
                    exded = .Item("EXEN").Total * porcent
                    exned = .Item("EXEN").Total - exded
                    .Item("EXDED").Total = exded
                    .Item("EXNDE").Total = exned
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FORMULAS PGR1	PERCEPCION GRAVADA   -PGR2   GRAVADA REGLAMENTO IMPUESTOS    -PGR3	GRAVADA REGLAMENTO IMPUESTOS 02"
    ''' <summary>
    ''' Sums the Gravado amounts of all concepts by their Reglamento code: 80 into PGR1, 86 into
    ''' PGR2 and 79 into PGR3. Concepts with any other code are ignored.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rglIMSS As Double, _121 As Double, _A3 As Double
            Dim Concepto As CLS_CONCEPTO

            rglIMSS = 0
            _121 = 0
            _A3 = 0
            For Each Concepto In mCONCEPTOS
                With Concepto
                    Select Case .Reglamento
                        Case 80
                            rglIMSS = rglIMSS + .Gravado
                        Case 86
                            _121 = _121 + .Gravado
                        Case 79
                            _A3 = _A3 + .Gravado
                    End Select
                End With
            Next
            ' The three targets are overwritten rather than added to, so rerunning gives the same
            ' result. Contrast this with fnREGLAMENTO_IMPUESTOS, which accumulates.
            mCONCEPTOS.Item("PGR1").Total = rglIMSS
            mCONCEPTOS.Item("PGR2").Total = _121
            mCONCEPTOS.Item("PGR3").Total = _A3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS 2%SN BASE   B2%N NOMINA PARA EL CALCULO DEL 2 % SOBRE NOMINA    'BIETU BASE DE IETU"
    ''' <summary>
    ''' Builds the payroll-tax base B2%N and the tax 2%SN from the concepts listed in Conceptos2pSn,
    ''' and the base BIETU from those listed in ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim clave_c As String
            Dim Concepto As CLS_CONCEPTO

            ' All three targets are zeroed first because the loop only adds to them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each Concepto In mCONCEPTOS
                ' The key wrapped in commas is searched for in Conceptos2pSn, also wrapped in
                ' commas with its spaces removed, so only a whole key matches and the last entry
                ' needs no comma of its own.
                clave_c = Concepto.Clave.Trim & ","
                ' Only perceptions (type "P") with a nonzero Total and Totaliza on count toward
                ' 2%SN and B2%N.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & clave_c) And Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 And Concepto.Totaliza Then
                    With mCONCEPTOS.Item("2%SN")
                        ' Example: with a rate of 0.02, a concept total of 1000 adds 20 to 2%SN
                        ' and 1000 to B2%N.
                        .Total = .Total + Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    End With
                    With mCONCEPTOS.Item("B2%N")
                        .Total = .Total + Concepto.Total
                    End With
                End If

                ' The key must match a whole entry of ConceptosIETU, as above. Concepts of any
                ' type and with Totaliza off are included.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Concepto.Clave.Trim & ",") Then
                    With mCONCEPTOS.Item("BIETU")
                        .Total = .Total + Concepto.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS DINCAP..."
    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, and zeroes the net-pay
    ''' concept that matches the payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Unlike the other formulas, the Else branch here covers every type other than card or
            ' cheque, including cash and unrecognised types, and zeroes TOTA for all of them.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAL"
    ''' <summary>
    ''' Runs only when 01A has at least one captured amount. It derives 01A, then 61 from half of
    ''' 01A, then 50 from 61 minus CHEQ, preferring any captured value at each step.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajador As CLS_TRABAJADORc, per As CLS_PERIODO, DIASMES As Integer
            Dim IMSSO As Double, _51 As Double, _61 As Double

            trabajador = mTRABAJADOR
            per = mPERIODO
            Dim conceptos As CLS_COLLECTION_CONCEPTOS
            conceptos = mCONCEPTOS
            DIASMES = DateTime.DaysInMonth(Year(per.FechaInicial), Month(per.FechaInicial))
            IMSSO = conceptos.Item("50").Total
            If conceptos.Item("01A").Cap1 <> 0 Or conceptos.Item("01A").Cap2 <> 0 Or conceptos.Item("01A").Cap3 <> 0 Then

                If conceptos.Item("01A").Cap1 <> 0 Then
                    ' Cap1 is converted with the exchange rate. Example: Cap1 100 and TipoCambio
                    ' 17 give 1700, so half of it, 850, becomes the default for 61.
                    conceptos.Item("01A").Total = conceptos.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    _61 = conceptos.Item("01A").Total / 2
                Else
                    ' Cap3 is taken as an amount already in local currency, with no conversion. If
                    ' only Cap2 is set, neither branch runs, and the default for 61 stays at 0.
                    If conceptos.Item("01A").Cap3 <> 0 Then
                        conceptos.Item("01A").Total = conceptos.Item("01A").Cap3
                        _61 = conceptos.Item("01A").Total / 2
                    End If
                End If

                ' Captured values take priority in the order Cap1, Cap2, Cap3, and only when all
                ' three are zero is 61 computed.
                If conceptos.Item("61").Cap1 <> 0 Then
                    conceptos.Item("61").Total = conceptos.Item("61").Cap1
                Else
                    If conceptos.Item("61").Cap2 <> 0 Then
                        conceptos.Item("61").Total = conceptos.Item("61").Cap2
                    Else
                        If conceptos.Item("61").Cap3 <> 0 Then
                            conceptos.Item("61").Total = conceptos.Item("61").Cap3
                        Else
                            ' Example: a default of 850 and a 65A of 50 give 800. That result is
                            ' then saved into Cap1 and marked captured, so the next run takes the
                            ' Cap1 branch and returns the same value.
                            conceptos.Item("61").Total = _61 - conceptos.Item("65A").Total
                            conceptos.Item("61").Cap1 = conceptos.Item("61").Total
                            conceptos.Item("61").Capturado = True
                            conceptos.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End If

                If conceptos.Item("50").Cap1 <> 0 Then
                    ' Cap1 holds the amount before CHEQ is taken off, so a rerun gives the same total.
                    ' CHEQ must already be computed for this period.
                    conceptos.Item("50").Total = conceptos.Item("50").Cap1 - conceptos.Item("CHEQ").Total
                    conceptos.Item("50").Capturado = True
                    conceptos.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                Else
                    If conceptos.Item("50").Cap2 <> 0 Then
                        conceptos.Item("50").Total = conceptos.Item("50").Cap2
                    Else
                        If conceptos.Item("50").Cap3 <> 0 Then
                            conceptos.Item("50").Total = conceptos.Item("50").Cap3
                        Else
                            ' 50 starts from the total of 61 just set. Example: 61 at 800 and CHEQ
                            ' at 300 give 50 a total of 500, with Cap1 holding 800.
                            conceptos.Item("50").Cap1 = conceptos.Item("61").Total
                            conceptos.Item("50").Total = conceptos.Item("50").Cap1 - conceptos.Item("CHEQ").Total
                            conceptos.Item("50").Capturado = True
                            conceptos.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "FORMULAS BASE DE IETU"
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Espirit.CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region "FORMULAS PGR1	PERCEPCION GRAVADA   -PGR2   GRAVADA REGLAMENTO IMPUESTOS    -PGR3	GRAVADA REGLAMENTO IMPUESTOS 02"
    ''' <summary>
    ''' Adds a single concept's taxable part (Total minus Exento) to PGR1, PGR2 or PGR3, chosen by
    ''' its Reglamento code 80, 86 or 79.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTO
                Select Case .Reglamento
                    Case 80
                        With mCONCEPTOS.Item("PGR1")
                            ' This adds to the running total instead of replacing it, so calling
                            ' it twice for the same concept counts that concept twice.
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case 86
                        With mCONCEPTOS.Item("PGR2")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case 79
                        With mCONCEPTOS.Item("PGR3")
                            .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                End Select
            End With

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "FORMULAS DEDUCCIONES "
    'FALSAS   aplicacion de saldo en deducciones
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        ' For each deduction, a captured concept takes its first nonzero captured amount.
        ' Otherwise, when AplicaSaldos is on and the concept tracks a balance,
        ' fnCALCULaSALDoCONCEPTo works it out from mSALDOS and Operacion.
        Try
            Dim Concepto As CLS_CONCEPTO

            For Each Concepto In mCONCEPTOS
                With Concepto
                    ' The type is upper-cased here, so a lowercase "d" also counts as a deduction,
                    ' unlike in the DEDU formula.
                    If .TipoConcepto.Trim.ToUpper = "D" Then
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                ' A captured deduction with all three amounts at zero ends up at
                                ' zero rather than keeping its earlier Total.
                                .Total = 0
                            End If
                        Else
                            If AplicaSaldos Then
                                If .IsManejaSaldo Then
                                    fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                                End If
                            End If
                        End If
                        ' Every deduction, whether captured or from a balance, has its exempt and
                        ' taxable parts cleared.
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub
#End Region
    'OTRAS FUNCIONES

    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As DateTime
        'DECLARACION DE VARIABLES
        Dim mes As Integer, dia As Integer, strFecha As String, change As Integer, primeraFecha As DateTime, diferencia As Integer

        'OBTENGO EL MES Y EL DIA DE LA FECHA INGRESADA
        mes = FechaIngreso.Month
        ' Returns the most recent anniversary of the hiring date: this year's if it has already
        ' passed by the day count, otherwise last year's.
        dia = FechaIngreso.Day

        'OBTENGO EL AÑO BISIESTO (FEBRERO 29) cuando se de (29/02/2004)
        'y el año actual no es bisiesto

        change = 0
        ' A 29 February hiring date has no match in a non-leap year, so the day is moved back to
        ' the 28th.
        If mes = 2 And dia = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then change = 1
        End If

        If change Then
            ' Example: hired 29/02/2004 and the current year is not a leap year gives 28/02 of
            ' this year. The string is day/month/year and is parsed in that exact order.
            strFecha = (dia - 1) & "/" & mes & "/" & DateTime.Now.Year.ToString

        Else
            strFecha = dia & "/" & mes & "/" & DateTime.Now.Year.ToString
        End If
        ' The invariant culture and the exact "d/M/yyyy" pattern make the parse independent of the
        ' machine's regional date settings.
        primeraFecha = DateTime.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Date.Now carries the time of day while primeraFecha is at midnight, and the result
        ' depends on the whole day difference between them.
        diferencia = DateDiff(DateInterval.Day, primeraFecha, Date.Now)

        ' Example: hired 15/03/2010 and today 10/01 gives a negative difference, so the code falls
        ' through to 15/03 of last year.
        If diferencia > 0 Then Return primeraFecha

        change = 0
        If mes = 2 And dia = 29 Then
            ' The leap-year check is repeated for last year, because that year may differ from the
            ' current one.
            If Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then change = 1
        End If

        If change Then
            strFecha = (dia - 1) & "/" & mes & "/" & (DateTime.Now.Year - 1)
        Else
            strFecha = dia & "/" & mes & "/" & (DateTime.Now.Year - 1)
        End If
        Return DateTime.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

    End Function
End Class
