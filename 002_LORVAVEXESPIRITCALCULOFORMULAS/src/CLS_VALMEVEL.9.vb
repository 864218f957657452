' Computes one worker's payroll for one period by running a fixed sequence of concept steps over a
' shared collection of concepts keyed by code, where each step reads totals left by earlier steps
' and writes its own, so the call order carries meaning. Two entry points run that sequence, one
' for the regular payroll and one for the year-end bonus (aguinaldo). Workers not flagged for
' calculation only get day counts and a zeroed payment total. Helper methods convert a
' foreign-currency capture and split it into other concepts, add taxable amounts to PGR totals by
' Reglamento, settle deduction totals from captures or balances, and find the last hire
' anniversary. Settings such as the exchange rate and the tax projection mode come from the global
' gPARAMS02, and each method shown reports its errors in a message box instead of raising them.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Used for workers not flagged for calculation: copies the worker's incapacity, vacation and
    ''' absence day counts into DINCAP, DVAC and DAUS, then zeroes one payment total, CHEQ for card
    ''' or cheque payment and TOTA for anything else. It is declared without a return type and
    ''' assigns none, so it returns Nothing.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' TipoPago is trimmed and upper-cased, so " tarjeta " matches. Or evaluates both
            ' sides, and a Nothing TipoPago throws, which ends in the message box with the day
            ' counts already written.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller carries on with whatever concepts
            ' were set before the failure.
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Converts an amount captured on 01A into local currency and derives the 61 and 50 concepts
    ''' from half of it, unless those concepts carry their own captured amounts.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        Dim mCantidad As Double
        Dim mTotalemp01A As Double
        Dim mTotal50 As Double
        Try

            ' The nested With blocks end on mCONCEPTOS, so every .Item below is looked up in the
            ' concept collection, not on the worker or the period.
            With mTRABAJADOR
                With mPERIODO
                    Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    With mCONCEPTOS
                        mTotal50 = mCONCEPTOS("50").Total
                        ' Nothing changes unless 01A has some capture. Only Cap1 and Cap3 set the
                        ' half amount. With Cap2 alone, 01A keeps its total and mTotalemp01A stays
                        ' 0, so a computed 61 becomes minus the 65A total.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            If .Item("01A").Cap1 <> 0 Then
                                ' Cap1 is multiplied by the global exchange rate. For example,
                                ' Cap1 100 at TipoCambio 20 gives 01A 2000 and a half of 1000.
                                ' Cap3 is used as an amount already in local currency.
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                                mTotalemp01A = .Item("01A").Total / 2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                                mTotalemp01A = .Item("01A").Total / 2
                            End If
                            ' A captured 61 amount overrides the computed one, checked in the
                            ' order Cap1, Cap2, Cap3.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else

                                ' The computed 61 is half of 01A less the current 65A total.
                                ' Continuing the example, 1000 - 150 = 850. 65A has to be
                                ' calculated before this method for it to be included.
                                .Item("61").Total = mTotalemp01A - .Item("65A").Total

                                ' The value is written back into Cap1, marked Capturado and
                                ' recorded as an incidence under the worker's key, so from then on
                                ' 61 looks captured and a later pass takes the Cap1 branch above
                                ' instead of recomputing.
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                            End If
                            ' A Cap1 already present on 50 is reduced by the current CHEQ total,
                            ' and the reduced figure is written back into Cap1, used as the total
                            ' and recorded as an incidence.
                            If .Item("50").Cap1 <> 0 Then
                                .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else

                                ' With nothing captured, 50 is the 61 total less CHEQ. For
                                ' example, 850 - 300 = 550, which is stored in Cap1, marked
                                ' captured and recorded like 61.
                                .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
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
                           ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                           ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            For Each mConc As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                ' InStr returns the 1-based position of the trimmed key in the ConceptosIETU list,
                ' and any nonzero position converts to True, so a key matches wherever it appears
                ' as a substring of that list.
                If InStr(gPARAMS02.ConceptosIETU, mConc.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to a running total picked by its
    ''' Reglamento: 80 to PGR1, 86 to PGR2, 79 to PGR3; any other value adds nothing. For example,
    ''' Total 1000 and Exento 300 add 700. The totals accumulate with +=, so they need their
    ''' intended starting value before a pass over concepts, or an amount counts twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As LORVAVEX.ESPIRIT.CLS_CONCEPTO, _
                                         ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try

            Select Case mCONCEPTO.Reglamento
                Case 80
                    With mCONCEPTOS("PGR1")
                        .Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case 86
                    With mCONCEPTOS("PGR2")
                        .Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
                Case 79
                    With mCONCEPTOS("PGR3")
                        .Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    End With
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For each deduction concept (TipoConcepto "D", trimmed and case-insensitive), sets the total
    ''' from captured amounts or, when balances apply, from the concept's balance, and then clears
    ''' its exempt and taxable parts. The regular payroll calls it with AplicaSaldos True and
    ''' Operacion "N", after the perception totals and before income tax.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                       ByVal AplicaSaldos As Boolean, _
                                       ByVal Operacion As String)
        Try
            For Each mCONCEPTO As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    ' A captured deduction takes the first nonzero of Cap1, Cap2 and Cap3. A
                    ' captured concept whose three captures are all zero gets 0, replacing any
                    ' earlier total.
                    If (mCONCEPTO.Capturado) Then
                        If (mCONCEPTO.Cap1 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf (mCONCEPTO.Cap2 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf (mCONCEPTO.Cap3 <> 0) Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' An uncaptured deduction keeps its total unless balances are being
                        ' applied and the concept tracks a balance. In that case the balance
                        ' routine sets it from mSALDOS and the operation code.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Exento and Gravado are cleared for every deduction, captured or not, so no
                    ' deduction adds to exempt or taxable sums.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the latest anniversary of the hire date before today: this year's date if it has
    ''' already passed, otherwise last year's. The hire year is ignored. A 29 February hire falls on
    ''' 28 February in any year that is not a leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim Dia As Integer
        Dim Mes As Integer
        Dim Bisiesto As Integer
        Dim mFechaFormato As String
        Dim AnivBisistoCumplidoEsteAño As DateTime
        Dim mDias As Integer

        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        ' Bisiesto is 1 only for a 29 February hire when the current year has no 29 February, and
        ' that case moves the day back to the 28th.
        If (Mes = 2 And Dia = 29) And Not Date.IsLeapYear(Date.Now.Year) Then
            Bisiesto = 1
        Else
            Bisiesto = 0
        End If

        If (Bisiesto <> 0) Then
            ' The date is built as a day/month/year string and read back with Convert.ToDateTime,
            ' which parses by the current culture, so the result depends on that culture reading
            ' the day before the month.
            mFechaFormato = (Dia - 1).ToString() & "/" & Mes & "/" & Date.Now.Year.ToString()
        Else
            mFechaFormato = (Dia).ToString() & "/" & Mes & "/" & Date.Now.Year.ToString()
        End If

        AnivBisistoCumplidoEsteAño = Convert.ToDateTime(mFechaFormato)
        ' Only a positive day count from this year's date to now means the anniversary has passed;
        ' anything else falls through to last year's date. For example, a hire on 15 March with
        ' today on 10 January gives a negative count, so 15 March of last year is returned.
        mDias = (DateDiff(DateInterval.Day, AnivBisistoCumplidoEsteAño, Date.Now))

        If mDias > 0 Then
            Return AnivBisistoCumplidoEsteAño
        Else

            ' The leap check is repeated for last year, because a 29 February hire needs the 28th
            ' when last year was not a leap year.
            If (Mes = 2 And Dia = 29) Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    Bisiesto = 1
                Else
                    Bisiesto = 0
                End If
            Else
                Bisiesto = 0
            End If

            If (Bisiesto <> 0) Then
                mFechaFormato = (Dia - 1).ToString() & "/" & Mes & "/" & (Date.Now.Year - 1).ToString()
            Else
                mFechaFormato = (Dia).ToString() & "/" & Mes & "/" & (Date.Now.Year - 1).ToString()
            End If

        End If

        Return Convert.ToDateTime(mFechaFormato)
    End Function

    ''' <summary>
    ''' Proceso de funciones para Calcular la Nomina
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Runs the full payroll for one worker: incidence day counts, perceptions, a first
        ' totaling with exempt and taxable splits, settlement of deductions and balances, income
        ' tax, the other deductions, provisions, and a final totaling before the net payment.
        ' Every step shares mCONCEPTOS, and a later step can use what an earlier one set, so
        ' reordering the calls changes the results. An exception that reaches this Try stops all
        ' remaining steps. Methods that catch their own errors, as the ones in this file do, let
        ' the sequence continue.
        Try
            ' A worker not flagged for calculation skips the whole sequence and gets only the day
            ' counts and zeroed payment total set by c_NO_CALCULADO_INCAPACITADO.
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    'Calcula Las Incidencias
                    Call .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DINCAP_DiasIncapacidadEG(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIAST_DiasIncapacidadRT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The seventh-day count runs only when the trimmed category is exactly
                    ' "SEMANAL". The comparison is case-sensitive. p_02_SeptimoDia below is called
                    ' for every category regardless.
                    If mPERIODO.Categoria.Trim = "SEMANAL" Then
                        Call .c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    ' Perception steps start only after every day counter above has been set.
                    Call .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

                    Call .p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call .p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .p_32B_GRATIF_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "N")

                    Call .p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' This first totaling of perceptions, exempt amounts and taxable base comes
                    ' after the last perception step and before any deduction or tax step.
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Deductions are settled with balances applied and operation "N" before tax,
                    ' so captured and balance-driven deduction totals are in place and carry no
                    ' exempt or taxable part when ISPT is computed.
                    fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                    ' Table "99" picks the tax method from the global ISPTProyectaPeriodo setting,
                    ' 1, 2 or 3, and any other setting computes no ISPT in this branch. Every
                    ' other table value goes to d_51_ISPT_SegunTabla.
                    If mPERIODO.Tabla_Ispt.Trim() = "99" Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    Else
                        Call .d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                    Call .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    Call .d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call .d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                    Call .d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call .d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .d_99_SobreGiro_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Employer provisions are computed only after all deduction steps have run.
                    Call .c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Perceptions are totaled a second time, followed by deductions. A change made
                    ' to a perception concept after the first totaling is picked up only by this
                    ' pass.
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' The regular run uses c_CHEQ_NOMINA_ELECTRONICA2_, while the aguinaldo run
                    ' below uses c_CHEQ_NOMINA_ELECTRONICA_.
                    Call .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                'NO CALCULAR 
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_VALMEVEL.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Proceso de funciones para Calcular la Nomina
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        ' Runs the year-end bonus payroll on the same shared concepts as the regular run, but only
        ' with the aguinaldo perception, the totals, income tax, the annual adjustment, alimony,
        ' the net payment and the two percent step.
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me

                    Call .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' Here the tax method is chosen by concept 30's Reglamento, not by the
                    ' period's tax table. 80 uses the ISPTProyectaPeriodo setting as in the
                    ' regular run, 86 uses the Reglamento 86 step, and any other value computes no
                    ' income tax. These are the same 80 and 86 codes that fnREGLAMENTO_IMPUESTOS
                    ' routes to PGR1 and PGR2.
                    If mCONCEPTOS("30").Reglamento = 80 Then
                        Select Case gPARAMS02.ISPTProyectaPeriodo
                            Case 1
                                Call .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 2
                                Call .d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                            Case 3
                                Call .d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        End Select
                    ElseIf mCONCEPTOS("30").Reglamento = 86 Then
                        Call .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    End If

                    Call .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    Call .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' As in the regular run, perceptions and deductions are totaled again after
                    ' the deduction steps and before the net amount.
                    Call .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    Call .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    Call .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                'NO CALCULAR 
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_VALMEVEL.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

End Class
