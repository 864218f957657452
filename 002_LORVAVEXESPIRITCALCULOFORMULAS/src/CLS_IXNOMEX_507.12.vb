' Computes payroll figures for one worker and period by reading and writing entries of a shared
' concept collection, keyed by strings such as "PERC", "DEDU", "CHEQ" and "EXEN". Each c_ formula
' reads totals that other formulas must already have filled. DEDU has to be summed before the
' net-pay formulas subtract it, and EXEN before it is split into deductible parts. Every method
' catches its own exceptions and shows them in a message box, so a failure leaves the collection
' partly updated. The Protected helpers take each perception or deduction's total from the first
' non-zero captured value and accumulate taxable amounts by regulation code. fnUltimoAniversario
' returns the latest anniversary of a hire date.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Forms

Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO
#Region "CRYSTAL NOMINA BANCARIA"

    ''' <summary>
    ''' Adds the Total of each concept whose trimmed TipoConcepto is "D" and whose Totaliza flag is
    ''' set. For example, deductions of 100 and 50 with Totaliza give DEDU 150, while a 30 deduction
    ''' without Totaliza is left out.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTO As CLS_CONCEPTO
            ' Cleared first so that running the formula again recomputes DEDU instead of adding
            ' onto the earlier sum.
            mCONCEPTOS.Item("DEDU").Total = 0.0#
            For Each xCONCEPTO In mCONCEPTOS
                If xCONCEPTO.TipoConcepto.Trim = "D" And xCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += xCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Net pay is PERC minus DEDU, written to just one of TARJ, CHEQ or TOTA according to TipoPago,
    ''' compared trimmed and upper-cased. For example, PERC 5000, DEDU 1200 and TipoPago " cheque "
    ''' give CHEQ 3800 with TARJ and TOTA at zero. Any other payment type leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xTOTAL As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three are zeroed before the branch so only the matching payment item carries
                ' the amount.
                .Item("CHEQ").Total = 0.0#
                .Item("TOTA").Total = 0.0#
                .Item("TARJ").Total = 0.0#
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = xTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = xTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = xTOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling whenever DEDU is
    ''' non-zero. CreaSobreGiro receives the worker key, the period's SecuenciaActual, the net
    ''' amount and the period key, whatever the sign of the net amount.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xInsert As Integer
            Dim xTOTAL As Double
            With mCONCEPTOS
                Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim gPERIODO As CLS_PERIODO = mPERIODO

                xTOTAL = .Item("PERC").Total - .Item("DEDU").Total
                ' With DEDU at zero, neither CreaSobreGiro nor SGIRO is touched, so SGIRO keeps
                ' whatever value it already had.
                If Not .Item("DEDU").Total = 0.0# Then
                    xInsert = CLS_CONCEPTO.CreaSobreGiro(gTRABAJADOR.Clave.Trim, gPERIODO.SecuenciaActual, xTOTAL, gPERIODO.Clave.Trim)
                    ' SGIRO holds the overdraft as a positive amount. For example, PERC 1000 and
                    ' DEDU 1300 give xTOTAL -300 and SGIRO 300, and the -300 is still routed to
                    ' the payment item below. PERC 1300 and DEDU 1000 give SGIRO 0.
                    If xTOTAL < 0.0# Then
                        Dim mSGIRO As Double = xTOTAL * (-1)
                        .Item("SGIRO").Total = mSGIRO
                    Else
                        .Item("SGIRO").Total = 0.0#
                    End If
                End If

                .Item("CHEQ").Total = 0.0#
                .Item("TOTA").Total = 0.0#
                .Item("TARJ").Total = 0.0#
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = xTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = xTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = xTOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only card or cheque payers get CHEQ1, computed as PERC minus items 51, 59, 65 and REDO. For
    ''' example, 8000 - (500 + 200 + 300 + 0) = 7000. For cash payers CHEQ1 keeps its previous
    ''' value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only cash payers get TOTA set to PERC minus DEDU. Other payment types leave TOTA unchanged.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function


    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xCONCEPTO As CLS_CONCEPTO
            Dim dblVALOR As Double = 0
            For Each xCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so a concept counts when it is a non-zero "P"
                ' concept, or whenever its key trims to "49" regardless of type or total. For
                ' example, perceptions with Exento 200 and 0 plus key 49 with Exento 50 give 250.
                If xCONCEPTO.TipoConcepto.Trim = "P" And Not xCONCEPTO.Total = 0.0# Or xCONCEPTO.Clave.Trim = "49" Then
                    dblVALOR += xCONCEPTO.Exento
                End If
            Next
            ' EXEN is overwritten with the fresh sum rather than added to, so repeated runs give
            ' the same value.
            mCONCEPTOS.Item("EXEN").Total = dblVALOR
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part, EXDED = EXEN × FactorSubcidio / 100, and the remainder,
    ''' EXNDE. For example, EXEN 1000 with factor 30 gives EXDED 300 and EXNDE 700. A zero factor
    ''' leaves both items unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not gPARAMS02.FactorSubcidio = 0# Then
                    Dim xFACTOR_SUBSIDIO As Double = gPARAMS02.FactorSubcidio / 100
                    Dim xEXDED As Double = .Item("EXEN").Total * xFACTOR_SUBSIDIO
                    Dim xEXNDE As Double = .Item("EXEN").Total - xEXDED
                    .Item("EXDED").Total = xEXDED
                    .Item("EXNDE").Total = xEXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All the work is done in GENERA_PERCEPCION_GRAVADA_. Any exception it raises is
            ' reported here under this formula's name.
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function


    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mVALIDA As String
            Dim xCONCEPTO As CLS_CONCEPTO
            ' These three are only added to inside the loop, so they must start at zero for each
            ' run.
            mCONCEPTOS.Item("2%SN").Total = 0.0#
            mCONCEPTOS.Item("B2%N").Total = 0.0#
            mCONCEPTOS.Item("BIETU").Total = 0.0#
            For Each xCONCEPTO In mCONCEPTOS

                mVALIDA = "," & xCONCEPTO.Clave.Trim & ","
                ' Each key is matched with a comma on both sides against the list with commas
                ' added at both ends, so only whole entries of Conceptos2pSn match.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", mVALIDA) And xCONCEPTO.TipoConcepto.Trim = "P" And Not xCONCEPTO.Total = 0.0# And xCONCEPTO.Totaliza Then
                    ' The rate is applied exactly as gPARAMS02 stores it. A base of 10000 with a
                    ' stored 0.02 adds 200 to 2%SN and 10000 to B2%N. Only non-zero, totalizing
                    ' "P" concepts in the list qualify.
                    mCONCEPTOS.Item("2%SN").Total += (xCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += xCONCEPTO.Total
                End If

                ' BIETU uses the same whole-entry match against ConceptosIETU but with no type,
                ' total or Totaliza filter, so every listed concept adds its Total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & xCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += xCONCEPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores the worker's incapacity and absence days as the totals of DINCAP and DAUS, then
    ''' zeroes net pay. That is CHEQ for card or cheque payers and TOTA for any other payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0.0#
            Else
                mCONCEPTOS.Item("TOTA").Total = 0.0#
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim xNUMERODEDIAS As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim xSUELDO As Double = mCONCEPTOS.Item("50").Total
                        Dim MONTO_QUINCE1_DLLS As Double

                        ' The foreign-currency logic runs only when some capture of 01A is
                        ' non-zero. Otherwise items 01A, 61 and 50 are all left as they were.
                        If Not .Item("01A").Cap1 = 0.0# Or Not .Item("01A").Cap2 = 0.0# Or Not .Item("01A").Cap3 = 0.0# Then

                            ' Cap1 is converted with TipoCambio, while Cap3 is taken as already
                            ' converted. Half the result is kept as the first-fortnight amount.
                            ' For example, Cap1 100 at rate 20 gives 01A 2000 and
                            ' MONTO_QUINCE1_DLLS 1000.
                            If Not .Item("01A").Cap1 = 0.0# Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                MONTO_QUINCE1_DLLS = .Item("01A").Total / 2
                            ElseIf Not .Item("01A").Cap3 = 0.0# Then
                                .Item("01A").Total = .Item("01A").Cap3
                                MONTO_QUINCE1_DLLS = .Item("01A").Total / 2
                            End If

                            ' Item 61 takes the first non-zero capture in the order Cap1, Cap2,
                            ' Cap3, and only when all are zero is it derived from the fortnight
                            ' amount.
                            If Not .Item("61").Cap1 = 0.0# Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf Not .Item("61").Cap2 = 0.0# Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf Not .Item("61").Cap3 = 0.0# Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' CALCULa EL DiVISAS ACORDE AL MONTO QUINCENA 1 en dOLARES MENOS LO PAGADO EN LA QUINCENA 2
                                .Item("61").Total = MONTO_QUINCE1_DLLS - .Item("65A").Total
                                ' The derived amount is saved back as Cap1, flagged as captured
                                ' and recorded through InsertIncidencia for the worker. For
                                ' example, 1000 less a 65A of 400 gives 600.
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            ' Item 50 uses the same capture order, but only the Cap1 path
                            ' subtracts CHEQ. Cap2 and Cap3 are taken as they are.
                            If Not .Item("50").Cap1 = 0.0# Then
                                ' Total is Cap1 less CHEQ; Cap1 itself is kept as stored.
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf Not .Item("50").Cap2 = 0.0# Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf Not .Item("50").Cap3 = 0.0# Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' With no capture, item 50 becomes 61 minus the current CHEQ and
                                ' is recorded like item 61. For example, 600 - 250 gives 350 for
                                ' both Cap1 and Total.
                                .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                                .Item("50").Total = .Item("50").Cap1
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
            Dim X As CLS_CONCEPTO
            For Each X In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, X.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function
#End Region


#Region "FUNCIONES"

    ''' <summary>
    ''' Handles only "P" concepts whose Total is still zero, so totals set by earlier formulas are
    ''' kept untouched. A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or zero.
    ''' For example, Cap1 0 and Cap2 750 give 750.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0.0# Then
                    If CONCEPTO.Capturado Then
                        If Not CONCEPTO.Cap1 = 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf Not CONCEPTO.Cap2 = 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf Not CONCEPTO.Cap3 = 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0.0#
                        End If
                    End If
                    ' Exento is reset and Gravado set from Total even for uncaptured concepts,
                    ' whose Total is still zero. Only ClaseCon "NORMAL" counts as taxed.
                    CONCEPTO.Exento = 0.0#
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part, Total minus Exento, to PGR1 for regulation 80, PGR2 for 86 or PGR3
    ''' for 79. Other values add nothing. The PGR items are never reset here, so calling twice for
    ''' one concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    CONCEPTO = mCONCEPTOS.Item("PGR1")
                    CONCEPTO.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    CONCEPTO = mCONCEPTOS.Item("PGR2")
                    CONCEPTO.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    CONCEPTO = mCONCEPTOS.Item("PGR3")
                    CONCEPTO.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes every "D" concept whatever its current Total. Captured concepts take the first
    ''' non-zero Cap value. Uncaptured ones go to fnCALCULaSALDoCONCEPTo only when AplicaSaldos is
    ''' set and the concept keeps a balance, and otherwise keep their Total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        If Not CONCEPTO.Cap1 = 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf Not CONCEPTO.Cap2 = 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf Not CONCEPTO.Cap3 = 0.0# Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0.0#
                        End If
                    Else
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                ' CALCULa SALDO S Y DEDUCCIONES
                                Call fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion) ' Funcion en el Archivo MOD_FUNCIONES

                            End If
                        End If
                    End If
                    ' Deductions are never exempt or taxed, so both figures are zeroed for every
                    ' "D" concept.
                    CONCEPTO.Exento = 0.0#
                    CONCEPTO.Gravado = 0.0#
                End If


            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds this year's anniversary and returns it when it lies before today. Otherwise it
    ''' returns last year's. An anniversary falling today gives a day difference of zero and so
    ''' yields last year's date. For example, a hire on 15 March with today in June returns 15 March
    ''' of this year, and with today in February it returns 15 March of last year.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim DiferenciaFechas As Integer
        Dim Fecha As Date
        Dim FechaConv As String
        Dim Mes As Integer
        Dim Dia As Integer
        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                ' A 29 February hire gets 28 February in a non-leap year, so the parse
                ' never gets an invalid date.
                FechaConv = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
            Else
                FechaConv = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If
        Else
            FechaConv = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If


        ' The string is built day/month/year and parsed as day/month/year whatever the regional
        ' date format.
        Fecha = DateTime.ParseExact(FechaConv, "d/M/yyyy", CultureInfo.InvariantCulture)
        ' DateDiff counts days from the anniversary to now, so a positive result means the
        ' anniversary has already passed this year.
        DiferenciaFechas = DateDiff(DateInterval.Day, Fecha, Date.Now)
        If DiferenciaFechas > 0 Then
            Return Fecha
        Else
            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    ' & binds looser than -, so the year is decremented before concatenation. The
                    ' 29 February case is adjusted against last year's leap status.
                    FechaConv = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year - 1
                Else
                    FechaConv = Dia & "/" & Mes & "/" & Date.Now.Year - 1
                End If
            Else
                FechaConv = Dia & "/" & Mes & "/" & Date.Now.Year - 1
            End If
            Fecha = DateTime.ParseExact(FechaConv, "d/M/yyyy", CultureInfo.InvariantCulture)
            Return Fecha
        End If

    End Function

#End Region

End Class
