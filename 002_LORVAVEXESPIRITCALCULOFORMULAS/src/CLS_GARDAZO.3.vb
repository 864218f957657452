' Computes the income tax concepts of one worker for one payroll period by reading and writing the
' Total of entries in a concept collection keyed by codes such as "PGR1", "IMP1", "CRED", "51",
' "51A", "51B", "51C" and "51D". Each method lets a concept flagged Capturado with a nonzero
' capture (Cap1, then Cap2, then Cap3) override the derived value; otherwise the value comes from
' tax table lookups in CLS_IMPUESTOS or CLS_TABLAS_IMPUESTOS. Results travel only through the
' collection, since no function sets a return value. Errors are shown in a message box and not
' rethrown, so a failure can leave the concepts partly updated.
Imports System.Windows.Forms
Imports DALC.CN_Personal_infBasica
Partial Public Class CLS_GARDAZO
  'Implements I_FORMULARIO


  Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    ' Calculo del concepto 51
    Dim lTRABAJADOR As CLS_TRABAJADORc
    Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim lPERIODO As CLS_PERIODO
    Dim ImpisntoGravable As Double
    Dim ImpuestoEnPeriodo As Double
    Dim CreditoAlsalario As Double
    Dim ImpuestoDelPeriodo As Double

    Try
      lTRABAJADOR = mTRABAJADOR
      lCONCEPTOS = mCONCEPTOS
      lPERIODO = mPERIODO

      ' PGR1 must already hold the period's taxable amount; this method only derives tax from it.
      ImpisntoGravable = lCONCEPTOS.Item("PGR1").Total
      ImpuestoEnPeriodo = 0
      CreditoAlsalario = 0

      ' A zero or negative base skips both table lookups, so IMP1 and CRED become 0.
      If ImpisntoGravable > 0 Then
        ' The period names the table to use; the name is trimmed before lookup.
        ImpuestoEnPeriodo = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, ImpisntoGravable)
        CreditoAlsalario = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, ImpisntoGravable)

      End If

      lCONCEPTOS.Item("IMP1").Total = ImpuestoEnPeriodo
      lCONCEPTOS.Item("CRED").Total = CreditoAlsalario

      ' For example IMP1 500 and CRED 200 give 300, which goes to "51" with "51A" cleared; IMP1
      ' 100 and CRED 250 give -150, which goes to "51A" with "51" cleared.
      ImpuestoDelPeriodo = lCONCEPTOS.Item("IMP1").Total - lCONCEPTOS.Item("CRED").Total

      ' A difference of exactly zero matches neither branch, so "51" and "51A" keep whatever
      ' totals they already had.
      If ImpuestoDelPeriodo > 0 Then
        lCONCEPTOS.Item("51").Total = ImpuestoDelPeriodo
        lCONCEPTOS.Item("51A").Total = 0
      ElseIf ImpuestoDelPeriodo < 0 Then
        lCONCEPTOS.Item("51").Total = 0
        lCONCEPTOS.Item("51A").Total = ImpuestoDelPeriodo
      End If

      ' A captured "51" clears "51A"; if all three captures are zero, the computed "51" total
      ' stays.
      If lCONCEPTOS.Item("51").Capturado = True Then
        lCONCEPTOS.Item("51A").Total = 0
        If lCONCEPTOS.Item("51").Cap1 <> 0 Then
          lCONCEPTOS.Item("51").Total = lCONCEPTOS.Item("51").Cap1
        ElseIf lCONCEPTOS.Item("51").Cap2 <> 0 Then
          lCONCEPTOS.Item("51").Total = lCONCEPTOS.Item("51").Cap2
        ElseIf lCONCEPTOS.Item("51").Cap3 <> 0 Then
          lCONCEPTOS.Item("51").Total = lCONCEPTOS.Item("51").Cap3
        End If
      End If

      ' Checked after "51", so when both are captured "51A" wins and "51" ends at zero.
      If lCONCEPTOS.Item("51A").Capturado = True Then
        lCONCEPTOS.Item("51").Total = 0
        If lCONCEPTOS.Item("51A").Cap1 <> 0 Then
          lCONCEPTOS.Item("51A").Total = lCONCEPTOS.Item("51A").Cap1
        ElseIf lCONCEPTOS.Item("51A").Cap2 <> 0 Then
          lCONCEPTOS.Item("51A").Total = lCONCEPTOS.Item("51A").Cap2
        ElseIf lCONCEPTOS.Item("51A").Cap3 <> 0 Then
          lCONCEPTOS.Item("51A").Total = lCONCEPTOS.Item("51A").Cap3
        End If
      End If


    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_SegunTabla (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try

  End Function


  ''' <summary>
  ''' Derives IMP1, CRED and the "51"/"51A" split either from a 30-day projection (first month) or
  ''' from the period plus the monthly amounts accumulated in mANUALES, then applies any captures.
  ''' </summary>
  Public Overridable Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    ' Calculo del concepto 51
    Dim lTRABAJADOR As CLS_TRABAJADORc
    Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim lPERIODO As CLS_PERIODO
    Dim lANUALES As CLS_COLLECTION_CONCEPTOS
    Dim ImpuestoMarginal As Double
    Dim CuotaFija As Double
    Dim LimiteInferior As Double
    Dim Excedente As Double
    Dim SubsidioDelPeriodo As Double
    Dim ImpisntoGravable As Double

    Try
      lTRABAJADOR = mTRABAJADOR
      lCONCEPTOS = mCONCEPTOS
      lPERIODO = mPERIODO
      lANUALES = mANUALES

      ' A captured "51" skips the whole derivation; with all captures zero its Total is left
      ' untouched, and IMP1 and CRED are not recalculated.
      If lCONCEPTOS.Item("51").Capturado = True Then
        If lCONCEPTOS.Item("51").Cap1 <> 0 Then
          lCONCEPTOS.Item("51").Total = lCONCEPTOS.Item("51").Cap1
        ElseIf lCONCEPTOS.Item("51").Cap2 <> 0 Then
          lCONCEPTOS.Item("51").Total = lCONCEPTOS.Item("51").Cap2
        ElseIf lCONCEPTOS.Item("51").Cap3 <> 0 Then
          lCONCEPTOS.Item("51").Total = lCONCEPTOS.Item("51").Cap3
        End If
      Else
        ' Days worked in the period are the sum of these four day concepts; they drive the
        ' first-month proration.
        Dim Dias As Double = lCONCEPTOS.Item("DVIG").Total + lCONCEPTOS.Item("DVAC").Total + lCONCEPTOS.Item("DPEND").Total + lCONCEPTOS.Item("DICG").Total

        Dim DiasAcumulados As Double = lANUALES.Item("DVIG").AcumuladoMensual + _
                                       lANUALES.Item("DPEND").AcumuladoMensual + _
                                       lANUALES.Item("DVAC").AcumuladoMensual + _
                                       lANUALES.Item("DICG").AcumuladoMensual

        ' A captured PGR1 replaces the period's amount; the base rules below apply to it as to the
        ' computed one.
        If lCONCEPTOS.Item("PGR1").Capturado = True Then
          If lCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
            lCONCEPTOS.Item("PGR1").Total = lCONCEPTOS.Item("PGR1").Cap1
          ElseIf lCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
            lCONCEPTOS.Item("PGR1").Total = lCONCEPTOS.Item("PGR1").Cap2
          ElseIf lCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
            lCONCEPTOS.Item("PGR1").Total = lCONCEPTOS.Item("PGR1").Cap3
          End If
        End If

        ' In the first month the base is projected to 30 days, e.g. PGR1 4,500 over 15 days gives
        ' 9,000; later months use the period amount plus the accumulated monthly PGR1.
        If lPERIODO.IsMesInicio Then
          If Dias > 0 Then
            ImpisntoGravable = lCONCEPTOS.Item("PGR1").Total / Dias * 30
          Else
            ImpisntoGravable = 0
          End If
        Else
          ImpisntoGravable = lCONCEPTOS.Item("PGR1").Total + lANUALES.Item("PGR1").AcumuladoMensual
        End If

        ' The same base selects a bracket from each table; table 113 drives IMP1 and table 115
        ' drives CRED below.
        Dim oTablaImpuestos As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpisntoGravable)
        Dim oTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpisntoGravable)
        Dim oTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpisntoGravable)

        ' Unlike CRED and "51", a captured IMP1 with all captures zero is set to 0 rather than
        ' left as is.
        If lCONCEPTOS.Item("IMP1").Capturado = True Then
          If lCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
            lCONCEPTOS.Item("IMP1").Total = lCONCEPTOS.Item("IMP1").Cap1
          ElseIf lCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
            lCONCEPTOS.Item("IMP1").Total = lCONCEPTOS.Item("IMP1").Cap2
          ElseIf lCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
            lCONCEPTOS.Item("IMP1").Total = lCONCEPTOS.Item("IMP1").Cap3
          Else
            lCONCEPTOS.Item("IMP1").Total = 0
          End If
        Else
          LimiteInferior = oTablaImpuestos.LimiteInferior
          CuotaFija = oTablaImpuestos.CuotaFija
          ' The table stores the rate as a percentage, so 20 becomes 0.20.
          Excedente = oTablaImpuestos.Excedente / 100
          ' For example base 10,000, lower limit 8,000, rate 0.20 and fixed fee 500 give 2,000 ×
          ' 0.20 + 500 = 900.
          ImpuestoMarginal = (ImpisntoGravable - LimiteInferior) * Excedente + CuotaFija
          ' First month prorates the monthly tax to the days worked (900 / 30 × 15 = 450);
          ' otherwise only the increment over tax already accumulated is booked, which is negative
          ' if more was withheld before.
          If lPERIODO.IsMesInicio Then
            lCONCEPTOS.Item("IMP1").Total = ImpuestoMarginal / 30 * Dias
          Else
            lCONCEPTOS.Item("IMP1").Total = ImpuestoMarginal - lANUALES.Item("IMP1").AcumuladoMensual
          End If
        End If

        ' With all captures zero a captured CRED keeps its previous Total.
        If lCONCEPTOS.Item("CRED").Capturado = True Then
          If lCONCEPTOS.Item("CRED").Cap1 <> 0 Then
            lCONCEPTOS.Item("CRED").Total = lCONCEPTOS.Item("CRED").Cap1
          ElseIf lCONCEPTOS.Item("CRED").Cap2 <> 0 Then
            lCONCEPTOS.Item("CRED").Total = lCONCEPTOS.Item("CRED").Cap2
          ElseIf lCONCEPTOS.Item("CRED").Cap3 <> 0 Then
            lCONCEPTOS.Item("CRED").Total = lCONCEPTOS.Item("CRED").Cap3
          End If
        Else
          ' The subsidy is the fixed fee of the table 115 bracket, prorated or reduced by the
          ' accumulated CRED in the same way as IMP1.
          CuotaFija = oTablaImpuestos115.CuotaFija
          If lPERIODO.IsMesInicio Then
            lCONCEPTOS.Item("CRED").Total = CuotaFija / 30 * Dias
          Else
            lCONCEPTOS.Item("CRED").Total = CuotaFija - lANUALES.Item("CRED").AcumuladoMensual
          End If
        End If

        ' Here zero falls into the second branch, so both "51" and "51A" end at 0, unlike
        ' d_51_ISPT_SegunTabla.
        SubsidioDelPeriodo = lCONCEPTOS.Item("IMP1").Total - lCONCEPTOS.Item("CRED").Total

        If SubsidioDelPeriodo > 0 Then
          lCONCEPTOS.Item("51").Total = SubsidioDelPeriodo
          lCONCEPTOS.Item("51A").Total = 0
        Else
          lCONCEPTOS.Item("51").Total = 0
          lCONCEPTOS.Item("51A").Total = SubsidioDelPeriodo
        End If
      End If

      ' Applied whether "51" was captured or computed; a capture with all zero values clears
      ' "51A", and "51" is not touched here.
      If lCONCEPTOS.Item("51A").Capturado = True Then
        If lCONCEPTOS.Item("51A").Cap1 <> 0 Then
          lCONCEPTOS.Item("51A").Total = lCONCEPTOS.Item("51A").Cap1
        ElseIf lCONCEPTOS.Item("51A").Cap2 <> 0 Then
          lCONCEPTOS.Item("51A").Total = lCONCEPTOS.Item("51A").Cap2
        ElseIf lCONCEPTOS.Item("51A").Cap3 <> 0 Then
          lCONCEPTOS.Item("51A").Total = lCONCEPTOS.Item("51A").Cap3
        Else
          lCONCEPTOS.Item("51A").Total = 0
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("d_51_ISR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try

  End Function


  ''' <summary>
  ''' Computes "51B" as the tax on the taxable parts of concepts "30" and "21" when their Reglamento
  ''' is 86, by applying the rate implied by adding a monthly share of each to the monthly salary.
  ''' </summary>
  Public  Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim DiasPeriodo As Integer
    Dim SeldoDiario As Double
    Dim Gravado30 As Double
    Dim Gravado21 As Double
    Dim Ingreso30 As Double
    Dim Ingreso21 As Double
    Dim IngresoMensual30 As Double
    Dim IngresoMensual21 As Double
    Dim Porcentaje30 As Double
    Dim Porcentaje21 As Double
    Dim ObjISR30 As New CLS_IMPUESTOS
    Dim ObjISR21 As New CLS_IMPUESTOS
    Dim objIsrSueldo As New CLS_IMPUESTOS
    Dim Impuesto30 As Double
    Dim Impuesto21 As Double
    Dim ImpuestoMensual30 As Double
    Dim ImpuestoMensual21 As Double

    Try
      lCONCEPTOS = mCONCEPTOS

      ' Days in the month of the period's start date, so a 28-day month gives a smaller monthly
      ' salary than a 31-day one.
      DiasPeriodo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
      SeldoDiario = mTRABAJADOR.SueldoDiario

      ' From here the variable holds the monthly salary, not a daily one.
      SeldoDiario = SeldoDiario * DiasPeriodo
      ' Tax on the salary alone is the baseline that each concept's extra tax is measured against.
      objIsrSueldo.CalculoReglamento113_(SeldoDiario)

      If lCONCEPTOS.Item("30").Reglamento = 86 Then
        Gravado30 = lCONCEPTOS.Item("30").Total - lCONCEPTOS.Item("EX30").Total
        ' The taxable part is spread over the year and scaled to a 30.4-day month, e.g. 3,650 /
        ' 365 × 30.4 = 304.
        IngresoMensual30 = (Gravado30 / 365) * 30.4
        Ingreso30 = SeldoDiario + IngresoMensual30
        ObjISR30.CalculoReglamento113_(Ingreso30)
        ' Extra tax caused by adding the monthly share to the salary.
        Impuesto30 = ObjISR30.ISPT - objIsrSueldo.ISPT
        ' A concept whose total is fully exempt gives a zero monthly share, so the division is
        ' skipped and its tax is 0.
        If IngresoMensual30 <> 0 Then
          ' The extra tax divided by the monthly share is an effective rate applied to the whole
          ' taxable amount, e.g. 60 / 304 ≈ 0.197, times 3,650 ≈ 720.
          Porcentaje30 = Impuesto30 / IngresoMensual30
          ImpuestoMensual30 = Gravado30 * Porcentaje30
        Else
          ImpuestoMensual30 = 0
        End If
      Else
        ImpuestoMensual30 = 0
      End If

      If lCONCEPTOS.Item("21").Reglamento = 86 Then
        Gravado21 = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("EX21").Total
        IngresoMensual21 = (Gravado21 / 365) * 30.4
        Ingreso21 = SeldoDiario + IngresoMensual21
        ObjISR21.CalculoReglamento113_(Ingreso21)
        Impuesto21 = ObjISR21.ISPT - objIsrSueldo.ISPT
        If IngresoMensual21 <> 0 Then
          Porcentaje21 = Impuesto21 / IngresoMensual21
          ImpuestoMensual21 = Gravado21 * Porcentaje21
        Else
          ImpuestoMensual21 = 0
        End If
      Else
        ImpuestoMensual21 = 0
      End If

      ' Overwrites "51B" without checking whether it was captured.
      lCONCEPTOS.Item("51B").Total = ImpuestoMensual30 + ImpuestoMensual21

    Catch ex As Exception
      MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same approach as d_51x_REGLAMENTO_86_ but with a fixed 30-day month, an added concept "31",
  ''' captured overrides for the concept "30" part, and clearing of the other tax concepts in
  ''' special periods.
  ''' </summary>
  Public Overridable Function d_51B_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim DiasPeriodo As Integer
    Dim SeldoDiario As Double
    Dim Gravado30 As Double
    Dim Gravado21 As Double
    Dim Gravado31 As Double
    Dim Ingreso30 As Double
    Dim Ingreso21 As Double
    Dim Ingreso31 As Double
    Dim IngresoMensual30 As Double
    Dim IngresoMensual21 As Double
    Dim IngresoMensual31 As Double
    Dim Porcentaje30 As Double
    Dim Porcentaje21 As Double
    Dim Porcentaje31 As Double
    Dim ObjISR30 As New CLS_IMPUESTOS
    Dim ObjISR21 As New CLS_IMPUESTOS
    Dim objIsrSueldo As New CLS_IMPUESTOS
    Dim Impuesto30 As Double
    Dim Impuesto21 As Double
    Dim Impuesto31 As Double
    Dim ImpuestoMensual30 As Double
    Dim ImpuestoMensual21 As Double
    Dim ImpuestoMensual31 As Double

    Try
      lCONCEPTOS = mCONCEPTOS

      ' A fixed 30 days is used both for the monthly salary and for scaling concepts "30" and
      ' "21".
      DiasPeriodo = 30
      SeldoDiario = mTRABAJADOR.SueldoDiario

      SeldoDiario = SeldoDiario * DiasPeriodo
      objIsrSueldo.CalculoReglamento113_(SeldoDiario)

      If lCONCEPTOS.Item("30").Reglamento = 86 Then
        ' A captured "51B" or else "51D" supplies only the concept "30" portion through Cap1; the
        ' "21" and "31" portions are still computed and added.
        If lCONCEPTOS.Item("51B").Capturado Then
          ImpuestoMensual30 = lCONCEPTOS.Item("51B").Cap1
        ElseIf lCONCEPTOS.Item("51D").Capturado Then
          ImpuestoMensual30 = lCONCEPTOS.Item("51D").Cap1
        Else

          Gravado30 = lCONCEPTOS.Item("30").Total - lCONCEPTOS.Item("EX30").Total
          IngresoMensual30 = (Gravado30 / 365) * DiasPeriodo
          Ingreso30 = SeldoDiario + IngresoMensual30
          ObjISR30.CalculoReglamento113_(Ingreso30)
          Impuesto30 = ObjISR30.ISPT - objIsrSueldo.ISPT
          If IngresoMensual30 <> 0 Then
            Porcentaje30 = Impuesto30 / IngresoMensual30
            ImpuestoMensual30 = Gravado30 * Porcentaje30
          Else
            ImpuestoMensual30 = 0
          End If
        End If
      Else
        ImpuestoMensual30 = 0
      End If

      If lCONCEPTOS.Item("21").Reglamento = 86 Then
        Gravado21 = lCONCEPTOS.Item("21").Total - lCONCEPTOS.Item("EX21").Total
        IngresoMensual21 = (Gravado21 / 365) * DiasPeriodo
        Ingreso21 = SeldoDiario + IngresoMensual21
        ObjISR21.CalculoReglamento113_(Ingreso21)
        Impuesto21 = ObjISR21.ISPT - objIsrSueldo.ISPT
        If IngresoMensual21 <> 0 Then
          Porcentaje21 = Impuesto21 / IngresoMensual21
          ImpuestoMensual21 = Gravado21 * Porcentaje21
        Else
          ImpuestoMensual21 = 0
        End If
      Else
        ImpuestoMensual21 = 0
      End If

      If lCONCEPTOS.Item("31").Reglamento = 86 Then
        Gravado31 = lCONCEPTOS.Item("31").Total - lCONCEPTOS.Item("EX31").Total
        ' Concept "31" is scaled by 30.4 days, not by DiasPeriodo.
        IngresoMensual31 = (Gravado31 / 365) * 30.4
        Ingreso31 = SeldoDiario + IngresoMensual31
        ' ObjISR30 is reused; its earlier result was already consumed in Impuesto30.
        ObjISR30.CalculoReglamento113_(Ingreso31)
        Impuesto31 = ObjISR30.ISPT - objIsrSueldo.ISPT
        If IngresoMensual31 <> 0 Then
          Porcentaje31 = Impuesto31 / IngresoMensual31
          ' ImpuestoMensual31 starts at 0, so adding here is the same as assigning.
          ImpuestoMensual31 += Gravado31 * Porcentaje31
        Else
          ImpuestoMensual31 += 0
        End If
      Else
        ImpuestoMensual31 += 0
      End If

      ' Overwrites "51B" even when it was captured; a captured value reaches the total only
      ' through the concept "30" portion.
      lCONCEPTOS.Item("51B").Total = ImpuestoMensual30 + ImpuestoMensual21 + ImpuestoMensual31

      ' In periods flagged IsEspecial but not IsEspecial2, "51B" is the only tax left, so the
      ' ordinary tax concepts are zeroed; if the "51" methods run later they write these concepts
      ' again.
      If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
        lCONCEPTOS.Item("51A").Total = 0
        lCONCEPTOS.Item("51").Total = 0
        lCONCEPTOS.Item("IMP1").Total = 0
        lCONCEPTOS.Item("CRED").Total = 0
      End If

    Catch ex As Exception
      MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Applies the effective tax rate of the monthly salary to the PGR3 amount and stores it in
  ''' "51C".
  ''' </summary>
  Public Overridable Function d_51C_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim DiasPeriodo As Integer
    Dim SeldoDiario As Double
    Dim ImpuestoSueldos As Double = 0
    Dim Gravado As Double
    Dim PorcentajeISR As Double
    Dim ImpuestoMensual As Double
    Dim objIsrSueldo As New CLS_IMPUESTOS


    Try
      lCONCEPTOS = mCONCEPTOS

      ' Monthly salary is daily salary times the days in the month of the period's start date.
      DiasPeriodo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
      SeldoDiario = mTRABAJADOR.SueldoDiario

      SeldoDiario = SeldoDiario * DiasPeriodo
      objIsrSueldo.CalculoReglamento113_(SeldoDiario)
      ImpuestoSueldos = objIsrSueldo.ISPT

      ' Guards a zero salary, which gives a zero rate and therefore a zero "51C".
      If SeldoDiario <> 0 Then
        ' For example a salary of 15,000 taxed 1,800 gives 0.12, so a PGR3 of 2,000 yields 240.
        PorcentajeISR = ImpuestoSueldos / SeldoDiario
      Else
        PorcentajeISR = 0
      End If

      Gravado = lCONCEPTOS.Item("PGR3").Total
      ImpuestoMensual = Gravado * PorcentajeISR

      lCONCEPTOS.Item("51C").Total = ImpuestoMensual

    Catch ex As Exception
      MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
    End Try


  End Function

  ''' <summary>
  ''' Only a captured "51D" is changed; otherwise its Total is left as it was, and the other
  ''' arguments are not read.
  ''' </summary>
  Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try

      Dim lCONCEPTOS51D As CLS_CONCEPTO
      lCONCEPTOS51D = mCONCEPTOS.Item("51D")
      If lCONCEPTOS51D.Capturado Then
        ' With no Cap3 the Cap1 amount becomes the total.
        If lCONCEPTOS51D.Cap3 = 0 Then
          lCONCEPTOS51D.Total = lCONCEPTOS51D.Cap1
        Else
          ' Any nonzero Cap3 sets a nominal 0.01 instead of an amount.
          lCONCEPTOS51D.Total = 0.01
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
    End Try

  End Function

End Class
