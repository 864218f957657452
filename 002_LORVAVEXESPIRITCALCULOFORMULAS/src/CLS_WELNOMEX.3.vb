' Calculates individual payroll concepts for one worker and one period by reading and writing
' entries of a concept collection keyed by code strings. Each method sets a concept's Total,
' either from captured values (Cap1 to Cap3) or from a formula, and then splits it into Exento and
' Gravado. Most methods also add the taxable part to a shared accumulator (PGR1, PGR2 or PGR3),
' and some add the exempt part to EXEN. Exemption limits are multiples of GetSalarioMinimo_, and
' for the 21 and 30 methods the limit is reduced by what the annual collection has already
' exempted. Several formulas read concepts such as 01, 02, DVIG, DVAC and DPEND, so those must be
' computed first, and because the accumulators only ever grow, each method should run once per
' calculation. Errors are caught and shown in a message box, and no method assigns a return value,
' so callers always receive Nothing.
Partial Public Class CLS_WELNOMEX : Implements I_FORMULARIO
  ''' <summary>
  ''' Fills concept 21 and splits it against an exemption of 15 minimum wages, taking the year's
  ''' prior exemptions into account when mCONCEPTOSANUALES is given; the taxable excess goes to PGR1
  ''' and the exempt amount to EXEN.
  ''' </summary>
  Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Gratificación
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConceptosAnuales As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
    Dim Limite, GravadoEx As Double
    Dim MiPeriodo As CLS_PERIODO
    Dim MiTrabajador As CLS_TRABAJADORc
    Try
      MiConceptos = mCONCEPTOS
      MiTrabajador = mTRABAJADOR
      MiPeriodo = mPERIODO
      MiConceptosAnuales = mCONCEPTOSANUALES
      ' The exemption ceiling is 15 times the worker's minimum wage; if GetSalarioMinimo_ returns
      ' 200, Limite is 3000.
      Limite = GetSalarioMinimo_(MiTrabajador, MiPeriodo) * 15
      ' When the concept was not captured, Total keeps whatever value it already had and only the
      ' split below is applied.
      If MiConceptos("21").Capturado = True Then 'Si el concepto fue capturado en nomina 
        ' The days-times-percentage formula is used only when both Cap1 and Cap2 are nonzero;
        ' otherwise Cap3 is used, and if Cap3 is also zero the Total stays unchanged.
        If MiConceptos("21").Cap1 <> 0 AndAlso MiConceptos("21").Cap2 <> 0 Then  'Dias por el sueldo diario
          ' Cap2 is treated as a percentage: 6 days, a daily salary of 500 and Cap2 of 25 give 6 *
          ' 500 * 0.25 = 750.
          MiConceptos("21").Total = MiConceptos("21").Cap1 * MiTrabajador.SueldoDiario * (MiConceptos("21").Cap2 / 100)
        ElseIf MiConceptos("21").Cap3 <> 0 Then  'El total capturado
          MiConceptos("21").Total = MiConceptos("21").Cap3
        End If
      End If
      'Revisa si se cubre el exento con lo del año.
      If MiConceptosAnuales IsNot Nothing Then 'si se esta calculado otros periodos.
        ' The annual EX21 entry holds the exemption already granted earlier in the year; a missing
        ' key here throws and ends in the catch.
        MiConcepto = MiConceptosAnuales("EX21")
        ' At the first period of the year no prior exemption is counted, so the whole limit is
        ' available.
        If MiPeriodo.IsAnioInicio Then
          GravadoEx = Limite
        Else
          ' Remaining exemption for the year, for example 3000 - 2200 = 800; it is floored at zero
          ' on the next line, so an exceeded ceiling never produces a negative exemption.
          GravadoEx = Limite - MiConcepto.AcumuladoAnual
        End If
        If GravadoEx < 0 Then GravadoEx = 0
        ' The comparison is strict, so a Total equal to the remaining exemption takes the else
        ' branch, which adds zero to PGR1 and gives the same split.
        If GravadoEx > MiConceptos("21").Total Then
          ' 100% exento, nada que gravar
          MiConceptos("EX21").Total = MiConceptos("21").Total
          MiConceptos("21").Exento = MiConceptos("21").Total
          MiConceptos("21").Gravado = MiConceptos("21").Total - MiConceptos("21").Exento
        Else
          ' Solo tiene exento, asi que gravar lo que toca
          MiConceptos("EX21").Total = GravadoEx 'el total de exento asignado a la gratificacion (21).
          ' With 800 of exemption left and a Total of 1000, EX21 becomes 800, PGR1 grows by 200,
          ' Exento is 800 and Gravado is 200.
          MiConcepto = MiConceptos("PGR1")
          MiConcepto.Total += MiConceptos("21").Total - GravadoEx    'Monto Gravado 
          MiConceptos("21").Exento = GravadoEx
          MiConceptos("21").Gravado = MiConceptos("21").Total - MiConceptos("21").Exento
        End If
      Else
        ' Without annual data the full limit is applied to this period alone; the second test
        ' keeps zero or negative totals on the all-exempt path.
        If MiConceptos("21").Total > Limite And MiConceptos("21").Total > 0 Then
          ' No ha calculado otros periodos
          MiConceptos("EX21").Total = Limite
          MiConcepto = MiConceptos("PGR1")
          MiConcepto.Total += MiConceptos("21").Total - Limite
          MiConceptos("21").Exento = Limite
          MiConceptos("21").Gravado = MiConceptos("21").Total - MiConceptos("21").Exento
        Else
          ' Todo es exento
          MiConceptos("EX21").Total = MiConceptos("21").Total
          MiConceptos("21").Exento = MiConceptos("21").Total
          MiConceptos("21").Gravado = MiConceptos("21").Total - MiConceptos("21").Exento
        End If
      End If
      ' The exempt amount for 21 is added to the running EXEN total on every path, so calling this
      ' method twice for the same run counts it twice.
      MiConcepto = MiConceptos("EXEN")
      MiConcepto.Total += MiConceptos("EX21").Total
    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same capture rules as concept 21, but the whole Total is taxable and added to PGR1, with no
  ''' exemption limit.
  ''' </summary>
  Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Prima Vacacional (21A)
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
    Dim MiPeriodo As CLS_PERIODO
    Dim MiTrabajador As CLS_TRABAJADORc
    Try
      MiConceptos = mCONCEPTOS
      MiTrabajador = mTRABAJADOR
      MiPeriodo = mPERIODO
      If MiConceptos("21A").Capturado = True Then 'Si el concepto fue capturado en nomina 
        If MiConceptos("21A").Cap1 <> 0 AndAlso MiConceptos("21A").Cap2 <> 0 Then  'Dias por el sueldo diario
          MiConceptos("21A").Total = MiConceptos("21A").Cap1 * MiTrabajador.SueldoDiario * (MiConceptos("21A").Cap2 / 100)
        ElseIf MiConceptos("21A").Cap3 <> 0 Then  'El total capturado
          MiConceptos("21A").Total = MiConceptos("21A").Cap3
        End If
      End If
      ' PGR1 is a running accumulator shared with the other concept methods; this adds the full
      ' Total of 21A.
      MiConcepto = MiConceptos("PGR1")
      MiConcepto.Total += MiConceptos("21A").Total
      MiConceptos("21A").Exento = 0
      MiConceptos("21A").Gravado = MiConceptos("21A").Total - MiConceptos("21A").Exento
    Catch ex As Exception
      MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the Total, whether or not Capturado is set;
  ''' if all three are zero the existing Total is kept. The full amount is taxable and is added to
  ''' PGR1.
  ''' </summary>
  Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Premio de Productividad (22)
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
    Try
      MiConceptos = mCONCEPTOS
      If MiConceptos("22").Cap1 <> 0 Then  'Recuperar Parcial
        MiConceptos("22").Total = MiConceptos("22").Cap1
      ElseIf MiConceptos("22").Cap2 <> 0 Then  'Su sueldo diario por los dias en el periodo
        MiConceptos("22").Total = MiConceptos("22").Cap2
      ElseIf MiConceptos("22").Cap3 <> 0 Then  ' El total capturado a pagar
        MiConceptos("22").Total = MiConceptos("22").Cap3
      End If
      ' Nothing is exempt, so Gravado ends up equal to Total.
      MiConcepto = MiConceptos("PGR1")
      MiConcepto.Total += MiConceptos("22").Total
      MiConceptos("22").Exento = 0
      MiConceptos("22").Gravado = MiConceptos("22").Total - MiConceptos("22").Exento
    Catch ex As Exception
      MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Takes Cap1 as the Total when nonzero, otherwise prorates Cap2 as a 30-day amount over the DVIG
  ''' plus DVAC days; the result is fully taxable and added to PGR1.
  ''' </summary>
  Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Compensacion Fija, Sumar los variables.No muestra dias
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
    Try
      MiConceptos = mCONCEPTOS
      If MiConceptos("23").Cap1 <> 0 Then 'Recuperar Parcial
        MiConceptos("23").Total = MiConceptos("23").Cap1
      ElseIf MiConceptos("23").Cap2 <> 0 Then 'Cap2, trabajador de proyecto
        ' DVIG and DVAC must already hold their day counts: Cap2 of 9000 with 14 plus 1 days gives
        ' 9000 / 30 * 15 = 4500.
        MiConceptos("23").Total = MiConceptos("23").Cap2 / 30 * (MiConceptos("DVIG").Total + MiConceptos("DVAC").Total)
      End If
      MiConcepto = MiConceptos("PGR1")
      MiConcepto.Total += MiConceptos("23").Total
      MiConceptos("23").Exento = 0
      MiConceptos("23").Gravado = MiConceptos("23").Total - MiConceptos("23").Exento
    Catch ex As Exception
      MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Uses the same first-nonzero capture rule as concept 22 and adds the whole Total of 24 to PGR1
  ''' as taxable.
  ''' </summary>
  Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'lider de servicio (24)
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
    Try
      MiConceptos = mCONCEPTOS
      If MiConceptos("24").Cap1 <> 0 Then  'Recuperar Parcial
        MiConceptos("24").Total = MiConceptos("24").Cap1
      ElseIf MiConceptos("24").Cap2 <> 0 Then  'Su sueldo diario por los dias en el periodo
        MiConceptos("24").Total = MiConceptos("24").Cap2
      ElseIf MiConceptos("24").Cap3 <> 0 Then  'El total capturado a pagar
        MiConceptos("24").Total = MiConceptos("24").Cap3
      End If
      MiConcepto = MiConceptos("PGR1")
      MiConcepto.Total += MiConceptos("24").Total
      MiConceptos("24").Exento = 0
      MiConceptos("24").Gravado = MiConceptos("24").Total - MiConceptos("24").Exento
    Catch ex As Exception
      MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Uses the same first-nonzero capture rule for 24A, with no exemption, and adds the Total to
  ''' PGR1.
  ''' </summary>
  Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'lider de calidad (24A)
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
    Try
      MiConceptos = mCONCEPTOS
      If MiConceptos("24A").Cap1 <> 0 Then  'Recuperar Parcial
        MiConceptos("24A").Total = MiConceptos("24A").Cap1
      ElseIf MiConceptos("24A").Cap2 <> 0 Then  'Su sueldo diario por los dias en el periodo
        MiConceptos("24A").Total = MiConceptos("24A").Cap2
      ElseIf MiConceptos("24A").Cap3 <> 0 Then  'El total capturado a pagar
        MiConceptos("24A").Total = MiConceptos("24A").Cap3
      End If
      MiConcepto = MiConceptos("PGR1")
      MiConcepto.Total += MiConceptos("24A").Total
      MiConceptos("24A").Exento = 0
      MiConceptos("24A").Gravado = MiConceptos("24A").Total - MiConceptos("24A").Exento
    Catch ex As Exception
      MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Uses the same first-nonzero capture rule for 27, with no exemption, and adds the Total to
  ''' PGR1.
  ''' </summary>
  Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'ayuda de renta
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
    Try
      MiConceptos = mCONCEPTOS
      If MiConceptos("27").Cap1 <> 0 Then  'Recuperar Parcial
        MiConceptos("27").Total = MiConceptos("27").Cap1
      ElseIf MiConceptos("27").Cap2 <> 0 Then  'Su sueldo diario por los dias en el periodo
        MiConceptos("27").Total = MiConceptos("27").Cap2
      ElseIf MiConceptos("27").Cap3 <> 0 Then  'El total capturado a pagar
        MiConceptos("27").Total = MiConceptos("27").Cap3
      End If
      MiConcepto = MiConceptos("PGR1")
      MiConcepto.Total += MiConceptos("27").Total
      MiConceptos("27").Exento = 0
      MiConceptos("27").Gravado = MiConceptos("27").Total - MiConceptos("27").Exento
    Catch ex As Exception
      MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Uses the same first-nonzero capture rule for 29, with no exemption, and adds the Total to
  ''' PGR1.
  ''' </summary>
  Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Otras percepciones (29)
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
    Try
      MiConceptos = mCONCEPTOS
      If MiConceptos("29").Cap1 <> 0 Then  'Recuperar Parcial
        MiConceptos("29").Total = MiConceptos("29").Cap1
      ElseIf MiConceptos("29").Cap2 <> 0 Then  'Su sueldo diario por los dias en el periodo
        MiConceptos("29").Total = MiConceptos("29").Cap2
      ElseIf MiConceptos("29").Cap3 <> 0 Then  'El total capturado a pagar
        MiConceptos("29").Total = MiConceptos("29").Cap3
      End If
      MiConcepto = MiConceptos("PGR1")
      MiConcepto.Total += MiConceptos("29").Total
      MiConceptos("29").Exento = 0
      MiConceptos("29").Gravado = MiConceptos("29").Total - MiConceptos("29").Exento
    Catch ex As Exception
      MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
    End Try
  End Function
    ''' <summary>
    ''' Computes concept 30 from days times the daily salary or from a captured amount, and splits
    ''' it against an annual exemption of 30 minimum wages less what EX30 has already accumulated in
    ''' mANUALES; the taxable part goes to PGR2. Being Overridable, derived classes can replace this
    ''' rule.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim MiConcepto As CLS_CONCEPTO
        Dim LimiteExento As Double
        Try
            ' When captured, Cap1 is a number of days paid at SueldoDiario, Cap2 is a fixed
            ' amount, and with both zero the Total is reset to 0.
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then 'Recuperar Parcial, tiene dias
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as days, so a zero Cap1 yields a zero
                ' Total.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' mANUALES is dereferenced without a check, so a missing annual collection throws and
            ' ends in the catch.
            LimiteExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            LimiteExento -= mANUALES("EX30").AcumuladoAnual
            ' IIf returns Object, so the result is converted back to Double; a negative remainder
            ' (the year's exemption already used up) becomes 0 and makes the whole Total taxable.
            LimiteExento = IIf(LimiteExento < 0, 0, LimiteExento)

            ' With a limit of 6000 and a Total of 8000, EX30 is 6000, PGR2 grows by 2000, and
            ' Gravado is 2000.
            If mCONCEPTOS("30").Total > LimiteExento Then
                mCONCEPTOS("EX30").Total = LimiteExento
                MiConcepto = mCONCEPTOS("PGR2")
                MiConcepto.Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = LimiteExento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                MiConcepto = mCONCEPTOS("PGR2")
                MiConcepto.Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills concept 31 from the first nonzero captured value and splits it against a per-period
    ''' exemption of 15 minimum wages, with no annual accumulation; the excess goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Pago de PTU
        Dim MiConcepto As CLS_CONCEPTO
        Dim MiPeriodo As CLS_PERIODO
        Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Limite As Double
        Dim MiTrabajador As CLS_TRABAJADORc
        Try
            MiTrabajador = mTRABAJADOR
            MiPeriodo = mPERIODO
            MiConceptos = mCONCEPTOS
            If MiConceptos("31").Capturado = True Then 'si el concepto fue capturado en nomina 
                If MiConceptos("31").Cap1 <> 0 Then 'Su sueldo mensual completo sin justificar dias
                    MiConceptos("31").Total = MiConceptos("31").Cap1
                ElseIf MiConceptos("31").Cap2 <> 0 Then 'Sueldo por dias
                    MiConceptos("31").Total = MiConceptos("31").Cap2
                ElseIf MiConceptos("31").Cap3 <> 0 Then 'El total capturado
                    MiConceptos("31").Total = MiConceptos("31").Cap3
                Else
                    MiConceptos("31").Total = 0  ' No renumeracion, no se capturo
                End If
            End If
            ' Unlike the 21 and 30 methods, this limit is not reduced by amounts exempted earlier
            ' in the year.
            Limite = GetSalarioMinimo_(MiTrabajador, MiPeriodo) * 15
            ' When the Total is at or under the limit, the else branch adds zero to PGR3, so PGR3
            ' grows only by the excess over Limite.
            If MiConceptos("31").Total > Limite Then
                MiConceptos("EX31").Total = Limite
                MiConcepto = MiConceptos("PGR3")
                MiConcepto.Total += MiConceptos("31").Total - MiConceptos("EX31").Total
                MiConceptos("31").Exento = Limite
                MiConceptos("31").Gravado = MiConceptos("31").Total - MiConceptos("31").Exento
            Else
                MiConceptos("EX31").Total = MiConceptos("31").Total
                MiConcepto = MiConceptos("PGR3")
                MiConcepto.Total += MiConceptos("31").Total - MiConceptos("EX31").Total
                MiConceptos("31").Exento = MiConceptos("31").Total
                MiConceptos("31").Gravado = MiConceptos("31").Total - MiConceptos("31").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero capture rule for 31A, with no exemption, and adds the Total to
    ''' PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Compensacion PTU (31A)
        Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
        Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
        Try
            MiConceptos = mCONCEPTOS
            If MiConceptos("31A").Cap1 <> 0 Then  'Recuperar Parcial
                MiConceptos("31A").Total = MiConceptos("31A").Cap1
            ElseIf MiConceptos("31A").Cap2 <> 0 Then  'Su sueldo diario por los dias en el periodo
                MiConceptos("31A").Total = MiConceptos("31A").Cap2
            ElseIf MiConceptos("31A").Cap3 <> 0 Then  'El total capturado a pagar
                MiConceptos("31A").Total = MiConceptos("31A").Cap3
            End If
            MiConcepto = MiConceptos("PGR1")
            MiConcepto.Total += MiConceptos("31A").Total
            MiConceptos("31A").Exento = 0
            MiConceptos("31A").Gravado = MiConceptos("31A").Total - MiConceptos("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero capture rule for 31B, with no exemption, and adds the Total to
    ''' PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Garantia Pays PTU (31B) (Antes LIFE BONUS)
        Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
        Dim MiConcepto As CLS_CONCEPTO  'Concepto de Gratificacion Limite 
        Try
            MiConceptos = mCONCEPTOS
            If MiConceptos("31B").Cap1 <> 0 Then  'Recuperar Parcial
                MiConceptos("31B").Total = MiConceptos("31B").Cap1
            ElseIf MiConceptos("31B").Cap2 <> 0 Then  'Su sueldo diario por los dias en el periodo
                MiConceptos("31B").Total = MiConceptos("31B").Cap2
            ElseIf MiConceptos("31B").Cap3 <> 0 Then  'El total capturado a pagar
                MiConceptos("31B").Total = MiConceptos("31B").Cap3
            End If
            MiConcepto = MiConceptos("PGR1")
            MiConcepto.Total += MiConceptos("31B").Total
            MiConceptos("31B").Exento = 0
            MiConceptos("31B").Gravado = MiConceptos("31B").Total - MiConceptos("31B").Exento
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, takes Cap1 or else Cap2 as the Total, and 0 if both are zero; when not
    ''' captured, the existing Total is kept. The whole amount is taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
        Dim MiConcepto As CLS_CONCEPTO
        'Usa variables manuales y sumar a pago global (anual)
        Try
            MiConceptos = mCONCEPTOS
            'Conceptos de ingreso

            If mCONCEPTOS("32B").Capturado = True Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            ' This amount accumulates into PGR2, the same total the concept 30 method feeds, not
            ' into PGR1.
            MiConcepto = MiConceptos("PGR2")
            MiConcepto.Total += MiConceptos("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
  ''' <summary>
  ''' Fills concept 40 from captured values or, when not captured, as a rate applied to the sum of
  ''' concepts 01 and 02. The Total is fully taxable and is not added to any accumulator here.
  ''' </summary>
  Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object  'P U N T U A L I D A D
    Dim MiConcepto As CLS_CONCEPTO
    Dim SalarioMinimo, BaseXConcepto As Double
    Try
      SalarioMinimo = gPARAMS02.SalarioMinimoDf
      MiConcepto = mCONCEPTOS("40")
      If MiConcepto.Capturado Then
        If MiConcepto.Cap1 <> 0 Then  'cap1 sueldo mensual completo sin justificar dias
          MiConcepto.Total = MiConcepto.Cap1
        ElseIf MiConcepto.Cap2 <> 0 Then 'cap2 sueldo por dias
          MiConcepto.Total = MiConcepto.Cap2
        ElseIf MiConcepto.Cap3 <> 0 Then 'cap3 el total capturado
          MiConcepto.Total = MiConcepto.Cap3
        Else
          MiConcepto.Total = 0
        End If
      Else
        ' Concepts 01 and 02 must already be computed for this run, or the base will be stale or
        ' zero.
        BaseXConcepto = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
        ' A TipoTrabajador whose first non-space character is C takes the Cp rate and every other
        ' value, including an empty one, takes Sp; a base of 5000 at a rate of 0.1 gives 500.
        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
          MiConcepto.Total = BaseXConcepto * gPARAMS02.PremioPuntualidadCp
        Else
          MiConcepto.Total = BaseXConcepto * gPARAMS02.PremioPuntualidadSp
        End If
      End If
      MiConcepto.Exento = 0
      MiConcepto.Gravado = MiConcepto.Total - MiConcepto.Exento
    Catch ex As Exception
      MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same structure as the concept 40 method, using the PremioAsistencia rates on the 01 plus 02
  ''' base; the result is fully taxable and not accumulated into PGR1.
  ''' </summary>
  Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object  'A S I S T E N C I A
    Dim MiConcepto As CLS_CONCEPTO
    Dim SalarioMinimo, BaseXConcepto As Double
    Try
      SalarioMinimo = gPARAMS02.SalarioMinimoDf
      MiConcepto = mCONCEPTOS("41")
      If MiConcepto.Capturado Then
        If MiConcepto.Cap1 <> 0 Then  'cap1 sueldo mensual completo sin justificar dias
          MiConcepto.Total = MiConcepto.Cap1
        ElseIf MiConcepto.Cap2 <> 0 Then 'cap2 sueldo por dias
          MiConcepto.Total = MiConcepto.Cap2
        ElseIf MiConcepto.Cap3 <> 0 Then 'cap3 el total capturado
          MiConcepto.Total = MiConcepto.Cap3
        Else
          MiConcepto.Total = 0
        End If
      Else
        ' Depends on concepts 01 and 02 having been calculated earlier in the same run.
        BaseXConcepto = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
          MiConcepto.Total = BaseXConcepto * gPARAMS02.PremioAsistenciaCp
        Else
          MiConcepto.Total = BaseXConcepto * gPARAMS02.PremioAsistenciaSp
        End If
      End If
      MiConcepto.Exento = 0
      MiConcepto.Gravado = MiConcepto.Total - MiConcepto.Exento
    Catch ex As Exception
      MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' For concept 42, a captured Cap1 is taken as the Total as is. Otherwise the amount is the daily
  ''' salary times days worked times a percentage, capped at Limite, treated as fully exempt and
  ''' added to EX42 and EXEN.
  ''' </summary>
  Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Fondo de Ahorro (42)
    Dim MiConceptos As CLS_COLLECTION_CONCEPTOS
    Dim MiConcepto As CLS_CONCEPTO  'Concepto Exento
    Dim SueldoDiario, Limite, PorcentajeFA, FondoAhorroCPeriodo As Double
    Dim DiasAsistencia, diasMesCotizacion As Integer
    Dim FA1, FA2 As String
    Dim MiPeriodo As CLS_PERIODO
    Dim MiTrabajador As CLS_TRABAJADORc

    Try
      MiPeriodo = mPERIODO
      MiTrabajador = mTRABAJADOR
      MiConceptos = mCONCEPTOS
      ' On the captured path only Total is set; Exento, Gravado, EX42 and EXEN are left untouched.
      If mCONCEPTOS("42").Capturado = True Then
        If mCONCEPTOS("42").Cap1 <> 0 Then 'Capturado se ocupa en bono
          mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
        Else
          mCONCEPTOS("42").Total = 0
        End If
      Else 'Validar limite exento
        ' The minimum wage is read per worker and period through GetSalarioMinimo_.
        SueldoDiario = GetSalarioMinimo_(MiTrabajador, MiPeriodo) 'Buscar Salario Minimo zona A o B en la tabla de Zonas
            'Limite = SueldoDiario * DiasMes * Semanas * 13%(2 Aguinaldo y 1 PTU anual)
            Limite = SueldoDiario * 30.4166 * 10 * 0.13
      Limite = Limite / 2
      diasMesCotizacion = MiPeriodo.Dias
      Limite = 1013.02

      ' Days are the sum of DVIG, DVAC and DPEND, and CInt rounds a fractional sum to the nearest
      ' integer, with halves going to the even number.
      DiasAsistencia = CInt(MiConceptos("DVIG").Total + MiConceptos("DVAC").Total + MiConceptos("DPEND").Total) ' Dias Laborables del periodo ********

      ' Here the test is for S, which selects the Sp percentage; any other first character,
      ' including an empty type, selects Cp.
      If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
        PorcentajeFA = gPARAMS02.FondoAhorroSp
      Else
                PorcentajeFA = gPARAMS02.FondoAhorroCp
            End If
            ' Porcentaje Base = sueldo diario * Dias pagados 
            FondoAhorroCPeriodo = MiTrabajador.SueldoDiario * DiasAsistencia * PorcentajeFA

            ' The cap compared against is Limite as last assigned, 1013.02: a daily salary of 400,
            ' 15 days and 13 percent give 780, which is kept, while 30 days give 1560, which is
            ' cut to 1013.02.
            If FondoAhorroCPeriodo <= Limite Then 'exento
                FondoAhorroCPeriodo = MiTrabajador.SueldoDiario * PorcentajeFA * DiasAsistencia
            Else
                FondoAhorroCPeriodo = Limite
            End If
            ' The whole contribution is exempt, so Gravado is always zero on this path and EXEN
            ' grows by the full amount.
            MiConceptos("42").Total = FondoAhorroCPeriodo
            MiConceptos("EX42").Total = FondoAhorroCPeriodo
            MiConcepto = MiConceptos("EXEN")
            MiConcepto.Total += MiConceptos("EX42").Total
            MiConceptos("42").Exento = FondoAhorroCPeriodo
            MiConceptos("42").Gravado = MiConceptos("42").Total - MiConceptos("42").Exento
        End If
    Catch ex As Exception
      MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
    End Try

  End Function
  ''' <summary>
  ''' For concept 42A, when captured the Total is the first nonzero of Cap1 to Cap3, or 0; when not
  ''' captured, the existing Total is kept. No accumulator is updated.
  ''' </summary>
  Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Intereses del Fondo de Ahorro 
    Dim MiConcepto As CLS_CONCEPTO  'Concepto Exento
    Try
      MiConcepto = mCONCEPTOS("42A")
      If MiConcepto.Capturado = True Then
        If MiConcepto.Cap1 <> 0 Then 'Capturado se ocupa en bono
          MiConcepto.Total = MiConcepto.Cap1
        ElseIf MiConcepto.Cap2 <> 0 Then
          MiConcepto.Total = MiConcepto.Cap2
        ElseIf MiConcepto.Cap3 <> 0 Then
          MiConcepto.Total = MiConcepto.Cap3
        Else
          MiConcepto.Total = 0
        End If
      End If
      ' Both Exento and Gravado are set to zero regardless of the Total.
      MiConcepto.Exento = 0
      MiConcepto.Gravado = 0
    Catch ex As Exception
      MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same capture rule as the 42A method, applied to concept 44, with no accumulator update.
  ''' </summary>
  Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Fondo de Ahorro 
    Dim MiConcepto As CLS_CONCEPTO  'Concepto Exento
    Try
      MiConcepto = mCONCEPTOS("44")
      If MiConcepto.Capturado = True Then
        If MiConcepto.Cap1 <> 0 Then 'Capturado se ocupa en bono
          MiConcepto.Total = MiConcepto.Cap1
        ElseIf MiConcepto.Cap2 <> 0 Then
          MiConcepto.Total = MiConcepto.Cap2
        ElseIf MiConcepto.Cap3 <> 0 Then
          MiConcepto.Total = MiConcepto.Cap3
        Else
          MiConcepto.Total = 0
        End If
      End If
      ' Exento and Gravado are both zeroed, so this Total contributes to neither share.
      MiConcepto.Exento = 0
      MiConcepto.Gravado = 0
    Catch ex As Exception
      MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
    End Try
  End Function
End Class
