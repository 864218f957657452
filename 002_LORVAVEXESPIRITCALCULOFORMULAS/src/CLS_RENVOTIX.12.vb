' Payroll formulas for one worker and period, each reading totals of other concepts by key from
' the shared concept collection and writing results back into one or more concept totals. Results
' therefore depend on call order. PERC and DEDU must be summed before the payment concepts CHEQ,
' TARJ, TOTA and CHEQ1 are derived from them. DAUS must hold the absence days before the SAR
' provision subtracts them. Every formula catches its own errors, shows a message box and returns
' without rethrowing, so a failure part way leaves some totals written and others unchanged.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_RENVOTIX

    Implements I_FORMULARIO

    '05/01/21 Se modificó la condicional para que sólo aplique si es tipo Trabajador de Confianza
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation provision: the seniority row's vacation days divided by 365, times the days
        ' DNOM plus DPEND plus an optional end-of-month day, times the daily wage. For example, 12
        ' days, DNOM 15, DPEND 0, extra day 1 and wage 500 give 12/365*16*500 ≈ 263.01.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mRows() As DataRow
            Dim mDiasVac As Integer
            Dim mTotal As Double

            'DENTRO DE ESTA VARIABLE SE GIARDA EL VALOR QUE DEBE SUMARSE EN CASO DE NO SER QUINCENA ESPECIAL DE FIN DE MES PARA TRABAJADORES DE CONFIANZA
            'ES EL CASO DEL CONCEPTO 02 DE NOMINA
            Dim mCuentaDiaFinesDeMes As Integer
            Dim mAnyo As Integer
            Dim mDiasTotalesDeMes As Integer
            ' The number of days in the month of the period's start date decides whether the month
            ' has 31 days.
            mDiasTotalesDeMes = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            mCuentaDiaFinesDeMes = 0

            'Validam si la QUINCENA DEL TRABAJADOR TIENE 31 DIAS
            'Y SI ADEMAS SE CUMPLE LA CONDICION DE SER TIPO CONFIANZA 
            If mDiasTotalesDeMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin _
                And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                ' The extra day is added only when all five tests pass: a 31-day month, a category
                ' starting with Q, a month-end period, a worker type starting with C, and the
                ' PagoConfianza parameter on. VB's And evaluates every operand, so a missing
                ' TipoTrabajador throws even when an earlier test is false.
                mCuentaDiaFinesDeMes = 1

            End If

            ' Completed years at the period end plus one: hired in December with a period ending
            ' the next January gives 1, and so does any first-year worker.
            mAnyo = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Single quotes in the worker type are doubled so the DataTable filter stays well
            ' formed. Seniority is compared as a quoted value, and only the first matching row is
            ' used.
            mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAnyo & "'")

            mDiasVac = 0
            mTotal = 0
            If mRows.Length > 0 Then
                ' If dias_vacaciones is not convertible to Integer, this throws before PVAC is
                ' written, and PVAC keeps its previous value.
                mDiasVac = mRows(0).Item("dias_vacaciones")
                ' VB's / always divides in floating point, so 12/365 keeps its fraction instead of
                ' truncating to zero.
                mTotal = (mDiasVac / 365) * (mCON("DNOM").Total + mCON("DPEND").Total + mCuentaDiaFinesDeMes) * mTRA.SueldoDiario
            End If

            ' PVAC is written even when no seniority row matched, so it then becomes zero rather
            ' than keeping a stale value.
            mCON("PVAC").Total = mTotal

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision, using the same seniority lookup as PVAC but without the
    ''' end-of-month day, scaled by the row's porcentaje_prima. Example: 12 days, DNOM 15, DPEND 0,
    ''' wage 500 and 25 percent give 12/365*15*500*0.25 ≈ 61.64.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mAnyo As Integer
            Dim mRows() As DataRow
            Dim mDiasVac As Integer
            Dim mTotal As Double

            mAnyo = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAnyo & "'")

            mDiasVac = 0
            mTotal = 0
            If mRows.Length > 0 Then

                mDiasVac = mRows(0).Item("dias_vacaciones")

                Dim mPorcPrima As Double = mRows(0).Item("porcentaje_prima")

                mTotal = (mDiasVac / 365) * (mCON("DNOM").Total + mCON("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcPrima / 100)

            End If

            mCON("PROPV").Total = mTotal

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    'exactamente igual que en lorvavex
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' SAR provision: integrated wage times (period days plus the end-of-month day minus
        ' absence days) times 0.02. Example: integrated wage 600, 15 days, extra day 1 and 2
        ' absences give 600*14*0.02 = 168.
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            'DENTRO DE ESTA VARIABLE SE GIARDA EL VALOR QUE DEBE SUMARSE EN CASO DE NO SER QUINCENA ESPECIAL DE FIN DE MES PARA TRABAJADORES DE CONFIANZA
            'ES EL CASO DEL CONCEPTO 02 DE NOMINA
            Dim mCuentaDiaFinesDeMes As Integer
            Dim mDiasTotalesDeMes As Integer
            mDiasTotalesDeMes = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            mCuentaDiaFinesDeMes = 0

            'Validam si la QUINCENA DEL TRABAJADOR TIENE 31 DIAS
            'Y SI ADEMAS SE CUMPLE LA CONDICION DE SER TIPO CONFIANZA 
            If mDiasTotalesDeMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin _
                And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                mCuentaDiaFinesDeMes = 1

            End If

            Dim mDiasAusen As Integer
            ' The DAUS total is converted to Integer here, so a fractional value is rounded. DAUS
            ' is filled from the worker's absence days by c_NO_CALCULADO_INCAPACITADO, which
            ' therefore has to run first for absences to count.
            mDiasAusen = mCON("DAUS").Total

            Dim mTotalSar As Double
            mTotalSar = mTRA.SueldoIntegrado * (mPER.Dias + mCuentaDiaFinesDeMes - mDiasAusen) * 0.02
            mCON("SAR").Total = mTotalSar

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

            ' AYDE is set to a fixed 210 only for an active worker whose trimmed type, company and
            ' branch all match exactly. For every other worker, AYDE is left untouched rather than
            ' reset.
            If mTRA.Activo Then
                If mTRA.TipoTrabajador.Trim = "SAB" Then
                    If mTRA.ClaveCompania.Trim = "003" And mTRA.ClaveSucursal.Trim = "043" Then
                        mCON("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    'esta formula opera diferente para este cliente
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mConcepto As CLS_CONCEPTO
            ' Both accumulators are zeroed first, so running the formula again recalculates them
            ' instead of adding to old totals.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mConcepto In mCONCEPTOS

                ' Only perception concepts flagged Totaliza count toward PERC.
                If mConcepto.TipoConcepto.Trim = "P" And mConcepto.Totaliza Then mCONCEPTOS("PERC").Total += mConcepto.Total

                ' NOGR takes perception concepts of class AJUSTE whether or not they are flagged
                ' Totaliza, so one concept can add to both PERC and NOGR.
                If mConcepto.TipoConcepto.Trim = "P" And mConcepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mConcepto.Total
                End If

            Next mConcepto

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    'esta formula opera diferente para este cliente
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mConcepto As CLS_CONCEPTO
            ' DEDU is rebuilt from zero as the sum of deduction concepts flagged Totaliza.
            mCONCEPTOS("DEDU").Total = 0

            For Each mConcepto In mCONCEPTOS

                If mConcepto.TipoConcepto.Trim = "D" And mConcepto.Totaliza Then mCONCEPTOS("DEDU").Total += mConcepto.Total

            Next mConcepto

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    'en minetra
    'txtRecent02_01
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim mDifer As Double
            ' The net pay uses PERC and DEDU as they stand, so those formulas must already have
            ' run. Here the net is not clamped and can be negative.
            mDifer = mCON("PERC").Total - mCON("DEDU").Total
            mCON("CHEQ").Total = 0
            mCON("TOTA").Total = 0
            mCON("TARJ").Total = 0

            ' The payment type is trimmed and upper-cased before comparing. Any value other than
            ' the three recognised ones leaves CHEQ, TOTA and TARJ all at zero.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCON("TARJ").Total = mDifer
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCON("CHEQ").Total = mDifer
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCON("TOTA").Total = mDifer
            End If


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    'en minetra
    'txtRecent02_01
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim mDifer As Double
            mDifer = mCON("PERC").Total - mCON("DEDU").Total

            '27/Ago/2013----------------------------------------- SE PORTEA PARA NOMINAS
            If mCON("DEDU").Total <> 0 Then

                Dim mOperacion As Integer
                'MINETRA
                mOperacion = CLS_CONCEPTO.CreaSobreGiro(mTRA.Clave.Trim, mPER.SecuenciaActual, mDifer, mPER.Clave.Trim)
                If mDifer < 0 Then
                    Dim mTemp As Double
                    mTemp = mDifer * -1
                    mCON("SGIRO").Total = mTemp
                Else
                    mCON("SGIRO").Total = 0
                End If

            End If

            ' The net is clamped at zero, so the payment concepts are never negative here, unlike
            ' in c_CHEQ_NOMINA_ELECTRONICA_.
            If mDifer < 0 Then mDifer = 0
            mCON("CHEQ").Total = 0
            mCON("TOTA").Total = 0
            mCON("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCON("TARJ").Total = mDifer
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCON("CHEQ").Total = mDifer
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCON("TOTA").Total = mDifer
            End If


        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ' en minetra se llama
    'c_CHEQ1_MONEDA_EXTRANJERA_
    'txtcodigo331_2
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Only for card or cheque payment: CHEQ1 is PERC minus the sum of concepts 51, 59, 65
            ' and REDO. Cash workers keep whatever CHEQ1 already holds.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                Dim mCON As CLS_COLLECTION_CONCEPTOS
                mCON = mCONCEPTOS

                mCON("CHEQ1").Total = mCON("PERC").Total - (mCON("51").Total + mCON("59").Total + _
                                          mCON("65").Total + mCON("REDO").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                Dim mCON As CLS_COLLECTION_CONCEPTOS
                mCON = mCONCEPTOS

                ' Cash workers get TOTA as PERC minus DEDU. Other payment types leave TOTA
                ' unchanged.
                mCON("TOTA").Total = mCON("PERC").Total - mCON("DEDU").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    'Exentos De La Nomina
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCon As CLS_CONCEPTO
            Dim mExen As Double
            mExen = 0

            For Each mCon In mCONCEPTOS

                ' And binds tighter than Or, so the test reads as (perception with nonzero total)
                ' or key 49. Concept 49 therefore adds its exempt amount whatever its type or
                ' total.
                If mCon.TipoConcepto.Trim = "P" And mCon.Total <> 0 Or mCon.Clave.Trim = "49" Then

                    mExen += mCon.Exento

                End If
            Next mCon


            mCONCEPTOS("EXEN").Total = mExen

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    'MINETRA
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Both deductible-exempt totals are only cleared. Nothing is accumulated into them.
            mCON("EXDED").Total = 0
            mCON("EXNDE").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The whole calculation is delegated to GENERA_PERCEPCION_GRAVADA_. Any exception it
        ' raises is caught and reported under this formula's name.
        Try
            ' Se crea Proceso fuera de esta formula
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    'opera igual
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            ' All three accumulators are cleared before the loop, so each run starts from zero.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0


            Dim mConceptos2PorcSN As String
            For Each mCONCEPTO In mCONCEPTOS

                mConceptos2PorcSN = "," & mCONCEPTO.Clave.Trim & ","
                ' InStr returns a position, so any match counts as True. Each key is wrapped in
                ' commas, as is the list without its blanks, so key 1 does not match inside "11".
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", mConceptos2PorcSN) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then

                    ' The parameter _2PorcientoSobreNomina is applied as a direct multiplier, so a
                    ' total of 1000 with a multiplier of 0.03 adds 30 to 2%SN. B2%N collects the
                    ' untouched base.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total

                End If

                ' This match has no type, Totaliza or zero-total filter, so any key that is a
                ' whole entry of ConceptosIETU adds to BIETU.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", mConceptos2PorcSN) Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If

            Next mCONCEPTO

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR


            ' The worker's incapacity and absence days are copied into DINCAP and DAUS, where
            ' formulas such as the SAR provision read them.
            mCON("DINCAP").Total = mTRA.DiasIncapacidad
            mCON("DAUS").Total = mTRA.DiasAusentismo

            ' Card or cheque payment zeroes CHEQ. Any other payment type, including an empty or
            ' unrecognised one, zeroes TOTA instead.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCON("CHEQ").Total = 0
            Else
                mCON("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    'Se calculan divisas extranjeras
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDias As Integer

            mDias = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            Dim mPERC As Double


            mPERC = mCONC("50").Total

            ' The foreign-currency branch runs only when at least one capture of 01A is nonzero.
            If mCONC("01A").Cap1 <> 0 Or mCONC("01A").Cap2 <> 0 Or mCONC("01A").Cap3 <> 0 Then

                'Trabajador con sueldo en divisas
                Dim mTotalDivisas As Double

                ' Cap1 is converted with the exchange-rate parameter. Cap3 is taken as already
                ' converted. mTotalDivisas is half of the result, so Cap1 1000 at a rate of 20
                ' gives 01A 20000 and mTotalDivisas 10000. When only Cap2 is set, neither branch
                ' runs, 01A keeps its total, and mTotalDivisas stays 0.
                If mCONC("01A").Cap1 <> 0 Then
                    mCONC("01A").Total = mCONC("01A").Cap1 * gPARAMS02.TipoCambio
                    mTotalDivisas = mCONC("01A").Total / 2
                ElseIf mCONC("01A").Cap3 <> 0 Then
                    mCONC("01A").Total = mCONC("01A").Cap3
                    mTotalDivisas = mCONC("01A").Total / 2
                End If

                ' The first nonzero capture of 61 wins. Otherwise 61 is derived as mTotalDivisas
                ' minus 65A, for example 10000 - 1500 = 8500. It is then stored as Cap1, marked
                ' captured and saved as an incidence, so later runs take the Cap1 branch.
                If mCONC("61").Cap1 <> 0 Then
                    mCONC("61").Total = mCONC("61").Cap1
                ElseIf mCONC("61").Cap2 <> 0 Then
                    mCONC("61").Total = mCONC("61").Cap2
                ElseIf mCONC("61").Cap3 <> 0 Then
                    mCONC("61").Total = mCONC("61").Cap3
                Else
                    mCONC("61").Total = mTotalDivisas - mCONC("65A").Total
                    mCONC("61").Cap1 = mCONC("61").Total
                    mCONC("61").Capturado = True
                    mCONC("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' Only the Cap1 branch subtracts CHEQ, so CHEQ must already be calculated. Cap2
                ' and Cap3 are used as they are.
                If mCONC("50").Cap1 <> 0 Then
                    '                Trabajador con sueldo de divisas esc general
                    mCONC("50").Total = mCONC("50").Cap1 - mCONC("CHEQ").Total
                    mCONC("50").Capturado = True
                    mCONC("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mCONC("50").Cap2 <> 0 Then
                    mCONC("50").Total = mCONC("50").Cap2
                ElseIf mCONC("50").Cap3 <> 0 Then
                    mCONC("50").Total = mCONC("50").Cap3
                Else
                    ' With 61 at 10000 and CHEQ at 3000, concept 50 becomes 7000, and 61's 10000
                    ' is saved as its capture.
                    mCONC("50").Cap1 = mCONC("61").Total
                    mCONC("50").Total = mCONC("50").Cap1 - mCONC("CHEQ").Total
                    mCONC("50").Capturado = True
                    mCONC("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_CONCEPTO

            For Each mCON In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCON.Clave.Trim) Then

                End If
            Next mCON
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    'v O 1: insert / update
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            Dim mCON As CLS_CONCEPTO

            ' Only perception concepts whose total is still zero are touched. Captured ones take
            ' their first nonzero capture. Each such concept then has its exempt amount reset to
            ' 0.
            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim.ToUpper = "P" And mCON.Total = 0 Then
                    If mCON.Capturado Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0

                        End If

                    End If
                    mCON.Exento = 0
                    ' Gravado equals the total only when ClaseCon is exactly NORMAL. The
                    ' comparison is not trimmed and is case-sensitive, so padded values give 0.
                    mCON.Gravado = IIf(mCON.ClaseCon = "NORMAL", mCON.Total, 0)

                End If
            Next mCON

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Adds the taxable part, total minus exempt, to PGR1, PGR2 or PGR3 by the concept's
            ' Reglamento value. Other values add nothing. For example, total 1000 with 300 exempt
            ' adds 700. These totals are never reset here, so they accumulate across calls.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


End Class
