' Computes payroll formulas for one worker and period by reading and writing the Total, Exento,
' Gravado and capture fields of concepts looked up by key in a concept collection. Rates and key
' lists come from the shared gPARAMS02. Each c_ method derives one or a few result concepts, such
' as net pay by payment type, exempt totals and their split, foreign-currency pay and list-based
' bases. Several of them read totals written by others, so EXEN must be built before its split,
' and 61 before 50. The protected helpers settle perceptions and deductions from their captures
' and accumulate taxable amounts by regulation code, while fnUltimoAniversario finds the latest
' hire anniversary. Errors are shown in a message box with the method name and are not rethrown,
' so any totals already written stay in place.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.DATOS
Imports System.Windows.Forms
Imports System.Math

Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO

    '    CHEQ1 = PERC - (51 + 59 + 65 + REDO)
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Runs only for workers whose payment type, trimmed and in any case, is TARJETA or CHEQUE;
        ' for other workers CHEQ1 keeps whatever value it had. The result is written into the
        ' collection and no return value is assigned, so callers get Nothing.
        Try
            ' el trabajador con tipo de pago cheque, depositara la cantidad que le corresponda.

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Example: PERC 10,000, 51 = 1,500, 59 = 200, 65 = 300 and REDO = 0.50 give
                    ' CHEQ1 = 10,000 - 2,000.50 = 7,999.50. The five inputs must already hold this
                    ' period's totals when this runs.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This is the cash counterpart and runs only for the EFECTIVO payment type: net cash TOTA is
    ''' perceptions minus deductions, so PERC 8,000 and DEDU 1,250 give 6,750. Other payment types
    ''' leave TOTA untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Builds EXEN as the sum of the Exento amounts of the concepts picked by the test below. It
    ''' overwrites any earlier EXEN, so EXEN is 0 when nothing qualifies. c_EXEN_DEDUCIBLE_ reads
    ''' this EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MICONCEPTO As CLS_CONCEPTO
        Dim mTOTAL_DE_EXENTOS As Double
        Try

            mTOTAL_DE_EXENTOS = 0
            For Each MICONCEPTO In mCONCEPTOS
                ' In VB And binds tighter than Or, so this reads (perception with non-zero Total)
                ' Or (key 49). Concept 49 adds its Exento whatever its type or Total, while a
                ' perception whose Total is 0 adds nothing.
                If MICONCEPTO.TipoConcepto.Trim = "P" And MICONCEPTO.Total <> 0 Or MICONCEPTO.Clave.Trim = "49" Then
                    mTOTAL_DE_EXENTOS = mTOTAL_DE_EXENTOS + MICONCEPTO.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = mTOTAL_DE_EXENTOS

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage: with factor 30 and EXEN 2,000, EXDED gets 600
    ''' and EXNDE gets 1,400, and the two always sum to EXEN. When the parameter is 0, both targets
    ''' keep their earlier values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mREGISTRO As CLS_COLLECTION_CONCEPTOS

        Try
            mREGISTRO = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then

                Dim factor As Double
                Dim exendedu As Double
                Dim exennoded As Double

                ' FactorSubcidio is treated as a percentage, so dividing by 100 turns 30 into
                ' 0.30.
                factor = gPARAMS02.FactorSubcidio / 100

                exendedu = mREGISTRO("EXEN").Total * factor
                exennoded = mREGISTRO("EXEN").Total - exendedu

                mREGISTRO("EXDED").Total = exendedu
                mREGISTRO("EXNDE").Total = exennoded

            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' All the work is done in GENERA_PERCEPCION_GRAVADA_; this method only adds the message-box
    ''' error handling under its own name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Recomputes three accumulators on every call: 2%SN gets listed perceptions at the parameter
    ''' rate, B2%N gets their plain sum as the base, and BIETU gets the sum of the IETU-listed
    ''' concepts. Both lists are comma-separated keys in gPARAMS02.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim sCONCEPTO As String
        Dim MICONCEPTO As CLS_CONCEPTO

        Try

            ' Zeroing first keeps a repeated run from adding the same concepts twice.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each MICONCEPTO In mCONCEPTOS
                sCONCEPTO = MICONCEPTO.Clave.Trim & ","

                ' InStr returns a position, so any non-zero result counts as found. The key wrapped
                ' in commas is searched for in the list, also wrapped in commas with its spaces
                ' removed, so only a whole key matches.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & sCONCEPTO) And MICONCEPTO.TipoConcepto.Trim = "P" And MICONCEPTO.Total <> 0 And MICONCEPTO.Totaliza Then
                    ' A listed perception counts only if it also has a non-zero Total and Totaliza
                    ' set. Example: if _2PorcientoSobreNomina holds 0.02, a listed perception of
                    ' 5,000 adds 100 to 2%SN and 5,000 to B2%N.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + MICONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total = mCONCEPTOS("B2%N").Total + MICONCEPTO.Total
                End If

                ' This test ignores type and Totaliza. Every concept whose key is one of the
                ' entries of the IETU list adds to BIETU, deductions included.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & MICONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total = mCONCEPTOS("BIETU").Total + MICONCEPTO.Total
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Records the worker's incapacity and absence day counts as the totals of DINCAP and DAUS. It
    ''' then zeroes the net pay concept that matches the payment type: CHEQ for TARJETA or CHEQUE,
    ''' and TOTA for anything else, including a blank type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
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
    ''' Handles the foreign-currency perception 01A and derives 61 and 50 from it. Each of these
    ''' takes its first non-zero capture or, failing that, a computed value. Totals already set on
    ''' 01A, 61 and 50 are overwritten only in the branches that actually run.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim myTRABAJADOR As CLS_TRABAJADORc
        Dim MYPERIODO As CLS_PERIODO
        Dim MICONJUNTO_DE_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim DIAS_DEL_MES As Integer
        Dim XX_A_CHEQUE As Double
        Dim ImporteDivisas As Double
        Dim SueldoDivisas As Double


        Try
            myTRABAJADOR = mTRABAJADOR
            MYPERIODO = mPERIODO
            MICONJUNTO_DE_CONCEPTOS = mCONCEPTOS

            DIAS_DEL_MES = Date.DaysInMonth(DateAndTime.Year(MYPERIODO.FechaInicial), DateAndTime.Month(MYPERIODO.FechaInicial))

            XX_A_CHEQUE = MICONJUNTO_DE_CONCEPTOS("50").Total

            ' Nothing changes unless 01A has at least one non-zero capture. If only Cap2 is set,
            ' neither branch below runs: 01A.Total keeps its value and ImporteDivisas stays 0, and
            ' that 0 then feeds the fourth case for 61.
            If MICONJUNTO_DE_CONCEPTOS("01A").Cap1 <> 0 Or MICONJUNTO_DE_CONCEPTOS("01A").Cap2 <> 0 Or MICONJUNTO_DE_CONCEPTOS("01A").Cap3 <> 0 Then

                ' Cálculo de Total para la percepción en Divisas .
                If MICONJUNTO_DE_CONCEPTOS("01A").Cap1 <> 0 Then
                    '   1 : Calcula importe por monto y tipo de cambio ( Capturas : Cantidad y tipo de cambio ) y coloca mitad en el neto
                    MICONJUNTO_DE_CONCEPTOS("01A").Total = MICONJUNTO_DE_CONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                    ' Example: Cap1 = 100 and TipoCambio = 20 give 01A.Total = 2,000 and
                    ' ImporteDivisas = 1,000. Cap1 wins over Cap3 when both are set.
                    ImporteDivisas = MICONJUNTO_DE_CONCEPTOS("01A").Total / 2
                ElseIf MICONJUNTO_DE_CONCEPTOS("01A").Cap3 <> 0 Then
                    '   3 : El importe en Divisas es el mismo en pesos ( Captura 3 )
                    MICONJUNTO_DE_CONCEPTOS("01A").Total = MICONJUNTO_DE_CONCEPTOS("01A").Cap3
                    ImporteDivisas = MICONJUNTO_DE_CONCEPTOS("01A").Total / 2
                End If

                ' Cálculo del STD-DIV considerando la Primera Captura que este diferente de cero ( 0)
                If MICONJUNTO_DE_CONCEPTOS("61").Cap1 <> 0 Then
                    '   1 : El STD-DIV esta capturado en Divisas, se toma el valor
                    MICONJUNTO_DE_CONCEPTOS("61").Total = MICONJUNTO_DE_CONCEPTOS("61").Cap1

                ElseIf MICONJUNTO_DE_CONCEPTOS("61").Cap2 <> 0 Then
                    '   2 : Se toma el valor de la captura 2
                    MICONJUNTO_DE_CONCEPTOS("61").Total = MICONJUNTO_DE_CONCEPTOS("61").Cap2

                ElseIf MICONJUNTO_DE_CONCEPTOS("61").Cap3 <> 0 Then
                    '   3 : El procesador pone en la captura 3 el total de percepciones en divisas sin el deducible de deudas
                    MICONJUNTO_DE_CONCEPTOS("61").Total = MICONJUNTO_DE_CONCEPTOS("61").Cap3
                Else
                    ' Cuarto caso para calcular el STD-DIV ---> ojo los cheques ya estan restando a las divisas
                    MICONJUNTO_DE_CONCEPTOS("61").Total = ImporteDivisas - MICONJUNTO_DE_CONCEPTOS("65A").Total
                    ' Continuing the example, ImporteDivisas 1,000 and 65A 150 give 61 = 850.
                    ' Writing that back as Cap1 with Capturado set means a later run takes the
                    ' Cap1 branch and reuses 850 instead of recomputing it. InsertIncidencia
                    ' records the value for this worker.
                    MICONJUNTO_DE_CONCEPTOS("61").Cap1 = MICONJUNTO_DE_CONCEPTOS("61").Total
                    MICONJUNTO_DE_CONCEPTOS("61").Capturado = True
                    MICONJUNTO_DE_CONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)

                End If

                ' Cálculo del XX-A-CHEQUE considerando la Primera Captura que este diferente de cero ( 0)
                If MICONJUNTO_DE_CONCEPTOS("50").Cap1 <> 0 Then
                    '   1 : Al valor capturado se le restan los cheques
                    MICONJUNTO_DE_CONCEPTOS("50").Total = MICONJUNTO_DE_CONCEPTOS("50").Cap1 - MICONJUNTO_DE_CONCEPTOS("CHEQ").Total
                    ' Only the Cap1 case and the computed case subtract CHEQ, mark the value as
                    ' captured and record an incidence; Cap2 and Cap3 are taken as they stand.
                    MICONJUNTO_DE_CONCEPTOS("50").Capturado = True
                    MICONJUNTO_DE_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf MICONJUNTO_DE_CONCEPTOS("50").Cap2 <> 0 Then
                    '   2 : Se toma el valor de la captura 2
                    MICONJUNTO_DE_CONCEPTOS("50").Total = MICONJUNTO_DE_CONCEPTOS("50").Cap2
                ElseIf MICONJUNTO_DE_CONCEPTOS("50").Cap3 <> 0 Then
                    '   3 : Se toma el valor de la captura 3
                    MICONJUNTO_DE_CONCEPTOS("50").Total = MICONJUNTO_DE_CONCEPTOS("50").Cap3
                Else
                    ' Cuarto caso: STD-DIV menos los cheques
                    MICONJUNTO_DE_CONCEPTOS("50").Cap1 = MICONJUNTO_DE_CONCEPTOS("61").Total
                    ' This uses the 61.Total set by the block above, so the STD-DIV step must stay
                    ' before this one. As with 61, the value before cheques is stored as a capture.
                    MICONJUNTO_DE_CONCEPTOS("50").Total = MICONJUNTO_DE_CONCEPTOS("50").Cap1 - MICONJUNTO_DE_CONCEPTOS("CHEQ").Total
                    MICONJUNTO_DE_CONCEPTOS("50").Capturado = True
                    ' Continuing the example, 61 = 850 and CHEQ 300 give Cap1 = 850 and 50.Total =
                    ' 550. A later run takes the Cap1 branch and subtracts that run's CHEQ again
                    ' from 850.
                    MICONJUNTO_DE_CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MICONCEPTO As CLS_CONCEPTO
        Try
            For Each MICONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, MICONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Settles each perception (type P in any case) whose Total is still 0. A captured one takes
    ''' its first non-zero capture, while an uncaptured one stays 0. Exento is then cleared, and
    ''' Gravado is set to the full Total only when ClaseCon is NORMAL. Perceptions that already have
    ''' a Total are left alone, including their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Dim MICONCEPTO As CLS_CONCEPTO

        Try
            For Each MICONCEPTO In mCONCEPTOS
                If MICONCEPTO.TipoConcepto.Trim.ToUpper = "P" And MICONCEPTO.Total = 0 Then
                    If MICONCEPTO.Capturado Then
                        If MICONCEPTO.Cap1 <> 0 Then
                            MICONCEPTO.Total = MICONCEPTO.Cap1
                        ElseIf MICONCEPTO.Cap2 <> 0 Then
                            MICONCEPTO.Total = MICONCEPTO.Cap2
                        ElseIf MICONCEPTO.Cap3 <> 0 Then
                            MICONCEPTO.Total = MICONCEPTO.Cap3
                        Else
                            MICONCEPTO.Total = 0
                        End If
                    End If

                    MICONCEPTO.Exento = 0
                    ' IIf evaluates both branches and returns Object, which Option Strict Off lets
                    ' convert back to the numeric property.
                    MICONCEPTO.Gravado = IIf(MICONCEPTO.ClaseCon = "NORMAL", MICONCEPTO.Total, 0)

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to PGR1, PGR2 or PGR3 for
    ''' Reglamento code 80, 86 or 79; any other code adds nothing. For example, Total 3,000 and
    ''' Exento 1,200 under code 86 add 1,800 to PGR2. It only accumulates, so passing the same
    ''' concept twice counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        'PGR1 : PERCCIONES GRAVADAS DEL REGLAMENTO 1
                        .Item("PGR1").Total = .Item("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        'PGR2 : PERCCIONES GRAVADAS DEL REGLAMENTO 2
                        .Item("PGR2").Total = .Item("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        'PGR3 : PERCCIONES GRAVADAS DEL REGLAMENTO 3
                        .Item("PGR3").Total = .Item("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Handles every deduction (type D in any case), whatever its current Total. A captured one
    ''' takes its first non-zero capture, or 0 if all captures are 0. An uncaptured one goes to
    ''' fnCALCULaSALDoCONCEPTo with Operacion only when AplicaSaldos is True and the concept has
    ''' IsManejaSaldo; otherwise it keeps its Total. Exento and Gravado are cleared for each
    ''' deduction.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim MICONCEPTO As CLS_CONCEPTO

        Try
            For Each MICONCEPTO In mCONCEPTOS
                If MICONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    If MICONCEPTO.Capturado Then
                        If MICONCEPTO.Cap1 <> 0 Then
                            MICONCEPTO.Total = MICONCEPTO.Cap1
                        ElseIf MICONCEPTO.Cap2 <> 0 Then
                            MICONCEPTO.Total = MICONCEPTO.Cap2
                        ElseIf MICONCEPTO.Cap3 <> 0 Then
                            MICONCEPTO.Total = MICONCEPTO.Cap3
                        Else
                            MICONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If MICONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(MICONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    MICONCEPTO.Exento = 0
                    MICONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it has already passed, and otherwise last
    ''' year's. A 29 February start falls back to the 28th in a non-leap year, so 29/2/2016 gives
    ''' 28/2 in such a year, because ParseExact would reject 29/2 there.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
        Dim mes As Integer
        Dim dia As Integer
        Dim fecaniv As Date
        Dim strfecha As String
        Dim dias As Integer

        mes = FechaIngreso.Month
        dia = FechaIngreso.Day

        ' The year is read from the clock here and below, so the result depends on the current
        ' date.
        If mes = 2 And dia = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year) Then
            ' The string is built as day/month/year and is parsed with that exact pattern.
            strfecha = dia - 1 & "/" & mes & "/" & DateTime.Now.Year.ToString
        Else
            strfecha = dia & "/" & mes & "/" & DateTime.Now.Year.ToString
        End If

        fecaniv = DateTime.ParseExact(strfecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' dias counts the days from the anniversary to now. Only a positive count accepts this
        ' year's date, so an anniversary still ahead, or one counted as 0 days away, falls back to
        ' the previous year.
        dias = DateDiff(DateInterval.Day, fecaniv, Date.Now)

        If dias > 0 Then
            Return fecaniv
        Else
            If mes = 2 And dia = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                ' Arithmetic ranks above &, so Year - 1 and dia - 1 are evaluated before
                ' concatenation. A 29 February start with a non-leap previous year such as 2023
                ' gives "28/2/2023".
                strfecha = dia - 1 & "/" & mes & "/" & DateTime.Now.Year - 1
            Else
                strfecha = dia & "/" & mes & "/" & DateTime.Now.Year - 1
            End If

            Return DateTime.ParseExact(strfecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

    End Function

End Class
