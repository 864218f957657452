' Calculation routines working on a concept collection keyed by code strings such as "01A", "61",
' "50" and "CHEQ". Each concept carries captured amounts Cap1 to Cap3 and computed Total, Exento
' and Gravado. The foreign-currency routine derives concept 61 from 01A and then 50 from 61, so it
' writes shared concept state in a fixed order. The perception and deduction passes settle Totals
' from the first non-zero capture, the regulation routine accumulates taxable amounts into PGR
' accumulators, and a date helper finds the latest hire anniversary. Every routine catches its own
' exceptions and only displays them, so callers continue with partially updated concepts.
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_FUNCIONES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO '--> Implementa la Interface I_FORMULARIOS. el programador esta obligado a crear los metodos que se ven en esta Clase.

#Region "METODOS EMPRESA SYMERIO_518"
    ''' <summary>
    ''' Runs only when concept 01A has any non-zero capture. With Cap1 it converts by
    ''' gPARAMS02.TipoCambio, otherwise Cap3 is taken as is; if only Cap2 is set, neither branch
    ''' runs and TMP_FINAL stays 0. Half of the 01A total feeds 61, which in turn feeds 50, so 61
    ''' must be settled first. Example: Cap1 100 and TipoCambio 17 give 01A 1700 and TMP_FINAL 850;
    ''' with 65A at 200, 61 becomes 650; with CHEQ at 150, an uncaptured 50 becomes 500.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim wPeriodo As CLS_PERIODO = mPERIODO
            Dim wConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasMes As Integer = Date.DaysInMonth(Year(wPeriodo.FechaInicial), Month(wPeriodo.FechaInicial))
            Dim PrimeraDePension As Double
            Dim QuincenaTrabajada, TMP_FINAL As Double

            PrimeraDePension = wConceptos.Item("50").Total
            If wConceptos.Item("01A").Cap1 <> 0 Or
                wConceptos.Item("01A").Cap2 <> 0 Or
                    wConceptos.Item("01A").Cap3 <> 0 Then

                'Si tiene incidencia de retornable en Divisas Extranjeras
                If wConceptos.Item("01A").Cap1 <> 0 Then
                    wConceptos.Item("01A").Total = wConceptos.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    TMP_FINAL = wConceptos.Item("01A").Total / 2
                ElseIf wConceptos.Item("01A").Cap3 <> 0 Then
                    wConceptos.Item("01A").Total = wConceptos.Item("01A").Cap3
                    TMP_FINAL = wConceptos.Item("01A").Total / 2
                End If
                'Si tiene retornables en pesos
                If wConceptos.Item("61").Cap1 <> 0 Then
                    wConceptos.Item("61").Total = wConceptos.Item("61").Cap1
                ElseIf wConceptos.Item("61").Cap2 <> 0 Then
                    wConceptos.Item("61").Total = wConceptos.Item("61").Cap2
                ElseIf wConceptos.Item("61").Cap3 <> 0 Then
                    wConceptos.Item("61").Total = wConceptos.Item("61").Cap3
                Else
                    ' With no capture on 61, the derived amount is written back as Cap1, flagged
                    ' Capturado and registered through InsertIncidencia with the worker's Clave,
                    ' so later passes see it as a captured value.
                    wConceptos.Item("61").Total = TMP_FINAL - wConceptos.Item("65A").Total
                    wConceptos.Item("61").Cap1 = wConceptos.Item("61").Total
                    wConceptos.Item("61").Capturado = True
                    wConceptos.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                'Si el 50 esta capturado, pues ahi lo dejamos 
                If wConceptos.Item("50").Cap1 <> 0 Then
                    ' A Cap1 capture on 50 has the CHEQ total subtracted and is registered as an
                    ' incidence, while Cap2 and Cap3 are used unchanged.
                    wConceptos.Item("50").Total = wConceptos.Item("50").Cap1 - wConceptos.Item("CHEQ").Total
                    wConceptos.Item("50").Capturado = True
                    wConceptos.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf wConceptos.Item("50").Cap2 <> 0 Then
                    wConceptos.Item("50").Total = wConceptos.Item("50").Cap2
                ElseIf wConceptos.Item("50").Cap3 <> 0 Then
                    wConceptos.Item("50").Total = wConceptos.Item("50").Cap3
                Else
                    'Capturamos el complemento p/ deposito quincenal
                    wConceptos.Item("50").Cap1 = wConceptos.Item("61").Total
                    ' Depends on 61 having been set above; the remainder after CHEQ becomes the
                    ' total.
                    wConceptos.Item("50").Total = wConceptos.Item("50").Cap1 - wConceptos.Item("CHEQ").Total
                    wConceptos.Item("50").Capturado = True
                    wConceptos.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            ' Any exception stops the remaining steps and is only shown; concepts already updated
            ' keep their new values.
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Membership in gPARAMS02.ConceptosIETU is tested with InStr, a substring search whose
    ''' non-zero position counts as True, so a short key also matches inside a longer listed code.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            For Each cpto As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, cpto.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Handles only perceptions (TipoConcepto "P", trimmed and upper-cased) whose Total is still 0,
    ''' so amounts set earlier in the run are left alone. A captured concept takes its first
    ''' non-zero capture in the order Cap1, Cap2, Cap3. Exento is reset to 0, and the whole Total
    ''' counts as Gravado only when ClaseCon is "NORMAL"; for any other class Gravado is 0.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Try
            For Each cpto As CLS_CONCEPTO In mCONCEPTOS
                If cpto.TipoConcepto.Trim.ToUpper = "P" And cpto.Total = 0 Then
                    If cpto.Capturado Then
                        If cpto.Cap1 <> 0 Then
                            cpto.Total = cpto.Cap1
                        ElseIf cpto.Cap2 <> 0 Then
                            cpto.Total = cpto.Cap2
                        ElseIf cpto.Cap3 <> 0 Then
                            cpto.Total = cpto.Cap3
                        Else
                            cpto.Total = 0
                        End If
                    End If
                    cpto.Exento = 0
                    cpto.Gravado = IIf(cpto.ClaseCon = "NORMAL", cpto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept into an accumulator chosen by
    ''' Reglamento: 80 goes to PGR1, 86 to PGR2, 79 to PGR3, and any other value adds nothing.
    ''' Because it uses +=, calling it twice for one concept counts it twice. Example: Total 1000
    ''' and Exento 300 add 700.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes every deduction (TipoConcepto "D") regardless of its current Total, unlike the
    ''' perception pass. A captured deduction takes its first non-zero capture. An uncaptured one
    ''' goes to fnCALCULaSALDoCONCEPTo with the balances and Operacion only when AplicaSaldos is
    ''' True and the concept manages a balance; otherwise its Total is left untouched.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try

            For Each cpto As CLS_CONCEPTO In mCONCEPTOS
                If cpto.TipoConcepto.Trim.ToUpper = "D" Then
                    If cpto.Capturado Then
                        If cpto.Cap1 <> 0 Then
                            cpto.Total = cpto.Cap1
                        ElseIf cpto.Cap2 <> 0 Then
                            cpto.Total = cpto.Cap2
                        ElseIf cpto.Cap3 <> 0 Then
                            cpto.Total = cpto.Cap3
                        Else
                            cpto.Total = 0
                        End If
                    Else
                        'Conceptos que manejan saldos y deben de aplicarse en forma normal.
                        If AplicaSaldos Then
                            If cpto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(cpto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Both are cleared for every deduction, captured or not, so deductions never
                    ' carry exempt or taxable amounts.
                    cpto.Exento = 0
                    cpto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today. Here dia holds
    ''' the month and mes the day, so the text is built as day/month/year and parsed by
    ''' Convert.ToDateTime under the current culture. A 29 February hire date becomes the 28th in
    ''' non-leap years. If this year's date is today or still ahead, the previous year's date is
    ''' returned. Example: hired 15 March, today 10 January, gives 15 March of last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim xs As Integer
        Dim fCadena As Date
        Dim dia As Integer
        Dim mes As Integer
        Dim cadena As String
        dia = FechaIngreso.Month
        mes = FechaIngreso.Day
        If dia = 2 And mes = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                cadena = mes - 1 & "/" & dia & "/" & Date.Now.Year.ToString
            Else
                cadena = mes & "/" & dia & "/" & Date.Now.Year.ToString
            End If
        Else
            cadena = mes & "/" & dia & "/" & Date.Now.Year.ToString
        End If

        fCadena = Convert.ToDateTime(cadena)
        ' DateDiff counts day boundaries from the candidate to now, so 0 or less means the date is
        ' today or still ahead.
        xs = DateDiff(DateInterval.Day, fCadena, Date.Now)

        If (xs > 0) Then
            Return fCadena
        Else
            If dia = 2 And mes = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    cadena = mes - 1 & "/" & dia & "/" & (Date.Now.Year - 1)
                Else
                    cadena = mes & "/" & dia & "/" & (Date.Now.Year - 1)
                End If
            Else
                cadena = mes & "/" & dia & "/" & (Date.Now.Year - 1)
            End If

            Return Convert.ToDateTime(cadena)
        End If
    End Function

#End Region

End Class
End Namespace
