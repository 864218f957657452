' Payroll formula routines for one worker and one period: each public method reads the worker
' record, the period and the concept collection keyed by code, and writes its result into the
' Total of one or more concepts in that collection. The methods share state only through that
' collection and the global parameters. A method that reads another concept's total (PERC, DEDU,
' CHEQ, DAUS, DVAC, 65A and others) needs that total computed first, so net pay needs PERC and
' DEDU, and PGR1 needs the Gravado values that fnAplicaSaldoSyDeducciones clears on deductions.
' Every routine catches any exception and shows it in a message box instead of raising it, so
' totals written before the failure stay in place.
#Region " Option(s) "

Option Explicit On
Option Infer Off

#End Region

#Region " Imports(s) "

Imports Consoft.Reglas
Imports System.Math
Imports System.Convert
Imports System.Windows.Forms

#End Region

Partial Public Class CLS_TELBEREN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation bonus provision: the row for the worker type and seniority gives days and
    ''' percentage, and the result is days/365 times the DVIG, DVAC and DPEND totals, times the
    ''' daily wage, times the percentage. Example: 12 days, totals adding to 15, wage 500 and 25
    ''' percent give 12/365*15 = 0.4932, then *500 = 246.58, then *0.25 = 61.64.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim AntigA As Integer
                Dim RowsPRIMA_VACACIONES() As DataRow
                ' Completed years at the period end, plus 1, give the seniority row looked up
                ' in the table.
                AntigA = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The filter compares the seniority as a quoted text value, and the first matching
                ' row is the one used.
                RowsPRIMA_VACACIONES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntigA & "'")
                Dim DiasPrimaVacaciones As Integer
                Dim PorcentajePrimaVacaciones As Double
                Dim ImporteProvisionPrimaVacaciones As Double
                If RowsPRIMA_VACACIONES.Length > 0 Then
                    DiasPrimaVacaciones = CInt(RowsPRIMA_VACACIONES(0)("dias_vacaciones"))
                    PorcentajePrimaVacaciones = CDbl(RowsPRIMA_VACACIONES(0)("porcentaje_prima"))
                    ' In VB the / operator is floating division, so 12/365 keeps its fraction
                    ' instead of truncating to zero.
                    ImporteProvisionPrimaVacaciones = ((DiasPrimaVacaciones / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (PorcentajePrimaVacaciones / 100)
                End If
                ' When no row matches, the local Double keeps its default of zero, so PROPV is
                ' overwritten with 0 rather than left unchanged.
                .Item("PROPV").Total = ImporteProvisionPrimaVacaciones
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SAR provision: integrated wage times the period days less the DAUS total, times 0.02.
    ''' Example: wage 400, 15 period days and DAUS 3 give 400*12 = 4800, then *0.02 = 96.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasTrabajdos As Integer
            Dim ImporteProvisionSar As Double

            With mCONCEPTOS
                ' CInt rounds a fractional DAUS total to the nearest whole number, with halves
                ' going to the even number.
                DiasTrabajdos = CInt(.Item("DAUS").Total)
                ImporteProvisionSar = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasTrabajdos)) * 0.02
                .Item("SAR").Total = ImporteProvisionSar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PERC becomes the sum of every concept of type P whose Totaliza flag is set; other types and
    ''' untotalled concepts are skipped.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            ' Resetting PERC first keeps a repeated call from adding to the previous run's sum.
            mCONCEPTOS.Item("PERC").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza = True Then
                    With mCONCEPTOS.Item("PERC")
                        .Total += oCONCEPTO.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DEDU becomes the sum of every concept of type D whose Totaliza flag is set, reset to zero
    ''' first like PERC.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza = True Then
                    With mCONCEPTOS.Item("DEDU")
                        .Total += oCONCEPTO.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay for card or check payment is PERC minus DEDU; the payment type is trimmed and
    ''' uppercased, so its case does not matter.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' For any other payment type CHEQ is left exactly as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For card or check payment, CHEQ1 is PERC less the totals of concepts 51, 59, 65 and REDO, so
    ''' all five must exist in the collection.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash net pay, PERC minus DEDU into TOTA, only when the payment type is EFECTIVO; a type that
    ''' is neither this nor card nor check gets neither TOTA nor CHEQ from these methods.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' EXEN is the sum of Exento over every concept, with no filter on type or Totaliza, and it
    ''' overwrites the previous value.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                Total += mCONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = Total
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxable amounts are grouped by Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and
    ''' other values are ignored. Each of the three totals is overwritten, unlike
    ''' fnREGLAMENTO_IMPUESTOS, which adds to them.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Total1 As Double = 0
            Dim Total2 As Double = 0
            Dim Total3 As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        Total1 += mCONCEPTO.Gravado
                    Case 86
                        Total2 += mCONCEPTO.Gravado
                    Case 79
                        Total3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = Total1
            mCONCEPTOS.Item("PGR2").Total = Total2
            mCONCEPTOS.Item("PGR3").Total = Total3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 2%SN adds Total times gPARAMS02._2PorcientoSobreNomina for each perception whose key is in
    ''' gPARAMS02.Conceptos2pSn, whose total is nonzero and whose Totaliza flag is set. Example: a
    ''' list "01, 05" and key "05" give ",05," found in ",01,05,", so a total of 1000 with a factor
    ''' of 0.02 adds 20. Key "5" gives ",5,", which is not found.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Encontrado As String
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The key wrapped in commas is searched for in the parameter list, also wrapped
                ' in commas with its blanks removed, so only a whole key matches and the last
                ' key needs no trailing comma.
                Encontrado = "," & mCONCEPTO.Clave.Trim & ","
                ' InStr returns the 1-based position of the match, or 0 when it is absent.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", Encontrado) <> 0 And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
                    With mCONCEPTOS.Item("2%SN")
                        .Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    End With
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS, and
    ''' zeroes the net pay. CHEQ is zeroed for card or check payment, and TOTA for every other
    ''' payment type. PROPV and SAR read DVAC and DAUS, so this must run before them for those days
    ''' to count.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Foreign currency pay runs only when concept 01A has a nonzero capture. It then sets 01A, 61
    ''' and 50 from their captures, or derives 61 and 50 when they have none. Example: 01A Cap1 100
    ''' with exchange rate 20 gives 01A 2000 and a half of 1000. With 65A at 150, 61 becomes 850.
    ''' With CHEQ at 300 and no capture on 50, 50 becomes 850 - 300 = 550.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    ' Inside the nested blocks a leading dot binds to the innermost With, so every
                    ' .Item here reads mCONCEPTOS.
                    With mCONCEPTOS
                        Dim NoTC As Double
                        Dim DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim SueldoTabuladoMEX As Double = CDbl(.Item("50").Total)
                        Dim SueldoTabuladoUS As Double
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            ' Captures are tried in the order Cap1, Cap2, Cap3, and only Cap1 is
                            ' multiplied by gPARAMS02.TipoCambio; Cap2 and Cap3 are taken as they
                            ' are.
                            If .Item("01A").Cap1 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                SueldoTabuladoUS = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap2
                                SueldoTabuladoUS = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                SueldoTabuladoUS = .Item("01A").Total / 2
                            End If
                            ' A captured value for 61 wins. Otherwise 61 is derived from half of
                            ' 01A, and in that case the half is the only use made of it.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' The derived value is stored as Cap1 and flagged Capturado, so a
                                ' later call takes the Cap1 branch and reuses it when it is
                                ' nonzero.
                                .Item("61").Total = SueldoTabuladoUS - .Item("65A").Total
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            ' Only the Cap1 branch and the derived branch subtract CHEQ, so CHEQ
                            ' must already hold this period's net pay. Cap2 and Cap3 are used as
                            ' they are.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' With no capture, 50 starts from the total of 61 just set above,
                                ' and that base is stored back as its Cap1.
                                .Item("50").Cap1 = .Item("61").Total
                                .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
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

    ''' <summary>
    ''' Each concept key is looked up in gPARAMS02.ConceptosIETU with InStr, and no concept total is
    ''' written.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0 Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#Region " Funciones AUX "

    ''' <summary>
    ''' Adds one concept's taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 by Reglamento 80,
    ''' 86 or 79, and does nothing for other values. Example: Total 1000, Exento 300 and Reglamento
    ''' 86 add 700 to PGR2. The buckets accumulate, so they must be reset before a new pass.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For each deduction concept (type D in any case), a captured concept takes its first nonzero
    ''' capture, in the order Cap1, Cap2, Cap3. A concept that is not captured goes through
    ''' fnCALCULaSALDoCONCEPTo with the given Operacion, but only when AplicaSaldos is set and the
    ''' concept keeps a balance. Otherwise its total is untouched.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal AplicaSaldos As Boolean, _
                                             ByVal Operacion As String)


        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            ' A concept flagged captured with all three captures at zero ends with
                            ' a total of zero rather than keeping a computed one.
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Every deduction has its exempt and taxable parts cleared, so EXEN and PGR1
                    ' to PGR3 computed afterwards get nothing from deductions.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that falls on or before today. Example:
    ''' a hire on 15 March checked on 10 January finds this year's date still ahead, so the previous
    ''' year's 15 March is returned. A 29 February hire becomes 28 February in a year that is not a
    ''' leap year.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        Dim FechaAniv As String
        Dim esbisiesto As Integer
        ' AndAlso binds more loosely than And, so the leap-year test applies to the combined
        ' month-and-day check.
        If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year) Then
            esbisiesto = 1
        Else
            esbisiesto = 0
        End If
        Dim Fecha As DateTime
        Dim DiasDif As Integer
        ' The Integer flag converts to Boolean, and any nonzero value counts as True.
        If esbisiesto Then
            FechaAniv = (Dia - 1).ToString & "/" & Mes.ToString & "/" & Date.Now.Year.ToString
        Else
            FechaAniv = Dia.ToString & "/" & Mes.ToString & "/" & Date.Now.Year.ToString
        End If
        ' Parsing with an exact d/M/yyyy pattern and the invariant culture keeps the built string
        ' independent of the machine's date settings.
        Fecha = DateTime.ParseExact(FechaAniv, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff counts the whole days from the anniversary to now, so the value is negative
        ' while this year's anniversary is still ahead.
        DiasDif = CInt(DateDiff(DateInterval.Day, Fecha, Date.Now))
        ' A difference of zero or more means this year's anniversary is today or behind and is
        ' returned; otherwise the anniversary of the previous year is built, with the same Feb
        ' 29 handling for that year.
        If DiasDif >= 0 Then
            Return Fecha
        Else
            If Mes = 2 And Dia = 29 AndAlso Not Date.IsLeapYear(Date.Now.Year - 1) Then
                esbisiesto = 1
            Else
                esbisiesto = 0
            End If
            If esbisiesto Then
                FechaAniv = (Dia - 1).ToString & "/" & Mes.ToString & "/" & (Date.Now.Year - 1).ToString
            Else
                FechaAniv = Dia.ToString & "/" & Mes.ToString & "/" & (Date.Now.Year - 1).ToString
            End If
            Return DateTime.ParseExact(FechaAniv, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

#End Region

End Class
