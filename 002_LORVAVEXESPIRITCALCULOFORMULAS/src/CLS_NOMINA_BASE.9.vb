' Payroll concept formulas and helpers for CLS_NOMINA_BASE. Each c_ function reads the worker, the
' period and the keyed concept collection, and writes its result into the Total of one or more
' concepts in that same collection. Later formulas read totals written by earlier ones (CHEQ uses
' PERC and DEDU, which in turn sum concepts filled by fnAplicaPercepciones and
' fnAplicaSaldoSyDeducciones), so the calling order matters. Exceptions are caught and shown in a
' message box rather than raised, so a failure can leave totals partly updated.
Imports System.Data
Imports System.Data.SqlClient

Imports Consoft.MyFunctionsXP
Imports Consoft.SqlServerOpertations
Imports LORVAVEX.ESPIRIT.CALCULO.BITACORAS

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

#Region "FUNCIONES REGLAMENTADAS"
    ''' <summary>
    ''' Computes the vacation provision as a share of the paid days, weighted by the vacation days
    ''' that the integration table gives for this worker type and seniority.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mAntiguedad As Integer
            Dim mDiasVacaciones As Integer
            Dim mTotal As Double
            Dim bQuincenal As Integer = IIf(Mid(mPer.Categoria, 1, 1) = "S", 1, 0)
            Dim drsVacaciones() As DataRow
            ' Days in the month of the period's start date, used only to detect 31-day months
            ' below.
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            Dim mDAda As Integer = 0

            ' Confianza workers ('C' type) get one extra day on the last fortnight ('Q') of a
            ' 31-day month when PagoConfianza is on, so that day also earns provision.
            Dim Conditional1 As Boolean = (DiasMes = 31 And Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True)
            If Conditional1 = True Then mDAda = 1


            ' Seniority is the completed years of service plus one. A December hire with a period
            ' ending the next January gives 1.
            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Single quotes in the worker type are doubled because they sit inside a
            ' DataTable.Select filter literal; only the first matching row is used.
            drsVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
            Dim Conditional2 As Boolean = (drsVacaciones.Length > 0)
            If Conditional2 = True Then
                mDiasVacaciones = drsVacaciones(0).Item("dias_vacaciones")
                ' Example: 12 vacation days, DNOM 15, SEPD 0, DPEND 0, mDAda 1 and a daily wage of
                ' 500 give 12/365 × 16 × 500 ≈ 263.01.
                mTotal = (mDiasVacaciones / 365) * (mcConceptos("DNOM").Total + mcConceptos("SEPD").Total + mcConceptos("DPEND").Total + mDAda) * mTRABAJADOR.SueldoDiario
            End If

            ' With no table row for this type and seniority, mTotal keeps its default and PVAC is
            ' set to 0.
            mcConceptos("PVAC").Total = mTotal

        Catch ex As System.Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the SAR provision as 2% of the integrated wage over the period days, plus the
    ''' confianza extra day and minus absences.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            Dim mDAda As Integer = 0
            Dim mTotal As Double
            Dim mDAUS As Integer

            Dim Conditional1 As Boolean = (DiasMes = 31 And Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True)
            If Conditional1 Then mDAda = 1

            ' CInt rounds the DAUS total to the nearest whole number (ties to even) before it is
            ' subtracted as days.
            mDAUS = CInt(mcConceptos("DAUS").Total)

            ' Example: integrated wage 600, 15 period days, mDAda 1 and 2 absences give 600 × 14 ×
            ' 0.02 = 168.
            mTotal = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + mDAda - mDAUS) * 0.02

            mcConceptos("SAR").Total = mTotal
        Catch ex As System.Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision, using the same table lookup as PVAC but also applying the row's
    ''' premium percentage; the confianza extra day is not added here.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim bQuincenal As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim mAntiguedad As Integer
            Dim mDiasPrimaVacacional As Integer
            Dim mPorcentajePrima As Double
            Dim mTotal As Double
            Dim drsVacaciones() As DataRow

            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            drsVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
            If drsVacaciones.Length > 0 Then
                mDiasPrimaVacacional = drsVacaciones(0).Item("dias_vacaciones")
                mPorcentajePrima = drsVacaciones(0).Item("porcentaje_prima")
                ' Example: 12 days, DNOM 15, daily wage 500 and a 25% premium give 12/365 × 15 ×
                ' 500 × 0.25 ≈ 61.64.
                mTotal = (mDiasPrimaVacacional / 365) * (mcConceptos("DNOM").Total + mcConceptos("SEPD").Total + mcConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcentajePrima / 100)
            End If

            ' Stays 0 when the integration table has no row for this type and seniority.
            mcConceptos("PROPV").Total = mTotal

        Catch ex As System.Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the payroll-tax amount and its base (2%SN, B2%N) and the IETU base by scanning every
    ''' concept against the configured key lists.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The three outputs are only ever added to inside the loop, so they must start at zero
            ' on each run.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            Dim mClave As String

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Conceptos2pSn and ConceptosIETU are comma-separated lists of keys, and only a
                ' whole key counts as a match.
                mClave = mCONCEPTO.Clave.Trim & ","

                ' Both ends of the list get a comma, so with list "A, B1" the text searched is
                ' ",A,B1,": key B looks for ",B," and misses, key B1 finds ",B1,". InStr's nonzero
                ' position And-ed with the True (-1) flags keeps its value, so the result is True
                ' only when the key is listed and the concept is a totalling perception with a
                ' nonzero total.
                Dim Conditional1 As Boolean = ((InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mClave)) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza)
                If Conditional1 Then
                    ' With a rate value of 0.02, a concept total of 1000 adds 20 to 2%SN and 1000
                    ' to its base B2%N.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total = mCONCEPTOS("B2%N").Total + mCONCEPTO.Total
                End If
                ' The IETU base adds any listed concept, with no check on type, total or Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mClave) Then
                    mCONCEPTOS("BIETU").Total = mCONCEPTOS("BIETU").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As System.Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums totalling perceptions into PERC, and separately sums AJUSTE-class perceptions into NOGR
    ''' whether or not they totalise.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As System.Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums every totalling deduction into DEDU; CHEQ relies on this having run first.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + mCONCEPTO.Total
                End If
            Next
        Catch ex As System.Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mNetoaPagar As Double
            Dim mNuevoId As Integer
            Dim mImporteSobreGiro As Double


            ' Net pay can be negative when deductions exceed perceptions.
            mNetoaPagar = mcConceptos("PERC").Total - mcConceptos("DEDU").Total

            If mcConceptos("DEDU").Total <> 0 Then
                ' CreaSobreGiro is called whenever DEDU is nonzero, whatever the sign of the net;
                ' when DEDU is zero, SGIRO keeps whatever total it already had.
                mNuevoId = CLS_CONCEPTO.CreaSobreGiro(mTrab.Clave.Trim, mPer.SecuenciaActual, mNetoaPagar, mPer.Clave.Trim)
                If mNetoaPagar < 0 Then
                    ' A negative net becomes a positive overdraft amount, e.g. net −150 sets SGIRO
                    ' to 150.
                    mImporteSobreGiro = mNetoaPagar * -1
                    mcConceptos("SGIRO").Total = mImporteSobreGiro
                Else
                    mcConceptos("SGIRO").Total = 0
                End If
            End If
            ' A captured SGIRO value overrides the computed one.
            If mcConceptos("SGIRO").Capturado Then
                mcConceptos("SGIRO").Total = mcConceptos("SGIRO").Cap1
            End If

            ' All three payment concepts are cleared, then only the one matching the payment type
            ' (compared case-insensitively) gets the net, even a negative one; any other payment
            ' type leaves all three at zero.
            mcConceptos("CHEQ").Total = 0
            mcConceptos("TOTA").Total = 0
            mcConceptos("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mcConceptos("TARJ").Total = mNetoaPagar
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mcConceptos("CHEQ").Total = mNetoaPagar
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mcConceptos("TOTA").Total = mNetoaPagar
            End If
        Catch ex As System.Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears every payment output so that no amount is paid for a worker who is not calculated.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0
        Catch ex As System.Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of a concept to PGR1, PGR2 or PGR3 by regulation
    ''' code 80, 86 or 79; other codes add nothing. Example: Total 1000 and Exento 300 add 700.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total = mCONCEPTOS("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As System.Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only perceptions whose total is still zero are touched, so totals already set by formulas
    ''' keep their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured value takes the first nonzero of Cap1, Cap2 and Cap3, in that
                    ' order; an uncaptured zero total stays zero.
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
                    mCONCEPTO.Exento = 0
                    ' The comparison is untrimmed and exact, so only a class of exactly "NORMAL"
                    ' makes the total taxable.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As System.Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles every deduction, whatever its current total, and leaves each one fully exempt and
    ''' untaxed.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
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
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As System.Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent hire-date anniversary that lies strictly before now: this year's
    ''' date if it has passed, otherwise last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mDia As Integer
        Dim mMes As Integer = FechaIngreso.Month
        mDia = FechaIngreso.Day
        Dim mFecha As Date
        Dim mCadena As String
        Dim mDiasTranscurridos As Integer

        ' A 29 February hire maps to 28 February in a non-leap year so that the date exists.
        If (mMes = 2 And mDia = 29) AndAlso Not Date.IsLeapYear(Now.Year) Then
            mCadena = (mDia - 1) & "/" & mMes & "/" & Now.Year.ToString
        Else
            mCadena = mDia & "/" & mMes & "/" & Now.Year.ToString
        End If
        ' The text is built day first, and Convert.ToDateTime reads it under the current culture's
        ' date rules.
        mFecha = Convert.ToDateTime(mCadena)
        ' The anniversary is at midnight, so on the anniversary day itself the difference is 0 and
        ' the previous year's date is returned.
        mDiasTranscurridos = CInt(DateDiff(DateInterval.Day, mFecha, Now))
        If mDiasTranscurridos > 0 Then
            Return mFecha
        Else
            ' The previous year gets the same leap-year check, made against that year.
            If (mMes = 2 And mDia = 29) AndAlso Not Date.IsLeapYear(Now.Year - 1) Then
                mCadena = (mDia - 1) & "/" & mMes & "/" & (Now.Year - 1)
            Else
                mCadena = mDia & "/" & mMes & "/" & (Now.Year - 1)
            End If
            Return Convert.ToDateTime(mCadena)
        End If
    End Function
End Class
