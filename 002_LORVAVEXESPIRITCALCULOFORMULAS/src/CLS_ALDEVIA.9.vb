' Runs the payroll formulas for one worker, with separate entry points for regular payroll,
' year-end bonus, savings fund, profit sharing and special periods. Each entry point checks
' mTRABAJADOR.CalcularNomina and then calls a fixed sequence of concept routines on the same
' mCONCEPTOS collection, so any later routine sees what earlier ones wrote into it. Each sequence
' ends with the perceptions, deductions and payment totals. Any exception stops the rest of the
' sequence and is only shown in a MessageBox, so the caller carries on with partly calculated
' concepts.
Imports LORVAVEX.ESPIRIT.CALCULO.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

#Region "Subrutinas"

    ''' <summary>
    ''' Sets Total on deduction concepts, which are those whose TipoConcepto trimmed and upper-cased
    ''' is "D". A captured concept takes its amount from Cap1, Cap2 or Cap3. An uncaptured concept
    ''' can take its amount from its balance. Concepts of any other type are left untouched.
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
            For Each oRs As CLS_CONCEPTO In mCONCEPTOS
                If oRs.TipoConcepto.Trim.ToUpper = "D" Then
                    If oRs.Capturado Then
                        ' The first nonzero capture wins, checked in order. For example, Cap1=0,
                        ' Cap2=150 and Cap3=200 give Total=150. A negative value also counts as
                        ' nonzero, so Cap1=-50 would win. If all three are zero, Total is 0.
                        If oRs.Cap1 <> 0 Then
                            oRs.Total = oRs.Cap1
                        ElseIf oRs.Cap2 <> 0 Then
                            oRs.Total = oRs.Cap2
                        ElseIf oRs.Cap3 <> 0 Then
                            oRs.Total = oRs.Cap3
                        Else
                            oRs.Total = 0
                        End If
                    Else
                        ' Only uncaptured concepts reach the balance calculation, and only when
                        ' the caller passes AplicaSaldos and the concept has IsManejaSaldo set.
                        ' Operacion is passed through unchanged to fnCALCULaSALDoCONCEPTo.
                        If AplicaSaldos Then
                            If oRs.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(oRs, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' This runs for every deduction concept, whether or not it was captured, so
                    ' deductions never keep an exempt or taxable split.
                    oRs.Exento = 0
                    oRs.Gravado = 0
                End If
            Next
        Catch ex As Exception
            ' The first failing concept ends the loop, and later concepts keep whatever Total they
            ' had before.
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before today. It
    ''' rebuilds that day and month in the current year, and falls back to the previous year when
    ''' that date is today or still ahead.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        ' dia holds the month and mes holds the day, so each string below is built in
        ' day/month/year order.
        Dim dia As Integer = FechaIngreso.Month
        Dim mes As Integer = FechaIngreso.Day
        Dim Fecha As Date
        Dim sFecha As String
        Dim dif As Integer

        ' This branch handles a hire date of 29 February. In a non-leap year that date does not
        ' exist, so the day is moved back to 28.
        If (dia = 2 And mes = 29) And Not (Date.IsLeapYear(Date.Now.Year) = True) Then
            sFecha = CInt(mes - 1) & "/" & dia & "/" & Date.Now.Year.ToString
        Else
            sFecha = mes & "/" & dia & "/" & Date.Now.Year.ToString
        End If

        ' CDate parses the string using the current culture's date format, so the day/month order
        ' it reads depends on that culture.
        Fecha = CDate(sFecha)
        ' DateDiff by day counts midnight boundaries. If this year's anniversary is 40 days ahead,
        ' dif is -40. If the anniversary is today, dif is 0, and that also falls to the previous
        ' year.
        dif = DateDiff(DateInterval.Day, Fecha, Date.Now)
        If dif > 0 Then
            Return Fecha
        Else
            ' The leap-year check is repeated for the previous year, because a 29 February hire
            ' date only exists in leap years.
            If (dia = 2 And mes = 29) And Not (Date.IsLeapYear(Date.Now.Year - 1) = True) Then
                ' Subtraction binds tighter than &, so Date.Now.Year - 1 is computed before it is
                ' appended to the string.
                sFecha = CInt(mes - 1) & "/" & dia & "/" & Date.Now.Year - 1
            Else
                sFecha = mes & "/" & dia & "/" & CInt(Date.Now.Year - 1)
            End If
            Return CDate(sFecha)
        End If
    End Function

    ''' <summary>
    ''' Runs the regular payroll sequence. Day-count concepts run first, then salary, then the
    ''' billing chain, and finally the perceptions, deductions and payment totals. When
    ''' CalcularNomina is false, only c_NO_CALCULADO_INCAPACITADO runs.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DPXP_DiasPermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_RETA_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


                    ' The billing concepts run in this order: administrative expenses, insurance,
                    ' subtotal, IVA and total billing. This sequence only receives the worker, the
                    ' period and the concepts.
                    .c_GADM_GASTOS_ADMINISTRATIVOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SEGU_SEGURO_ASOCIADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_SUBT_SUBTOTAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_IVA_IVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TFAC_TOTALFACTURACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' This sequence calls c_CHEQ_NOMINA_ELECTRONICA2_, whereas the other sequences
                    ' call c_CHEQ_NOMINA_ELECTRONICA_.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_ALDEVIA.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the year-end bonus sequence. c_PERC_PERCEPCIONES_ runs once before the exempt, taxable
    ''' and tax steps and again after the pension deduction, which recomputes perceptions on the
    ''' updated collection. Only p_30_AGUINALDO_ and the annual tax adjustment receive mANUALES.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_ALDEVIA.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the savings-fund sequence: interest, then the worker's refund, then the company's
    ''' refund, then the totals. Unlike the other entry points, this one has no Else branch, so a
    ''' worker with CalcularNomina false gets no call at all.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_42A_InteresesFondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    .p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                    .p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                    ' Perceptions are totalled here, before the exempt and taxable split, and then
                    ' again below, before deductions and payment.
                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFondoAhorro : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the profit-sharing sequence: payment, exempt amount, tax, the PTU variant of the
    ''' regulation step, and the pension deduction, followed by the totals. In this sequence,
    ''' c_PERC_PERCEPCIONES_ runs only after the deductions.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me
                    .p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    ' d_51_ISPT_ receives mANUALES here, while the savings-fund and special-period
                    ' sequences call no tax routine.
                    .d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                    .d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                End With
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTcc.ProcesarCalculoPTU : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the special-period sequence, which calls no earning routine of its own. It only
    ''' recomputes perceptions, the exempt and taxable split, deductions and the payment total from
    ''' whatever is already in mCONCEPTOS. No Else branch is present, so nothing runs when
    ''' CalcularNomina is false.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                With Me

                    .c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                    .c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                    .c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
