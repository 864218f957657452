' Computes one worker's payroll for a period. ProcesarCalculoNomina is the I_FORMULARIO entry
' point: it runs the day-count concepts, then earnings, then the totals and taxable base, then
' deductions and income tax, then employer provisions and final totals. Every step writes into the
' shared concept collection, which is keyed by concept code. Workers flagged not to be calculated
' get only their day counts copied and one payment amount zeroed. Helpers here settle deduction
' amounts, add a concept's taxable part to the PGR1–PGR3 accumulators, derive concepts 61 and 50
' from a foreign-currency earning, and find the latest hiring anniversary.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports Consoft.SUBSPUtils


Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Runs when the worker's CalcularNomina flag is off. Only the incapacity, vacation and absence
    ''' day counts are copied from the worker into DINCAP, DVAC and DAUS, and no earnings or
    ''' deductions are computed. The pay type, trimmed and compared case-insensitively, decides
    ''' which amount is zeroed: CHEQ for TARJETA or CHEQUE, TOTA for anything else.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
                UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                mCONCEPTOS.Item("CHEQ").Total = 0.0#
                Exit Function
            Else
                mCONCEPTOS.Item("TOTA").Total = 0.0#
                Exit Function
            End If
        Catch ex As Exception
            ' Errors are shown in a dialog and swallowed, so the caller carries on as though the
            ' call had succeeded; the other routines with a Try block behave the same way.
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Converts earning 01A to local currency and uses half of it to derive concepts 61 and 50.
    ''' Nothing happens unless at least one of 01A's Cap1, Cap2 or Cap3 is nonzero. Computed values
    ''' for 61 and 50 are written back into Cap1, marked Capturado and passed to InsertIncidencia
    ''' with the worker's key, so a later call on the same concept objects takes their Cap1 branch.
    ''' The method reads the 65A and CHEQ totals, so these must already hold the current run's
    ''' values when it is called.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mRESTA As Double
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasPeriodo As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim fecha As String
                        Dim ImporteMenos As Double
                        Dim PNeto As Double = mCONCEPTOS.Item("50").Total

                        If (mCONCEPTOS.Item("01A").Cap1 <> 0.0#) Or _
                                    (mCONCEPTOS.Item("01A").Cap2 <> 0.0#) Or _
                                        (mCONCEPTOS.Item("01A").Cap3 <> 0.0#) Then

                            ' Cap1 is multiplied by the global exchange rate, while Cap3 is used
                            ' as an amount that is already converted; when both are set, Cap1
                            ' wins. Example: Cap1 = 100 and TipoCambio = 17.5 give Total = 1750
                            ' and ImporteMenos = 875.
                            If mCONCEPTOS.Item("01A").Cap1 <> 0.0# Then
                                mCONCEPTOS.Item("01A").Total = _
                                                        mCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio

                                ImporteMenos = mCONCEPTOS.Item("01A").Total / 2.0#
                            ElseIf mCONCEPTOS.Item("01A").Cap3 <> 0.0# Then
                                mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap3
                                ImporteMenos = mCONCEPTOS.Item("01A").Total / 2.0#

                            End If

                            '-----------------------------------------------------------

                            If mCONCEPTOS.Item("61").Cap1 <> 0.0# Then
                                ' A captured amount for 61 takes precedence in the order Cap1,
                                ' Cap2, Cap3, and the first nonzero one becomes the total.
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap1
                            ElseIf mCONCEPTOS.Item("61").Cap2 <> 0.0# Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap2
                            ElseIf mCONCEPTOS.Item("61").Cap3 <> 0.0# Then
                                mCONCEPTOS.Item("61").Total = mCONCEPTOS.Item("61").Cap3
                            Else
                                ' With nothing captured, 61 is half the converted amount less the
                                ' 65A total, e.g. 875 - 75 = 800; the result goes negative if 65A
                                ' exceeds that half.
                                mCONCEPTOS.Item("61").Total = ImporteMenos - mCONCEPTOS.Item("65A").Total

                                mCONCEPTOS.Item("61").Cap1 = mCONCEPTOS.Item("61").Total
                                mCONCEPTOS.Item("61").Capturado = True
                                mCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                                'Insertar la incidencia
                            End If

                            ' For 50, a captured Cap1 is reduced by the CHEQ total, and the
                            ' reduced value replaces Cap1 before being recorded; a captured Cap2
                            ' or Cap3 is used unchanged.
                            If mCONCEPTOS.Item("50").Cap1 <> 0.0# Then
                                mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                                mCONCEPTOS.Item("50").Capturado = True
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf mCONCEPTOS.Item("50").Cap2 <> 0.0# Then
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap2
                            ElseIf mCONCEPTOS.Item("50").Cap3 <> 0.0# Then
                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap3
                            Else
                                ' With nothing captured, 50 is the 61 total less CHEQ, e.g. 800 -
                                ' 500 = 300, stored and recorded the same way as 61 above.
                                mCONCEPTOS.Item("50").Cap1 = mCONCEPTOS.Item("61").Total - mCONCEPTOS.Item("CHEQ").Total

                                mCONCEPTOS.Item("50").Total = mCONCEPTOS.Item("50").Cap1
                                mCONCEPTOS.Item("50").Capturado = True
                                mCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)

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
    ''' Walks every concept and tests whether its trimmed key occurs inside the ConceptosIETU
    ''' parameter string. InStr returns a 1-based position or 0, and any nonzero position counts as
    ''' True.
    ''' </summary>
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to an accumulator chosen by its
    ''' Reglamento value: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. Any other value leaves all
    ''' three untouched. Example: Total 1000 and Exento 300 add 700. The value is added rather than
    ''' assigned, so every call for the same concept counts it again.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_CONCEPTO

        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCON = mCONCEPTOS("PGR1")
                    mCON.Total = mCON.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86
                    mCON = mCONCEPTOS("PGR2")
                    mCON.Total = mCON.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79
                    mCON = mCONCEPTOS("PGR3")
                    mCON.Total = mCON.Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Settles the amount of each deduction concept, meaning TipoConcepto D, trimmed, in any case.
    ''' A captured deduction takes its first nonzero value in the order Cap1, Cap2, Cap3, or 0 if
    ''' all three are zero. An uncaptured one that keeps a balance goes to fnCALCULaSALDoCONCEPTo
    ''' with Operacion, but only when AplicaSaldos is True. Uncaptured deductions without a balance
    ''' keep whatever Total they already had.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                            ByVal AplicaSaldos As Boolean, _
                                            ByVal Operacion As String)

        Dim mCON As CLS_CONCEPTO
        Try
            For Each mCON In mCONCEPTOS
                With mCON

                    If .TipoConcepto.Trim.ToUpper = "D" Then
                        If .Capturado Then
                            If .Cap1 <> 0.0# Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0.0# Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0.0# Then
                                .Total = .Cap3
                            Else
                                .Total = 0.0#
                            End If


                        Else
                            If AplicaSaldos Then
                                If .IsManejaSaldo Then
                                    fnCALCULaSALDoCONCEPTo(mCON, mSALDOS, Operacion)
                                End If
                            End If

                        End If

                        ' Exento and Gravado are cleared for every deduction, captured or not, so
                        ' each deduction leaves this step with no exempt or taxable amount.
                        .Exento = 0.0#
                        .Gravado = 0.0#

                    End If

                End With
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that falls strictly before today: this
    ''' year's if it has passed, otherwise last year's. A 29 February hire date becomes 28 February
    ''' in a non-leap target year. Example: for a hire date of 15/3/2010, on 10/3 this year's date
    ''' is still ahead, so 15/3 of the previous year is returned.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim fecha As String
        Dim dias As Integer
        Dim EsBisiesto As Integer
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day

        ' EsBisiesto is an Integer used as a flag. A value of 1 turns day 29 into 28 when 29
        ' February does not exist this year, and the If below treats any nonzero value as True.
        EsBisiesto = If((mes = 2 And dia = 29 And Date.IsLeapYear(Date.Now.Year) = False), 1, 0)


        If EsBisiesto Then
            fecha = CStr(dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString

        Else
            fecha = CStr(dia) & "/" & mes & "/" & Date.Now.Year.ToString

        End If

        ' The string is built as day/month/year and read with that same fixed format, so the result
        ' does not depend on the current culture.
        Dim mFecha As Date = DateTime.ParseExact(fecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' DateDiff by day counts day boundaries from midnight of the anniversary to now. On the
        ' anniversary itself dias is therefore 0, and the previous year's date is returned.
        dias = DateDiff(DateInterval.Day, mFecha, Date.Now)

        If dias > 0 Then
            Return mFecha
        Else
            ' The leap-year check is repeated for last year, because this year's result does not
            ' tell whether 29 February existed then.
            If mes = 2 And dia = 29 And Date.IsLeapYear(Date.Now.Year - 1) = False Then
                EsBisiesto = 1
            Else
                EsBisiesto = 0

            End If

            If EsBisiesto Then
                fecha = CStr(dia - 1) & "/" & mes & "/" & CStr(Date.Now.Year - 1)

            Else
                fecha = CStr(dia) & "/" & mes & "/" & CStr(Date.Now.Year - 1)

            End If

            Return DateTime.ParseExact(fecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If


    End Function

    ''' <summary>
    ''' Computes one worker's payroll for the period by calling the concept routines in a fixed
    ''' sequence. Day counts come first, then earnings, then the first totals and taxable base, then
    ''' deductions with income tax, then employer provisions, and finally the totals and payment
    ''' concepts. An exception in any call stops the remaining calls and is shown in a dialog,
    ''' leaving the concepts only partly calculated.
    ''' </summary>
    Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try

            ' Workers with CalcularNomina off skip every calculation and go to
            ' c_NO_CALCULADO_INCAPACITADO instead.
            If mTRABAJADOR.CalcularNomina = True Then

                With Me
                    '========================================================
                    '   DIAS TRABAJASOS 
                    '========================================================

                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '           SEPTIMO DIA
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        ' The seventh-day count runs only for periods whose trimmed Categoria is
                        ' exactly SEMANAL, and the comparison is case-sensitive. p_02_SeptimoDia
                        ' below is still called for every period.
                        .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    End If

                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    ' The savings fund earning is called with operation code N, the same code
                    ' passed to the deduction balance step further down.
                    .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")
                    .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' First totals pass: PERC, EXEN and PGR1 run after all earnings and before any
                    ' deduction or tax routine.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    ' Deduction amounts are settled here, with balances applied under operation N,
                    ' before the income tax and the specific deduction routines run.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")
                    ' Tabla_Ispt 99 picks the tax routine from gPARAMS02.ISPTProyectaPeriodo: 1
                    ' calls d_51_ISPT_, 2 calls d_51_ISPT_Proyecta and 3 calls
                    ' d_51_ISPT_ProyectaSUBSMen. Any other value calls none of them. Any other
                    ' table code uses d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' These run after the tax routine, whichever branch was taken above.
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_73_SeguroCroc_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_77_ServiCroc_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Employer provisions run only after every deduction routine, including 99.
                    .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' c_PERC_PERCEPCIONES_ runs a second time here, after all deductions and
                    ' provisions. It is followed by c_DEDU_DEDUCCIONES_,
                    ' c_CHEQ_NOMINA_ELECTRONICA2_ and c_DOS_POR_CIENTO_SN_ as the final steps.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    'SE DEBEN COLOCAR PRIMERO LAS PERCEPCIONES EXENTAS
                    'DESPUES LAS PERCEPCIONES GRAVADAS
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_ZENRANOR.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

End Class
