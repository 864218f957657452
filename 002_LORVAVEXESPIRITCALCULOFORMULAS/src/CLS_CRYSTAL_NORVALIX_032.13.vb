' Computes payroll concepts for one worker and period by reading and writing the Total of entries
' in the concepts collection, keyed by short codes such as "PERC", "DEDU", "CHEQ" or "EXEN". Each
' formula reads totals that other formulas have already set and writes its own, so the caller must
' run them in order: perception and deduction totals before net pay, and "EXEN" before its
' deductible split. Configuration comes from the shared gPARAMS02 object. Every method catches its
' own exceptions and shows the message in a dialog rather than passing them up, so totals written
' before a failure stay in place. fnUltimoAniversario is a standalone date helper that uses none
' of the payroll state.
#Region "Imports"

Imports System
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Windows.Forms


#End Region
Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    ''' <summary>
    ''' Net pay is PERC minus DEDU, and it goes into exactly one of TARJ, CHEQ or TOTA, chosen by
    ''' payment type after a trim and uppercase. For example, PERC 5000 and DEDU 1200 put 3800 into
    ''' CHEQ for " cheque ". The three are zeroed first, so a value from an earlier run under
    ''' another payment type cannot remain, and any unrecognised type leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNominaNete As Double
            With mCONCEPTOS
                mNominaNete = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mNominaNete
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mNominaNete
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mNominaNete
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same routing as c_CHEQ_NOMINA_ELECTRONICA_, but first, when DEDU is nonzero, it
    ''' records the net through CLS_CONCEPTO.CreaSobreGiro and sets SGIRO. When DEDU is zero, SGIRO
    ''' keeps whatever value it already had.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mSobreGiro As Double
        Try
            With mCONCEPTOS
                Dim mNominaNete As Double
                mNominaNete = .Item("PERC").Total - .Item("DEDU").Total
                If .Item("DEDU").Total <> 0 Then
                    Dim Resul As Integer
                    Resul = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mNominaNete, mPERIODO.Clave.Trim)
                    ' SGIRO holds the shortfall as a positive amount. For example, PERC 1000 and
                    ' DEDU 1300 give a net of -300 and an SGIRO of 300, while the payment concept
                    ' below still receives -300.
                    If mNominaNete < 0 Then
                        mSobreGiro = mNominaNete * -1
                        .Item("SGIRO").Total = mSobreGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mNominaNete
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mNominaNete
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mNominaNete
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to card or cheque payers. For example, PERC 8000 with 51 = 500, 59 = 200, 65 =
    ''' 300 and REDO = 0 gives a CHEQ1 of 7000. For any other payment type, CHEQ1 is not reset and
    ''' keeps its previous Total.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If


        Catch Ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the cash net only for EFECTIVO payers, and leaves TOTA unchanged for every other
    ''' type.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If


        Catch Ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overwrites EXEN with a fresh sum on each run, so repeated runs do not accumulate, and an
    ''' empty collection gives 0.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim milecp As CLS_CONCEPTO
            Dim mEXENTOS As Double = 0

            For Each milecp In mCONCEPTOS
                ' Perceptions count only when their Total is nonzero, but concept "49" always adds
                ' its Exento, whatever its type or total.
                If (milecp.TipoConcepto.Trim = "P" And milecp.Total <> 0) Or milecp.Clave.Trim = "49" Then
                    mEXENTOS += milecp.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = mEXENTOS

        Catch Ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & Ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' When FactorSubcidio is zero, EXDED and EXNDE are not written and keep their
                ' previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mProcentajeSub As Double
                    Dim mExentoDeducibleSubsidio As Double
                    Dim mExentoNoDeducibleSubsidio As Double
                    ' The factor is a percentage. With a factor of 30 and EXEN of 1000, EXDED gets
                    ' 300 and EXNDE gets 700, so the two always add back to EXEN.
                    mProcentajeSub = gPARAMS02.FactorSubcidio / 100
                    mExentoDeducibleSubsidio = .Item("EXEN").Total * mProcentajeSub
                    mExentoNoDeducibleSubsidio = .Item("EXEN").Total - mExentoDeducibleSubsidio
                    .Item("EXDED").Total = mExentoDeducibleSubsidio
                    .Item("EXNDE").Total = mExentoNoDeducibleSubsidio
                End If


            End With
        Catch Ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & Ex.Message)
        End Try

    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All the work happens in MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_; this wrapper only
            ' adds the error dialog.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch Ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & Ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The loop below adds to these three concepts with +=, so without this reset a
                ' second run would double them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0

                Dim milecp As CLS_CONCEPTO
                Dim cadena As String

                For Each milecp In mCONCEPTOS
                    ' Conceptos2pSn and ConceptosIETU are wrapped in commas and searched for
                    ' ",key,", so only a whole entry matches, the last one included.
                    cadena = milecp.Clave.Trim & ","
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & cadena) <> 0 And milecp.TipoConcepto.Trim = "P" And milecp.Total <> 0 And milecp.Totaliza = True Then
                        ' The parameter is multiplied in directly, so it is stored as a fraction.
                        ' If it is 0.02, a qualifying perception of 10000 adds 200 to 2%SN and
                        ' 10000 to the B2%N base.
                        .Item("2%SN").Total += (milecp.Total * gPARAMS02._2PorcientoSobreNomina)
                        .Item("B2%N").Total += (milecp.Total)
                    End If

                    ' The IETU base has no type, zero or Totaliza filter, so any listed concept,
                    ' deductions included, adds its Total.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & milecp.Clave.Trim & ",") <> 0 Then
                        .Item("BIETU").Total += milecp.Total
                    End If
                Next

            End With

        Catch Ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. CHEQ is zeroed for
    ''' card or cheque payers, and TOTA is zeroed for every other payment type, cash or not; TARJ is
    ''' left as it is.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch Ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & Ex.Message)
        End Try
    End Function


    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mDiasMes As Integer
        Dim mDiasTrabajados As Double
        Dim mComparaDias As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    mDiasMes = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                    With mCONCEPTOS

                        mDiasTrabajados = .Item("50").Total


                        Dim mPesosEquivalentes As Double
                        ' The whole block runs only when 01A has a captured amount; otherwise 61
                        ' and 50 keep their current totals.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                            If .Item("01A").Cap1 <> 0 Then
                                ' Cap1 is converted by the exchange rate, while Cap2 or Cap3 is
                                ' taken as is. For example, Cap1 100 and TipoCambio 20 give 2000
                                ' in 01A, and half of that, 1000, goes to mPesosEquivalentes.
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ElseIf .Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                            End If
                            mPesosEquivalentes = .Item("01A").Total / 2

                            ' Concept 61 takes its first nonzero capture. If none exists, it is
                            ' derived from the half amount minus 65A, for example 1000 - 150 =
                            ' 850.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                .Item("61").Total = mPesosEquivalentes - .Item("65A").Total
                                ' Storing the derived value in Cap1 and marking it captured makes
                                ' later runs take the Cap1 branch above, so 61 stays at that value
                                ' even if 01A or 65A changes afterwards.
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            If .Item("50").Cap1 <> 0 Then
                                ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ
                                ' from it into Total, so CHEQ must already be computed when
                                ' this runs.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ' Cap2 and Cap3 are used as they are, without subtracting CHEQ, unlike
                            ' the Cap1 branch.
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' When 50 has no capture, it is seeded from 61. With 61 at 850 and
                                ' CHEQ at 300, Cap1 becomes 850 and Total becomes 550, and the
                                ' next run goes through the Cap1 branch.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                        End If

                    End With
                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & Ex.Message)
        End Try
    End Function



    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim milecp As CLS_CONCEPTO

            For Each milecp In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, milecp.Clave.Trim) <> 0 Then
                End If
            Next

        Catch Ex As Exception
            MessageBox.Show("c_IETU() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only touches perceptions whose Total is still zero; perceptions that already have a nonzero
    ''' Total are left as they are. Captured ones take the first nonzero of Cap1, Cap2 and Cap3, in
    ''' that order.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    ' Runs for every zero-total perception, captured or not. TipoConcepto is
                    ' trimmed and uppercased, but ClaseCon is compared as it stands, so only an
                    ' exact "NORMAL" makes Gravado equal to Total.
                    mConcepto.Exento = 0.0
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)
                End If
            Next
        Catch Ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Reglamento code decides which taxable bucket receives Total minus Exento. For example,
    ''' Total 1000, Exento 400 and code 80 add 600 to PGR1, while any other code adds nothing. The
    ''' buckets accumulate, so they must be reset before each pass.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80 'PERCEPCION GRAVADA PGR1
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 'PERCEPCION GRAVADA PGR2  
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 'PERCEPCION GRAVADA PGR3
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch Ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & Ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' For every deduction, captured ones take the first nonzero capture. Non-captured ones are
    ''' recalculated from balances only when AplicaSaldos is set and the concept manages a balance;
    ''' otherwise they keep their existing Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                If mConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mConcepto.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are zeroed
                    ' whichever branch ran.
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If
            Next
        Catch Ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & Ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the most recent anniversary of the admission month and day. The year of FechaIngreso
    ''' is ignored: this year's date is used if it has passed, and last year's date otherwise.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day

        Dim mFechaAniversario As String
        ' An admission on 29 February maps to 28 February in a year that is not a leap year,
        ' because the day would not exist and ParseExact would throw.
        If mes = 2 And dia = 29 Then
            If Not DateTime.IsLeapYear(DateTime.Now.Year) Then
                ' The string is built as day/month/year and read back with that exact pattern,
                ' whatever the current culture.
                mFechaAniversario = CStr(dia - 1) & "/" & CStr(mes) & "/" & DateTime.Now.Year.ToString
            Else
                mFechaAniversario = CStr(dia) & "/" & CStr(mes) & "/" & DateTime.Now.Year.ToString
            End If
        Else
            mFechaAniversario = CStr(dia) & "/" & CStr(mes) & "/" & DateTime.Now.Year.ToString
        End If

        Dim mFechaAniversarioDate As Date

        mFechaAniversarioDate = DateTime.ParseExact(mFechaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        Dim mDias As Integer
        ' A positive day count from this year's anniversary to now means it has already passed. A
        ' count of zero or less falls back to the previous year.
        mDias = DateDiff(DateInterval.Day, mFechaAniversarioDate, DateTime.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        If mDias > 0 Then
            Return mFechaAniversarioDate
        Else
            If mes = 2 And dia = 29 Then
                ' Repeats the 29 February handling, this time checking whether the previous year
                ' is a leap year.
                If Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                    mFechaAniversario = CStr(dia - 1) & "/" & CStr(mes) & "/" & CStr(DateTime.Now.Year - 1)
                Else
                    mFechaAniversario = CStr(dia) & "/" & CStr(mes) & "/" & CStr(DateTime.Now.Year - 1)
                End If
            Else
                mFechaAniversario = CStr(dia) & "/" & CStr(mes) & "/" & CStr(DateTime.Now.Year - 1)
            End If

            mFechaAniversarioDate = DateTime.ParseExact(mFechaAniversario, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            Return mFechaAniversarioDate
        End If

    End Function

End Class
