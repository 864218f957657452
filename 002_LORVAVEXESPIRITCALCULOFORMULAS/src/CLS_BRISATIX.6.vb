' Computes period amounts for a set of payroll concepts and splits each into exempt and taxable
' parts. Every method reads and writes items of the shared concept collection by code string and
' returns no value, so all results live in that collection. Captured values Cap1, Cap2 and Cap3
' usually take precedence. Otherwise amounts come from the worker's daily salary, the period's
' days, earlier day-count items and the global parameters in gPARAMS02. Several methods add the
' taxable part to group accumulators with +=, so those groups are correct only if each method runs
' once per calculation. Any exception is shown in a message box, which can leave items partly
' updated.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BRISATIX
   Implements I_FORMULARIO
   ''' <summary>
   ''' When captured, Cap1 counts days paid at the worker's daily salary and Cap2 is a direct amount
   ''' used only when Cap1 is zero; for example, Cap1 = 3 and SueldoDiario = 400 give 1200. PGR1 and
   ''' the split are updated only when captured, and the amount is fully taxable.
   ''' </summary>
   Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            If .Item("25").Capturado Then
               If .Item("25").Cap1 <> 0 Then
                  .Item("25").Total = .Item("25").Cap1 * mTRABAJADOR.SueldoDiario
               ElseIf .Item("25").Cap2 <> 0 Then
                  .Item("25").Total = .Item("25").Cap2
               End If
               .Item("PGR1").Total += .Item("25").Total
               .Item("25").Exento = 0
               .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End If
         End With
      Catch ex As Exception
         MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Total is reset from Cap1 only when captured; otherwise whatever Total already holds is kept.
   ''' In both cases the whole Total is marked exempt and nothing is added to any group.
   ''' </summary>
   Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         With mCONCEPTOS
            If .Item("26").Capturado Then
               .Item("26").Total = .Item("26").Cap1
            End If
            .Item("26").Exento = .Item("26").Total
            .Item("26").Gravado = 0
         End With
      Catch ex As Exception
         MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
      End Try
   End Function

   Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            With mPERIODO
            End With
            ' Clearing Total first makes an uncaptured run yield zero instead of a value left over
            ' from a previous calculation.
            .Item("27").Total = 0
            If .Item("27").Capturado Then
               .Item("27").Total = .Item("27").Cap1
            End If
            ' The whole amount is exempt and nothing is added to any group accumulator.
            .Item("27").Exento = .Item("27").Total
            .Item("27").Gravado = 0
         End With
      Catch ex As Exception
         MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' The Capturado flag is not checked here: the first non-zero of Cap1, Cap2 or Cap3 becomes
   ''' Total, and if all three are zero Total keeps its previous value. Both exempt and taxable are
   ''' zero and no group is fed.
   ''' </summary>
   Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            If .Item("28").Cap1 <> 0 Then
               .Item("28").Total = .Item("28").Cap1
            ElseIf .Item("28").Cap2 <> 0 Then
               .Item("28").Total = .Item("28").Cap2
            ElseIf .Item("28").Cap3 <> 0 Then
               .Item("28").Total = .Item("28").Cap3
            End If
            .Item("28").Exento = 0
            .Item("28").Gravado = 0
         End With
      Catch ex As Exception
         MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Takes the first non-zero capture without checking Capturado, and adds Total to PGR1 on every
   ''' call. When all captures are zero, the earlier Total is the value accumulated.
   ''' </summary>
   Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            If .Item("29").Cap1 <> 0 Then
               .Item("29").Total = .Item("29").Cap1
            ElseIf .Item("29").Cap2 <> 0 Then
               .Item("29").Total = .Item("29").Cap2
            ElseIf .Item("29").Cap3 <> 0 Then
               .Item("29").Total = .Item("29").Cap3
            End If
            .Item("PGR1").Total += .Item("29").Total
            .Item("29").Exento = 0
            .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
         End With
      Catch ex As Exception
         MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Cap1 replaces Total only when captured. PGR1 still receives Total on every call, and the
   ''' amount is fully taxable.
   ''' </summary>
   Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         With mCONCEPTOS
            If .Item("29A").Capturado Then
               .Item("29A").Total = .Item("29A").Cap1
            End If
            .Item("PGR1").Total += .Item("29A").Total
            .Item("29A").Exento = 0
            .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
         End With
      Catch ex As Exception
         MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' When captured, Cap2 as a direct amount wins over Cap1 as days at the daily salary. When not
   ''' captured, Cap1 days are always priced at the daily salary; for example, Cap1 = 15 and
   ''' SueldoDiario = 300 give 4500. Exempt and taxable are then split against the yearly limit
   ''' remaining.
   ''' </summary>
   Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim MONTO_EXENTO As Double

         If mCONCEPTOS("30").Capturado Then
            If mCONCEPTOS("30").Cap2 <> 0 Then
               mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
            ElseIf mCONCEPTOS("30").Cap1 <> 0 Then
               mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            ElseIf mCONCEPTOS("30").Cap1 = 0 Then
               mCONCEPTOS("30").Total = 0
            Else
               mCONCEPTOS("30").Total = 0
            End If
         Else
            mCONCEPTOS("30").Total = (mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario)
         End If
         ' The yearly exempt limit is 30 days of either the UMA or the minimum wage, chosen by
         ' Exento_UMA; for example, a daily value of 100 gives 3000.
         MONTO_EXENTO = CDbl(IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
         ' Compares the text forms of the limit and the yearly exempt accumulated so far in EX30.
         ' When they match, the limit is used up and nothing remains; otherwise the remainder is
         ' the difference, e.g. 3000 - 1000 = 2000.
         If CStr(MONTO_EXENTO) = CStr(mANUALES("EX30").AcumuladoAnual) Then
            MONTO_EXENTO = 0
         Else
            MONTO_EXENTO = (MONTO_EXENTO - mANUALES("EX30").AcumuladoAnual)
         End If
         ' A negative remainder, meaning more was already exempted than the limit, is clipped to
         ' zero.
         MONTO_EXENTO = IIf(MONTO_EXENTO <= 0, 0, MONTO_EXENTO)
         ' With Total 4500 and 2000 remaining, EX30 gets 2000 and PGR2 grows by 2500. With Total
         ' 1500, everything is exempt and PGR2 grows by 0.
         If mCONCEPTOS("30").Total > MONTO_EXENTO Then
            mCONCEPTOS("EX30").Total = MONTO_EXENTO
            mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
            mCONCEPTOS("30").Exento = MONTO_EXENTO
            mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
         Else
            mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
            mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
            mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
            mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
         End If
      Catch ex As Exception
         MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
      End Try
   End Function
   Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         ' Only the innermost With on the concept collection is what the .Item calls bind to.
         With mTRABAJADOR
            With mPERIODO
               With mCONCEPTOS
                  ' When not captured, Total keeps its previous value; when captured and all
                  ' captures are zero, it becomes zero.
                  If .Item("31").Capturado Then
                     If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                     ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                     ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                     Else
                        .Item("31").Total = 0
                     End If
                  End If
                  Dim MONTO_EXENTO As Double
                  ' The exempt limit is 15 days of UMA or minimum wage and is not reduced by any
                  ' yearly accumulation. For example, a value of 100 gives 1500, so a Total of
                  ' 2000 yields exempt 1500 and adds 500 to PGR3.
                  MONTO_EXENTO = CDbl(IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                  If .Item("31").Total > MONTO_EXENTO Then
                     .Item("EX31").Total = MONTO_EXENTO
                     .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                     .Item("31").Exento = MONTO_EXENTO
                     .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                  Else
                     .Item("EX31").Total = .Item("31").Total
                     .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                     .Item("31").Exento = .Item("31").Total
                     .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                  End If
               End With
            End With
         End With
      Catch ex As Exception
         MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Cap3 is a direct amount; when it is zero, Total is Cap1 times Cap2, e.g. 10 × 250 = 2500.
   ''' PGR2 receives Total on every call and the amount is fully taxable.
   ''' </summary>
   Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            If .Item("31A").Capturado Then
               If .Item("31A").Cap3 <> 0 Then
                  .Item("31A").Total = .Item("31A").Cap3
               Else
                  .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
               End If
            End If
            .Item("PGR2").Total += .Item("31A").Total
            .Item("31A").Exento = 0
            .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
         End With
      Catch ex As Exception
         MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Writes the same 31A item as p_31A_COMPENSACION_PTU_ but feeds PGR1. When both run, the later
   ''' one sets the item's final values, while each adds to its own group.
   ''' </summary>
   Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         With mCONCEPTOS
            If .Item("31A").Capturado Then
               .Item("31A").Total = .Item("31A").Cap1
            End If
            .Item("PGR1").Total += .Item("31A").Total
            .Item("31A").Exento = 0
            .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
         End With
      Catch ex As Exception
         MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' When captured, Cap1 is used first and Cap2 second, and Total is zero when both are zero. PGR2
   ''' receives Total even when not captured.
   ''' </summary>
   Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            If mCONCEPTOS("32B").Capturado Then
               If mCONCEPTOS("32B").Cap1 <> 0 Then
                  mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
               ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                  mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
               Else
                  mCONCEPTOS("32B").Total = 0
               End If
            End If
            .Item("PGR2").Total += .Item("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
         End With
      Catch ex As Exception
         MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Cap1 replaces Total only when captured. The amount is fully taxable and added to PGR1 on
   ''' every call.
   ''' </summary>
   Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         With mCONCEPTOS
            If mCONCEPTOS("35").Capturado Then
               mCONCEPTOS("35").Total = mCONCEPTOS("35").Cap1
            End If
            .Item("PGR1").Total += .Item("35").Total
            mCONCEPTOS("35").Exento = 0
            mCONCEPTOS("35").Gravado = mCONCEPTOS("35").Total - mCONCEPTOS("35").Exento
         End With
      Catch ex As Exception
         MessageBox.Show("p_35_PROPINAS_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' A captured value is taken as is. Otherwise the premium is daily salary times counted days
   ''' times a category factor, and it is cancelled when any DIASF or DIASS days exist. The result
   ''' is fully taxable and is not added to any group.
   ''' </summary>
   Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         Dim Concepto As CLS_CONCEPTO
         Dim DiasLaborados As Double
         Dim PremioPuntualidad As Double
         Dim Factor As Double
         Dim Dias As Double
         Dim DiasIncidencia As Double

         factor = 1.16
         PremioPuntualidad = CDbl(IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
         Concepto = mCONCEPTOS("40")
         Dias = mPERIODO.Dias

         ' The category test trims spaces and compares exactly with "C". Factor ends up as one of
         ' these two parameters in every case.
         If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
            Factor = gPARAMS02.PremioPuntualidadCp
         Else
            Factor = gPARAMS02.PremioPuntualidadSp()
         End If

         If Concepto.Capturado Then
            If Concepto.Cap1 <> 0 Then
               Concepto.Total = Concepto.Cap1
            ElseIf Concepto.Cap2 <> 0 Then
               Concepto.Total = Concepto.Cap2
            ElseIf Concepto.Cap3 <> 0 Then
               Concepto.Total = Concepto.Cap3
            Else
               Concepto.Total = 0
            End If
         Else

            'Obtengo las faltas para descontarlo.
            DiasIncidencia = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total)
            ' The day items summed above must already be filled by earlier calculations. Their sum
            ' is capped at the period's days before DPEND is added, so DPEND can push the count
            ' above or below that cap, and the count is then floored at zero. For example, Dias 15
            ' and a sum of 16 give 15, and DPEND -2 gives 13.
            DiasIncidencia = IIf(DiasIncidencia > Dias, Dias, DiasIncidencia)
            DiasIncidencia = DiasIncidencia + mCONCEPTOS("DPEND").Total
            DiasIncidencia = IIf(DiasIncidencia < 0, 0, DiasIncidencia)
            ' The day count used is recorded in Cap3 of the concept.
            Concepto.Cap3 = DiasIncidencia

            ' For example, SueldoDiario 400, 13 days and a factor of 0.1 give 520.
            DiasLaborados = mTRABAJADOR.SueldoDiario * DiasIncidencia
            Concepto.Total = DiasLaborados * Factor

            ' Any DIASF or DIASS day cancels the whole premium for the period, after the amount
            ' has already been computed.
            If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then
               Concepto.Total = 0
            End If

         End If

         Concepto.Exento = 0
         Concepto.Gravado = Concepto.Total - Concepto.Exento

      Catch ex As Exception
         MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Cap1 replaces Total only when captured. PGR1 receives Total on every call and the amount is
   ''' fully taxable.
   ''' </summary>
   Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         With mCONCEPTOS
            If .Item("40A").Capturado Then
               .Item("40A").Total = .Item("40A").Cap1
            End If
            .Item("PGR1").Total += .Item("40A").Total
            .Item("40A").Exento = 0
            .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
         End With
      Catch ex As Exception
         MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Unlike p_40_PremioPuntualidad, the base here is the UMA or minimum wage chosen by AplicaUma
   ''' rather than the worker's salary, and there is no cancellation for DIASF or DIASS. For
   ''' example, a base of 100 with 13 days and a factor of 0.1 gives 130.
   ''' </summary>
   Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         Dim Concepto As CLS_CONCEPTO
         Dim Aguinaldo As Double
         Dim Dias As Double
         Dim DiasLaborados As Double
         Dim DiasIncidencia As Double

         Aguinaldo = CDbl(IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
         Concepto = mCONCEPTOS("41")
         Dias = mPERIODO.Dias

         If Concepto.Capturado Then
            If Concepto.Cap1 <> 0 Then
               Concepto.Total = Concepto.Cap1
            ElseIf Concepto.Cap2 <> 0 Then
               Concepto.Total = Concepto.Cap2
            ElseIf Concepto.Cap3 <> 0 Then
               Concepto.Total = Concepto.Cap3
            Else
               Concepto.Total = 0
            End If
         Else
            'Obtengo las faltas para descontarlo.
            DiasIncidencia = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total)
            ' Same day count as the punctuality premium: the sum is capped at the period's days,
            ' then DPEND is added and the result floored at zero.
            DiasIncidencia = IIf(DiasIncidencia > Dias, Dias, DiasIncidencia)
            DiasIncidencia = DiasIncidencia + mCONCEPTOS("DPEND").Total
            DiasIncidencia = IIf(DiasIncidencia < 0, 0, DiasIncidencia)
            DiasLaborados = Aguinaldo * DiasIncidencia
            Concepto.Cap3 = DiasIncidencia

            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
               Concepto.Total = DiasLaborados * gPARAMS02.PremioAsistenciaCp
            Else
               Concepto.Total = DiasLaborados * gPARAMS02.PremioAsistenciaSp()
            End If
         End If

         Concepto.Exento = 0
         Concepto.Gravado = Concepto.Total - Concepto.Exento

      Catch ex As Exception
         MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
      End Try
   End Function
   Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
      ' These counters are declared outside the Try.
      Dim DiasF As Double = 0
      Dim DiasS As Double = 0
      Try

         With mPERIODO
            With mTRABAJADOR
               With mCONCEPTOS
                  With mANUALES

                     Dim SalarioMinimo As Double
                     Dim SalarioMinimoEx As Double
                     Dim monto_exento As Double
                     Dim monto_mensual As Double

                     Dim ImporteConcepto As Double

                     Dim FactorConcepto As Double
                     Dim FactorCalculo As Double
                     Dim Dias As Integer

                     ' The contribution base follows the AplicaUma text flag, while the exempt
                     ' base follows the Exento_UMA boolean, so the two can differ.
                     SalarioMinimo = CDbl(IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                     SalarioMinimoEx = CDbl(IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                     ' This ceiling applies only to the calculated path; with a daily value of 100
                     ' it is 100 × 30.4166 × 10 × 0.13 = 3954.158, halved to 1977.079.
                     monto_mensual = SalarioMinimo * 30.4166 * 10 * 0.13
                     monto_mensual = monto_mensual / 2

                     ' With 100 this is 3900, minus the exempt already accumulated in EX42 for the
                     ' month, and floored at zero.
                     monto_exento = SalarioMinimoEx * 30 * 10 * 0.13
                     monto_exento = monto_exento - .Item("EX42").AcumuladoMensual
                     monto_exento = IIf(monto_exento <= 0, 0, monto_exento)

                     Dias = mPERIODO.Dias
                     ' A captured Cap1 is the amount; Cap2 and Cap3 are ignored, and a zero Cap1
                     ' gives zero.
                     If mCONCEPTOS("42").Capturado Then
                        If mCONCEPTOS("42").Cap1 <> 0 Then
                           mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                           ImporteConcepto = mCONCEPTOS("42").Total
                        Else
                           ImporteConcepto = 0
                           mCONCEPTOS("42").Total = ImporteConcepto
                        End If

                        ' In mode "F", a concept not flagged as finiquito is wiped and uncaptured,
                        ' so its exempt part also becomes zero.
                        If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                           ImporteConcepto = 0
                           mCONCEPTOS("42").Cap1 = ImporteConcepto
                           mCONCEPTOS("42").Cap2 = ImporteConcepto
                           mCONCEPTOS("42").Cap3 = ImporteConcepto
                           mCONCEPTOS("42").Total = ImporteConcepto
                           mCONCEPTOS("42").Capturado = False
                        End If

                        ' The exempt part is the smaller of the amount and the remaining exempt
                        ' limit.
                        If ImporteConcepto > monto_exento Then
                           mCONCEPTOS("42").Exento = monto_exento
                        Else
                           mCONCEPTOS("42").Exento = ImporteConcepto
                        End If
                     Else

                        'Obtengo las faltas para descontarlo.
                        FactorCalculo = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total)
                        ' The day count is DNOM plus DVAC, DIASC, DPEND, DDESC and SEPD, minus
                        ' DAUS, and is floored at zero. For example, DNOM 15 with DAUS 2 gives 13.
                        DiasF = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DDESC").Total + mCONCEPTOS("SEPD").Total
                        DiasS = mCONCEPTOS("DAUS").Total
                        FactorCalculo = mCONCEPTOS("DNOM").Total + DiasF - DiasS 'Ya te trae faltas y otros descuentos debidos a diversas situaciones.
                        If FactorCalculo <= 0 Then FactorCalculo = 0

                        ' Only the first character of the trimmed worker type is tested against
                        ' "S".
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                           FactorConcepto = gPARAMS02.FondoAhorroSp
                        Else
                           FactorConcepto = gPARAMS02.FondoAhorroCp()
                        End If

                        ' Concept 14 must already be computed for it to count. For example, (400 ×
                        ' 13 + 0) × 0.13 = 676.
                        ImporteConcepto = ((mTRABAJADOR.SueldoDiario * FactorCalculo) + mCONCEPTOS("14").Total) * FactorConcepto  ' se agreg el sueldo con lo de sep. dia tambien.

                        ' In this path Cap1 holds the day count, whereas in the captured path it
                        ' holds the amount.
                        mCONCEPTOS("42").Cap1 = FactorCalculo  'Despues (feb/2015) se cambio esto, porque ahora utilizan dias lab.
                        mCONCEPTOS("42").Total = ImporteConcepto

                        If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                           ImporteConcepto = 0
                           mCONCEPTOS("42").Cap1 = ImporteConcepto
                           mCONCEPTOS("42").Cap2 = ImporteConcepto
                           mCONCEPTOS("42").Cap3 = ImporteConcepto
                           mCONCEPTOS("42").Total = ImporteConcepto
                           mCONCEPTOS("42").Capturado = False
                        End If

                        ' The clamped value reaches Total through the assignment after both
                        ' branches; for example, 676 stays below 1977.079 and is kept.
                        If ImporteConcepto > monto_mensual Then ImporteConcepto = monto_mensual

                        If ImporteConcepto > monto_exento Then
                           mCONCEPTOS("42").Exento = monto_exento
                        Else
                           mCONCEPTOS("42").Exento = ImporteConcepto
                        End If
                     End If

                     ' Total is rewritten for both paths and EX42 mirrors the exempt part. Only
                     ' the taxable remainder is added to PSGR.
                     mCONCEPTOS("42").Total = ImporteConcepto
                     mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                     mCONCEPTOS("PSGR").Total += (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total)

                  End With
               End With
            End With
         End With
      Catch ex As Exception
         MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' When not captured, Total keeps its previous value. Exempt and taxable are both zero and no
   ''' group accumulator is fed.
   ''' </summary>
   Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         With mCONCEPTOS("42A")
            If .Capturado Then
               If .Cap1 <> 0 Then
                  .Total = .Cap1
               ElseIf .Cap2 <> 0 Then
                  .Total = .Cap2
               ElseIf .Cap3 <> 0 Then
                  .Total = .Cap3
               Else
                  .Total = 0
               End If
            End If
            .Exento = 0
            .Gravado = 0
         End With
      Catch ex As Exception
         MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
      End Try
   End Function
End Class
