' Computes the payroll amount of each earning or deduction concept for one worker in one period,
' with one method per concept code. Each method reads and writes the shared concept collection.
' When a concept was captured by hand, most methods take Cap1 as a day count times SueldoDiario,
' then fall back to Cap2 as a fixed amount, and finally to zero. Otherwise they derive the amount
' from a companion day-count concept. Several captured branches also write those companion totals
' back, so the order of calls matters. Each method ends by setting Exento and Gravado, and a
' failure is shown in a message box instead of being thrown.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_PROCEDIMIENTOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONPUBLICA
Imports CLS_CALCULO = LORVAVEX.ESPIRIT.CALCULO.CLS_CALCULO

Partial Public Class CLS_ZENROZO : Implements I_FORMULARIO

  Dim OPERACION As String
  ''' <summary>
  ''' Sets concept "01", the base salary. A captured Cap1 is a day count that also replaces the DNOM
  ''' total. For example, Cap1 15 with SueldoDiario 300 gives DNOM 15 and Total 4500. Because this
  ''' is a plain assignment and p_02_SeptimoDia adds to DNOM, this method has to run first for both
  ''' day counts to add up. The Function declares no return type and never assigns a result, so
  ''' callers get Nothing.
  ''' </summary>
  Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim iDIAS As Integer
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            ' In the captured case, Cap1 takes priority over Cap2. Cap2 is used only when Cap1 is
            ' zero, and it is used as an amount, not as days.
            If mCONCEPTOS.Item("01").Capturado Then
              If mCONCEPTOS.Item("01").Cap1 <> 0.0 Then
                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
              Else
                If mCONCEPTOS.Item("01").Cap2 <> 0.0 Then
                  mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                Else
                  mCONCEPTOS.Item("01").Total = 0.0
                End If
              End If
            Else
              ' Both branches copy the DVIG total into Cap1, so the days paid come from DVIG
              ' whatever PagoVigencia holds.
              If gPARAMS02.PagoVigencia = "NO" Then
                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
              Else
                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
              End If
              ' When the worker has a movement inside the period, the days are split between the
              ' current and the previous salary. DiasMovimiento days are paid at SueldoDiario and
              ' the rest of the DVIG days at SalarioAnterior.
              If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, .FechaFinal) Then
                Dim mDEVOLUCIONdTRAB As Double, mDEVOLUCIONaTRAB As Double
                iDIAS = 0
                ' One day is taken off the new-salary portion only when all five conditions hold.
                ' The period category must start with "Q", the period must be 16 days, the worker
                ' factor must be "C", PagoConfianza must be set and the period must close the
                ' month. And is not short-circuiting, so every operand is evaluated.
                If (Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And mPERIODO.IsMesFin = True) Then
                  iDIAS = 1
                End If
                ' For example, DVIG 15, DiasMovimiento 5, iDIAS 0, SueldoDiario 400 and
                ' SalarioAnterior 300 give 400*5 + 300*10 = 5000. With iDIAS 1, the split becomes
                ' 4 days at 400 and 11 days at 300.
                mDEVOLUCIONdTRAB = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - iDIAS)
                mDEVOLUCIONaTRAB = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - iDIAS))
                mCONCEPTOS.Item("01").Total = mDEVOLUCIONdTRAB + mDEVOLUCIONaTRAB
              Else
                ' With no movement, every vigencia day is paid at the current daily salary.
                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
              End If
            End If
            ' The base salary has no exempt part, so the whole Total is taxable.
            mCONCEPTOS.Item("01").Exento = 0.0
            mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
          End With
        End With
      End With
    Catch ex As Exception
      ' Any exception, such as a missing concept key, is reported and swallowed. Values already
      ' assigned before the failure stay in the collection.
      Call MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Sets concept "02", the seventh day. A captured Cap1 is a day count that is added to DNOM (set
  ''' earlier by p_01_Sueldo) and copied into the SEPD total. For example, Cap1 2 with SueldoDiario
  ''' 300 gives Total 600 and DNOM grows by 2.
  ''' </summary>
  Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
            mCONCEPTOS("DNOM").Total += .Cap1
            mCONCEPTOS("SEPD").Total = .Cap1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
        Else
          ' When not captured, the days come from SEPD. The Cap1 of SEPD is used when PagoVigencia
          ' is "NO", and its Total otherwise.
          If gPARAMS02.PagoVigencia = "NO" Then
            .Cap1 = mCONCEPTOS("SEPD").Cap1
          Else
            .Cap1 = mCONCEPTOS("SEPD").Total
          End If
          .Total = .Cap1 * mTRABAJADOR.SueldoDiario
        End If
        mCONCEPTOS("02").Exento = 0.0
        mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Sets concept "02A", a deduction for unjustified absences, kept as a negative amount. A
  ''' captured Cap1 is the day count and is stored as the DIASF total. Cap1 2 with SueldoDiario 300
  ''' gives Total -600.
  ''' </summary>
  Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02A")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DIASF").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
          ' Captured amounts are forced negative. A Cap2 entered as 500 becomes -500, and a Cap2
          ' of -500 stays as it is.
          If .Total > 0.0 Then .Total = .Total * -1
        Else
          ' When not captured, the DIASF day total drives both Cap1 and the negative Total. This
          ' is the reverse of the captured path, which writes DIASF.
          .Cap1 = mCONCEPTOS("DIASF").Total
          .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same negative-deduction pattern as 02A, for concept "02B" with its day count kept in DINCAP.
  ''' </summary>
  Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02B")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DINCAP").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
          ' Captured totals are made negative here as well, so a positive Cap2 still deducts.
          If .Total > 0.0 Then .Total = .Total * -1
        Else
          .Cap1 = mCONCEPTOS("DINCAP").Total
          .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02B_IncapEG : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same negative-deduction pattern as 02A, for concept "02C" with its days in DIASM.
  ''' </summary>
  Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02C")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DIASM").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
          If .Total > 0.0 Then .Total = .Total * -1
        Else
          .Cap1 = mCONCEPTOS("DIASM").Total
          .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same negative-deduction pattern as 02A, for concept "02D" with its days in DIAST.
  ''' </summary>
  Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02D")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DIAST").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
          If .Total > 0.0 Then .Total = .Total * -1
        Else
          .Cap1 = mCONCEPTOS("DIAST").Total
          .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02D_IncapRT : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same negative-deduction pattern as 02A, for concept "02E" with its days in DIASO.
  ''' </summary>
  Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02E")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DIASO").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
          If .Total > 0.0 Then .Total = .Total * -1
        Else
          .Cap1 = mCONCEPTOS("DIASO").Total
          .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same negative-deduction pattern as 02A, for concept "02F" with its days in DIASP.
  ''' </summary>
  Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02F")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DIASP").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
          If .Total > 0.0 Then .Total = .Total * -1
        Else
          .Cap1 = mCONCEPTOS("DIASP").Total
          .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept "02G" is negative when computed from days, with its day count in DIASR. Unlike 02A it
  ''' has a third fallback, Cap3, and does not force the sign of captured amounts. A Cap2 or Cap3
  ''' keeps the sign it was entered with.
  ''' </summary>
  Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02G")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DIASR").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              ' Cap3 is reached only when both Cap1 and Cap2 are zero, and it is taken as an
              ' amount.
              If .Cap3 <> 0.0 Then
                .Total = .Cap3
              Else
                .Total = 0.0
              End If
            End If
          End If
        Else
          .Cap1 = mCONCEPTOS("DIASR").Total
          .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02G_Retardos : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same as 02G, including the Cap3 fallback and the sign left as entered, for concept "02H" with
  ''' its days in DIASS.
  ''' </summary>
  Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02H")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DIASS").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              If .Cap3 <> 0.0 Then
                .Total = .Cap3
              Else
                .Total = 0.0
              End If
            End If
          End If
        Else
          .Cap1 = mCONCEPTOS("DIASS").Total
          .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02H_Suspendido : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept "02I" is a positive amount: Cap1 or DIASC days times SueldoDiario, with no sign
  ''' inversion.
  ''' </summary>
  Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02I")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DIASC").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
          ' Captured totals are forced positive, so a Cap2 of -800 becomes 800.
          If .Total < 0.0 Then .Total = .Total * -1
        Else
          .Cap1 = mCONCEPTOS("DIASC").Total
          .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept "02P" is positive and is computed from days held in DPXP. Unlike 02I, a captured
  ''' amount keeps whatever sign it was entered with.
  ''' </summary>
  Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS("02P")
        If .Capturado Then
          If .Cap1 <> 0.0 Then
            mCONCEPTOS("DPXP").Total = .Cap1
            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
          Else
            If .Cap2 <> 0.0 Then
              .Total = .Cap2
            Else
              .Total = 0.0
            End If
          End If
        Else
          .Cap1 = mCONCEPTOS("DPXP").Total
          .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
        End If
        .Exento = 0.0
        .Gravado = .Total - .Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Concept "03" takes a captured Cap1 directly as the amount, not as days. When not captured,
  ''' Total is left as it already stands in the collection.
  ''' </summary>
  Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("03").Capturado Then .Item("03").Total = .Item("03").Cap1
        .Item("03").Exento = 0.0
        .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept "04" is priced from a count of extra rooms. A captured Cap1 is multiplied by the
  ''' gPARAMS02.CuartosExtras rate, so 3 rooms at a rate of 150 give 450. Otherwise the count and
  ''' cost come from CLS_CALCULO.
  ''' </summary>
  Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim mDTROW As DataRow
    Dim mDatable As New DataTable
    Try
      With mCONCEPTOS
        With mTRABAJADOR
          With mPERIODO
            Dim mCUARTOS_EXTRAS As Double = 0.0
            Dim mTOTAL_CUARTOS As Integer = 0
            ' Total is zeroed first, so a non-captured worker whose lookup returns Nothing ends
            ' with 0.
            mCONCEPTOS.Item("04").Total = 0.0
            If mCONCEPTOS.Item("04").Capturado Then
              If mCONCEPTOS.Item("04").Cap1 <> 0.0 Then
                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
              Else
                If mCONCEPTOS.Item("04").Cap2 <> 0.0 Then
                  mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap2
                Else
                  mCONCEPTOS.Item("04").Total = 0.0
                End If
              End If
            Else
              ' The lookup is keyed by the trimmed company and worker codes, the period dates, the
              ' rate and the upper-cased form key. Only the first row of the returned table is
              ' read.
              mDatable = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
              If mDatable Is Nothing = False Then
                If mDatable.Rows.Count > 0 Then
                  mDTROW = mDatable.Rows(0)
                  ' A DBNull column is treated as 0. IIf evaluates both branches, which is
                  ' harmless here because both are plain values.
                  mCUARTOS_EXTRAS = IIf(IsDBNull(mDTROW("COSTO_TOTAL")) = False, mDTROW("COSTO_TOTAL"), 0)
                  mTOTAL_CUARTOS = IIf(IsDBNull(mDTROW("TOTAL_CUARTOS")) = False, mDTROW("TOTAL_CUARTOS"), 0)
                End If
                ' If the table has no rows, the local defaults of 0 are written, so Cap1 and Total
                ' become zero rather than keeping earlier values.
                mCONCEPTOS.Item("04").Cap1 = mTOTAL_CUARTOS
                mCONCEPTOS.Item("04").Total = mCUARTOS_EXTRAS
              End If
            End If
            mCONCEPTOS.Item("04").Exento = 0.0
            mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
          End With
        End With
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept "05" pays pending days at SueldoDiario. The days come from a captured DPEND, or from a
  ''' captured "05" amount, or from an automatic count. Both totals start at zero, so a captured
  ''' DPEND with Cap1 0 leaves them both at zero.
  ''' </summary>
  Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        .Item("DPEND").Total = 0.0
        .Item("05").Total = 0.0
        If .Item("DPEND").Capturado Then
          If .Item("DPEND").Cap1 <> 0.0 Then
            .Item("DPEND").Total = .Item("DPEND").Cap1
            .Item("05").Cap1 = .Item("DPEND").Total
            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
          End If
        Else
          ' A captured "05" uses Cap1 as the amount itself. It is only reached when DPEND was not
          ' captured.
          If .Item("05").Capturado Then
            If .Item("05").Cap1 <> 0.0 Then
              .Item("05").Total = .Item("05").Cap1
            End If
          Else
            ' The automatic count applies only when the worker had no perceptions last period and
            ' the last movement was "A" or "R", dated inside the previous period.
            If mTRABAJADOR.PercPeriodoAnt = 0.0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
              If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                ' Days run from the movement date to the current period start. A movement on the
                ' 10th with a period starting on the 16th gives 6 days, and 6 * 300 = 1800.
                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                ' A movement dated after the period start would give a negative difference, so it
                ' is clamped to zero days.
                If .Item("DPEND").Total < 0.0 Then .Item("DPEND").Total = 0.0
                .Item("05").Cap1 = .Item("DPEND").Total
                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
              End If
            End If
          End If
        End If
        .Item("05").Exento = 0.0
        .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept "06" takes a captured Cap1 as the amount. It is the only concept here whose whole
  ''' Total is exempt, so Gravado is always zero.
  ''' </summary>
  Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
        .Item("06").Exento = .Item("06").Total
        .Item("06").Gravado = 0.0
      End With
    Catch ex As Exception
      Call MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
    End Try
  End Function

End Class
