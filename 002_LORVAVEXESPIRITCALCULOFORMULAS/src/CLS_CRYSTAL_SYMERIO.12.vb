' Payroll formula routines that read and write the totals of a concept collection keyed by short
' codes; each receives the worker, the period and that collection. Every routine except
' fnUltimoAniversario catches its own exceptions and shows them in a message box instead of
' rethrowing, so a failing step leaves earlier writes in place and the run goes on. The exempt
' chain depends on order: c_EXEN_EXENTOS_NOMINA_ fills EXEN, and c_EXEN_DEDUCIBLE_ then splits it
' into EXDED and EXNDE. The payroll-percentage and foreign-currency routines build their target
' totals from captured values (Cap1 to Cap3) and from other concepts' totals, so those inputs must
' be settled before these routines run. Shared helpers fill perception and deduction totals from
' captures and add each concept's taxable part into PGR1, PGR2 or PGR3, and fnUltimoAniversario
' finds the latest anniversary of a date.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Recomputes EXEN from scratch as the sum of the Exento of the concepts that qualify. For
    ''' example, two "P" concepts with nonzero totals and Exento of 100 and 50, a "P" concept with
    ''' total 0 and Exento 30, and key "49" with Exento 20 give EXEN = 170.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '********************************************************************************************************************
        'PROTEGIDO
        '********************************************************************************************************************
        Try
            Dim Exento As Double = 0
            Dim Itera As CLS_CONCEPTO
            Dim Aplica As Boolean
            For Each Itera In mCONCEPTOS
                ' Key "49" counts whatever its type or total, while every other concept must be of
                ' type "P" with a nonzero total; keys and types are trimmed but compared
                ' case-sensitively.
                Aplica = (Itera.TipoConcepto.Trim = "P" And Itera.Total <> 0) Or (Itera.Clave.Trim = "49")
                If Aplica Then Exento = Exento + Itera.Exento
            Next
            ' The total is assigned rather than added to, so running the formula again gives the
            ' same EXEN.
            mCONCEPTOS("EXEN").Total = Exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads EXEN, so c_EXEN_EXENTOS_NOMINA_ must already have run in this pass.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '********************************************************************************************************************
            'PROTEGIDO
            '********************************************************************************************************************
            With mCONCEPTOS
                ' A zero factor leaves the routine before EXDED and EXNDE are touched, so they
                ' keep whatever values they already had.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' The parameter is a percentage, so it is divided by 100 first: EXEN 1000 with
                    ' factor 40 gives EXDED 400 and EXNDE 600, and the two parts always add back
                    ' up to EXEN.
                    Dim FSub As Double = gPARAMS02.FactorSubcidio / 100
                    Dim SubsidioExento As Double
                    Dim SubsidioNoDeducible As Double
                    SubsidioExento = .Item("EXEN").Total * (FSub)
                    SubsidioNoDeducible = .Item("EXEN").Total - SubsidioExento
                    .Item("EXDED").Total = SubsidioExento
                    .Item("EXNDE").Total = SubsidioNoDeducible
                Else
                    Exit Function
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    '************************************************************************************************************************************************************
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reglamento is the rule number: 80, 86 and 79 (the codes of "P", "V" and "O") feed
            ' PGR1 to PGR3, which are overwritten here, not added to, while
            ' fnREGLAMENTO_IMPUESTOS accumulates into them per concept.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ConceptoSN As String
            ' All three accumulators are cleared before the loop, so each run rebuilds them
            ' instead of adding to the previous run's result.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            With mCONCEPTOS
                Dim Itera As CLS_CONCEPTO
                For Each Itera In mCONCEPTOS
                    ' The list is wrapped in commas and loses its blanks, so a key matches only as
                    ' a whole entry, the last one included, and a blank key never matches.
                    ConceptoSN = "," & Itera.Clave.Trim & ","
                    ' With Option Strict Off, InStr's position is combined by bitwise And with the
                    ' Boolean tests, whose True is -1, so any nonzero position acts as true and 0
                    ' as false. The binary comparison makes keys case-sensitive.
                    If _
                    ((Itera.Clave.Trim <> "") And (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", ConceptoSN, CompareMethod.Binary)) And _
                    (Itera.TipoConcepto.Trim = "P") And _
                    (Itera.Total <> 0) And _
                    (Itera.Totaliza)) Then
                        ' Unlike FactorSubcidio, the rate is used as a ready factor and is not
                        ' divided by 100: a listed "P" concept of 2000 with a rate of 0.02 adds 40
                        ' to 2%SN and 2000 to the B2%N base.
                        .Item("2%SN").Total = .Item("2%SN").Total + ((Itera.Total) * gPARAMS02._2PorcientoSobreNomina)
                        .Item("B2%N").Total = .Item("B2%N").Total + (Itera.Total)
                    End If
                    ' The key is matched the same way, but neither type, nonzero total nor
                    ' Totaliza is checked, so any concept whose key is an entry of ConceptosIETU
                    ' adds to BIETU.
                    If Itera.Clave.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Itera.Clave.Trim & ",") <> 0 Then
                        .Item("BIETU").Total = .Item("BIETU").Total + (Itera.Total)
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '********************************************************************************************************************
        'PROTEGIDO
        '********************************************************************************************************************
        Try
            'No calculado del trabajador incapacitado
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            ' The day counts are copied unchanged from the worker on every run.
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' The pay type is trimmed and upper-cased, so "tarjeta " also matches. Card and cheque
            ' payments clear CHEQ, and every other pay type clears TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
            Exit Function
            'Fin
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    '************************************************************************************************************************************************************
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '********************************************************************************************************************
        'PROTEGIDO
        '********************************************************************************************************************
        Try
            'Calcula el valor del concepto 01A (ECONOMICA)
            'dependiendo de lo que se capture 
            '01A DIVISAS EXTRANJERAS DIARIAS
            'Para Retroactivos de dolares retiene
            'la mitad del dinero para que quede un
            'deposito a las cuentas de los trabjadores
            'Si se captura algo
            'Con el tipo de cambio de los parametros
            'se calcula lo que tiene que recibir el trabajdor
            ' la percepcion mencionada
            Dim Total As Double
            With mTRABAJADOR
                With mPERIODO
                    Dim mMes As Integer = DateTime.DaysInMonth _
                        (Year(.FechaInicial), Month(.FechaInicial))
                    ' Inside this innermost With, every .Item refers to mCONCEPTOS; the outer
                    ' worker and period blocks only supply the month length.
                    With mCONCEPTOS
                        Total = .Item("50").Total

                        ' Nothing in 01A, 61 or 50 changes unless at least one 01A capture is
                        ' nonzero.
                        If _
                        .Item("01A").Cap1 <> 0 Or _
                        .Item("01A").Cap2 <> 0 Or _
                        .Item("01A").Cap3 <> 0 Then
                            Dim Parte As Double
                            If .Item("01A").Cap1 <> 0 Then
                                ' Cap1 is converted with the exchange rate and takes priority over
                                ' Cap3, which is used as it stands; half of the result is kept in
                                ' Parte.
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                Parte = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                Parte = .Item("01A").Total / 2
                            End If
                            '== DIAS PAGADOS EN DOLARES ==
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' When 61 has no capture, it becomes Parte minus the 65A total and
                                ' is written back as a captured Cap1 with an incidence for the
                                ' worker. For example, 01A Cap1 500 at a rate of 20 gives 10000,
                                ' so Parte is 5000, and with 65A at 1200, 61 becomes 3800.
                                .Item("61").Total = Parte - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            '== CANTIDAD MENOR A PESOS REEMBOLSADA POR PARTE DE LA EMPRESA AL TRABAJADOR ==
                            If .Item("50").Cap1 <> 0 Then
                                ' Cap1 is rewritten in place, so each run subtracts the CHEQ total
                                ' from the value left by the previous run.
                                .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                Dim Determinaimporte As Double
                                ' Continuing the example, 61 at 3800 with CHEQ at 300 stores 3500
                                ' in 50. It reads the 61 total set just above, so the 61 block has
                                ' to stay before this one.
                                Determinaimporte = .Item("61").Total - .Item("CHEQ").Total
                                .Item("50").Cap1 = Determinaimporte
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

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Itera As CLS_CONCEPTO
                For Each Itera In mCONCEPTOS
                    If InStr(gPARAMS02.ConceptosIETU, Itera.Clave.Trim) Then
                    End If

                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    '************************************************************************************************************************************************************
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                            ByVal Operacion As String)
        '************************************************************************************************************************************************************
        Try
            ' Only "P" concepts whose total is still zero are touched, so totals set earlier by
            ' other formulas survive this pass.
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                If UCase(mConcepto.TipoConcepto.Trim) = "P" And mConcepto.Total = 0 Then
                    ' The first nonzero capture wins in the order Cap1, Cap2, Cap3. A captured
                    ' concept with all three at zero stays at 0, and an uncaptured one keeps its
                    ' zero total.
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
                    mConcepto.Exento = 0
                    ' ClaseCon is compared exactly, untrimmed and case-sensitive. Only "NORMAL"
                    ' makes the whole total taxable; any other class leaves Gravado at 0, and
                    ' Exento is reset in both cases.
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    '************************************************************************************************************************************************************
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '************************************************************************************************************************************************************
        Try
            With mCONCEPTO
                ' Only the first character of Reglamento is checked, case-sensitively, and any
                ' other letter adds nothing. An empty Reglamento makes Asc raise an error, which
                ' ends in the message box.
                Select Case Asc(.Reglamento)
                    Case Asc("P")
                        ' Adds the taxable part instead of assigning it: Total 1000 with Exento
                        ' 300 adds 700 to PGR1. The target therefore has to be cleared before a
                        ' pass, or the amounts pile up.
                        mCONCEPTOS("PGR1").Total += (.Total - .Exento)
                    Case Asc("V")
                        mCONCEPTOS("PGR2").Total += (.Total - .Exento)
                    Case Asc("O")
                        mCONCEPTOS("PGR3").Total += (.Total - .Exento)
                End Select

                Exit Sub
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    '************************************************************************************************************************************************************
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal AplicaSaldos As Boolean,
                              ByVal Operacion As String)
        '************************************************************************************************************************************************************
        Try
            Dim mConcepto As CLS_CONCEPTO
            ' Unlike perceptions, every "D" concept is handled whatever its current total, so a
            ' captured deduction always replaces any earlier total.
            For Each mConcepto In mCONCEPTOS
                If UCase(mConcepto.TipoConcepto.Trim) = "D" Then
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
                        ' Uncaptured concepts get their total from the balance routine only when
                        ' balances apply and the concept keeps a balance; otherwise their total
                        ' stays as it was.
                        If AplicaSaldos Then
                            If mConcepto.IsManejaSaldo Then Call fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions are forced to be neither exempt nor taxable.
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it has already passed, otherwise the one
    ''' from a year earlier; only the day and month of the input are used.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day
        Dim mFecha As String
        Dim Diferencia As Integer
        ' A 29 February date in a year that is not a leap year would not parse, so it becomes the
        ' 28th for the current year.
        Dim AnioBisiesto As Integer = If( _
                (mMes = 2 And mDia = 29) _
                    AndAlso _
                        Not DateTime.IsLeapYear(DateTime.Now.Year), 1, 0)

        If AnioBisiesto Then
            mFecha = (mDia - 1) & "/" & mMes & "/" & Now.Year.ToString
        Else
            mFecha = mDia & "/" & mMes & "/" & Now.Year.ToString
        End If
        ' The string is built as day/month/year and parsed in that exact order, whatever the
        ' current culture.
        Dim Actual As DateTime = DateTime.ParseExact(mFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts whole days from the anniversary at midnight to the current time, so on
        ' the anniversary itself the result is 0 and the previous year's date is returned.
        Diferencia = DateDiff(DateInterval.Day, Actual, DateTime.Now)
        If Diferencia > 0 Then
            Return Actual
        ElseIf (mMes = 2 And mDia = 29) _
                AndAlso _
                    Not DateTime.IsLeapYear(Now.Year - 1) Then
            ' Subtraction binds tighter than &, so the year is computed before it is joined to the
            ' string; the 29 February case again falls back to the 28th when the previous year is
            ' not a leap year.
            Return DateTime.ParseExact((mDia - 1) & "/" & mMes & "/" & Now.Year - 1, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Else
            Return DateTime.ParseExact(mDia & "/" & mMes & "/" & Now.Year - 1, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function
End Class
