' Payroll formulas of a partial class: each one takes a worker, a period and the collection of
' concepts keyed by short codes, reads some entries and writes totals into others. The vacation,
' vacation-premium and SAR provisions scale day counts by a daily or integrated wage, and the
' first two take their day and percentage values from the dbTIPOSINTEGRACION row that matches the
' worker type and years of service. The totaling formulas add up percepciones ("P") and
' deducciones ("D"), and the net-pay formula then splits PERC minus DEDU by payment type, so PERC
' and DEDU must be filled earlier in the same pass. Likewise the provisions read DNOM, SEPD, DPEND
' and DAUS, which must already hold this period's values. Every method except fnUltimoAniversario
' catches its exceptions and shows a message box, so a failing formula leaves its target unwritten
' or partly accumulated while the run goes on.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_PRIRERA
    Implements I_FORMULARIO


    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '                                           F O R M U L A S
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------------------------------------

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mIdTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mIdPer As CLS_PERIODO = mPERIODO

            Dim AplicaQuincenaFeb28 As Integer = IIf(Mid$(mIdPer.Categoria, 1, 1) = "S", 1, 0)
            ' Days in the month of the period's start date, not of an earlier month.
            Dim vctrMesAnterior As Integer = Date.DaysInMonth(Year(mIdPer.FechaInicial), Month(mIdPer.FechaInicial))
            Dim AplicaDiasQ As Integer = 0


            ' One extra day is paid only when that month has 31 days, the category starts with
            ' "Q", the period closes the month, the worker type starts with "C" and the global
            ' PagoConfianza flag is on. "And" does not short-circuit, so every operand is
            ' evaluated each time.
            If (vctrMesAnterior = 31 And Mid(mIdPer.Categoria, 1, 1) = "Q" _
                And mIdPer.IsMesFin And Mid(mIdTrab.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza) Then
                AplicaDiasQ = 1
            End If

            ' años is completed years plus one: hired on the 10th of March with the period ending
            ' on the 31st of March five calendar years later, DateDiff gives 5, the fifth
            ' anniversary falls on or before the end, so años is 6. If the period ended on the
            ' 5th, the result would be 5.
            Dim años As Integer
            ' DateDiff by year counts calendar-year boundaries, not full years, so the boundary of
            ' a final year whose anniversary is not yet reached is not counted: a hire in
            ' December and a period ending the next January gives 0 + 1 = 1.
            años = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + IIf(mTRABAJADOR.FechaIngreso.AddYears(CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal))) > mPERIODO.FechaFinal, 0, 1)

            ' The worker type is trimmed and its quotes doubled for the DataTable filter, and
            ' antiguedad is compared as text. If no row matches, the provision stays 0.
            Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" + (años).ToString + "'")
            Dim dias_vacaciones As Integer = 0
            Dim provision_vacaciones As Double = 0
            If rows.Length > 0 Then
                dias_vacaciones = CInt(rows(0).Item("dias_vacaciones"))
                ' AplicaDiasQ adds to the paid-day sum before scaling, and "/" divides in floating
                ' point. Example: 12 vacation days, 15 paid days, no extra day and a daily wage of
                ' 300 give 12 / 365 * 15 * 300 = 147.95.
                provision_vacaciones = ((dias_vacaciones / 365) * ((CLS_CONCEPTOS("DNOM").Total + CLS_CONCEPTOS("SEPD").Total + CLS_CONCEPTOS("DPEND").Total) + AplicaDiasQ) * mTRABAJADOR.SueldoDiario)
            End If

            ' The total is written even when no row matched, so a value left from an earlier run
            ' is replaced by 0.
            CLS_CONCEPTOS("PVAC").Total = provision_vacaciones
        Catch EX As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + EX.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mIdTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mIdPer As CLS_PERIODO = mPERIODO

            Dim TotalDiasMesAnterior As Integer = Date.DaysInMonth(Year(mIdPer.FechaInicial), Month(mIdPer.FechaInicial))
            Dim AplicaDiasQ As Integer = 0

            ' Same extra-day rule as the vacation provision.
            If (TotalDiasMesAnterior = 31 And Mid(mIdPer.Categoria, 1, 1) = "Q" _
                And mIdPer.IsMesFin And Mid(mIdTrab.TipoTrabajador.Trim, 1, 1) = "C" _
                And gPARAMS02.PagoConfianza) Then
                AplicaDiasQ = 1
            End If

            Dim dias_ausentismo As Double = CLS_CONCEPTOS("DAUS").Total
            Dim sdi As Double = mTRABAJADOR.SueldoIntegrado
            ' CInt rounds to even, so 2.5 absence days count as 2 and 2.6 as 3.
            Dim dias_mes_anterior As Integer = CInt(dias_ausentismo)
            ' Example: integrated wage 500, 15 period days, one extra day and 2 absence days give
            ' 500 * (16 - 2) * 0.02 = 140.
            Dim Total As Double = sdi * ((mPERIODO.Dias + AplicaDiasQ) - dias_mes_anterior) * 0.02

            CLS_CONCEPTOS("SAR").Total = Total
        Catch EX As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & EX.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim AplicaQuincenaFeb28 As Integer = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim años As Integer
            ' Same years-of-service count and lookup as the vacation provision.
            años = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + IIf(mTRABAJADOR.FechaIngreso.AddYears(CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal))) > mPERIODO.FechaFinal, 0, 1)
            Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" + (años).ToString + "'")
            Dim dias_vacaciones As Integer = 0
            Dim porcentaje_prima As Double = 0
            Dim prima_vacaciones As Double = 0
            If rows.Length > 0 Then
                dias_vacaciones = CInt(rows(0).Item("dias_vacaciones"))
                porcentaje_prima = CDbl(rows(0).Item("porcentaje_prima"))
                ' Unlike the vacation provision, no extra day is added here, and porcentaje_prima
                ' is a percentage. With 12 days, 15 paid days, wage 300 and 25, the result is
                ' 147.95 * 0.25 = 36.99.
                prima_vacaciones = ((dias_vacaciones / 365) * (CLS_CONCEPTOS("DNOM").Total + CLS_CONCEPTOS("SEPD").Total + CLS_CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100))
            End If

            CLS_CONCEPTOS("PROPV").Total = prima_vacaciones
        Catch EX As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & EX.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three targets are zeroed first because the loop only adds to them, and a second
            ' run would otherwise double them.
            mCONCEPTOS("2%SN").Total = 0        '---2% SOBRE NOMINA
            mCONCEPTOS("B2%N").Total = 0        '---BASE PARA 2% SOBRE NOMINA
            mCONCEPTOS("BIETU").Total = 0       '---BASE PARA LA TABLA IETU 

            Dim CALC_2_SN As String

            For Each mcocepto As CLS_CONCEPTO In mCONCEPTOS
                ' With the trailing comma, and a leading one on both sides, the key matches only
                ' a whole entry of the comma-separated lists, blanks removed.
                CALC_2_SN = mcocepto.Clave.Trim + ","

                ' A concept feeds the 2% base only if it is listed, is a percepción, is nonzero
                ' and has Totaliza set. With a rate of 0.02, a concept of 1000 adds 1000 to B2%N
                ' and 20 to 2%SN.
                If ((InStr("," + Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," + CALC_2_SN) <> 0) And (mcocepto.TipoConcepto.Trim = "P") And (mcocepto.Total <> 0) And (mcocepto.Totaliza = True)) Then
                    mCONCEPTOS("2%SN").Total += mcocepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mcocepto.Total
                End If

                ' The IETU base checks only list membership, so any listed concept adds its total
                ' whatever its type or sign.
                If InStr("," + Replace(gPARAMS02.ConceptosIETU, " ", "") + ",", "," + CALC_2_SN) <> 0 Then
                    mCONCEPTOS("BIETU").Total += mcocepto.Total
                End If
            Next mcocepto

        Catch EX As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + EX.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both targets are reset so that repeated runs do not accumulate.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mconcepto As CLS_CONCEPTO In mCONCEPTOS
                '--------------------------------------------------------------------------------------------------
                If mconcepto.TipoConcepto.Trim = "P" And mconcepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += mconcepto.Total
                End If
                '--------------------------------------------------------------------------------------------------
                If mconcepto.TipoConcepto.Trim = "P" And mconcepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mconcepto.Total
                End If
            Next mconcepto
        Catch EX As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + EX.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only deducciones with Totaliza set reach DEDU, which is reset first.
            mCONCEPTOS("DEDU").Total = 0
            For Each mconcepto As CLS_CONCEPTO In mCONCEPTOS
                '--------------------------------------------------------------------------------------------------
                If mconcepto.TipoConcepto.Trim = "D" And mconcepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mconcepto.Total
                End If
            Next mconcepto
        Catch EX As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + EX.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------------------------------------------------
    '  P R O C E S O    D E    S E I S  T O T A L E S 
    '------------------------------------------------------------------------------------------------------------------------------------------
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mIdTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mIdPeriodo As CLS_PERIODO = mPERIODO
            ' The net is read before the three targets are cleared, and it relies on PERC and DEDU
            ' from the formulas above.
            Dim Total As Double = CLS_CONCEPTOS("PERC").Total - CLS_CONCEPTOS("DEDU").Total

            ' All three are zeroed so that at most one carries the net. A payment type other than
            ' the three names, compared trimmed and upper-cased, leaves all of them at 0.
            CLS_CONCEPTOS("CHEQ").Total = 0
            CLS_CONCEPTOS("TOTA").Total = 0
            CLS_CONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CLS_CONCEPTOS("TARJ").Total = Total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CLS_CONCEPTOS("CHEQ").Total = Total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CLS_CONCEPTOS("TOTA").Total = Total
            End If

        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + EX.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' These day counts are copied from the worker, and the SAR provision later reads DAUS.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            'Cheque/Tarjeta/Efectivo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part, Total minus Exento, goes to PGR1, PGR2 or PGR3 by rule. Any other
            ' Reglamento adds nothing. The buckets are never reset here, so the caller must zero
            ' them.
            Select Case mCONCEPTO.Reglamento
                Case asFijo
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case asAjustado
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case asVariable
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select

        Catch EX As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + EX.Message)
        End Try
    End Sub

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each mconcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Only percepciones whose Total is still 0 are touched, so a total set by an
                ' earlier formula is kept.
                If mconcepto.TipoConcepto.Trim.ToUpper = "P" And mconcepto.Total = 0 Then
                    ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, so Cap1 =
                    ' 0 and Cap2 = 150 give 150.
                    If mconcepto.Capturado Then
                        If mconcepto.Cap1 <> 0 Then
                            mconcepto.Total = mconcepto.Cap1
                        ElseIf mconcepto.Cap2 <> 0 Then
                            mconcepto.Total = mconcepto.Cap2
                        ElseIf mconcepto.Cap3 <> 0 Then
                            mconcepto.Total = mconcepto.Cap3
                        Else
                            mconcepto.Total = 0
                        End If
                    End If
                    mconcepto.Exento = 0                                 ' Se inicializa
                    ' Exento restarts at 0, and the whole total is taxable only when ClaseCon is
                    ' exactly "NORMAL" (untrimmed). Every other class gets 0.
                    mconcepto.Gravado = IIf(mconcepto.ClaseCon = "NORMAL", mconcepto.Total, 0)
                End If
            Next mconcepto
        Catch EX As Exception
            MessageBox.Show("fnAplicaPercepciones : " + EX.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each mconcepto As CLS_CONCEPTO In mCONCEPTOS
                ' Every deducción is handled, even one that already has a total. A captured value
                ' overrides that total.
                If mconcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If mconcepto.Capturado Then
                        If mconcepto.Cap1 <> 0 Then
                            mconcepto.Total = mconcepto.Cap1
                        ElseIf mconcepto.Cap2 <> 0 Then
                            mconcepto.Total = mconcepto.Cap2
                        ElseIf mconcepto.Cap3 <> 0 Then
                            mconcepto.Total = mconcepto.Cap3
                        Else
                            mconcepto.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions get their balance applied only when the caller
                        ' asks for saldos and the concept keeps a balance. Otherwise Total is left
                        ' as it was.
                        If AplicaSaldos Then
                            If mconcepto.IsManejaSaldo Then
                                Call fnCALCULaSALDoCONCEPTo(mconcepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are neither exempt nor taxable.
                    mconcepto.Exento = 0
                    mconcepto.Gravado = 0
                End If
            Next mconcepto
        Catch EX As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + EX.Message)
        End Try
    End Sub

#Region "Funciones"
    ''' <summary>
    ''' Returns the latest anniversary of the hire date on or before today, based on the clock.
    ''' Exceptions are not caught and reach the caller.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim esb As Integer
        Dim fecha As Date
        ' A hire on the 29th of February is moved to the 28th in a year without that day.
        If mes = 2 And dia = 29 AndAlso Date.IsLeapYear(Date.Now.Year) = False Then esb = 1 Else esb = 0
        If esb Then
            ' Convert.ToDateTime parses the built string with the current culture, so it reads as
            ' day/month/year only under a culture with that order.
            fecha = Convert.ToDateTime((dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString)

        Else
            fecha = Convert.ToDateTime(dia & "/" & mes & "/" & Date.Now.Year.ToString)
        End If
        ' DateDiff counts day boundaries, so an anniversary falling today gives 0 and today's
        ' date is returned.
        Dim dias As Integer = DateDiff(DateInterval.Day, fecha, Date.Now)

        ' If this year's anniversary is still ahead, the previous year's is used instead.
        If dias >= 0 Then
            Return fecha
        Else
            ' The leap-year check is repeated for the previous year.
            If mes = 2 And dia = 29 AndAlso DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then esb = 1 Else esb = 0
            If esb Then
                ' "&" binds more loosely than "-", so the year is decremented before
                ' concatenation.
                fecha = Convert.ToDateTime((dia - 1) & "/" & mes & "/" & Date.Now.Year - 1)

            Else
                fecha = Convert.ToDateTime(dia & "/" & mes & "/" & Date.Now.Year - 1)
            End If
            Return fecha
        End If
    End Function
#End Region
End Class
