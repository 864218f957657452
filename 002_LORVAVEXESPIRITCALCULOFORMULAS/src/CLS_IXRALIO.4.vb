' Calculates payroll concept amounts for one worker and one period. Each method works on the
' concept collection by code. It reads the Capturado flag and the captured values Cap1 to Cap3,
' then writes Total, Exento and Gravado back into the same entry. Many methods also add an amount
' to the shared accumulators PGR1, PGR2, PGR3 or EXEN with +=, so those must start at zero and
' each method should run once per calculation. Several methods read other concepts (01, 02, 14,
' 28, 44, 44A, 54, 71) or balances, so those must be computed first. Each method catches its own
' exceptions and shows a message box, and any field written before the failure keeps its new
' value.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa.FuncionesGenerales

Partial Public Class CLS_IXRALIO : Implements I_FORMULARIO
   ''' <summary>
   ''' Concept 27 uses Cap1 as its Total only when it is flagged as captured. The whole amount goes
   ''' into PGR1 and is fully taxable (Exento 0, Gravado equals Total).
   ''' </summary>
   Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS
            Dim n_PERIODO = mPERIODO

            ' Total is reset first, so an uncaptured concept adds 0 to PGR1 instead of whatever
            ' Total held before this call.
            .Item("27").Total = 0

            If .Item("27").Capturado Then
               .Item("27").Total = .Item("27").Cap1
            End If

            ' PGR1 is a running sum. Calling this method twice for the same worker and period adds
            ' the amount twice.
            .Item("PGR1").Total += .Item("27").Total

            .Item("27").Exento = 0
            .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

         End With

      Catch ex As Exception
         ' The exception is only shown, not rethrown. The caller continues with PGR1 and the
         ' concept in whatever state they reached.
         MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Concept 27B follows the same flow as concept 27: Cap1 becomes Total only when captured, the
   ''' whole amount goes into PGR1, and it is fully taxable.
   ''' </summary>
   Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Try

         With mCONCEPTOS
            Dim n_PERIODO = mPERIODO

            .Item("27B").Total = 0
            If .Item("27B").Capturado Then
               .Item("27B").Total = .Item("27B").Cap1
            End If
            .Item("PGR1").Total += .Item("27B").Total

            .Item("27B").Exento = 0
            .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Concept 28 does not check Capturado. Total takes the first nonzero value of Cap1, Cap2, Cap3,
   ''' in that order. For example, Cap1 0, Cap2 250 and Cap3 400 give 250.
   ''' </summary>
   Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS

            If .Item("28").Cap1 <> 0 Then
               .Item("28").Total = .Item("28").Cap1

            ElseIf .Item("28").Cap2 <> 0 Then
               .Item("28").Total = .Item("28").Cap2

            ElseIf .Item("28").Cap3 <> 0 Then
               .Item("28").Total = .Item("28").Cap3

            End If

            ' When all three captured values are zero, Total is not reset here. It keeps the value
            ' it held on entry, and that value is added to PGR1.
            .Item("PGR1").Total += .Item("28").Total

            .Item("28").Exento = 0
            .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
      End Try

   End Function
   ''' <summary>
   ''' Concept 29 uses the same first-nonzero rule as concept 28. It is added whole to PGR1 and is
   ''' fully taxable, and Total keeps its entry value when all captured values are zero.
   ''' </summary>
   Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
   ''' Computes concept 30 and splits it into an exempt part, capped by a yearly allowance, and a
   ''' taxable part. The taxable excess is added to PGR2.
   ''' </summary>
   Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim parametro As Double

         ' When captured, a nonzero Cap1 is multiplied by the worker's SueldoDiario. Cap2 is used
         ' as a direct amount only when Cap1 is 0, and if both are 0 the Total is 0.
         If mCONCEPTOS("30").Capturado = True Then
            If mCONCEPTOS("30").Cap1 <> 0 Then
               mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario

            ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
               mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2

            Else
               mCONCEPTOS("30").Total = 0

            End If
         Else
            ' When not captured, the Cap1 × SueldoDiario formula still applies, so a zero Cap1
            ' gives a zero Total.
            mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario


         End If

         ' The yearly exempt allowance is 30 times SalarioMinimoZona, less what EX30 has already
         ' accumulated for the year in mANUALES.
         parametro = gPARAMS02.SalarioMinimoZona * 30

         ' Both Doubles are compared through their string forms. The allowance becomes exactly 0
         ' only when the two values print identically; otherwise the subtraction runs and may go
         ' negative.
         If CStr(parametro) = CStr(mANUALES("EX30").AcumuladoAnual) Then
            parametro = 0
         Else
            parametro = parametro - mANUALES("EX30").AcumuladoAnual
         End If

         ' A remaining allowance of zero or below becomes 0.01. Example: a zone minimum of 100
         ' gives 3000, and with 1000 already exempt this year the remainder is 2000.
         parametro = IIf(parametro <= 0, 0.01, parametro)

         ' Continuing the example: a Total of 2500 exceeds 2000, so EX30 and Exento become 2000.
         ' The 500 excess becomes Gravado and is added to PGR2.
         If mCONCEPTOS("30").Total > parametro Then

            mCONCEPTOS("EX30").Total = parametro
            mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total

            mCONCEPTOS("30").Exento = parametro
            mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento


         Else

            ' A Total within the allowance is fully exempt. PGR2 receives Total minus EX30, which
            ' is 0 in this branch.
            mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
            mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total

            mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
            mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
         End If

      Catch ex As Exception
         MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Computes concept 31 and exempts up to 15 times the minimum wage that GetSalarioMinimo_
   ''' returns for this worker and period. Any excess goes to PGR3.
   ''' </summary>
   Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim _EXENTA As Double

         With mCONCEPTOS
            Dim n_PERIODO = mPERIODO
            Dim n_TRABAJADOR = mTRABAJADOR

            ' When not captured, Total keeps its entry value and only the exempt/taxable split
            ' below is recalculated. When captured, the first nonzero captured value wins.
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


            ' Example: a minimum wage of 100 gives an exempt ceiling of 1500. A Total of 2000 then
            ' gives EX31 and Exento of 1500, Gravado of 500, and adds 500 to PGR3.
            _EXENTA = GetSalarioMinimo_(n_TRABAJADOR, n_PERIODO) * 15

            If .Item("31").Total > _EXENTA Then
               .Item("EX31").Total = _EXENTA
               .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total

               .Item("31").Exento = _EXENTA
               .Item("31").Gravado = .Item("31").Total - .Item("31").Exento


            Else

               ' At or below the ceiling the whole amount is exempt, and PGR3 receives 0.
               .Item("EX31").Total = .Item("31").Total
               .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total

               .Item("31").Exento = .Item("31").Total
               .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

            End If

         End With

      Catch ex As Exception
         MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' For concept 31A, a nonzero Cap3 is used directly; otherwise Total is Cap1 × Cap2, for example
   ''' 10 × 150 = 1500. When not captured, Total keeps its entry value. The whole amount is taxable
   ''' and is added to PGR2.
   ''' </summary>
   Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
   ''' When concept 32B is captured, Cap1 is used, then Cap2; Cap3 is not read. The full Total is
   ''' taxable and is added to PGR2.
   ''' </summary>
   Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
   ''' Concept 40 comes from captured values (the first nonzero of Cap1, Cap2, Cap3) or, when not
   ''' captured, from a rate applied to concepts 01 plus 02. Those two concepts must already hold
   ''' their totals for the period.
   ''' </summary>
   Public Function p_40_PremioPuntualidad _
                        (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                         )
      Try
         '---------------------------------------------------------------------------------
         'DETERMINACION DE CONSTANTES
         '----------------
         Dim constSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf

         With mCONCEPTOS("40")
            '---------------------------------------------------------------------------------
            'PROCEDIMIENTO DE CALCULO
            '----------------
            Dim suelddobl As Double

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
            Else
               ' Example: concept 01 with a Total of 3000 and concept 02 with 500 give a base of
               ' 3500. At a rate of 0.1 the premium is 350.
               suelddobl = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total


               ' The Cp rate applies only when CategoriaFactor, trimmed, equals "C"; every other
               ' value uses the Sp rate.
               If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                  .Total = suelddobl * gPARAMS02.PremioPuntualidadCp
               Else
                  .Total = suelddobl * gPARAMS02.PremioPuntualidadSp
               End If

            End If

            ' The whole premium is taxable. This method adds nothing to any PGR accumulator.
            .Exento = 0
            .Gravado = .Total - .Exento
         End With

         '----------------
      Catch ex As Exception
         MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Concept 41 has the same structure as p_40. It applies the PremioAsistencia Cp or Sp rate to
   ''' the base of concepts 01 plus 02 when not captured.
   ''' </summary>
   Public Function p_41_PremioAsistencia _
                        (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                         )
      Try
         '---------------------------------------------------------------------------------
         'DETERMINACION DE CONSTANTES
         '----------------
         Dim constSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf

         With mCONCEPTOS("41")
            '---------------------------------------------------------------------------------
            'PROCEDIMIENTO DE CALCULO
            '----------------
            Dim suelddobl As Double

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
            Else
               suelddobl = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

               If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                  .Total = suelddobl * gPARAMS02.PremioAsistenciaCp
               Else
                  .Total = suelddobl * gPARAMS02.PremioAsistenciaSp
               End If

            End If

            .Exento = 0
            .Gravado = .Total - .Exento
         End With

         '----------------
      Catch ex As Exception
         MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Computes concept 42 and caps it at a ceiling derived from the minimum wage. The whole result
   ''' is treated as exempt through EX42 and added to EXEN. When MOD_CALCULO is "F", the concept is
   ''' zeroed unless the entry is flagged IsFiniquito.
   ''' </summary>
   Public Function p_42_FondoAhorro _
                        (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                         ByVal MOD_CALCULO As String
                         )
      Try
          '--------------------------------------------------------------------------------
          '
          '   VARIABLES DE TRABAJO
          '
          '--------------------------------------------------------------------------------
          Dim n_PERIODO = mPERIODO
          Dim n_TRABAJADOR = mTRABAJADOR
          Dim n_CONCEPTOS = mCONCEPTOS
          '
          Dim dblSueldo As Double
          Dim dblCalFondoAhorro As Double
          Dim dblPorcFondoAhorro As Double
          Dim dblTotFondoAhorro As Double
          Dim n_DEDUC As Double = 0
          Dim n_DIAS_AUS As Double = 0
          Dim n_DIAS_PAGO As Double = 0
          Dim n_DIAS_DVAC As Double = 0
          '-------------------------------------------------------------------------------- 

         With mCONCEPTOS("42") 'Fondo de Ahorro

          '--------------------------------------------------------------------------------
          '   PROCEDIMIENTO DE CALCULO
          '--------------------------------------------------------------------------------


          dblSueldo = GetSalarioMinimo_(n_TRABAJADOR, n_PERIODO)

          ' The ceiling is minimum wage × 30.4166 × 10 × 0.13, then halved. Example: 100 × 30.4166
          ' = 3041.66, × 10 = 30416.6, × 0.13 = 3954.158, / 2 = 1977.079.
          dblCalFondoAhorro = dblSueldo * 30.4166 * 10 * 0.13
          dblCalFondoAhorro /= 2

          n_DIAS_PAGO = n_PERIODO.Dias

             ' In the captured path only Cap1 counts as the amount; a zero Cap1 gives 0.
             If mCONCEPTOS("42").Capturado Then
               If mCONCEPTOS("42").Cap1 <> 0 Then
                  mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                  dblTotFondoAhorro = mCONCEPTOS("42").Total
               Else
                  dblTotFondoAhorro = 0
                  mCONCEPTOS("42").Total = dblTotFondoAhorro
               End If

               ' In "F" mode, an entry not flagged IsFiniquito has its captured values and Total
               ' cleared and Capturado turned off. The resulting 0 then passes through the ceiling
               ' and EXEN steps below.
               If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                  dblTotFondoAhorro = 0
                  mCONCEPTOS("42").Cap1 = dblTotFondoAhorro
                  mCONCEPTOS("42").Cap2 = dblTotFondoAhorro
                  mCONCEPTOS("42").Cap3 = dblTotFondoAhorro
                  mCONCEPTOS("42").Total = dblTotFondoAhorro
                  mCONCEPTOS("42").Capturado = False

               End If

               n_CONCEPTOS("42").Exento = dblTotFondoAhorro
               n_CONCEPTOS("42").Gravado = n_CONCEPTOS("42").Total - n_CONCEPTOS("42").Exento

            Else
                ' In the computed path, paid days are DNOM plus the DVAC, DIASC, DPEND, DDESC and
                ' SEPD totals, minus the DAUS absence total, with a floor of 0.
                n_DEDUC = n_CONCEPTOS("DVIG").Total + n_CONCEPTOS("DVAC").Total + n_CONCEPTOS("SEPD").Total
                n_DIAS_DVAC = n_CONCEPTOS("DVAC").Total + n_CONCEPTOS("DIASC").Total + n_CONCEPTOS("DPEND").Total + n_CONCEPTOS("DDESC").Total + n_CONCEPTOS("SEPD").Total
                n_DIAS_AUS = n_CONCEPTOS("DAUS").Total
                n_DIAS_PAGO = n_CONCEPTOS("DNOM").Total + n_DIAS_DVAC - n_DIAS_AUS

                If n_DIAS_PAGO <= 0 Then
                    n_DIAS_PAGO = 0
                End If

                ' Only the first character of the trimmed TipoTrabajador is checked. "S" selects
                ' FondoAhorroSp, and any other value selects FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then  'Sindical
                    dblPorcFondoAhorro = gPARAMS02.FondoAhorroSp
                Else
                    dblPorcFondoAhorro = gPARAMS02.FondoAhorroCp
                End If

                ' Example: a daily salary of 200, 15 paid days, concept 14 at 0 and a rate of 0.13
                ' give (3000 + 0) × 0.13 = 390. That stays below a 1977.079 ceiling.
                dblTotFondoAhorro = ((n_TRABAJADOR.SueldoDiario * n_DIAS_PAGO) + n_CONCEPTOS("14").Total) * dblPorcFondoAhorro

                ' In this path Cap1 stores the paid-day count that was used, not an amount.
                n_CONCEPTOS("42").Cap1 = n_DIAS_PAGO
                n_CONCEPTOS("42").Total = dblTotFondoAhorro

                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    dblTotFondoAhorro = 0
                    mCONCEPTOS("42").Cap1 = dblTotFondoAhorro
                    mCONCEPTOS("42").Cap2 = dblTotFondoAhorro
                    mCONCEPTOS("42").Cap3 = dblTotFondoAhorro
                    mCONCEPTOS("42").Total = dblTotFondoAhorro
                    mCONCEPTOS("42").Capturado = False

                End If
            End If

            ' The ceiling applies to both paths, so a captured Cap1 above it is also reduced to
            ' the ceiling.
            If dblTotFondoAhorro > dblCalFondoAhorro Then
               dblTotFondoAhorro = dblCalFondoAhorro
            End If
            n_CONCEPTOS("42").Total = dblTotFondoAhorro


            ' The final Total is fully exempt: EX42 and Exento equal it and Gravado is 0. EXEN
            ' uses +=, so each repeated call adds the amount again.
            n_CONCEPTOS("EX42").Total = dblTotFondoAhorro
            n_CONCEPTOS("EXEN").Total += n_CONCEPTOS("EX42").Total

            n_CONCEPTOS("42").Exento = dblTotFondoAhorro
            n_CONCEPTOS("42").Gravado = n_CONCEPTOS("42").Total - n_CONCEPTOS("42").Exento

        End With

      Catch ex As Exception
         MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' When concept 42A is captured, it takes the first nonzero captured value; otherwise Total
   ''' keeps its entry value. Exento and Gravado are both set to 0 rather than derived from Total.
   ''' </summary>
   Public Function p_42A_InteresesFondoAhorro _
                        (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                         )
      Try

         With mCONCEPTOS("42A")
             '---------------------------------------------------------------------------------
             'PROCEDIMIENTO DE CALCULO
             '----------------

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
   ''' <summary>
   ''' Concept 43 uses the first nonzero captured value without checking Capturado. It adds Total to
   ''' PGR1 and stays fully taxable, and when all captured values are zero Total keeps its entry
   ''' value.
   ''' </summary>
   Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS
            If .Item("43").Cap1 <> 0 Then
               .Item("43").Total = .Item("43").Cap1

            ElseIf .Item("43").Cap2 <> 0 Then
               .Item("43").Total = .Item("43").Cap2

            ElseIf .Item("43").Cap3 <> 0 Then
               .Item("43").Total = .Item("43").Cap3

            End If

            .Item("PGR1").Total += .Item("43").Total

            .Item("43").Exento = 0
            .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
         End With

      Catch ex As Exception
         MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' For concept 44, captured values take priority. Otherwise Total comes from the balance stored
   ''' under "54" in mSALDOS.
   ''' </summary>
   Public Function p_44_DevolucionFondoAhorroTrabajador _
                        (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                         )
      Try

         With mCONCEPTOS("44")
             Dim wANUALES = mANUALES
             '---------------------------------------------------------------------------------
             'PROCEDIMIENTO DE CALCULO
             '----------------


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
             Else
                 ' When mSALDOS("54") yields Nothing, Total is left as it was on entry. Exento and
                 ' Gravado below are set to 0 in every case.
                 If mSALDOS("54") IsNot Nothing Then
                     .Total = mSALDOS("54").Saldo
                 End If

             End If

             .Exento = 0
             .Gravado = 0

         End With

      Catch ex As Exception
         MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Concept 44A follows the same flow as p_44, but the uncaptured Total comes from the "54A"
   ''' balance in mSALDOS when that entry is present.
   ''' </summary>
   Public Function p_44A_DevolucionFondoAhorroEmpresa _
                        (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                         )
      Try

         With mCONCEPTOS("44A")
             Dim wANUALES = mANUALES
             '---------------------------------------------------------------------------------
             'PROCEDIMIENTO DE CALCULO
             '----------------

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
             Else
                 If mSALDOS("54A") IsNot Nothing Then
                     .Total = mSALDOS("54A").Saldo
                 End If
             End If

             .Exento = 0
             .Gravado = 0

         End With

      Catch ex As Exception
         MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Writes into concept 43, the same entry p_43_ValesGasolina_ uses, so whichever of the two runs
   ''' later decides its Total. When not captured, Total is concept 54's yearly accumulation minus
   ''' half of concept 71's Total, for example 5000 − 800 / 2 = 4600. Exento and Gravado are not
   ''' changed here.
   ''' </summary>
   Public Function p_43_LiquidacionFondoAhorroTrabajador _
                        (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                         )
      Try

         With mCONCEPTOS("43")
             '---------------------------------------------------------------------------------
             'PROCEDIMIENTO DE CALCULO
             '----------------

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
             Else
                 .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
             End If

         End With

      Catch ex As Exception
         MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Works like the worker variant, but sets concept 43A to concept 54A's yearly accumulation
   ''' minus half of concept 71's Total when not captured. Exento and Gravado are not changed.
   ''' </summary>
   Public Function p_43A_LiquidacionFondoAhorroEmpresa _
                        (ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                         )
      Try

         With mCONCEPTOS("43A")
             '---------------------------------------------------------------------------------
             'PROCEDIMIENTO DE CALCULO
             '----------------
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
             Else
                 .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
             End If

         End With
      Catch ex As Exception
         MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Combines concepts 44, 44A and 28 into 44Z, then zeroes those three Totals. It must therefore
   ''' run after they are calculated. A second uncaptured call would find them at 0 and produce 0.
   ''' </summary>
   Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mCONCEPTOS
            ' If the entry is captured but all three captured values are zero, Total keeps its
            ' entry value.
            If .Item("44Z").Capturado Then
               If .Item("44Z").Cap1 <> 0 Then
                  .Item("44Z").Total = .Item("44Z").Cap1
               ElseIf .Item("44Z").Cap2 <> 0 Then
                  .Item("44Z").Total = .Item("44Z").Cap2
               ElseIf .Item("44Z").Cap3 <> 0 Then
                  .Item("44Z").Total = .Item("44Z").Cap3
               End If
            Else
               .Item("44Z").Total = mCONCEPTOS("44").Total + mCONCEPTOS("44A").Total + mCONCEPTOS("28").Total
            End If
            ' The three source Totals are cleared in both branches, whether or not their amounts
            ' went into 44Z. 44Z itself carries no exempt or taxable split.
            mCONCEPTOS("44").Total = 0
            mCONCEPTOS("44A").Total = 0
            mCONCEPTOS("28").Total = 0
            .Item("44Z").Exento = 0
            .Item("44Z").Gravado = 0
         End With

      Catch ex As Exception
         MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
      End Try
   End Function
End Class
