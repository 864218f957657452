' Payroll formula routines for one worker and period, working on a collection of concepts looked
' up by string keys and mostly reading and writing each concept's Total. The totalizers build
' PERC, DEDU and EXEN from the individual concepts. The net-pay and exempt-split methods then read
' those totals, so they must run after the totalizers or they will use whatever values were left
' from before. Settings such as exchange rate, subsidy factor and concept lists come from the
' shared gPARAMS02. Every method catches its own exceptions and shows them in a message box
' instead of rethrowing, so a failure leaves the concepts partly updated and the run continues.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONSTANTES

Partial Public Class CLS_GARREZO
  Implements I_FORMULARIO

#Region " TOTALIZADORES PERCEPCIONES Y DEDUCCIONES "
  Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      'No Graba Nomina
      mCONCEPTOS("PERC").Total = 0
      mCONCEPTOS("NOGR").Total = 0
      Dim mCONCEPTO As CLS_CONCEPTO
      For Each mCONCEPTO In mCONCEPTOS
        ' Only perceptions flagged Totaliza feed PERC, while NOGR takes perceptions of class
        ' AJUSTE whether or not they totalize. A perception with Total 500, Totaliza True and
        ' class AJUSTE therefore adds 500 to both.
        If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
          mCONCEPTOS("PERC").Total += mCONCEPTO.Total
        End If
        If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
          mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
        End If
      Next
    Catch ex As Exception
      ' Because the error is only shown, PERC and NOGR keep whatever partial sums were reached
      ' before the failure.
      MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
    End Try
  End Function
  Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' REDO is zeroed here but nothing in the loop adds to it, so after this method it stays 0
      ' unless another formula fills it later; CHEQ1 subtracts it.
      mCONCEPTOS("DEDU").Total = 0
      mCONCEPTOS("REDO").Total = 0
      Dim mCONCEPTO As CLS_CONCEPTO
      For Each mCONCEPTO In mCONCEPTOS
        ' Deductions are summed only when flagged Totaliza. The nonzero test does not change the
        ' result, because zero totals add nothing.
        If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True And mCONCEPTO.Total <> 0 Then
          mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
    End Try
  End Function
#End Region

#Region " FORMULAS PROPIAS DE LAS REGLAS "
  ''' <summary>
  ''' Applies only to TARJETA or CHEQUE payment, compared after trimming and uppercasing. For any
  ''' other payment type CHEQ keeps its previous value. Example: PERC 10000 and DEDU 2500 give CHEQ
  ''' 7500.
  ''' </summary>
  Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
         Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        With mCONCEPTOS
          .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
        End With
      End If
    Catch ex As Exception
      MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
    End Try
  End Function
  Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
         Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        With mCONCEPTOS
          ' Instead of DEDU, only concepts 51, 59, 65 and REDO are taken off. Example: PERC 10000,
          ' 51 = 800, 59 = 200, 65 = 0 and REDO = 0 give CHEQ1 9000.
          .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
        End With
      End If
    Catch ex As Exception
      MessageBox.Show("c_CHEQ1_ : " & ex.Message)
    End Try
  End Function
  Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' Cash payment puts the same PERC minus DEDU net into TOTA instead of CHEQ.
      If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
        With mCONCEPTOS
          .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
        End With
      End If
    Catch ex As Exception
      MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
    End Try
  End Function
  Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPER As CLS_PERIODO = mPERIODO
        ' Net pay is computed once and then routed to exactly one of TARJ, CHEQ or TOTA by payment
        ' type. All three are zeroed first, so an unrecognized type leaves all three at 0 rather
        ' than keeping stale amounts.
        Dim mValor As Double = .Item("PERC").Total - .Item("DEDU").Total
        .Item("CHEQ").Total = 0
        .Item("TOTA").Total = 0
        .Item("TARJ").Total = 0
        If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
          .Item("TARJ").Total = mValor
        ElseIf Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
          .Item("CHEQ").Total = mValor
        ElseIf Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
          .Item("TOTA").Total = mValor
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
    End Try
  End Function
  Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO
      ' EXEN is assigned once after the loop rather than reset and accumulated, so a failure
      ' mid-loop leaves the old EXEN untouched.
      Dim mValor As Double = 0
      For Each mCONCEPTO In mCONCEPTOS
        ' A perception's exempt part counts only when its Total is nonzero, but concept 49 always
        ' contributes its Exento, whatever its type or total.
        If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
          mValor += mCONCEPTO.Exento
        End If
      Next
      mCONCEPTOS("EXEN").Total = mValor
    Catch ex As Exception
      MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
    End Try

  End Function
  Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' FactorSubcidio is a percentage and is divided by 100. With 30 and EXEN 1000, EXDED
        ' becomes 300 and EXNDE 700. When the factor is 0, both keep their previous values.
        If Not gPARAMS02.FactorSubcidio = 0 Then
          Dim mFACTOR_SUBSIDIO As Double = gPARAMS02.FactorSubcidio / 100
          Dim mDEDUCIBLE As Double = .Item("EXEN").Total * mFACTOR_SUBSIDIO
          Dim mNoDeducible As Double = .Item("EXEN").Total - mDEDUCIBLE
          .Item("EXDED").Total = mDEDUCIBLE
          .Item("EXNDE").Total = mNoDeducible
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
    End Try
  End Function
  Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' The work is done by GENERA_PERCEPCION_GRAVADA_; this wrapper only adds the message-box
      ' error handling used by the other formulas.
      GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    Catch ex As Exception
      MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
    End Try
  End Function
  Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' Both accumulators are reset because the loop below adds into them.
      mConceptos("2%SN").Total = 0
      mConceptos("B2%N").Total = 0
      Dim mCONCEPTO As CLS_CONCEPTO
      For Each mCONCEPTO In mCONCEPTOS
        ' The trailing comma here pairs with the leading comma added below, so key 1 is searched
        ' as ",1," and does not match an entry 11.
        Dim mClave As String = mCONCEPTO.Clave.Trim & ","
        ' The key and Conceptos2pSn, its blanks dropped, are wrapped in commas, so only a whole
        ' entry matches.
        If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & mClave) And mCONCEPTO.TipoConcepto.Trim = "P" And _
           mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
          ' The rate parameter is multiplied as given, with no division by 100, so it is expected
          ' as a fraction: Total 1000 with 0.02 adds 20 to 2%SN and 1000 to the base B2%N. InStr's
          ' position is combined by bitwise And with the Boolean tests (True = -1), so the
          ' position stays nonzero only when every other test holds.
          mConceptos("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
          mConceptos("B2%N").Total += mCONCEPTO.Total
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
    End Try
  End Function
  Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' Day counts are copied from the worker into concepts so they appear as results, and the
      ' net-pay concept for the worker's payment type is forced to 0.
      mConceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
      mConceptos("DVAC").Total = mTRABAJADOR.DiasVacaciones
      mConceptos("DAUS").Total = mTRABAJADOR.DiasAusentismo
      If Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or _
         Microsoft.VisualBasic.UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        mConceptos("CHEQ").Total = 0
      Else
        ' Any payment type other than TARJETA or CHEQUE, including an empty one, zeroes TOTA.
        mConceptos("TOTA").Total = 0
      End If
    Catch ex As Exception
      MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
    End Try
  End Function
  Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mPERIODO
          With mCONCEPTOS
            Dim mDiasMes As Integer = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            Dim mParcial As Double
            Dim mTarjeta As Double = mCONCEPTOS.Item("50").Total
            ' Runs only when 01A was captured. Cap1 is converted with TipoCambio and Cap2 or Cap3 is
            ' taken as is. Example: Cap1 100 × TipoCambio 20 =
            ' 2000, half 1000, 65A 200 gives 61 = 800; with CHEQ 300, 50 = 500.
            If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
              If .Item("01A").Cap1 <> 0 Then
                mConceptos("01A").Total = mConceptos("01A").Cap1 * gPARAMS02.TipoCambio
                mParcial = mConceptos("01A").Total / 2
              ElseIf .Item("01A").Cap2 <> 0 Then
                mConceptos("01A").Total = mConceptos("01A").Cap2
                mParcial = mConceptos("01A").Total / 2
              ElseIf .Item("01A").Cap3 <> 0 Then
                mConceptos("01A").Total = mConceptos("01A").Cap3
                mParcial = mConceptos("01A").Total / 2
              End If
              ' Concept 61 uses its own capture first. Only when none is captured is it derived as
              ' half of 01A less 65A. It is then stored as Cap1, marked captured and recorded as
              ' an incidence for the worker, so a later run takes the Cap1 branch with the same
              ' amount.
              If .Item("61").Cap1 <> 0 Then
                mConceptos("61").Total = mConceptos("61").Cap1
              ElseIf .Item("61").Cap2 <> 0 Then
                mConceptos("61").Total = mConceptos("61").Cap2
              ElseIf .Item("61").Cap3 <> 0 Then
                mConceptos("61").Total = mConceptos("61").Cap3
              Else
                mConceptos("61").Total = mParcial - mConceptos("65A").Total
                mConceptos("61").Cap1 = mConceptos("61").Total
                mConceptos("61").Capturado = True
                mConceptos("61").InsertIncidencia(mTRABAJADOR.Clave)
              End If
              ' A Cap1 on concept 50 is reduced by CHEQ, but Cap2 or Cap3 is taken as is. When
              ' nothing is captured, 61's total is stored as 50's Cap1. A rerun then goes through
              ' the first branch and yields the same Total as long as CHEQ is unchanged.
              If .Item("50").Cap1 <> 0 Then
                mConceptos("50").Total = mConceptos("50").Cap1 - mConceptos("CHEQ").Total
                mConceptos("50").Capturado = True
                mConceptos("50").InsertIncidencia(mTRABAJADOR.Clave)
              ElseIf .Item("50").Cap2 <> 0 Then
                mConceptos("50").Total = mConceptos("50").Cap2
              ElseIf .Item("50").Cap3 <> 0 Then
                mConceptos("50").Total = mConceptos("50").Cap3
              Else
                mConceptos("50").Cap1 = mConceptos("61").Total
                mConceptos("50").Total = mConceptos("50").Cap1 - mConceptos("CHEQ").Total
                mConceptos("50").Capturado = True
                mConceptos("50").InsertIncidencia(mTRABAJADOR.Clave)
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
#End Region

#Region " FORMULAS FIJAS DE CALCULO "

  Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal Operacion As String)
    Dim mCONCEPTO As CLS_CONCEPTO
    Try
      For Each mCONCEPTO In mCONCEPTOS
        ' Only perceptions whose Total is still 0 are touched, so totals already set by earlier
        ' formulas are kept. A captured perception takes the first nonzero of Cap1, Cap2, Cap3,
        ' while an uncaptured one stays 0.
        If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And _
           mCONCEPTO.Total = 0 Then
          If mCONCEPTO.Capturado Then
            If mCONCEPTO.Cap1 <> 0 Then
              mCONCEPTO.Total = mCONCEPTO.Cap1
            ElseIf mCONCEPTO.Cap2 <> 0 Then
              mCONCEPTO.Total = mCONCEPTO.Cap2
            ElseIf mCONCEPTO.Cap3 <> 0 Then
              mCONCEPTO.Total = mCONCEPTO.Cap3
            Else
              mCONCEPTO.Total = 0
            End If
          End If
          mCONCEPTO.Exento = 0
          ' Exento is cleared and the whole Total counts as taxable only for class NORMAL. Any
          ' other class gets Gravado 0.
          mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon.Trim = "NORMAL", mCONCEPTO.Total, 0)
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
    End Try
  End Sub
  Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' The taxable part, Total minus Exento, is added to PGR1, PGR2 or PGR3 for rules 80, 86 or
      ' 79, and other values are ignored. Because it adds rather than assigns, calling it twice
      ' for one concept counts that concept twice.
      Select Case mCONCEPTO.Reglamento
        Case 80
          mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
        Case 86
          mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
        Case 79
          mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
      End Select
    Catch ex As Exception
      MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
    End Try
  End Sub
  Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                           ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
    Dim mCONCEPTO As CLS_CONCEPTO
    Try
      For Each mCONCEPTO In mCONCEPTOS
        ' Unlike the perception routine, every deduction is processed whatever its current Total.
        ' A captured one is overwritten by its first nonzero Cap value, or by 0 if none is set. An
        ' uncaptured one changes only when AplicaSaldos is on and it carries a balance.
        If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
          If mCONCEPTO.Capturado Then
            If mCONCEPTO.Cap1 <> 0 Then
              mCONCEPTO.Total = mCONCEPTO.Cap1
            ElseIf mCONCEPTO.Cap2 <> 0 Then
              mCONCEPTO.Total = mCONCEPTO.Cap2
            ElseIf mCONCEPTO.Cap3 <> 0 Then
              mCONCEPTO.Total = mCONCEPTO.Cap3
            Else
              mCONCEPTO.Total = 0
            End If
          Else
            If AplicaSaldos Then
              If mCONCEPTO.IsManejaSaldo Then
                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
              End If
            End If
          End If
          ' Deductions always end with Exento and Gravado at 0.
          mCONCEPTO.Exento = 0
          mCONCEPTO.Gravado = 0
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
    End Try
  End Sub
  Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
    Dim Mes As Integer = FechaIngreso.Month
    Dim Dia As Integer = FechaIngreso.Day
    Dim Ingremento As String
    ' A 29 February entry date becomes 28 February in years without that day, so the built date
    ' always exists.
    If Mes = 2 And Dia = 29 Then
      If Not Date.IsLeapYear(Date.Now.Year) Then
        Ingremento = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
      Else
        Ingremento = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
      End If
    Else
      Ingremento = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
    End If
    ' Convert.ToDateTime reads the text with the current culture, so this day/month/year string
    ' gives the intended date only under a culture that puts the day first.
    Dim FechaIngrementada As Date = Convert.ToDateTime(Ingremento)
    ' Now carries the time of day while the built date is at midnight, so on the anniversary
    ' itself this is 0 and this year's date is returned.
    Dim DiasIngrementos As Integer = DateDiff(DateInterval.Day, FechaIngrementada, Date.Now)
    ' If this year's anniversary has not come yet, the previous year is used instead. Example:
    ' entry 15/3/2010, checked on 1/2/2024, gives 15/3/2024, which is in the future, so 15/3/2023
    ' is returned.
    If DiasIngrementos >= 0 Then
      Return FechaIngrementada
    Else
      If Mes = 2 And Dia = 29 Then
        If Not Date.IsLeapYear(Date.Now.Year - 1) Then
          ' Subtraction binds tighter than &, so Year - 1 is computed before it is joined into the
          ' text.
          Ingremento = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year - 1
        Else
          Ingremento = Dia & "/" & Mes & "/" & Date.Now.Year - 1
        End If
      Else
        Ingremento = Dia & "/" & Mes & "/" & Date.Now.Year - 1
      End If
    End If
    Return Convert.ToDateTime(Ingremento)
  End Function
#End Region

End Class
