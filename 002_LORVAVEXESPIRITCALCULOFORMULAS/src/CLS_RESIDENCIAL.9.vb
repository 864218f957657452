' Payroll formula routines that read totals from a collection of concepts keyed by code (PERC,
' DEDU, EXEN, 61 and so on) and write derived totals back into other concepts of the same
' collection. Most routines share the signature of worker, period and concepts and depend on
' earlier results. For example, EXDED/EXNDE need EXEN, and concept 50 needs CHEQ and 61, so the
' calling order matters. Each routine catches its own exceptions and shows them in a message box,
' so any totals written before the failure stay in place and the run goes on. Two protected
' helpers feed single concepts into the PGR buckets and settle deduction amounts from captures or
' balances.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO


    '--------------------------------------------------------------------------------
    '   Datos del cheque efectivo y tarjeta
    '--------------------------------------------------------------------------------
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Net pay is PERC minus DEDU. For example, PERC 1000 and DEDU 1200 give a net of -200, so
        ' SGIRO becomes 200 and, for a card payer, CHEQ is set to -200.
        Try
            With mCONCEPTOS
                Dim mTotal As Double
                mTotal = .Item("PERC").Total - .Item("DEDU").Total

                ' SGIRO and the overdraft record are only touched when deductions are nonzero;
                ' with DEDU at 0, SGIRO keeps whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                Dim mSecuencia As Integer
                mSecuencia = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTotal, mPERIODO.Clave.Trim)
                    If mTotal < 0 Then
                Dim mSobregiro As Double
                mSobregiro = mTotal * -1
                        .Item("SGIRO").Total = mSobregiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                ' Payment type is trimmed and compared in upper case. TARJETA and CHEQUE both
                ' route the net to CHEQ, while any other unrecognised type leaves both CHEQ and
                ' TOTA unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mTotal
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mTotal
                    .Item("CHEQ").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------------------------------
    '   Datos del cheque efectivo y tarjeta
    '--------------------------------------------------------------------------------
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' CHEQ1 subtracts only concepts 51, 59, 65 and REDO, not DEDU. For example, PERC 5000
            ' with 51=300, 59=200, 65=100 and REDO=0 gives 4400. Non-card, non-cheque payers keep
            ' their previous CHEQ1.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = _
                    (.Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total))

                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function


    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' For any payment type other than EFECTIVO, TOTA is not written here and keeps its
            ' earlier value.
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

            ' The sum starts at zero and overwrites EXEN instead of adding to it, so calling the
            ' routine again does not double the exempt total.
            Dim mTotalExentos As Double
            mTotalExentos = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                mTotalExentos = mTotalExentos + mCONCEPTO.Exento
            Next

            mCONCEPTOS.Item("EXEN").Total = mTotalExentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function


    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' FactorSubcidio is a percentage. A factor of 40 splits an EXEN of 1000 into EXDED
                ' 400 and EXNDE 600. With a factor of 0, both outputs keep their previous values.
                ' EXEN must already hold the figure from c_EXEN_EXENTOS_NOMINA_.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mPorcientoC As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mMontoDeducible As Double = .Item("EXEN").Total * mPorcientoC
                    Dim mMontoNoDeducible As Double = .Item("EXEN").Total - mMontoDeducible
                    .Item("EXDED").Total = mMontoDeducible
                    .Item("EXNDE").Total = mMontoNoDeducible
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function


    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTotalGravado1 As Double = 0
            Dim mTotalGravado2 As Double = 0
            Dim mTotalGravado3 As Double = 0
            ' Gravado is grouped by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and
            ' other codes are ignored. The buckets are overwritten, unlike fnREGLAMENTO_IMPUESTOS,
            ' which adds to them.
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80 'ISR 
                        mTotalGravado1 = mTotalGravado1 + mCONCEPTO.Gravado
                    Case 86
                        mTotalGravado2 = mTotalGravado2 + mCONCEPTO.Gravado
                    Case 79
                        mTotalGravado3 = mTotalGravado3 + mCONCEPTO.Gravado
                    Case Else
                End Select
            Next

            mCONCEPTOS.Item("PGR1").Total = mTotalGravado1
            mCONCEPTOS.Item("PGR2").Total = mTotalGravado2
            mCONCEPTOS.Item("PGR3").Total = mTotalGravado3

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function


    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The three accumulators are reset first, because the loop only adds to them and a
            ' rerun would otherwise compound.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS

                Dim mConcepto2pSN As String
                ' The key wrapped in commas is matched as a whole item of the list, so key "1" is
                ' not found inside "10" or "01".
                mConcepto2pSN = "," & mCONCEPTO.Clave.Trim & ","
                ' InStr returns a match position. Since True is -1 (all bits set), the bitwise And
                ' keeps that position, so the whole condition is nonzero only when every part
                ' holds. Spaces are stripped from the list, so "1, 2" matches like "1,2".
                If _
                    InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", mConcepto2pSN) And _
                    mCONCEPTO.TipoConcepto.Trim = "P" And _
                    mCONCEPTO.Total <> 0 And _
                    mCONCEPTO.Totaliza Then

                    With mCONCEPTOS
                        ' The rate is used as a direct multiplier, not divided by 100 as
                        ' FactorSubcidio is. A concept total of 10000 at a rate of 0.02 adds 200
                        ' to 2%SN and 10000 to the base B2%N.
                        .Item("2%SN").Total = .Item("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                        .Item("B2%N").Total = .Item("B2%N").Total + mCONCEPTO.Total
                    End With

                End If

                ' The key is matched as a whole comma-separated item, with no type or Totaliza
                ' filter. Any concept whose key is an item of the list adds its total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then

                    With mCONCEPTOS
                        .Item("BIETU").Total = .Item("BIETU").Total + (mCONCEPTO.Total)
                    End With
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function


    '--------------------------------------------------------------------------------
    '   CAMPOS QUE DEBEN COLOCARSE CERO EN EL RECIBO DE PAGO
    '   CUANDO EL TRABAJADOR ESTA INCAPACITADO
    '--------------------------------------------------------------------------------
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            'NO SE MUESTRA NINGUN CONCEPTO

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            ' The day counts are copied from the worker, while the net pay is zeroed. Here every
            ' type other than TARJETA or CHEQUE zeroes TOTA, including unrecognised types that
            ' c_CHEQ_NOMINA_ELECTRONICA2_ leaves alone.
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function


    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim DiasPago As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            Dim mValorDiario, mDiferencia As Double
            With mCONCEPTOS

                Dim mSLR1 As Double = .Item("50").Total
                'Si la captura manual fué capturada con en pesos usa siguiente algoritmo
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                    ' Cap1 is converted with TipoCambio and Cap3 is taken as it is. For example,
                    ' Cap1 100 at a rate of 20 gives a total of 2000 and a mValorDiario of 1000.
                    ' When only Cap2 is set, 01A keeps its total and mValorDiario stays 0.
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio

                        mValorDiario = .Item("01A").Total / 2

                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3

                        mValorDiario = .Item("01A").Total / 2

                    End If


                    'DEBEMOS PONER QUE EL CONCEPTO 61 ES 50% DE VALOR DIARIO DIASxPAGAR

                    If .Item("61").Cap1 <> 0 Then
                        ' Captures win in the order Cap1, Cap2, Cap3. Only when all three are zero
                        ' is 61 derived from mValorDiario.
                        .Item("61").Total = .Item("61").Cap1

                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2

                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3

                    Else
                        ' For example, a mValorDiario of 1000 minus a 65A of 150 gives 850.
                        ' Storing it in Cap1 with Capturado set and an incidence inserted means
                        ' later runs take the Cap1 branch and keep this figure.
                        .Item("61").Total = mValorDiario - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                    End If

                    'DEBEMOS PONER QUE EL CONCEPTO 50 ES LA DIFERENCIA EN PESOS ENTRE EL SALARIO NOMINAL DEL EMPLEADO Y EL VALOR DIARIO X DIAS DE PAGO

                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 already holds the stored amount, so it is used as it stands.
                        .Item("50").Total = .Item("50").Cap1
                        ' Only the Cap1 branch marks 50 as captured and inserts an incidence; the
                        ' Cap2 and Cap3 branches just copy the amount.
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else

                        ' This reads CHEQ, so the net-pay routine must have run first. For
                        ' example, a 61 of 850 minus a CHEQ of 600 stores 250 in both Cap1 and
                        ' Total.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds one concept's taxable part (Total minus Exento) to its PGR bucket. Every call
    ''' accumulates, so passing the same concept twice counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    With mCONCEPTOS.Item("PGR1")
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
                Case Else
            End Select


        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Only concepts of type D, matched after trimming and upper-casing, are processed; perceptions
    ''' are not modified.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured deduction takes its first nonzero capture, checked in the order
                    ' Cap1, Cap2, Cap3, and drops to 0 when all are zero. A deduction that is not
                    ' captured keeps its Total unless balances apply.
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
                        ' The balance calculation is delegated together with Operacion, and only
                        ' when the caller enables balances and the concept manages one.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    'Aun si no tiene saldos Operamos el importe de la deducción ya que no fácilmente se esta usando las deducciones como percepciones y las deducciones pueden llevar importes de capturas manuales por trabajador
                    mCONCEPTO.Exento = 0
                    ' Zeroing Exento and Gravado keeps deductions out of the sums built by
                    ' c_EXEN_EXENTOS_NOMINA_ and c_PGR1_PERCEPCION_GRAVADA_, whatever their totals
                    ' are.
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime

        Dim mMes As Integer = Month(FechaIngreso)
        Dim mDia As Integer = DateAndTime.Day(FechaIngreso)
        ' The flag is 1 only for a 29 February hire date when the current year is not a leap year.
        ' The date then moves back to 28 February so the string still parses.
        Dim LeapYear As Integer = If(mMes = 2 And mDia = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year), 1, 0)
        Dim mFechaIngreso As DateTime
        Dim mDateTest As String

        If LeapYear Then
            mDateTest = CStr(mDia - 1) & "/" & CStr(mMes) & "/" & DateTime.Now.Year.ToString
        Else
            mDateTest = CStr(mDia) & "/" & CStr(mMes) & "/" & DateTime.Now.Year.ToString
        End If

        mFechaIngreso = Convert.ToDateTime(mDateTest)

        ' DateDiff counts calendar-day boundaries, so an anniversary falling today gives 0 and
        ' returns today's date. For example, hired 29/2/2016: on 10 March 2023 the
        ' result is 28/2/2023, and on 10 February 2023 it is 28/2/2022.
        Dim mDif As Integer = DateDiff(DateInterval.Day, mFechaIngreso, DateTime.Now)
        ' A non-negative difference means this year's anniversary is today or already past, so it
        ' is the latest one; otherwise the anniversary is still ahead and the previous year's date
        ' is used.
        If mDif >= 0 Then
            Return mFechaIngreso
        Else
            ' The previous year is tested on its own, because it can be a leap year when the
            ' current one is not. In that case a 29 February hire keeps the 29th.
            If mMes = 2 And mDia = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                mDateTest = CStr(mDia - 1) & "/" & CStr(mMes) & "/" & CStr(DateTime.Now.Year - 1)
            Else
                mDateTest = CStr(mDia) & "/" & CStr(mMes) & "/" & CStr(DateTime.Now.Year - 1)
            End If

            Return Convert.ToDateTime(mDateTest)
        End If

    End Function

End Class
