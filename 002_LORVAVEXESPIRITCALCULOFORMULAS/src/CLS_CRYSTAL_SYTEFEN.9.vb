' Payroll formula routines compute provisions, tax bases, totals and net pay for one worker and
' period. Each routine reads and writes the Total of entries in the shared concept collection,
' looked up by key such as "DNOM" or "PERC". The provision routines look up day counts in
' dbTIPOSINTEGRACION by worker type and seniority. The totals routines (PERC, DEDU) must run
' before c_CHEQ_NOMINA_ELECTRONICA2_, which reads their results. Every routine catches its own
' exceptions and shows them in a MessageBox instead of rethrowing, so a failed step leaves earlier
' writes in place and the run continues.
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_SYTEFEN
   Implements I_FORMULARIO


    ''' <summary>
    ''' Accrues the Christmas bonus provision into AGUI as bonus days/365 × days worked × daily
    ''' wage. For example, 15 bonus days, DNOM 15, SEPD 0, DPEND 0, no extra day and a daily wage of
    ''' 300 gives 15/365 × 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim mLISTADO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mTrabajaSabado As Integer = IIf(Mid(mPERIODO1.Categoria, 1, 1) = "S", 1, 0)
            ' The day count of the month containing FechaInicial, not FechaFinal, decides whether
            ' the extra day below can apply.
            Dim mDiasMesCal As Integer = Date.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
            Dim mDiasMesInc As Integer = 0
            ' One extra day is counted only when the month has 31 days, the period category starts
            ' with "Q", the period closes the month, the worker type starts with "C" and
            ' gPARAMS02.PagoConfianza is set. Mid(...,1,1) takes the first character.
            If mDiasMesCal = 31 And Mid(mPERIODO1.Categoria, 1, 1) = "Q" And mPERIODO1.IsMesFin And Mid(mTRABAJADOR1.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then mDiasMesInc = 1
            ' Completed years of service are counted, and the +1 makes the first year 1. For
            ' example, hired in December 2020 with FechaFinal in January 2021 gives 0 + 1 = 1.
            ' The result must match the antiguedad column of
            ' dbTIPOSINTEGRACION.
            Dim mANTIGUEDAD As Integer
            'Variables para  aguinaldo 
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 '' ya no redondear
            'fnBuscaFactoresIntegracion
            Dim mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' " + "AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim iDIAS_AGUINALDO As Integer
            Dim dAGUI As Double

            ' With no matching row, dAGUI keeps its default of 0, so AGUI is still written and
            ' becomes 0.
            If mRows.Length > 0 Then

                iDIAS_AGUINALDO = mRows(0)("dias_aguinaldo")
                dAGUI = iDIAS_AGUINALDO / 365 * (mLISTADO_CONCEPTOS.Item("DNOM").Total + mLISTADO_CONCEPTOS.Item("SEPD").Total + mLISTADO_CONCEPTOS.Item("DPEND").Total + mDiasMesInc) * mTRABAJADOR1.SueldoDiario

            End If

            mLISTADO_CONCEPTOS.Item("AGUI").Total = dAGUI
            Return Nothing

        Catch ex As Exception
            ' On error AGUI is not written and keeps whatever value it had before the call.
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Vacation provision into PVAC, built the same way as the bonus provision but with the
    ''' dias_vacaciones column. For example, 12 vacation days, 15 days worked and a wage of 300
    ''' gives 12/365 × 15 × 300 ≈ 147.95.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mLISTADO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mPERIODO1 As CLS_PERIODO
        Dim mANTIGUEDAD As Integer

        Dim mTrabajaSabado As Integer
        Dim dias_por_mes As Integer
        Dim dias_para_incapacidadesycreditos As Integer

        Dim iDIAS_VACACIONES As Integer
        Dim dPVAC As Double

        Try
            mLISTADO_CONCEPTOS = mCONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO

            mTrabajaSabado = IIf(Mid(mPERIODO1.Categoria, 1, 1) = "S", 1, 0)

            dias_por_mes = Date.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))

            dias_para_incapacidadesycreditos = 0
            If dias_por_mes = 31 And Mid(mPERIODO1.Categoria, 1, 1) = "Q" And mPERIODO1.IsMesFin And Mid(mTRABAJADOR1.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then dias_para_incapacidadesycreditos = 1

            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' " + "AND antiguedad = '" & mANTIGUEDAD & "'")
            ' Reset so that a missing table row writes 0 to PVAC rather than an earlier value.
            dPVAC = 0

            If mRows.Length > 0 Then
                iDIAS_VACACIONES = mRows(0)("dias_vacaciones")
                ' DNOM, SEPD and DPEND must all exist in the collection. A missing key makes Item
                ' fail, the catch shows the message, and PVAC is left untouched.
                dPVAC = iDIAS_VACACIONES / 365 * (mLISTADO_CONCEPTOS.Item("DNOM").Total + mLISTADO_CONCEPTOS.Item("SEPD").Total + mLISTADO_CONCEPTOS.Item("DPEND").Total + dias_para_incapacidadesycreditos) * mTRABAJADOR1.SueldoDiario
            End If

            mLISTADO_CONCEPTOS.Item("PVAC").Total = dPVAC
            Return Nothing

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Retirement (SAR) provision at 2% of the integrated wage over the period's paid days less
    ''' absence days. For example, SueldoIntegrado 400, Dias 15, one extra day and DAUS 2 give 400 ×
    ''' (16 − 2) × 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mLISTADO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mPERIODO1 As CLS_PERIODO

        Dim dias_por_mes As Integer
        Dim dias_para_incapacidadesycreditos As Integer

        Dim iDAUS As Integer
        Dim dSAR As Double


        Try

            mLISTADO_CONCEPTOS = mCONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO

            dias_por_mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            dias_para_incapacidadesycreditos = 0

            If dias_por_mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR1.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then dias_para_incapacidadesycreditos = 1

            ' The DAUS total is assigned to an Integer, so any fractional absence count is rounded
            ' by the conversion before it is subtracted.
            iDAUS = mLISTADO_CONCEPTOS.Item("DAUS").Total
            ' Nothing keeps the day count from going negative: if DAUS exceeds the period days,
            ' SAR comes out negative.
            dSAR = mTRABAJADOR.SueldoIntegrado * ((mPERIODO.Dias + dias_para_incapacidadesycreditos) - iDAUS) * (2 / 100)

            mLISTADO_CONCEPTOS.Item("SAR").Total = dSAR
            Return Nothing


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Vacation premium provision into PROPV: the vacation provision scaled by the row's
    ''' porcentaje_prima. Unlike PVAC and AGUI, this sum adds no extra day for 31-day months.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mLISTADO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTrabajaSabado As Integer
        Dim mANTIGUEDAD As Integer
        Dim dPROPV As Double
        Dim iDIAS_VACACIONES As Integer

        Try
            mLISTADO_CONCEPTOS = mCONCEPTOS

            mTrabajaSabado = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            ' MOSTRADO EN EL CALCULO DE PVAC_PRIMA_VACACIONES
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            '' ya no redondear
            'fnBuscaFactoresIntegracion

            Dim mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' " + "AND antiguedad = '" & mANTIGUEDAD & "'")

            ' With no row, dPROPV keeps its default of 0, and 0 is written to PROPV.
            If mRows.Length > 0 Then
                iDIAS_VACACIONES = mRows(0)("dias_vacaciones")


                Dim PorcentajePrima As Double

                PorcentajePrima = mRows(0)("porcentaje_prima")
                ' For example, 12 vacation days, 15 days worked, a wage of 300 and a 25 percent
                ' premium give 12/365 × 15 × 300 × 0.25 ≈ 36.99.
                dPROPV = iDIAS_VACACIONES / 365 * (mLISTADO_CONCEPTOS.Item("DNOM").Total + mLISTADO_CONCEPTOS.Item("SEPD").Total + mLISTADO_CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)

            End If


            mLISTADO_CONCEPTOS.Item("PROPV").Total = dPROPV


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Builds three accumulators in one pass over the collection. B2%N is the base for the payroll
    ''' tax, 2%SN is that base times the rate parameter, and BIETU is the base built from the
    ''' ConceptosIETU list.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three outputs are zeroed first because the loop adds with +=. Without this, a
            ' second run for the same worker would double them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            '' SUMA PERCEPCIONES y MARCA
            Dim mConcepto As CLS_CONCEPTO
            Dim mstrCONCEPTO As String

            For Each mConcepto In mCONCEPTOS
                mstrCONCEPTO = mConcepto.Clave.Trim + ","
                ' A key matches only as a whole entry of Conceptos2pSn, wrapped in commas with its
                ' spaces removed. InStr returns a position, and And with the Boolean
                ' terms leaves it nonzero only when all of them are true.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mstrCONCEPTO) And (mConcepto.TipoConcepto.Trim = "P") And (Not (mConcepto.Total = 0)) And (mConcepto.Totaliza)) Then
                    ' The rate parameter is applied as a plain multiplier, so it is held as a
                    ' fraction. For example, with 0.02, a qualifying concept of 1000 adds 20 to
                    ' 2%SN and 1000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += mConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mConcepto.Total
                End If

                ' This test compares the key with each comma-separated entry of ConceptosIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mConcepto.Clave.Trim & ",") Then
                    ' BIETU adds every listed concept whatever its type, sign, zero total or
                    ' Totaliza flag, unlike the 2% sum above.
                    mCONCEPTOS.Item("BIETU").Total += mConcepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function

    '******************************************************************************************************
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Recomputes PERC as the sum of perceptions flagged Totaliza, and NOGR as the sum of
        ' perceptions of class AJUSTE whether flagged or not. Both are reset first because the
        ' loop accumulates with +=.
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            '' SUMA PERCEPCIONES 
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Totaliza) Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If
                If (mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.ClaseCon.Trim() = "AJUSTE") Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)

        End Try

    End Function

    '******************************************************************************************************
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Recomputes DEDU as the sum of deductions flagged Totaliza. It must run before
        ' c_CHEQ_NOMINA_ELECTRONICA2_, which subtracts DEDU from PERC.
        Try

            '' SUMA DEDUCCIONES
            mCONCEPTOS.Item("DEDU").Total = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim() = "D" And mCONCEPTO.Totaliza) Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try


    End Function


    '******************************************************************************************************
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Derives net pay as PERC − DEDU, records an overdraft when deductions exist, and puts the
        ' net amount in the payout concept that matches the worker's payment type.
        Try
            Dim mLISTADO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO

            Dim mResultado As Integer
            Dim mSueldoNeto As Double

            mSueldoNeto = 0
            mSueldoNeto = mLISTADO_CONCEPTOS.Item("PERC").Total - mLISTADO_CONCEPTOS.Item("DEDU").Total

            ' When DEDU is 0, CreaSobreGiro is not called and SGIRO keeps its previous total,
            ' unless the captured value below overrides it.
            If Not (mLISTADO_CONCEPTOS.Item("DEDU").Total = 0) Then
                mResultado = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR1.Clave.Trim(), mPERIODO1.SecuenciaActual, mSueldoNeto, mPERIODO1.Clave.Trim())
                If mSueldoNeto < 0 Then
                    Dim dSGIRO As Double
                    ' The overdraft is stored as a positive amount. For example, a net of −250
                    ' puts 250 in SGIRO.
                    dSGIRO = mSueldoNeto * -1
                    mLISTADO_CONCEPTOS.Item("SGIRO").Total = dSGIRO
                Else
                    mLISTADO_CONCEPTOS.Item("SGIRO").Total = 0
                End If
            End If
            ' A captured SGIRO always replaces the computed one, even when DEDU was 0.
            If mLISTADO_CONCEPTOS.Item("SGIRO").Capturado Then mLISTADO_CONCEPTOS.Item("SGIRO").Total = mLISTADO_CONCEPTOS.Item("SGIRO").Cap1

            mLISTADO_CONCEPTOS.Item("CHEQ").Total = 0
            mLISTADO_CONCEPTOS.Item("TOTA").Total = 0
            mLISTADO_CONCEPTOS.Item("TARJ").Total = 0
            ' Only one payout concept receives the net, chosen by TipoPago with case ignored after
            ' trimming. Any other payment type leaves all three at 0. The net is stored as is, so
            ' it can be negative here.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                mLISTADO_CONCEPTOS.Item("TARJ").Total = mSueldoNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mLISTADO_CONCEPTOS.Item("CHEQ").Total = mSueldoNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mLISTADO_CONCEPTOS.Item("TOTA").Total = mSueldoNeto
            End If

            Return Nothing


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try

    End Function

    '******************************************************************************************************
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Zeroes the same three payout concepts that c_CHEQ_NOMINA_ELECTRONICA2_ fills, so no
        ' amount is paid for the worker.
        Try


            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try


    End Function

    '******************************************************************************************************
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the taxable part of one concept (Total − Exento) to PGR1, PGR2 or PGR3, chosen by
        ' its Reglamento code 80, 86 or 79. Any other code adds nothing. Callers running it over a
        ' whole collection must zero those three first, because it only accumulates.
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub


    '******************************************************************************************************
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal Operacion As String)
        ' Fills perceptions that have no computed total yet from their captured values, taking the
        ' first nonzero of Cap1, Cap2 and Cap3. Concepts that already have a total are skipped, so
        ' computed amounts are never overwritten.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper() = "P" And mCONCEPTO.Total = 0 Then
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
                    ' Each perception handled here is treated as fully taxable or not at all.
                    ' ClaseCon is compared without trimming, so "NORMAL " with padding counts as
                    ' not NORMAL and gets Gravado 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub

    '******************************************************************************************************
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                             ByVal AplicaSaldos As Boolean,
                             ByVal Operacion As String)
        ' Unlike perceptions, deductions are handled whatever their current total. A captured
        ' value always wins. Otherwise, when AplicaSaldos is set and the concept carries a
        ' balance, fnCALCULaSALDoCONCEPTo sets it from mSALDOS for the given Operacion.
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper() = "D" Then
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
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)

                            End If
                        End If


                    End If
                    ' Deductions never carry an exempt or taxable part, so both are reset on every
                    ' deduction, including those left unchanged above.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0


                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that is on or before today. It tries
    ''' this year's date first and falls back to last year's. myear holds the month and myearp1 the
    ''' day, despite their names.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim Interval As Integer
        Dim mfecha As String

        Dim myear As Integer
        Dim myearp1 As Integer

        Dim fechaReferencia As Date

        myear = FechaIngreso.Month
        myearp1 = FechaIngreso.Day

        '' ES BISIESTO
        If (myear = 2 And myearp1 = 29) AndAlso Not (Date.IsLeapYear(System.DateTime.Now.Year)) Then
            ' A 29 February hire date has no match in a non-leap year, so 28 February is used. For
            ' example, a hire on 29/02/2016 gives 28/2 of this year when this year is not a leap
            ' year.
            mfecha = (myearp1 - 1).ToString + "/" + myear.ToString + "/" + System.DateTime.Now.Year.ToString

        Else
            mfecha = myearp1.ToString + "/" + myear.ToString + "/" + System.DateTime.Now.Year.ToString

        End If


        ' The string is day/month/year and is parsed with that exact layout.
        fechaReferencia = DateTime.ParseExact(mfecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        Interval = DateDiff(DateInterval.Day, fechaReferencia, System.DateTime.Now)

        ' DateDiff counts midnights crossed, so on the anniversary day itself Interval is 0 and
        ' this year's date is returned. For example, a hire date of 15/03 gives 15/03 of
        ' this year on 20/06, and 15/03 of last year on 10/01.
        If (Interval >= 0) Then
            Return fechaReferencia
        Else

            ' The same 29 February rule is checked again for last year, because that year's leap
            ' status can differ from this year's.
            If (myear = 2 And myearp1 = 29) AndAlso Not (Date.IsLeapYear(System.DateTime.Now.Year - 1)) Then

                mfecha = (myearp1 - 1).ToString + "/" + myear.ToString + "/" + (System.DateTime.Now.Year - 1).ToString
            Else

                mfecha = myearp1.ToString + "/" + myear.ToString + "/" + (System.DateTime.Now.Year - 1).ToString

            End If

            Return DateTime.ParseExact(mfecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If

    End Function


End Class
