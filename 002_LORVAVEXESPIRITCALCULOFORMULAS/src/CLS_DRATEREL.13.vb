' Fills payroll concept amounts for a worker and finds the worker's last hiring anniversary. The
' perception and deduction routines update concepts in the shared collection in place: a captured
' concept takes its first nonzero capture field as its total. A non-captured deduction may instead
' get a balance calculation. The rule routine adds a concept's non-exempt amount into one of three
' accumulator concepts, chosen by its rule number, and every routine shows any exception in a
' message box instead of raising it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO
#Region "DEDUCCIONES NO AFECTA I.S.R."
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim Item As CLS_CONCEPTO
            For Each Item In mCONCEPTOS
                ' Only perceptions whose total is still zero are processed, so a total set earlier
                ' is kept; a non-captured one still has its exempt and taxable parts reset.
                If Item.TipoConcepto.Trim.ToUpper = "P" And Item.Total = 0 Then
                    If Item.Capturado Then
                        ' Capture fields win in order Cap1, Cap2, Cap3; e.g. Cap1 = 0, Cap2 = 500,
                        ' Cap3 = 200 gives a total of 500.
                        If Item.Cap1 <> 0 Then
                            Item.Total = Item.Cap1
                        ElseIf Item.Cap2 <> 0 Then
                            Item.Total = Item.Cap2
                        ElseIf Item.Cap3 <> 0 Then
                            Item.Total = Item.Cap3
                        Else
                            Item.Total = 0
                        End If
                    End If
                    Item.Exento = 0
                    ' Only NORMAL-class perceptions count the whole total as taxable; any other
                    ' class ends with nothing taxable and nothing exempt.
                    Item.Gravado = IIf(Item.ClaseCon = "NORMAL", Item.Total, 0)
                End If
            Next
        Catch ex As Exception
            ' An exception ends the loop, so later concepts are left unprocessed.
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConcepto As CLS_CONCEPTO
            ' Any other rule number leaves every concept unchanged; e.g. a total of 1000 with 300
            ' exempt adds 700 to the chosen accumulator.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    oConcepto = mCONCEPTOS.Item("PGR1")
                    oConcepto.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    oConcepto = mCONCEPTOS.Item("PGR2")
                    oConcepto.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    oConcepto = mCONCEPTOS.Item("PGR3")
                    oConcepto.Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim Item As CLS_CONCEPTO
            For Each Item In mCONCEPTOS
                ' Unlike perceptions, deductions are recalculated whatever their current total is.
                If Item.TipoConcepto.Trim.ToUpper = "D" Then
                    If Item.Capturado Then
                        If Item.Cap1 <> 0 Then
                            Item.Total = Item.Cap1
                        ElseIf Item.Cap2 <> 0 Then
                            Item.Total = Item.Cap2
                        ElseIf Item.Cap3 <> 0 Then
                            Item.Total = Item.Cap3
                        Else
                            Item.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If Item.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(Item, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions carry no exempt or taxable split.
                    Item.Exento = 0
                    Item.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "OBTIENE ULTIMO ANIVERSARIO"
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        ' These names hold the month and day swapped, so the text below is day, then month, then
        ' year, and it is parsed in that exact order whatever the current culture.
        Dim dia As Integer = FechaIngreso.Month
        Dim Mes As Integer = FechaIngreso.Day

        ' A 29 February hire uses 28 February in a non-leap year, because that date would not
        ' parse.
        Dim bisiesto As Integer = If(dia = 2 And Mes = 29 AndAlso Not DateTime.IsLeapYear(Date.Now.Year), 1, 0)
        Dim fecha As Date

        Dim fechaText As String = If(bisiesto = 1, Mes - 1 & "/" & dia & "/" & Date.Now.Year.ToString, Mes & "/" & dia & "/" & Date.Now.Year.ToString)
        fecha = Date.ParseExact(fechaText, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' Counts day boundaries from the anniversary's midnight to now, so an anniversary that
        ' falls today gives 0 and moves to the previous year; e.g. hired 15 March 2010, on 10 June
        ' 2024 this returns 15 March 2024, and on 1 March 2024 it returns 15 March 2023.
        Dim diaFaltan As Integer = DateDiff(DateInterval.Day, fecha, Date.Now)

        If diaFaltan > 0 Then
            Return fecha
        Else
            Dim Bisesto2 As Integer = If(dia = 2 And Mes = 29 AndAlso Not DateTime.IsLeapYear(Now.Year - 1), 1, 0)
            ' & binds looser than -, so the year minus one is computed before concatenation, and
            ' the leap check is repeated for that year.
            Dim fechaText2 As String = If(Bisesto2 = 1, Mes - 1 & "/" & dia & "/" & Date.Now.Year - 1, Mes & "/" & dia & "/" & Date.Now.Year - 1)
            Return Date.ParseExact(fechaText2, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function
#End Region
End Class
