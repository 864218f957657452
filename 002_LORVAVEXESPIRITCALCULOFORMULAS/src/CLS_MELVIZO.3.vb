' Each routine fills one concept's Total in the shared mCONCEPTOS collection, either from captured
' values (Cap1, Cap2, Cap3) or from a formula using the worker, the period and the global
' parameters in gPARAMS02. It then splits that Total into Exento and Gravado and adds the amount
' into accumulator items such as PGR1, PGR2, PERC, EXEN or EX44. Because they add with +=, each
' routine should run once per calculation, or the accumulators count the concept twice. The
' formula routines read Totals of other concepts ("01", "02P", "05", "20", "14", "DVIG", "DVAC",
' "DPXP"), so those must be computed before them. Errors are caught and shown in a message box,
' not rethrown, so the calling code continues.
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_MELVIZO
  Implements I_FORMULARIO
#Region "PERCEPCIONES"
  ''' <summary>
  ''' The first non-zero of Cap1, Cap2 and Cap3 becomes Total. If all three are zero, Total keeps
  ''' whatever value it already held. Example: Cap1 = 0 and Cap2 = 500 give Total 500, add 500 to
  ''' PGR1, and set Gravado to 500.
  ''' </summary>
  Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("24").Cap1 <> 0 Then
          .Item("24").Total = .Item("24").Cap1
        ElseIf .Item("24").Cap2 <> 0 Then
          .Item("24").Total = .Item("24").Cap2
        ElseIf .Item("24").Cap3 <> 0 Then
          .Item("24").Total = .Item("24").Cap3
        End If

        ' PGR1 is a running sum shared by many routines, so this adds to it rather than assigning.
        .Item("PGR1").Total += .Item("24").Total

        ' The concept is treated as fully taxable, so Gravado always equals Total.
        .Item("24").Exento = 0
        .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
      End With
    Catch ex As Exception
      ' Steps that ran before the failure stay applied. For example, PGR1 may already hold this
      ' concept's amount when the message appears.
      MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' This uses the same capture order and fully taxable rule as p_24_LIDER_DE_SERVICIO_, applied to
  ''' concept "24A".
  ''' </summary>
  Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("24A").Cap1 <> 0 Then
          .Item("24A").Total = .Item("24A").Cap1
        ElseIf .Item("24A").Cap2 <> 0 Then
          .Item("24A").Total = .Item("24A").Cap2
        ElseIf .Item("24A").Cap3 <> 0 Then
          .Item("24A").Total = .Item("24A").Cap3
        End If

        .Item("PGR1").Total += .Item("24A").Total

        .Item("24A").Exento = 0
        .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' This uses the same first-non-zero capture rule for concept "27", added to PGR1 with no exempt
  ''' part.
  ''' </summary>
  Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("27").Cap1 <> 0 Then
          .Item("27").Total = .Item("27").Cap1
        ElseIf .Item("27").Cap2 <> 0 Then
          .Item("27").Total = .Item("27").Cap2
        ElseIf .Item("27").Cap3 <> 0 Then
          .Item("27").Total = .Item("27").Cap3
        End If

        .Item("PGR1").Total += .Item("27").Total

        .Item("27").Exento = 0
        .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' This uses the same first-non-zero capture rule for concept "29", added to PGR1 with no exempt
  ''' part.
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
  ''' Overridable, so a derived class can replace this rule.
  ''' </summary>
  Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      ' When captured, Cap1 is a count of days multiplied by SueldoDiario, and Cap2 is a direct
      ' amount. When nothing is captured, Cap1 is still read as days. Example: Cap1 = 15 and
      ' SueldoDiario = 200 give 3000.
      If mCONCEPTOS.Item("30").Capturado Then
        If mCONCEPTOS.Item("30").Cap1 <> 0 Then
          mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
        ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
          mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
        Else
          mCONCEPTOS.Item("30").Total = 0
        End If
      Else
        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
      End If

      ' The annual exempt limit is 30 times the zone minimum wage. The part already used, the
      ' annual accumulation of EX30, is subtracted from it.
      Dim wMONTO_EXCENTO_ As Double = gPARAMS02.SalarioMinimoZona * 30

      ' The two values are compared as text, so only an exact match of their string forms zeroes
      ' the remainder. Otherwise the accumulated amount is subtracted numerically.
      If CStr(wMONTO_EXCENTO_) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
        wMONTO_EXCENTO_ = 0
      Else
        wMONTO_EXCENTO_ -= mANUALES.Item("EX30").AcumuladoAnual
      End If

      ' A remainder of zero or less becomes 0.01. Example: limit 3000 and accumulated 3000 leave
      ' 0.01, so a 3000 total gets 0.01 exempt and 2999.99 taxable.
      wMONTO_EXCENTO_ = CDbl(IIf(wMONTO_EXCENTO_ <= 0, 0.01, wMONTO_EXCENTO_))

      ' Example: limit 3000 and accumulated 1000 leave 2000. A Total of 3000 then sets EX30 to
      ' 2000, adds 1000 to PGR2, and sets Gravado to 1000.
      If mCONCEPTOS.Item("30").Total > wMONTO_EXCENTO_ Then
        mCONCEPTOS.Item("EX30").Total = wMONTO_EXCENTO_

        mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

        mCONCEPTOS.Item("30").Exento = wMONTO_EXCENTO_
        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
      Else
        ' A Total within the remaining limit is fully exempt, so the addition to PGR2 below is
        ' zero.
        mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total

        mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

        mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
      End If
    Catch ex As Exception
      MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' The Total is taken from Cap1, Cap2 or Cap3 as in the simple routines. The exempt part is then
  ''' capped.
  ''' </summary>
  Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("31").Cap1 <> 0 Then
          .Item("31").Total = .Item("31").Cap1
        ElseIf .Item("31").Cap2 <> 0 Then
          .Item("31").Total = .Item("31").Cap2
        ElseIf .Item("31").Cap3 <> 0 Then
          .Item("31").Total = .Item("31").Cap3
        End If

        ' The cap is 15 times the minimum wage returned for this worker and period. Unlike p_30,
        ' it is not reduced by any annual accumulation. Example: minimum 100 gives a cap of 1500.
        Dim wMONTO_EXCENTO_ As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

        ' Example: with a 1500 cap, a Total of 2000 sets EX31 to 1500, adds 500 to PGR2, and
        ' leaves Gravado at 500.
        If .Item("31").Total > wMONTO_EXCENTO_ Then
          mCONCEPTOS.Item("EX31").Total = wMONTO_EXCENTO_

          mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)

          mCONCEPTOS.Item("31").Exento = wMONTO_EXCENTO_
          mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
        Else
          ' At or under the cap, the whole Total is exempt and PGR2 gains nothing.
          mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Total

          mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)

          mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
          mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' This uses the same first-non-zero capture rule for concept "31A", fully taxable, into PGR1.
  ''' </summary>
  Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("31A").Cap1 <> 0 Then
          .Item("31A").Total = .Item("31A").Cap1
        ElseIf .Item("31A").Cap2 <> 0 Then
          .Item("31A").Total = .Item("31A").Cap2
        ElseIf .Item("31A").Cap3 <> 0 Then
          .Item("31A").Total = .Item("31A").Cap3
        End If

        .Item("PGR1").Total += .Item("31A").Total

        .Item("31A").Exento = 0
        .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' This uses the same first-non-zero capture rule for concept "31B", fully taxable, into PGR1.
  ''' </summary>
  Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("31B").Cap1 <> 0 Then
          .Item("31B").Total = .Item("31B").Cap1
        ElseIf .Item("31B").Cap2 <> 0 Then
          .Item("31B").Total = .Item("31B").Cap2
        ElseIf .Item("31B").Cap3 <> 0 Then
          .Item("31B").Total = .Item("31B").Cap3
        End If

        .Item("PGR1").Total += .Item("31B").Total

        .Item("31B").Exento = 0
        .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
    End Try
  End Function

  Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Only Cap1 is read, and only when the concept is captured. Otherwise Total keeps its
        ' prior value, which is still added to PGR1.
        If .Item("31C").Capturado Then .Item("31C").Total = .Item("31C").Cap1
        .Item("PGR1").Total += .Item("31C").Total

        .Item("31C").Exento = 0
        .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
    End Try
  End Function

  Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' When captured, Cap1 is preferred, then Cap2, and Cap3 is ignored. With both zero, Total
        ' is reset to 0. When not captured, Total keeps its prior value.
        If mCONCEPTOS.Item("32B").Capturado Then
          If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
          ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
          Else
            mCONCEPTOS.Item("32B").Total = 0
          End If
        End If

        ' This concept feeds PGR2, not PGR1, and has no exempt part.
        .Item("PGR2").Total += .Item("32B").Total

        mCONCEPTOS.Item("32B").Exento = 0
        mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
    End Try
  End Function

  Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        With mTRABAJADOR
          With mPERIODO
            ' This builds a DataTable.Select filter over gdtFALTAS. It matches rows for this
            ' worker's Clave with fha194 between the period's cut dates, formatted dd/MM/yyyy, and
            ' tipo F or S.
            Dim wCOND As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
            Dim wROW() As DataRow
            wROW = gdtFALTAS.Select(wCOND)

            Dim wfNT As Double
            ' The number of matching rows; only whether it is zero matters below.
            wfNT = wROW.Length

            ' A captured value overrides the formula even when matching rows exist.
            If mCONCEPTOS.Item("40").Capturado Then
              If mCONCEPTOS.Item("40").Cap1 <> 0 Then
                mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap1
              ElseIf mCONCEPTOS.Item("40").Cap2 <> 0 Then
                mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap2
              ElseIf mCONCEPTOS.Item("40").Cap3 <> 0 Then
                mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap3
              End If
            Else
              ' Any single matching row cancels the bonus for the period.
              If wfNT >= 1 Then
                mCONCEPTOS.Item("40").Total = 0
              Else
                Dim wSAL As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' SA and SB workers use the Sc amount or the Sp rate. All others first check
                ' whether ClavePuesto starts with "01", then use the Cc amount or the Cp rate.
                ' Within each group the first non-zero parameter wins. If none applies, Total
                ' keeps its prior value.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                  If gPARAMS02.PremioPuntualidadSc <> 0 Then
                    mCONCEPTOS.Item("40").Total = gPARAMS02.PremioPuntualidadSc
                    ' A fixed parameter's amount is prorated by counted days over Dias, which
                    ' must be non-zero. Example: fixed 300, a 15-day period and 12 counted days
                    ' give 240.
                    mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("40").Total / .Dias) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                  ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                    ' Rate-based bonus: the sum of concepts 01, 02P, 05 and 20 times the rate.
                    ' Example: 3000 + 0 + 200 + 0 at rate 0.1 gives 320.
                    mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                  End If
                Else
                  If Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "01" Then
                    ' Workers whose position key starts with "01" get a fixed 8%. Example: a base
                    ' of 2500 gives 200.
                    mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * 0.08
                  ElseIf gPARAMS02.PremioPuntualidadCc <> 0 Then
                    mCONCEPTOS.Item("40").Total = gPARAMS02.PremioPuntualidadCc
                    ' The Cc fixed amount is prorated the same way as the Sc amount above.
                    mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("40").Total / .Dias) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                  ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                    mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                  End If
                End If
              End If
            End If

            ' Unlike the simple routines, this amount is added to both PGR1 and PERC.
            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40").Total
            mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("40").Total

            mCONCEPTOS.Item("40").Exento = 0
            mCONCEPTOS.Item("40").Gravado = mCONCEPTOS.Item("40").Total - mCONCEPTOS.Item("40").Exento
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
    End Try
  End Function

  Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        With mTRABAJADOR
          With mPERIODO
            ' This uses the same record filter as p_40_PREMIO_PUNTUALIDAD_. Any matching row
            ' zeroes the bonus unless the concept is captured.
            Dim wCOND As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
            Dim wROW() As DataRow
            wROW = gdtFALTAS.Select(wCOND)

            Dim wfNT As Double
            wfNT = wROW.Length

            If mCONCEPTOS.Item("41").Capturado Then
              If mCONCEPTOS.Item("41").Cap1 <> 0 Then
                mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap1
              ElseIf mCONCEPTOS.Item("41").Cap2 <> 0 Then
                mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap2
              ElseIf mCONCEPTOS.Item("41").Cap3 <> 0 Then
                mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap3
              End If
            Else
              If wfNT >= 1 Then
                mCONCEPTOS.Item("41").Total = 0
              Else
                Dim wSAL As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' The branch structure matches p_40, but fixed amounts are not prorated here.
                ' Proration happens afterwards in a single step.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                  If gPARAMS02.PremioAsistenciaSc <> 0 Then
                    mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaSc
                  ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                    mCONCEPTOS.Item("41").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                  End If
                Else
                  If Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "01" Then
                    mCONCEPTOS.Item("41").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * 0.08
                  ElseIf gPARAMS02.PremioAsistenciaCc <> 0 Then
                    mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaCc
                  ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                    mCONCEPTOS.Item("41").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                  End If
                End If

                ' The test looks at both fixed parameters, not at which branch set Total. So a
                ' rate-based Total is also prorated whenever Sc or Cc is non-zero. Dias must be
                ' non-zero.
                If gPARAMS02.PremioAsistenciaSc <> 0 _
                Or gPARAMS02.PremioAsistenciaCc <> 0 Then
                  mCONCEPTOS.Item("41").Total = (mCONCEPTOS.Item("41").Total / .Dias) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                End If
              End If
            End If

            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41").Total
            mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("41").Total

            mCONCEPTOS.Item("41").Exento = 0
            mCONCEPTOS.Item("41").Gravado = mCONCEPTOS.Item("41").Total - mCONCEPTOS.Item("41").Exento
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
    End Try
  End Function

  Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mPERIODO
        With mTRABAJADOR
          With mCONCEPTOS
            Dim wSAL As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            ' The cap is 30 days times 10 times the minimum wage times 0.13, halved. Example:
            ' minimum 100 gives 3900, then 1950.
            Dim wTOPE As Double = wSAL * 30 * 10 * 0.13
            wTOPE = wTOPE / 2

            Dim wDIAS As Integer = mPERIODO.Dias
            ' This is stored in a Double, so fractional day totals are kept.
            Dim wDVT As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total
            Dim wIMPORTE As Double
            Dim wP2, wP3 As Double
            Dim wPER As Double

            ' A captured amount (first non-zero Cap, else 0) is used as is, with no cap or rate.
            If .Item("42").Capturado Then
              If .Item("42").Cap1 <> 0 Then
                .Item("42").Total = .Item("42").Cap1
              ElseIf .Item("42").Cap2 <> 0 Then
                .Item("42").Total = .Item("42").Cap2
              ElseIf .Item("42").Cap3 <> 0 Then
                .Item("42").Total = .Item("42").Cap3
              Else
                .Item("42").Total = 0
              End If

              wIMPORTE = .Item("42").Total
            Else
              ' The contribution rate depends on the worker type: FondoAhorroSp for SA and SB,
              ' FondoAhorroCp otherwise.
              If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                wPER = gPARAMS02.FondoAhorroSp
              Else
                wPER = gPARAMS02.FondoAhorroCp
              End If

              ' A full-period estimate decides the method. Example: SueldoDiario 500, Dias 15 and
              ' rate 0.13 give 975, under a 1950 cap. So the actual totals of 01, 02P and 20 are
              ' multiplied by the rate.
              wIMPORTE = mTRABAJADOR.SueldoDiario * wDIAS * wPER

              If wIMPORTE <= wTOPE Then
                wIMPORTE = (.Item("01").Total + .Item("02P").Total + .Item("20").Total) * wPER
              Else
                ' Over the cap, a daily share of the cap is paid per counted day. Example: 1950 /
                ' 15 = 130, times 14 counted days, gives 1820.
                wIMPORTE = ((wTOPE / 15) * wDVT)
              End If

              ' Concept 05 is charged at the same rate. If that exceeds the cap, the cap per
              ' period day is applied to the days 05 represents, which is 05 divided by
              ' SueldoDiario. SueldoDiario and Dias must then be non-zero.
              If .Item("05").Total >= 0 Then
                wP2 = .Item("05").Total * wPER
                If wP2 > wTOPE Then
                  wP2 = (wTOPE / wDIAS) * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                End If
              End If

              ' Concept 14 is charged at the rate with no cap. wP2 and wP3 start at 0, so skipped
              ' branches add nothing.
              If .Item("14").Total <> 0 Then
                wP3 = .Item("14").Total * wPER
              End If

              wIMPORTE += wP2
              wIMPORTE += wP3
            End If

            ' The same amount is written to 42, 54A, 54 and EX42, so these stay equal after the
            ' call.
            .Item("42").Total = wIMPORTE

            .Item("54A").Total = wIMPORTE
            .Item("54").Total = wIMPORTE

            .Item("EX42").Total = wIMPORTE
            ' EXEN accumulates, and the whole amount is exempt, so Gravado is 0.
            .Item("EXEN").Total += .Item("EX42").Total

            .Item("42").Exento = wIMPORTE
            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
    End Try
  End Function

  Public Function p_42A_InteresesFondoAhorro( _
                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS.Item("42A")

        ' When captured, the first non-zero Cap is used, or 0 if all are zero. When not captured,
        ' Total keeps its prior value.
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

        ' Interest is fully exempt. It is added to EX44, not to a concept named after 42A.
        .Exento = .Total
        .Gravado = .Total - .Exento

        mCONCEPTOS.Item("EX44").Total += .Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
    End Try
  End Function
#End Region

End Class
