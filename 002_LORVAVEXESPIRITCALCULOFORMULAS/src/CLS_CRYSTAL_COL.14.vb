' Payroll formula routines, most of which take a worker, a period and a keyed collection of
' concepts, then read and overwrite the Total (and sometimes the capture fields) of concepts
' looked up by code, such as "PERC", "EXEN" or "50". The routines share state only through that
' collection and the global gPARAMS02 parameters, so call order matters: c_EXEN_DEDUCIBLE_ reads
' the EXEN that c_EXEN_EXENTOS_NOMINA_ writes, and c_01A_DIVISAS_EXTRANJERAS_ uses CHEQ as it
' stands when called. All routines except fnUltimoAniversario catch their own exceptions and show
' them in a message box instead of rethrowing, so a failure leaves the collection partly updated
' and the caller carries on. Helpers also apply captured amounts to perceptions and deductions,
' add taxable amounts into PGR1 to PGR3, and find an employee's latest anniversary.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraApp

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

#Region " COLUMNA DE TOTALES"

    ''' <summary>
    ''' For card or cheque payment, compared trimmed and case-insensitively, CHEQ1 becomes PERC
    ''' minus concepts 51, 59, 65 and REDO. For example, PERC 10000 with 500, 200, 300 and 0 gives
    ''' 9000. Any other payment type leaves CHEQ1 as it was. A Nothing TipoPago throws on Trim and
    ''' ends up in the message box.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOS("CHEQ1").Total = CONCEPTOS("PERC").Total - _
                    (CONCEPTOS("51").Total + CONCEPTOS("59").Total + CONCEPTOS("65").Total + CONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for cash payment: TOTA becomes PERC minus DEDU, for example 8000 - 1500 = 6500. Other
    ''' payment types leave TOTA untouched.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region " CALCULA IMPUESTOS, PERCEPCIONES EXENTAS, GRAVADAS - IMSS SUBSIDIO SUELDO"

    ' EXENCION DE EXENTOS DE NOMINA - COSTA RICA
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Total starts at 0 and EXEN is overwritten rather than added to, so running this
            ' again gives the same result instead of doubling it.
            Dim Concepto As CLS_CONCEPTO, Total As Double = 0

            For Each Concepto In mCONCEPTOS
                ' Only perceptions whose Total is nonzero contribute their Exento. The "P" test
                ' here is case-sensitive, while the Apply routines below upper-case the type
                ' first.
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 Then
                    Total = Total + Concepto.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = Total
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)

        End Try
    End Function

    ' EXENCION DE EXENTOS DE DEDUCIBLES
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' INSUMOS
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' FactorSubcidio is a percentage, so EXEN 1000 with factor 30 gives EXDED 300 and
            ' EXNDE 700. A zero factor skips the split and leaves both results at their previous
            ' values. EXEN must already be summed by c_EXEN_EXENTOS_NOMINA_.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim Factor As Double = gPARAMS02.FactorSubcidio / 100
                Dim ExencDed As Double = CONCEPTOS("EXEN").Total * Factor
                Dim ExencNoDed As Double = CONCEPTOS("EXEN").Total - ExencDed

                ' RESULTADOS
                CONCEPTOS.Item("EXDED").Total = ExencDed
                CONCEPTOS.Item("EXNDE").Total = ExencNoDed
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function


    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only wraps the shared module routine so that its errors show as a message box under
            ' this formula's name.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function

#Region "2% IETU"

    '2%Sobre Nomina | IETU
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            'CALCULOS
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO
                Dim ConceptoEncontrado As String

                ' The three accumulators are zeroed first because the loop below adds with +=.
                ' Without this, a second run for the same worker would double them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0

                For Each Concepto In mCONCEPTOS
                    ' The list is wrapped in commas and searched for ",key,", so only a whole
                    ' entry of Conceptos2pSn matches, the last one included.
                    ConceptoEncontrado = Concepto.Clave.Trim & ","

                    ' 2% de percepciones gravadas
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & ConceptoEncontrado) And (Concepto.TipoConcepto.Trim = "P") And (Concepto.Total <> 0) And Concepto.Totaliza Then
                        ' The rate is applied as stored, not divided by 100 as FactorSubcidio is.
                        ' For example, a listed perception of 5000 at rate 0.02 adds 100 to 2%SN
                        ' and 5000 to the base B2%N. Concepts with Totaliza off are skipped even
                        ' when listed.
                        .Item("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += Concepto.Total
                    End If

                    ' Here the key must match a whole comma-separated entry of ConceptosIETU.
                    If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & Concepto.Clave.Trim & ",") Then
                        ' BIETU takes every listed concept without checking TipoConcepto, Totaliza
                        ' or a zero Total.
                        .Item("BIETU").Total += Concepto.Total
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function


#End Region

    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The day counts are copied as they are into concepts so that the report can show
                ' them as totals.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                ' Card or cheque workers get CHEQ cleared; every other payment type, including an
                ' empty one, gets TOTA cleared. CHEQ1, which c_CHEQ1_MONEDA_EXTRANJERA_ fills, is
                ' not touched here.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                    UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

#End Region

#Region " CAPTURA 01A DIVISAS EXTRANJERAS"

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDiasMes As Integer = Date.DaysInMonth((Year(Periodo.FechaInicial)), Month(Periodo.FechaInicial))
            Dim mSubsidio As Double = Conceptos("50").Total
            Dim mPercepcion As Double

            'Conversion de Dolares a Pesos para el Concepto de DOLARES      
            If (Conceptos("01A").Cap1 <> 0 Or Conceptos("01A").Cap2 <> 0 Or Conceptos("01A").Cap3 <> 0) Then
                'Dolares a Pesos
                If (Conceptos("01A").Cap1 <> 0) Then
                    ' Cap1 is multiplied by TipoCambio while Cap2 or Cap3 is taken as is. For
                    ' example, Cap1 100 and TipoCambio 20 give 01A 2000 and mPercepcion 1000.
                    Conceptos("01A").Total = Conceptos("01A").Cap1 * gPARAMS02.TipoCambio
                ElseIf (Conceptos("01A").Cap2 <> 0) Then
                    Conceptos("01A").Total = Conceptos("01A").Cap2
                ElseIf (Conceptos("01A").Cap3 <> 0) Then
                    Conceptos("01A").Total = Conceptos("01A").Cap3
                End If
                ' Only half of the converted 01A amount is used, and only as the default for 61
                ' when 61 has no captured value.
                mPercepcion = Conceptos("01A").Total / 2

                'Pesos a Nomina
                If (Conceptos("61").Cap1 <> 0) Then
                    Conceptos("61").Total = Conceptos("61").Cap1
                ElseIf (Conceptos("61").Cap2 <> 0) Then
                    Conceptos("61").Total = Conceptos("61").Cap2
                ElseIf (Conceptos("61").Cap3 <> 0) Then
                    Conceptos("61").Total = Conceptos("61").Cap3
                Else
                    ' With nothing captured for 61, it defaults to half of 01A minus 65A. For
                    ' example, 1000 - 150 = 850. The result is written back into Cap1 and the
                    ' concept is marked captured, with InsertIncidencia called for the worker's
                    ' Clave, so it then looks like a manual capture.
                    Conceptos("61").Total = mPercepcion - Conceptos("65A").Total
                    Conceptos("61").Cap1 = Conceptos("61").Total

                    Conceptos("61").Capturado = True
                    Conceptos("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                'Subsidio al Empleo
                If (Conceptos("50").Cap1 <> 0) Then
                    ' Only a value in Cap1 has CHEQ subtracted; values in Cap2 or Cap3 are taken
                    ' as they are. CHEQ is read as it stands at this point, so an earlier routine
                    ' that cleared it changes this result.
                    Conceptos("50").Total = Conceptos("50").Cap1 - Conceptos("CHEQ").Total

                    Conceptos("50").Capturado = True
                    Conceptos("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf (Conceptos("50").Cap2 <> 0) Then
                    Conceptos("50").Total = Conceptos("50").Cap2
                ElseIf (Conceptos("50").Cap3 <> 0) Then
                    Conceptos("50").Total = Conceptos("50").Cap3
                Else
                    ' With no capture for 50, the 61 amount becomes its Cap1 and CHEQ is
                    ' subtracted. For example, 61 = 850 and CHEQ = 300 give 550. Nothing in this
                    ' block runs unless 01A has at least one nonzero capture.
                    Conceptos("50").Cap1 = Conceptos("61").Total
                    Conceptos("50").Total = Conceptos("50").Cap1 - Conceptos("CHEQ").Total

                    Conceptos("50").Capturado = True
                    Conceptos("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function


#End Region

#Region " CULUMNA DE DEDUCCIONES"

    '2%Sobre Nomina | IETU
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CALCULOS
            With mCONCEPTOS
                Dim Concepto As CLS_CONCEPTO

                For Each Concepto In mCONCEPTOS
                    If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try
    End Function


    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal Operacion As String)
        Try
            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                ' Only perceptions still at zero are filled, so totals computed earlier by other
                ' formulas are kept, along with their Exento and Gravado.
                If concepto.TipoConcepto.Trim.ToUpper = "P" And concepto.Total = 0 Then
                    If concepto.Capturado Then
                        ' The first nonzero of Cap1, Cap2 and Cap3 wins. For example, Cap1 0, Cap2
                        ' 300 and Cap3 500 give 300.
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                    ' Every zero-total perception gets Exento reset, and it is fully taxed only
                    ' when its class is NORMAL. Any other class gets 0 taxed.
                    concepto.Exento = 0
                    concepto.Gravado = IIf(concepto.ClaseCon = "NORMAL", concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try
    End Sub


    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Try

            ' The taxable part of one concept (Total minus Exento) is added to the bucket chosen
            ' by its Reglamento. For example, Total 1200 with Exento 200 under 86 adds 1000 to
            ' PGR2. Other Reglamento values add nothing, and because it adds without resetting,
            ' calling it twice for one concept counts that concept twice.
            Select Case mCONCEPTO.Reglamento
                Case 80 : mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 : mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 : mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal AplicaSaldos As Boolean, _
                                    ByVal Operacion As String)
        Try
            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                ' Unlike perceptions, deductions are reprocessed whatever their current Total is.
                If concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured value takes priority over the balance calculation, which runs
                    ' only when nothing was captured, AplicaSaldos is set and the concept keeps a
                    ' balance.
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If concepto.IsManejaSaldo Then MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(concepto, mSALDOS, Operacion)

                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are reset after
                    ' every pass.
                    concepto.Exento = 0
                    concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "Procesos"

    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim MesFechaIngreso As Integer = FechaIngreso.Month
        Dim DiaFechaIngreso As Integer = FechaIngreso.Day
        Dim FechaString As String = ""
        ' The hire day and month are placed in the current year. A 29 February hire in a non-leap
        ' year becomes the 28th so that the date exists.
        If (MesFechaIngreso = 2 And DiaFechaIngreso = 29 AndAlso _
                    Not Date.IsLeapYear(Date.Now.Year)) Then
            FechaString = (DiaFechaIngreso - 1) & "/" & MesFechaIngreso & _
                    "/" & Date.Now.Year.ToString
        Else
            FechaString = DiaFechaIngreso & "/" & MesFechaIngreso & _
                    "/" & Date.Now.Year.ToString
        End If

        ' Convert.ToDateTime parses with the current culture, so this string is read as
        ' day/month/year only where that culture puts the day first.
        Dim UltimoAniversario As Date = Convert.ToDateTime(FechaString)
        Dim DiferenciaAniversario As Integer = _
                DateDiff(DateInterval.Day, UltimoAniversario, Date.Now)

        ' Only an anniversary strictly before now counts. On the anniversary day itself the
        ' difference is under one full day, so it is 0, and the previous year is returned. For
        ' example, a hire on 15/03 gives 15/03 of this year when called in June, and 15/03 of last
        ' year when called in January.
        If DiferenciaAniversario > 0 Then
            Return UltimoAniversario
        Else
            ' The same 29 February adjustment is repeated for the previous year, which may differ
            ' in being a leap year.
            If (MesFechaIngreso = 2 And DiaFechaIngreso = 29 AndAlso _
                    Not Date.IsLeapYear(Date.Now.Year - 1)) Then
                FechaString = (DiaFechaIngreso - 1) & "/" & MesFechaIngreso & _
                "/" & (Date.Now.Year - 1).ToString
            Else
                FechaString = DiaFechaIngreso & "/" & MesFechaIngreso & _
                "/" & (Date.Now.Year - 1).ToString
            End If

            Return Convert.ToDateTime(FechaString)
        End If
    End Function


#End Region

End Class
