' Computes the perception and day-based lines of one worker's payroll for one period. Each public
' function fills Total, Exento and Gravado of one keyed concept in the shared concept collection.
' When a concept was captured by hand, its Cap1/Cap2/Cap3 fields decide the amount; otherwise the
' amount comes from a day counter held in another keyed concept (DVIG, SEPD, DIASF and the like)
' times the worker's daily wage. Some functions also write those counters, add into DNOM or
' accumulate into PGR1, so the collection is state shared across calls and the order of calls
' matters. A failure inside any function is caught and shown in a message box, and the next call
' proceeds with whatever was already written.
Partial Public Class CLS_LORROREN
   Implements I_FORMULARIO

 Dim OPERACION As String
#Region "I_FORMULARIO"
#Region "GRUPO 1 - PERCEPCIONES"
 ''' <summary>
 ''' Fills the salary concept "01". When captured, Cap1 is a day count paid at SueldoDiario, Cap2 is
 ''' a fixed amount used only when Cap1 is zero, and with both zero the total is 0. When not
 ''' captured, the days come from DVIG. A wage movement inside the period splits those days between
 ''' the current and the previous daily wage. The result is then added to PGR1.
 ''' </summary>
 Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim PERIODO As CLS_PERIODO = mPERIODO

         If CONCEPTOS.Item("01").Capturado Then
             If CONCEPTOS.Item("01").Cap1 <> 0 Then
                 ' Assignment replaces DNOM, while p_02_SeptimoDia adds its days to it with +=, so
                 ' the seventh-day days are kept only if this function runs before that one.
                 CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                 ' Example: Cap1 = 15 and SueldoDiario = 300 give Total = 4500.
                 CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
             ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                 CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
             Else
                 CONCEPTOS.Item("01").Total = 0
             End If
         Else

             ' Cap1 is filled from DVIG so the day count shows on the concept and feeds the
             ' formula for the case with no wage movement.
             If gPARAMS02.PagoVigencia = "NO" Then
                 CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
             Else
                 CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
             End If

             ' When the worker had a movement between the period's start and end dates,
             ' DiasMovimiento days are paid at the current daily wage and the remaining DVIG days
             ' at SalarioAnterior.
             If TRABAJADOR.MovimientoEnPeriodoActual(TRABAJADOR, PERIODO.FechaInicial, PERIODO.FechaFinal) Then
                 Dim DIAS_AJUSTE As Integer = 0

                 ' All five conditions are evaluated because And does not short-circuit. The
                 ' adjustment applies only to periods whose category starts with "Q" and that have
                 ' 16 days, for a worker with CategoriaFactor "C", when PagoConfianza is on and
                 ' the period ends a month.
                 If Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.Dias = 16 And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And PERIODO.IsMesFin Then
                     DIAS_AJUSTE = 1
                 End If

                 ' The adjustment day is subtracted inside the parentheses in both formulas, so it
                 ' moves from the current-wage part to the previous-wage part and the total day
                 ' count stays at DVIG. Example: DVIG = 16, DiasMovimiento = 6 and DIAS_AJUSTE = 1
                 ' pay 5 days at SueldoDiario and 11 at SalarioAnterior.
                 Dim sueldo_actual As Double = TRABAJADOR.SueldoDiario * (TRABAJADOR.DiasMovimiento - DIAS_AJUSTE)
                 Dim sueldo_anterior As Double = TRABAJADOR.SalarioAnterior * (CONCEPTOS.Item("DVIG").Total - (TRABAJADOR.DiasMovimiento - DIAS_AJUSTE))
                 ' Example without adjustment: DVIG = 15, DiasMovimiento = 6, SueldoDiario = 300
                 ' and SalarioAnterior = 250 give 1800 + 2250 = 4050.
                 CONCEPTOS.Item("01").Total = sueldo_actual + sueldo_anterior
             Else
                 CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
             End If

         End If

         ' The whole salary is treated as taxable: Exento is forced to 0, so Gravado equals Total.
         CONCEPTOS("01").Exento = 0 : CONCEPTOS("01").Gravado = CONCEPTOS("01").Total - CONCEPTOS("01").Exento
         ' PGR1 is accumulated, not assigned, so it must start from a reset value before the group
         ' runs, and calling this twice in one pass counts the salary twice.
         CONCEPTOS("PGR1").Total += CONCEPTOS("01").Total

     Catch ex As Exception
         ' The exception is not rethrown. Values already written, such as DNOM or Cap1, remain,
         ' and the caller goes on to the next concept.
         MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills concept "01A". A captured Cap1 is taken as the amount; otherwise the worker's full
 ''' SueldoMensual is used, with no reference to the period's day count. The amount is added to PGR1
 ''' and is fully taxable.
 ''' </summary>
 Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

         If CONCEPTOS.Item("01A").Capturado Then
             CONCEPTOS.Item("01A").Total = CONCEPTOS.Item("01A").Cap1
         Else
             CONCEPTOS.Item("01A").Total = TRABAJADOR.SueldoMensual
         End If

         CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01A").Total
         CONCEPTOS("01A").Exento = 0 : CONCEPTOS("01A").Gravado = CONCEPTOS("01A").Total - CONCEPTOS("01A").Exento

     Catch ex As Exception
         MessageBox.Show("p_01A_Honorarios : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Only the captured case sets a new total, from Cap1. When not captured, whatever Total the
 ''' concept already holds is kept and still added to PGR1 and copied to Gravado.
 ''' </summary>
 Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         If CONCEPTOS.Item("01B").Capturado Then CONCEPTOS.Item("01B").Total = CONCEPTOS.Item("01B").Cap1

         CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01B").Total
         CONCEPTOS("01B").Exento = 0 : CONCEPTOS("01B").Gravado = CONCEPTOS("01B").Total - CONCEPTOS("01B").Exento

     Catch ex As Exception
         MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills the seventh-day concept "02". A captured Cap1 is a day count paid at SueldoDiario, and
 ''' Cap2 or Cap3 are fixed amounts taken in that order of priority. Without capture, the days come
 ''' from SEPD. Unlike "01", this total is not added to PGR1.
 ''' </summary>
 Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02")
         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                 ' The captured days are added to DNOM and stored as SEPD's Total, so later
                 ' readers of either counter see the days the user entered.
                 mCONCEPTOS.Item("DNOM").Total += CONCEPTO.Cap1
                 mCONCEPTOS.Item("SEPD").Total = CONCEPTO.Cap1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0

             End If
         Else
             ' With PagoVigencia equal to "NO" the day count comes from SEPD's Cap1; any other
             ' value uses SEPD's Total.
             If gPARAMS02.PagoVigencia = "NO" Then
                 CONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
             Else
                 CONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Total
             End If
             ' Example: 2 seventh days at SueldoDiario = 300 give Total = 600.
             CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
         End If
         mCONCEPTOS.Item("02").Exento = 0 : mCONCEPTOS.Item("02").Gravado = mConceptos.Item("02").Total - mCONCEPTOS.Item("02").Exento
     Catch ex As Exception
         MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills the unjustified-absence deduction "02A" as a negative amount. A captured Cap1 is a day
 ''' count that is also stored in DIASF, the counter the non-captured path reads, so both paths
 ''' share one day figure. Captured Cap2 or Cap3 are taken as entered, with whatever sign they
 ''' carry. The result is not added to PGR1.
 ''' </summary>
 Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02A")
         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIASF").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             ' Cap1 mirrors DIASF so the concept shows the days it deducted.
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASF").Total
             ' Example: DIASF = 2 and SueldoDiario = 300 give Total = -600. With DIASF = 0 the
             ' total is 0.
             If mCONCEPTOS.Item("DIASF").Total >= 15 Then CONCEPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1 Else CONCEPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         ' Gravado equals the negative Total, so the deduction lowers the taxable amount by the
         ' same figure.
         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

     Catch ex As Exception
         MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills the sickness-incapacity deduction "02B". It uses the same scheme as "02A": captured Cap1
 ''' days go into DINCAP and are charged at -SueldoDiario each, captured Cap2/Cap3 are taken as
 ''' entered, and otherwise the DINCAP days are charged.
 ''' </summary>
 Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02B")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DINCAP").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DINCAP").Total
             ' Example: DINCAP = 3 and SueldoDiario = 250 give Total = -750.
             CONCEPTO.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02B_IncapEG : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills the maternity-incapacity deduction "02C". Captured Cap1 days are written to DIASM and
 ''' deducted at the daily wage; captured Cap2/Cap3 are fixed amounts; without capture the DIASM
 ''' days are deducted.
 ''' </summary>
 Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02C")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIASM").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASM").Total
             ' The counter holds days, so a value of 0 produces a zero deduction rather than
             ' skipping the concept.
             CONCEPTO.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills the work-risk incapacity deduction "02D". It keeps its day count in DIAST, written from a
 ''' captured Cap1 and read when nothing was captured. The amount is negative days times
 ''' SueldoDiario.
 ''' </summary>
 Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02D")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIAST").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIAST").Total
             CONCEPTO.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02D_IncapRT : " & ex.Message)
     End Try
 End Function


 ''' <summary>
 ''' Fills the solidarity-leave deduction "02E". It follows the same three-way captured rule and
 ''' keeps its day count in DIASO; each day removes one SueldoDiario from the pay.
 ''' </summary>
 Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02E")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIASO").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASO").Total
             CONCEPTO.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills the unpaid-leave deduction "02F". Captured Cap1 days are stored in DIASP and multiplied
 ''' by -SueldoDiario; Cap2 and Cap3 are used only when every earlier field is zero.
 ''' </summary>
 Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02F")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIASP").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASP").Total
             CONCEPTO.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
     End Try
 End Function
 'RETARDOS 
 Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02G")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIASR").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASR").Total
             ' Example: DIASR = 1 and SueldoDiario = 400 give Total = -400.
             CONCEPTO.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02G_Retardos : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills the suspension deduction "02H". DIASS holds the suspended days, set from a captured Cap1
 ''' or read when nothing was captured, and each day subtracts one SueldoDiario.
 ''' </summary>
 Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02H")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIASS").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASS").Total
             CONCEPTO.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02H_Suspendido : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills concept "02I" from the DIASC day counter. A captured Cap1 stores its days in DIASC and
 ''' yields a negative amount; captured Cap2/Cap3 are taken as entered.
 ''' </summary>
 Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02I")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIASC").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             ' In this non-captured branch the product carries no negative sign: DIASC = 3 at
             ' SueldoDiario = 300 gives Total = +900.
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASC").Total
             CONCEPTO.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
     End Try
 End Function


 ''' <summary>
 ''' Fills the paternity-leave concept "02P". Here a captured Cap1 is taken directly as the amount
 ''' rather than as days, and Cap2/Cap3 are not consulted. Without capture, the DPXP days are paid
 ''' at SueldoDiario as a positive amount. DPXP is read here but never written.
 ''' </summary>
 Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02P")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap1
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total
             ' Example: DPXP = 5 and SueldoDiario = 300 give Total = 1500.
             CONCEPTO.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills concept "02J" for rest days due to vacation, deducting them at the daily wage. DIASX
 ''' carries the day count, written from a captured Cap1 and read otherwise.
 ''' </summary>
 Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02J")

         If CONCEPTO.Capturado Then
             If CONCEPTO.Cap1 <> 0 Then
                 mCONCEPTOS.Item("DIASX").Total = CONCEPTO.Cap1 : CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
             ElseIf CONCEPTO.Cap2 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap2
             ElseIf CONCEPTO.Cap3 <> 0 Then
                 CONCEPTO.Total = CONCEPTO.Cap3
             Else
                 CONCEPTO.Total = 0
             End If
         Else
             CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASX").Total
             CONCEPTO.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
         End If

         CONCEPTO.Exento = 0 : CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
     Catch ex As Exception
         MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills commissions "03" without consulting Capturado. The first nonzero value among Cap1, Cap2
 ''' and Cap3 becomes the total. If all three are zero, Total keeps its previous value, and that
 ''' value is still added to PGR1.
 ''' </summary>
 Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         If CONCEPTOS.Item("03").Cap1 <> 0 Then
             CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap1
         ElseIf CONCEPTOS.Item("03").Cap2 <> 0 Then
             CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap2
         ElseIf CONCEPTOS.Item("03").Cap3 <> 0 Then
             CONCEPTOS.Item("03").Total = CONCEPTOS.Item("03").Cap3
         End If

         CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("03").Total
         CONCEPTOS("03").Exento = 0 : CONCEPTOS("03").Gravado = CONCEPTOS("03").Total - CONCEPTOS("03").Exento

     Catch ex As Exception
         MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
     End Try
 End Function

 ''' <summary>
 ''' Fills extra rooms "04" and adds the result to PGR1. When captured, Cap1 is a room count priced
 ''' at gPARAMS02.CuartosExtras, plus Cap2 as an extra amount. Otherwise the count and cost come
 ''' from the first row of a table returned by CLS_CALCULO.CalculoCuartosExtras for this company,
 ''' worker, period dates, unit price and form key.
 ''' </summary>
 Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
     Try
         Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim PERIODO As CLS_PERIODO = mPERIODO
         Dim tabla As New DataTable
         Dim row As DataRow
         Dim TOTAL_CUARTOS_EXTRA As Double = 0
         Dim CANTIDAD_CUARTOS_EXTRAS As Integer = 0

         ' The reset keeps the captured formula from adding onto a stale total and leaves 0 when
         ' the lookup returns Nothing.
         CONCEPTOS.Item("04").Total = 0

         'si ya fue capturado
         If CONCEPTOS.Item("04").Capturado Then
             ' Example: Cap1 = 3 rooms at a unit price of 100 plus Cap2 = 50 give Total = 350.
             CONCEPTOS.Item("04").Total = CONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
             CONCEPTOS.Item("04").Total += CONCEPTOS.Item("04").Cap2
         Else
             ' Keys are trimmed, and the form key is also upper-cased, before the lookup. The unit
             ' price is passed so that the returned cost is already priced.
             tabla = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim, TRABAJADOR.Clave.Trim, _
                                                      PERIODO.FechaInicial, PERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

             ' With Nothing returned, neither Cap1 nor Total is changed after the reset, so the
             ' concept contributes 0. With an empty table, both are set to 0.
             If Not (tabla Is Nothing) Then
                 If tabla.Rows.Count > 0 Then
                     row = tabla.Rows(0)
                     ' IIf evaluates both arms, which is harmless here because reading a DBNull
                     ' cell does not throw; only the chosen value is converted to Double or
                     ' Integer. Only row 0 is read, and any further rows are ignored.
                     TOTAL_CUARTOS_EXTRA = IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0)
                     CANTIDAD_CUARTOS_EXTRAS = IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0)
                 End If

                 CONCEPTOS.Item("04").Cap1 = CANTIDAD_CUARTOS_EXTRAS
                 CONCEPTOS.Item("04").Total = TOTAL_CUARTOS_EXTRA
             End If
         End If

         ' Added after both branches, so PGR1 receives either the captured or the looked-up
         ' amount.
         CONCEPTOS.Item("PGR1").Total += CONCEPTOS("04").Total
         CONCEPTOS("04").Exento = 0 : CONCEPTOS("04").Gravado = CONCEPTOS("04").Total - CONCEPTOS("04").Exento
     Catch ex As Exception
         MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
     End Try
 End Function

#End Region
#End Region
End Class
