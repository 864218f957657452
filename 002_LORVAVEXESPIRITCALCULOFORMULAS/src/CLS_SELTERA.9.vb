' Calculates payroll provisions, totals and payment splits for one worker in one period. Each
' method reads and writes the Total and capture fields of concepts looked up by key in the shared
' concept collection, so concepts filled by one method are inputs to the next. The call order
' therefore matters: day counts before the SAR provision, PERC and DEDU before the net-pay splits,
' and CHEQ before the foreign-currency split. Every c_ and fn method catches its own exception and
' shows it in a message box, leaving whatever it had already written in place. fnUltimoAniversario
' works from the system clock rather than the period.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Partial Public Class CLS_SELTERA : Implements I_FORMULARIO

    ''' <summary>
    ''' Writes the vacation-premium provision into PROPV instead of returning it. It looks up the
    ''' vacation days and premium percentage for the worker's type and year of service, then
    ''' prorates them over the days counted in DVIG, DVAC and DPEND.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Antiguedad As Integer
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim rDATOS() As DataRow
        Dim Prima_VAC As Double
        Dim Vacaciones As Integer
        Try
            mCONCEPTO = mCONCEPTOS
            ' Completed years of service to the period end. The +1 makes the first year of service
            ' 1, not 0.
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Filter expression on the in-memory table; single quotes in the worker type are
            ' doubled so they stay inside the literal, and seniority is compared as text.
            rDATOS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & CStr(Antiguedad) & "'")
            ' With no row for this type and seniority the provision is 0 rather than an error.
            If rDATOS.Length > 0 Then
                Vacaciones = rDATOS(0)("dias_vacaciones")
                ' Prima_VAC holds the premium percentage here and is overwritten with the amount
                ' on the next line.
                Prima_VAC = rDATOS(0)("porcentaje_prima")
                ' Days/365 times counted days times daily salary times percent. Example: 12
                ' vacation days, 15 counted days, daily salary 200 and 25 percent give 12/365*15 =
                ' 0.4932, *200 = 98.63, *0.25 = 24.66.
                Prima_VAC = ((Vacaciones / CDbl(365)) * (mCONCEPTO("DVIG").Total + mCONCEPTO("DVAC").Total + mCONCEPTO("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (Prima_VAC / 100)
            Else
                Prima_VAC = 0
            End If
            mCONCEPTO("PROPV").Total = Prima_VAC
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    ''' <summary>
    ''' Provision is integrated salary times worked days (period days minus absences) times 0.02,
    ''' written into SAR.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim rDATOS() As DataRow
        Dim DiasAus, savo As Integer, SMINS As Double
        Try
            mCONCEPTO = mCONCEPTOS
            ' DAUS is filled from the worker's absence days by c_NO_CALCULADO_INCAPACITADO; CInt
            ' rounds any fraction to a whole day.
            DiasAus = CInt(mCONCEPTO("DAUS").Total)
            ' Example: integrated salary 500, 15 period days and 3 absences give 500*12*0.02 =
            ' 120.
            SMINS = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasAus) * 0.02
            mCONCEPTO("SAR").Total = SMINS
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Both totals are reset first so a repeated run over the same collection does not add
            ' on top of the previous result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0   ' ##### MODIFICADO
            For Each mCONCEPTO In mCONCEPTOS
                ' PERC counts only perception concepts flagged to totalize.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                ' NOGR counts perception concepts of class AJUSTE whether or not they totalize, so
                ' an adjustment can land in both sums.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total  ' ##### MODIFICADO
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Reset first for the same reason as in c_PERC_PERCEPCIONES_; only deduction concepts
            ' flagged to totalize are added.
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    ''' <summary>
    ''' Splits net pay (PERC minus DEDU, so both must already be computed) into exactly one of TARJ,
    ''' CHEQ or TOTA by the worker's payment type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS, TOT_NETO As Double
        Try
            mCONCEPTO = mCONCEPTOS
            '###################################################################################
            TOT_NETO = (mCONCEPTO("PERC").Total - mCONCEPTO("DEDU").Total)
            ' All three targets are zeroed first, so a payment type other than the three matched
            ' leaves every split at 0.
            mCONCEPTO("CHEQ").Total = 0
            mCONCEPTO("TOTA").Total = 0
            mCONCEPTO("TARJ").Total = 0
            '###################################################################################
            'NOMINA ELECTRONICA
            '###################################################################################
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCONCEPTO("TARJ").Total = TOT_NETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTO("CHEQ").Total = TOT_NETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONCEPTO("TOTA").Total = TOT_NETO
            End If
            '###################################################################################
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            ' Only card and cheque payments get CHEQ1; for other types it keeps whatever value it
            ' had.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTO = mCONCEPTOS
                ' CHEQ1 is perceptions minus concepts 51, 59, 65 and REDO only, not the full DEDU
                ' total.
                mCONCEPTO("CHEQ1").Total = mCONCEPTO("PERC").Total - (mCONCEPTO("51").Total + mCONCEPTO("59").Total + mCONCEPTO("65").Total + _
                mCONCEPTO("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same net as c_CHEQ_NOMINA_ELECTRONICA_ into TOTA, but only for cash payment;
    ''' other types leave TOTA untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONCEPTO = mCONCEPTOS
                mCONCEPTO("TOTA").Total = mCONCEPTO("PERC").Total - mCONCEPTO("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, Exen As Double
        Try
            Exen = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads (perception with nonzero total) Or key
                ' 49; concept 49 adds its exempt part whatever its type or total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And Not (mCONCEPTO.Total = 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    Exen += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = Exen
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the three taxable buckets from each concept's Gravado by regulation number 80, 86
    ''' or 79, overwriting earlier bucket totals; any other regulation is ignored.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, PGR1 As Double, PGR2 As Double, PGR3 As Double

        Try
            PGR1 = 0
            PGR2 = 0
            PGR3 = 0

            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        PGR1 += mCONCEPTO.Gravado
                    Case 86
                        PGR2 += mCONCEPTO.Gravado
                    Case 79
                        PGR3 += mCONCEPTO.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1").Total = PGR1
            mCONCEPTOS("PGR2").Total = PGR2
            mCONCEPTOS("PGR3").Total = PGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO, CLAVE As String
        Try
            mCONCEPTOS("2%SN").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The key wrapped in commas is searched for inside Conceptos2pSn, also wrapped in
                ' commas with its spaces removed, so only a whole key matches and the last key
                ' needs no trailing comma.
                CLAVE = "," & mCONCEPTO.Clave.Trim & ","
                ' InStr gives the match position, 0 when absent. Example: a list "01, 05" becomes
                ' ",01,05,", so key 05 matches and key 0 does not.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", CLAVE) And mCONCEPTO.TipoConcepto.Trim = "P" And Not (mCONCEPTO.Total = 0) And mCONCEPTO.Totaliza Then
                    ' Only nonzero, totalizing perceptions in the list add; each adds its total
                    ' times the global rate, so 1000 at a rate of 0.02 adds 20.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into their concepts and
    ''' zeroes the payment total for the pay type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque clear CHEQ; every other payment type, including unknown ones, clears
            ' TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    'DIVISAS EXTRANJERAS
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim DiasPensiones As Integer, PensionAlimenticia As Double, DiasMes As Integer, EFE_GRA As Double, EFE_EXE As Double, TOTCERO As Double
        Try
            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mCONCEPTO = mCONCEPTOS
            PensionAlimenticia = mCONCEPTO("50").Total
            If mCONCEPTO("01A").Cap1 <> 0 Or mCONCEPTO("01A").Cap2 <> 0 Or mCONCEPTO("01A").Cap3 <> 0 Then
                ' Cap1 is a foreign amount converted at the global exchange rate, and Cap3 is
                ' taken as already converted. With only Cap2 set, 01A keeps its total and TOTCERO
                ' stays 0.
                If mCONCEPTO("01A").Cap1 <> 0 Then
                    mCONCEPTO("01A").Total = (mCONCEPTO("01A").Cap1) * gPARAMS02.TipoCambio
                    TOTCERO = (mCONCEPTO("01A").Total / 2)
                Else
                    If mCONCEPTO("01A").Cap3 <> 0 Then
                        mCONCEPTO("01A").Total = mCONCEPTO("01A").Cap3
                        TOTCERO = (mCONCEPTO("01A").Total / 2)
                    End If
                End If

                ' A captured value for 61 wins in order Cap1, Cap2, Cap3; otherwise 61 is derived.
                If mCONCEPTO("61").Cap1 <> 0 Then
                    mCONCEPTO("61").Total = mCONCEPTO("61").Cap1
                ElseIf mCONCEPTO("61").Cap2 <> 0 Then
                    mCONCEPTO("61").Total = mCONCEPTO("61").Cap2
                ElseIf mCONCEPTO("61").Cap3 <> 0 Then
                    mCONCEPTO("61").Total = mCONCEPTO("61").Cap3
                Else
                    ' Half of 01A minus 65A. Example: Cap1 100 at rate 18 gives 1800, half is 900,
                    ' and with 65A at 150 concept 61 becomes 750.
                    mCONCEPTO("61").Total = TOTCERO - mCONCEPTO("65A").Total
                    ' The derived value is stored as a capture and marked captured, so a later run
                    ' takes the Cap1 branch above instead of recomputing.
                    mCONCEPTO("61").Cap1 = mCONCEPTO("61").Total
                    mCONCEPTO("61").Capturado = True
                    mCONCEPTO("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' Concept 50 reads CHEQ, so the net-pay split must already have run.
                If mCONCEPTO("50").Cap1 <> 0 Then
                    mCONCEPTO("50").Cap1 = mCONCEPTO("50").Cap1 - mCONCEPTO("CHEQ").Total
                    mCONCEPTO("50").Total = mCONCEPTO("50").Cap1

                    mCONCEPTO("50").Capturado = True
                    mCONCEPTO("50").InsertIncidencia(mTRABAJADOR.Clave)
                Else
                    If mCONCEPTO("50").Cap2 <> 0 Then
                        mCONCEPTO("50").Total = mCONCEPTO("50").Cap2
                    ElseIf mCONCEPTO("50").Cap3 <> 0 Then
                        mCONCEPTO("50").Total = mCONCEPTO("50").Cap3
                    Else
                        ' Derived as 61 minus the cheque amount; example: 61 at 750 and CHEQ at
                        ' 300 give 450. It is then stored as a capture the same way as 61.
                        mCONCEPTO("50").Cap1 = mCONCEPTO("61").Total - mCONCEPTO("CHEQ").Total
                        mCONCEPTO("50").Total = mCONCEPTO("50").Cap1

                        mCONCEPTO("50").Capturado = True
                        mCONCEPTO("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Function

    ''' <summary>
    ''' Fills only perception concepts whose total is still 0; concepts that already have a total
    ''' keep their total, exempt and taxable values.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' Captured concepts take the first nonzero capture in order Cap1, Cap2, Cap3,
                    ' else 0; uncaptured ones stay at 0.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    ' The comparison with NORMAL is exact, without trimming or case folding; any
                    ' other class gets no taxable amount.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Sub

    ''' <summary>
    ''' Adds one concept's taxable part (total minus exempt) to the bucket for its regulation, so
    ''' the buckets must start from 0 and each concept be passed once. Unlike
    ''' c_PGR1_PERCEPCION_GRAVADA_, it accumulates instead of overwriting.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PGR1, PGR2, PGR3 As CLS_CONCEPTO
        Try
            Select Case mCONCEPTO.Reglamento 'en tablas del sat
                Case 80
                    PGR1 = mCONCEPTOS("PGR1")
                    PGR1.Total = PGR1.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    PGR2 = mCONCEPTOS("PGR2")
                    PGR2.Total = PGR2.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    PGR3 = mCONCEPTOS("PGR3")
                    PGR3.Total = PGR3.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Sub

    ''' <summary>
    ''' Unlike fnAplicaPercepciones, it processes every deduction concept whatever its current
    ''' total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, _
    ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured deductions take the first nonzero capture in order Cap1, Cap2,
                    ' Cap3, else 0.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions go to fnCALCULaSALDoCONCEPTo only when balances
                        ' are applied and the concept keeps a balance; otherwise their total is
                        ' left as is.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message) ' ########## MODIFICADO
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that falls on or before today, measured
    ''' from the system clock.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Mes As Integer
        Dim Dia As Integer
        Dim sFecha As String
        Dim Fecha As Date

        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        ' A leap-day hire date has no anniversary in a common year, so the day before it is used
        ' instead.
        If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year) Then
            sFecha = CStr(Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
        Else
            sFecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If
        ' The text is day/month/year and is parsed with that exact format.
        Fecha = Date.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim dias As Integer = DateDiff(DateInterval.Day, Fecha, Date.Today)
        ' Fecha and Today are both midnight, so on the anniversary itself the day difference is
        ' 0. That day returns this year's anniversary.
        If dias >= 0 Then
            Return Fecha
        Else
            ' This year's anniversary is still ahead, so last year's is built with the same
            ' leap-day rule checked against last year.
            If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1) Then
                sFecha = CStr(Dia - 1) & "/" & Mes & "/" & CStr(Date.Now.Year - 1)
            Else
                sFecha = Dia & "/" & Mes & "/" & CStr(Date.Now.Year - 1)
            End If
            Return Date.ParseExact(sFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
