' Computes payroll day counts and two employer-side amounts for one worker in one period. Results
' are written into the Total (and sometimes Cap1) of named concepts in the shared concept
' collection; none of the functions returns a value. Day counts come from three sources: rows of
' global absence and vacation tables filtered by worker key and a cut window, properties of the
' worker, or a captured Cap1 that most methods prefer when Capturado is set. Later methods read
' totals left by earlier ones: DNOM reads DVAC, DIASC, SEPD and the absence concepts, while the
' social-security provision reads DNOM, DAUS and DINCAP. The caller therefore has to invoke them
' in dependency order, and gPARAMS02 switches such as PagoVigencia change which branches run. Each
' method catches its own exceptions and shows them in a message box, so the concepts keep whatever
' had been written before the failure.
Imports LORVAVEX.ESPIRIT

Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Imports Microsoft.VisualBasic.FileSystem


''' <summary>
''' Clase que contiene las FORMULAS que se utilizan 
''' para la nomina.
''' </summary>
Partial Public Class CLS_CRYSTAL_LANRANIA
   Implements I_FORMULARIO

   ''' <summary>
   ''' Counts rows of tipo 'D' in gdtAUSENTISMOSc for the worker inside the cut window and stores
   ''' the count in DDESC.Total. Each matching row stands for one day.
   ''' </summary>
   Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mTRABAJADOR
            Dim DiasCorte As Integer = 0
            With mCONCEPTOS
               Dim mFechaCorteInicial, mFechaCorteFinal As Date
               With mPERIODO
                  DiasCorte = 0
                  ' A captured DDESC takes precedence: its Cap1 becomes Total and the table is not
                  ' read.
                  If mCONCEPTOS.Item("DDESC").Capturado = True Then
                     mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                     Exit Function
                  End If

                  ' Runs only when PagoVigencia is "NO". In any other mode DDESC.Total keeps
                  ' whatever it held before the call.
                  If gPARAMS02.PagoVigencia = "NO" Then
                     ' Setting "A" uses the period's separate cut dates for absences; any other
                     ' value uses the period's own start and end dates.
                     If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaCorteInicial = .FechaCorteInicial
                        mFechaCorteFinal = .FechaCorteFinal
                     Else
                        mFechaCorteInicial = .FechaInicial
                        mFechaCorteFinal = .FechaFinal
                     End If

                     ' Moves the window start to the worker's last movement date when that date
                     ' falls inside the window. For example, a window of 01/03 to 15/03 with a
                     ' movement on 10/03 counts only 10/03 to 15/03. A movement outside the window
                     ' leaves the window as it was.
                     If mTRABAJADOR.FechaUltimoMov >= mFechaCorteInicial And mTRABAJADOR.FechaUltimoMov <= mFechaCorteFinal Then
                        mFechaCorteInicial = mTRABAJADOR.FechaUltimoMov
                     End If

                     ' Both date bounds are inclusive, and the worker key is trimmed before being
                     ' quoted into the filter.
                     Dim sFILTRO As String = _
                     "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                     " and (fha194>='" & Format$(mFechaCorteInicial, "dd/MM/yyyy") & "'" & _
                     " and fha194<='" & Format$(mFechaCorteFinal, "dd/MM/yyyy") & "')" & _
                     " and (tipo ='D')"
                     Dim mRow() As DataRow = gdtAUSENTISMOSc.Select(sFILTRO)
                     DiasCorte = mRow.Length
                     mCONCEPTOS.Item("DDESC").Total = DiasCorte

                  End If

               End With
            End With

         End With


      Catch ex As Exception
         MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Same logic as c_DDESC_DiasDeDescanso, with the same capture, PagoVigencia and window rules,
   ''' but counts rows of tipo 'X' into DIASX.
   ''' </summary>
   Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mTRABAJADOR
            Dim DiasCorte As Integer = 0
            With mCONCEPTOS
               Dim mFechaCorteInicial, mFechaCorteFinal As Date
               With mPERIODO
                  DiasCorte = 0
                  If mCONCEPTOS.Item("DIASX").Capturado = True Then
                     mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                     Exit Function
                  End If

                  If gPARAMS02.PagoVigencia = "NO" Then
                     If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaCorteInicial = .FechaCorteInicial
                        mFechaCorteFinal = .FechaCorteFinal
                     Else
                        mFechaCorteInicial = .FechaInicial
                        mFechaCorteFinal = .FechaFinal
                     End If

                     ' Same start-date clipping as for rest days: a last movement inside the
                     ' window becomes the first counted day.
                     If mTRABAJADOR.FechaUltimoMov >= mFechaCorteInicial And mTRABAJADOR.FechaUltimoMov <= mFechaCorteFinal Then
                        mFechaCorteInicial = mTRABAJADOR.FechaUltimoMov
                     End If

                     Dim sFILTRO As String = _
                     "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                     " and (fha194>='" & Format$(mFechaCorteInicial, "dd/MM/yyyy") & "'" & _
                     " and fha194<='" & Format$(mFechaCorteFinal, "dd/MM/yyyy") & "')" & _
                     " and (tipo ='X')"
                     Dim mRow() As DataRow = gdtAUSENTISMOSc.Select(sFILTRO)
                     ' No matching rows gives 0, which replaces any earlier DIASX.Total.
                     DiasCorte = mRow.Length
                     mCONCEPTOS.Item("DIASX").Total = DiasCorte

                  End If

               End With
            End With

         End With


      Catch ex As Exception
         MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Counts rows of gdtVACACIONES with CLAVE_AUSENTISMO 'V' inside the cut window into DVAC.
   ''' Unlike the two methods above, it runs in every PagoVigencia mode and takes its window choice
   ''' from TipoCorteVacaciones.
   ''' </summary>
   Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         With mTRABAJADOR
            Dim DiasCorte As Integer = 0
            With mCONCEPTOS
               Dim mFechaCorteInicial, mFechaCorteFinal As Date
               With mPERIODO
                  DiasCorte = 0
                  If mCONCEPTOS.Item("DVAC").Capturado = True Then
                     mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                     Exit Function
                  End If

                  If gPARAMS02.TipoCorteVacaciones = "A" Then
                     mFechaCorteInicial = .FechaCorteInicial
                     mFechaCorteFinal = .FechaCorteFinal
                  Else
                     mFechaCorteInicial = .FechaInicial
                     mFechaCorteFinal = .FechaFinal
                  End If

                  ' Clips the window start to the last movement date when that date lies within
                  ' the window.
                  If mTRABAJADOR.FechaUltimoMov >= mFechaCorteInicial And mTRABAJADOR.FechaUltimoMov <= mFechaCorteFinal Then
                     mFechaCorteInicial = mTRABAJADOR.FechaUltimoMov
                  End If

                  Dim sFILTRO As String = _
                  "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                  " and (FECHA>='" & Format$(mFechaCorteInicial, "dd/MM/yyyy") & "'" & _
                  " and FECHA<='" & Format$(mFechaCorteFinal, "dd/MM/yyyy") & "')" & _
                  " and (CLAVE_AUSENTISMO ='V')"
                  Dim mRow() As DataRow = gdtVACACIONES.Select(sFILTRO)
                  ' With no matching rows, DVAC.Total becomes 0, which overwrites any value
                  ' c_DIAS_DiasVacaciones stored earlier.
                  DiasCorte = mRow.Length
                  mCONCEPTOS.Item("DVAC").Total = DiasCorte

               End With
            End With
         End With


      Catch ex As Exception
         MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Derives the payable days DNOM from worked days, the seventh-day share, vacations and
   ''' absences. The branch depends on capture flags and on PagoVigencia.
   ''' </summary>
   Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Dim DiasOffQuincena, DiasOffPeriodo As Double
      Dim mCOL As CLS_COLLECTION_CONCEPTOS
      Dim mTRAB As CLS_TRABAJADORc

      Try

         Dim DiasDevengados As Double = 0
         mTRAB = mTRABAJADOR
         With mPERIODO

            mCOL = mCONCEPTOS
            DiasOffPeriodo = 0
            DiasOffQuincena = 0
            DiasDevengados = 0

            ' A captured DNOM sets both DNOM and DVIG to its Cap1, and the final clamp below still
            ' applies.
            If mCOL.Item("DNOM").Capturado = True Then
               mCOL.Item("DNOM").Total = mCOL.Item("DNOM").Cap1
               mCOL.Item("DVIG").Total = mCOL.Item("DNOM").Cap1

            ElseIf mCOL.Item("DVIG").Capturado = True Then
               mCOL.Item("DNOM").Total = mCOL.Item("DVIG").Total

            ElseIf gPARAMS02.PagoVigencia = "SI" Then
               mCOL.Item("DNOM").Total = mTRAB.DiasTrabajados - mCOL.Item("DVAC").Total
               DiasDevengados = mCOL.Item("DNOM").Total

               mCOL.Item("DNOM").Total = DiasDevengados - (DiasOffPeriodo + DiasOffQuincena) + mCOL.Item("SEPD").Total
            Else

               ' Earned days include the seventh-day total, so SEPD must be computed first. For
               ' example, 15 worked days plus a SEPD of 2 give 17.
               DiasDevengados = mTRAB.DiasTrabajados + mCOL.Item("SEPD").Total
               DiasOffPeriodo = mCOL.Item("DVAC").Total + mCOL.Item("DIASC").Total
               DiasOffQuincena = mCOL.Item("DIASF").Total +
                                 mCOL.Item("DINCAP").Total +
                                 mCOL.Item("DIASM").Total +
                                 mCOL.Item("DIAST").Total +
                                 mCOL.Item("DIASO").Total +
                                 mCOL.Item("DIASP").Total +
                                 mCOL.Item("DIASR").Total +
                                 mCOL.Item("DIASS").Total

               ' Only vacations and DIASC are taken off here. For example, 17 − (3 + 0) = 14, and
               ' the result is clamped at 0 before absences are subtracted.
               mCOL.Item("DNOM").Total = DiasDevengados - DiasOffPeriodo
               If mCOL.Item("DNOM").Total < 0 Then mCOL.Item("DNOM").Total = 0

               ' Copies each absence total into its Cap1. c_DINCAP_DiasIncapacidad and
               ' c_DAUS_DiasAusentismos take the Cap1 path whenever Cap1 is nonzero, so a later
               ' call to them reuses these numbers instead of the worker's stored days.
               mCOL.Item("DIASF").Cap1 = mCOL.Item("DIASF").Total
               mCOL.Item("DINCAP").Cap1 = mCOL.Item("DINCAP").Total
               mCOL.Item("DIASM").Cap1 = mCOL.Item("DIASM").Total
               mCOL.Item("DIAST").Cap1 = mCOL.Item("DIAST").Total
               mCOL.Item("DIASO").Cap1 = mCOL.Item("DIASO").Total
               mCOL.Item("DIASP").Cap1 = mCOL.Item("DIASP").Total
               mCOL.Item("DIASR").Cap1 = mCOL.Item("DIASR").Total
               mCOL.Item("DIASS").Cap1 = mCOL.Item("DIASS").Total

               ' DAUS Cap1 and Total both end up as the sum of the same eight absence concepts.
               mCOL.Item("DAUS").Cap1 = mCOL.Item("DINCAP").Cap1 +
                                        mCOL.Item("DIASM").Cap1 +
                                        mCOL.Item("DIAST").Cap1 +
                                        mCOL.Item("DIASF").Cap1 +
                                        mCOL.Item("DIASO").Cap1 +
                                        mCOL.Item("DIASP").Cap1 +
                                        mCOL.Item("DIASR").Cap1 +
                                        mCOL.Item("DIASS").Cap1
               mCOL.Item("DAUS").Total = mCOL.Item("DINCAP").Total +
                                         mCOL.Item("DIASM").Total +
                                         mCOL.Item("DIAST").Total +
                                         mCOL.Item("DIASF").Total +
                                         mCOL.Item("DIASO").Total +
                                         mCOL.Item("DIASP").Total +
                                         mCOL.Item("DIASR").Total +
                                         mCOL.Item("DIASS").Total

               mCOL.Item("DAUS").Total = mCOL.Item("DIASF").Total +
                                         mCOL.Item("DINCAP").Total +
                                         mCOL.Item("DIASM").Total +
                                         mCOL.Item("DIAST").Total +
                                         mCOL.Item("DIASO").Total +
                                         mCOL.Item("DIASP").Total +
                                         mCOL.Item("DIASR").Total +
                                         mCOL.Item("DIASS").Total
               ' Continuing the example, DIASF 1 and DINCAP 2 give a DAUS of 3, so DNOM drops from
               ' 14 to 11.
               mCOL.Item("DNOM").Total = mCOL.Item("DNOM").Total - mCOL.Item("DAUS").Total
            End If
         End With

         ' This clamp covers every branch, including captured values and the "SI" result.
         If mCOL.Item("DNOM").Total < 0 Then mCOL.Item("DNOM").Total = 0

      Catch ex As Exception
         ' The message reads mTRAB, which is assigned as the first step inside the Try.
         MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRAB.Clave.Trim & "): " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Adds the totals of the configured perception concepts into concept 49 and mirrors the sum
   ''' into EX49.
   ''' </summary>
   Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim mTRAB As CLS_TRABAJADORc
         Dim mPER As CLS_PERIODO
         Dim mCOL As CLS_COLLECTION_CONCEPTOS
         Dim Dias As Integer
         Dim SMI, VR As Double
         mTRAB = mTRABAJADOR
         mPER = mPERIODO
         mCOL = mCONCEPTOS
         Dias = mCOL.Item("DNOM").Total + mCOL.Item("DPEND").Total

         SMI = GetSalarioMinimo_(mTRAB, mPER)
         VR = SMI * Dias
         VR = Decimal.Truncate(VR)

         ' The loop covers the whole collection and adds onto the value 49.Total already holds on
         ' entry; nothing resets it first.
         For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
            ' The key gets a trailing comma, and the configured list gets a leading comma with its
            ' spaces removed. For example, "10, 12," becomes ",10,12," and key 12 searches for
            ' ",12,". The last listed key therefore matches only if the list ends with a comma.
            Dim sFiltro As String = mCONCEPTO.Clave.Trim & ","
            ' Membership is a test on the whole key between commas, so key "2" does not match a
            ' listed "12,". Only concepts of type "P" are added.
            If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & sFiltro) And mCONCEPTO.TipoConcepto.Trim = "P" Then
               mCOL.Item("49").Total += mCONCEPTO.Total
            End If
         Next

         ' EX49 receives the whole accumulated total of 49.
         mCOL.Item("EX49").Total = mCOL.Item("49").Total

      Catch ex As Exception
         MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Fills DVAC either from a captured Cap1 or from the worker's DiasVacaciones.
   ''' c_DVAC_DiasDeVacaciones also writes DVAC, so whichever runs last sets the value.
   ''' </summary>
   Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

      Dim DiasVac As Integer = 0

      Try
         Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
         Dim mPER As CLS_PERIODO = mPERIODO

         Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         If mCOL.Item("DVAC").Capturado = True Then
            ' A captured Cap1 of zero leaves DVAC.Total unchanged rather than setting it to 0.
            If Not mCOL.Item("DVAC").Cap1 = 0 Then
               mCOL.Item("DVAC").Total = mCOL.Item("DVAC").Cap1
            End If

         Else

            DiasVac = mTRAB.DiasVacaciones
            ' A zero or negative DiasVacaciones also leaves DVAC.Total unchanged.
            If DiasVac > 0 Then mCOL.Item("DVAC").Total = DiasVac

         End If

      Catch ex As Exception
         MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Computes DVIG, the days in force: worked days minus period-level leave, with a quincenal
   ''' override and a floor of 0.
   ''' </summary>
   Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Dim DiasOffPeriodo As Double = 0
      Dim DiasOffQuincena As Double = 0
      Try
         Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
         Dim mPER As CLS_PERIODO = mPERIODO
         Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         With mCOL
            If .Item("DVIG").Capturado = True Then
               .Item("DVIG").Total = .Item("DVIG").Cap1
               Exit Function
            End If

            ' For example, DiasTrabajados 15 with DVAC 3, DIASC 0 and DPXP 1 gives a DVIG of 11.
            ' The quincena sum covers five absence concepts, leaving out DINCAP, DIASM and DIAST,
            ' and is used only for the override below.
            DiasOffPeriodo = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
            DiasOffQuincena = .Item("DIASF").Total +
                              .Item("DIASO").Total +
                              .Item("DIASP").Total +
                              .Item("DIASR").Total +
                              .Item("DIASS").Total

            mCOL.Item("DVIG").Total = mTRAB.DiasTrabajados - DiasOffPeriodo

            If gPARAMS02.PagoVigencia = "NO" Then
               ' In "NO" mode, when Categoria starts with "Q" and those five absences total 15 or
               ' more days, DVIG is forced to 15 whatever the subtraction gave.
               If Mid(mPER.Categoria, 1, 1) = "Q" And DiasOffQuincena >= 15 Then
                  .Item("DVIG").Total = 15
               End If
            End If
            ' The clamp runs after the override, so a negative subtraction ends as 0 unless the
            ' override set 15.
            If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
         End With

      Catch ex As Exception
         ' The message reads the parameter rather than the local copy.
         MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Sets the seventh-day share SEPD from DNOM and DVIG. c_DNOM_DiasDeNomina reads SEPD.Total in
   ''' turn, so whichever of the two runs first sees the other's earlier value.
   ''' </summary>
   Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

      Dim SeptimoDiaNomian As Double
      Dim SeptimoDiaHaber As Double
      Dim Dias As Integer = 0

      Try
         Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
         Dim mPER As CLS_PERIODO = mPERIODO
         Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         If gPARAMS02.PagoVigencia = "NO" Then
            SeptimoDiaNomian = mCOL.Item("DNOM").Total / 6
         Else
            SeptimoDiaHaber = mCOL.Item("DVIG").Total / 6
         End If

         ' Cap1 holds DNOM/6 and Total holds DVIG/6, fractions included. For example, DNOM 12 and
         ' DVIG 9 give a Cap1 of 2 and a Total of 1.5.
         mCOL.Item("SEPD").Cap1 = mCOL.Item("DNOM").Total / 6
         mCOL.Item("SEPD").Total = mCOL.Item("DVIG").Total / 6

         ' A seven-day period gets no separate seventh-day share: both Cap1 and Total are zeroed.
         If mPER.Dias = 7 Then
            mCOL.Item("SEPD").Cap1 = 0
            mCOL.Item("SEPD").Total = 0
         End If

         ' In "NO" mode DAUS.Total is replaced here whatever c_DAUS_DiasAusentismos or
         ' c_DNOM_DiasDeNomina stored in it. Outside "NO" it is left as stored.
         If gPARAMS02.PagoVigencia = "NO" Then
            mCOL.Item("DAUS").Total =
                 mCOL.Item("DIASF").Total +
                 mCOL.Item("DINCAP").Total +
                 mCOL.Item("DIASM").Total +
                 mCOL.Item("DIAST").Total +
                 mCOL.Item("DIASO").Total +
                 mCOL.Item("DIASP").Total +
                 mCOL.Item("DIASR").Total +
                 mCOL.Item("DIASS").Total
         End If
      Catch ex As Exception
         MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
      End Try

   End Function

   ''' <summary>
   ''' Sets DAUS to a captured value, or otherwise to the worker's DiasAusentismo.
   ''' </summary>
   Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
         Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         ' A nonzero Cap1 counts as captured even when Capturado is False.
         If mCOL.Item("DAUS").Cap1 <> 0 Or mCOL.Item("DAUS").Capturado = True Then
            mCOL.Item("DAUS").Total = mCOL.Item("DAUS").Cap1
         Else
            mCOL.Item("DAUS").Total = mTRAB.DiasAusentismo
         End If

      Catch ex As Exception
         MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Counts the worker's absence rows of type 'PE' dated between the period's start and end, both
   ''' inclusive, into DPE.
   ''' </summary>
   Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

      Dim mTABLA As DataTable
      Dim DiasTotales As Integer
      Try

         Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
         Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim mPER As CLS_PERIODO = mPERIODO

         ' If GetAusentismos returns Nothing, DiasTotales stays 0 and DPE.Total is set to 0.
         mTABLA = mTRAB.GetAusentismos
         If mTABLA IsNot Nothing Then
            ' The # delimiters with MM/dd/yyyy form the DataTable expression syntax for date
            ' literals, unlike the quoted dd/MM/yyyy text used in the other filters.
            Dim sFILTRO As String =
               "(fecha_ausentismo>=#" & Format$(mPER.FechaInicial, "MM/dd/yyyy") & "#)" &
               " AND (fecha_ausentismo<=#" & Format$(mPER.FechaFinal, "MM/dd/yyyy") & "#)" &
               " AND (tipo_ausentismo IN ('PE'))"

            Dim mROW() As DataRow = mTABLA.Select(sFILTRO)

            DiasTotales = mROW.Length

         End If

         mCOL.Item("DPE").Total = DiasTotales

      Catch ex As Exception
         MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Overwrites DDESC.Total with the worker's DiasDescanso without checking capture. It shares
   ''' DDESC with c_DDESC_DiasDeDescanso, so the later call decides the value.
   ''' </summary>
   Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         mCOL.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

      Catch ex As Exception
         MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Same rule as DAUS: a nonzero or captured Cap1 wins; otherwise the worker's DiasIncapacidad is
   ''' used.
   ''' </summary>
   Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         If mCOL.Item("DINCAP").Cap1 <> 0 Or mCOL.Item("DINCAP").Capturado = True Then
            mCOL.Item("DINCAP").Total = mCOL.Item("DINCAP").Cap1
         Else
            mCOL.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
         End If

      Catch ex As Exception
         MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Builds the employer social-security provision: eight rate-times-base parts summed into PIMSP,
   ''' with two of them also stored in PROIV and PROCV.
   ''' </summary>
   Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim mTRABAJADOR_ As CLS_TRABAJADORc
         Dim EnfermedadNoProfesional, ExcedenteSBC3, EnfermedadNoProfesionalPatronal, InvalidezVidaPatronal As Double
         Dim InvalidezVidaFolioSaludPatronal, InvalidezVidaTotalPatronal, GuarderiaPrestacionesSocialesPatronal As Double

         Dim CesantiaVejezPatronal, InvalidezVidaTrabajadorPatronal, FactorIVST, InfonavitPatronal As Double
         Dim DiasAusentismo, DiasIncapacidad As Integer

         Dim PrimaRiesgoGlobalTrabajo As Double
         Dim PrimaRiesgoTrabajo As Double
         Dim RiesgoTrabajo As Double

         Dim mCOL As CLS_COLLECTION_CONCEPTOS
         Dim mPERIODO_ As CLS_PERIODO

         Dim SalarioMinimo, InvalidezVidaPatronalMontoMaximo, ExcedenteSBC3MontoMaximo As Double


         mPERIODO_ = mPERIODO
         mCOL = mCONCEPTOS
         mTRABAJADOR_ = mTRABAJADOR

         ' The two caps scale the minimum wage. For example, a SalarioMinimo of 100 gives 2500 for
         ' the 25-wage cap and 300 for the 3-wage threshold.
         SalarioMinimo = gPARAMS02.SalarioMinimoDf
         InvalidezVidaPatronalMontoMaximo = SalarioMinimo * CDbl(25)
         ExcedenteSBC3MontoMaximo = SalarioMinimo * CDbl(3)

         Dim mDiasMes As Integer = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
         ' mDias stays 0 throughout, so every "Dias + mDias" equals the period's Dias.
         Dim mDias As Integer = 0

         Dim aTABLAS() As DataRow
         ' Takes the newest rate row dated no later than now. Each rate is a percentage and is
         ' divided by 100 where it is applied. If no row exists, all rates stay 0 and PIMSP
         ' becomes 0.
         aTABLAS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
         If aTABLAS.Length > 0 Then
            With aTABLAS(0)
               ' These columns have no IsDBNull guard, so a DBNull makes CDbl throw and control
               ' jumps to the handler with PIMSP not written.
               EnfermedadNoProfesionalPatronal = CDbl(.Item("cfp"))
               ExcedenteSBC3 = CDbl(.Item("cpp"))
               InvalidezVidaPatronal = CDbl(.Item("pdp"))
               InvalidezVidaFolioSaludPatronal = CDbl(.Item("crpp"))
               InvalidezVidaTotalPatronal = CDbl(.Item("ivp"))
               InfonavitPatronal = CDbl(.Item("guard"))
               FactorIVST = CDbl(.Item("ivst"))

               RiesgoTrabajo = CDbl(IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0))
               EnfermedadNoProfesional = CDbl(IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0))
               PrimaRiesgoGlobalTrabajo = CDbl(IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0))

            End With
         End If

         ' DAUS is treated as including the incapacity days. For example, DAUS 3 with DINCAP 2
         ' gives 1 absence day and 2 incapacity days.
         DiasAusentismo = mCOL.Item("DAUS").Total - mCOL.Item("DINCAP").Total
         DiasIncapacidad = mCOL.Item("DINCAP").Total

         Dim mROW() As DataRow
         ' Uses the first matching row's RIESGO_TRABAJO; with no row the rate is 0 and that part
         ' of the provision is 0.
         mROW = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
         If mROW.Length > 0 Then
            With mROW(0)
               PrimaRiesgoTrabajo = CDbl(.Item("RIESGO_TRABAJO"))
            End With
         Else
            PrimaRiesgoTrabajo = 0
         End If


         ' The day base is the period's days minus incapacity. For example, 15 − 2 = 13, so this
         ' part is SalarioMinimo × 13 × rate/100.
         EnfermedadNoProfesionalPatronal = SalarioMinimo * CInt((mPERIODO.Dias + mDias) - DiasIncapacidad) * (EnfermedadNoProfesionalPatronal / 100)

         ' Charges only the part of SueldoIntegrado above three minimum wages. For example, with a
         ' SueldoIntegrado of 400 and a threshold of 300, the part is 100 × 13 × rate/100.
         If mTRABAJADOR_.SueldoIntegrado > ExcedenteSBC3MontoMaximo Then
            ExcedenteSBC3 = (mTRABAJADOR_.SueldoIntegrado - ExcedenteSBC3MontoMaximo) * CInt((mPERIODO.Dias + mDias) - DiasIncapacidad) * (ExcedenteSBC3 / 100)
         Else
            ExcedenteSBC3 = 0
         End If
         InvalidezVidaPatronal = mTRABAJADOR_.SueldoIntegrado * CInt((mPERIODO.Dias + mDias) - DiasIncapacidad) * (InvalidezVidaPatronal / 100)
         InvalidezVidaFolioSaludPatronal = mTRABAJADOR_.SueldoIntegrado * CInt((mPERIODO.Dias + mDias) - DiasIncapacidad) * (InvalidezVidaFolioSaludPatronal / 100)
         ' The day base removes both incapacity and absence days, 15 − 3 = 12 in the example, and
         ' the rate comes from the worker's employer-registry row.
         CesantiaVejezPatronal = mTRABAJADOR_.SueldoIntegrado * CInt((mPERIODO.Dias + mDias) - (DiasIncapacidad + DiasAusentismo)) * (PrimaRiesgoTrabajo / 100)


         ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
         'INVALIDEZ Y VIDA TRABAJADOR A CARGO PATRON SOBRE EL SBC             *
         ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
         If mTRABAJADOR_.SueldoIntegrado >= InvalidezVidaPatronalMontoMaximo Then
            ' At or above 25 minimum wages the base switches from SueldoIntegrado to SalarioMinimo
            ' × FactorIVST.
            InvalidezVidaTrabajadorPatronal = SalarioMinimo * FactorIVST * CInt(mPERIODO.Dias - (DiasIncapacidad + DiasAusentismo)) * (InvalidezVidaTotalPatronal / 100)
         Else
            InvalidezVidaTrabajadorPatronal = mTRABAJADOR_.SueldoIntegrado * CInt((mPERIODO.Dias + mDias) - (DiasIncapacidad + DiasAusentismo)) * (InvalidezVidaTotalPatronal / 100)
         End If
         '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' 


         GuarderiaPrestacionesSocialesPatronal = mTRABAJADOR_.SueldoIntegrado * CInt((mPERIODO.Dias + mDias) - (DiasIncapacidad + DiasAusentismo)) * (InfonavitPatronal / 100)


         ' Same 25-wage switch. The second amount here bases its days on DNOM + DPEND instead of
         ' the period's days.
         If mTRABAJADOR_.SueldoIntegrado >= InvalidezVidaPatronalMontoMaximo Then
            EnfermedadNoProfesional = SalarioMinimo * FactorIVST * CInt((mPERIODO.Dias + mDias) - (DiasIncapacidad + DiasAusentismo)) * (EnfermedadNoProfesional / 100)
            RiesgoTrabajo = SalarioMinimo * FactorIVST * (mCOL.Item("DNOM").Total + mCOL.Item("DPEND").Total + mDias) * (PrimaRiesgoGlobalTrabajo / 100)
         Else
            EnfermedadNoProfesional = mTRABAJADOR_.SueldoIntegrado * CInt((mPERIODO.Dias + mDias) - (DiasIncapacidad + DiasAusentismo)) * (EnfermedadNoProfesional / 100)
            RiesgoTrabajo = mTRABAJADOR_.SueldoIntegrado * (mCOL.Item("DNOM").Total + mCOL.Item("DPEND").Total + mDias) * (PrimaRiesgoGlobalTrabajo / 100)
         End If

         ' PROIV and PROCV each take one component, while PIMSP takes the sum of all eight.
         mCOL.Item("PROIV").Total = InvalidezVidaTrabajadorPatronal
         mCOL.Item("PROCV").Total = EnfermedadNoProfesional

         mCOL.Item("PIMSP").Total = EnfermedadNoProfesionalPatronal +
                                    ExcedenteSBC3 +
                                    InvalidezVidaPatronal +
                                    InvalidezVidaFolioSaludPatronal +
                                    CesantiaVejezPatronal +
                                    InvalidezVidaTrabajadorPatronal +
                                    GuarderiaPrestacionesSocialesPatronal +
                                    EnfermedadNoProfesional



      Catch ex As Exception
         MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
      End Try

   End Function


End Class
