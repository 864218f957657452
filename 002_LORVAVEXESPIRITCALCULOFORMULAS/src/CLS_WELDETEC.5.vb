' Fills the Total of payroll concepts for one worker and period in a shared concept collection
' keyed by concept code. Each method first checks whether the concept was captured; if so, it
' takes the captured amount (Cap1, or the first nonzero of Cap1 to Cap3). Otherwise it derives the
' amount from worker salaries, day counts, pending balances or the dated percentage rows in
' dbPORCIMSS. Several methods read totals that other methods write (53 reads 45, 54 reads 42, 55
' reads 52), so those concepts must be computed first. Errors are shown in a message box and not
' rethrown, so totals already written stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_WELDETEC
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the total of concept 51C, either from its captured amount or by taking one installment
    ''' from each pending balance row with that key; the result is written into mCONCEPTOS and no
    ''' value is returned.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Descuento As Double
            ' Both captured branches end with Total equal to Cap1, because a zero Cap1 gives zero
            ' either way.
            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    ' When mSALDOS is Nothing, or no row has key 51C, Total and Saldo are left
                    ' unchanged.
                    For Each rowSALDO As CLS_SALDOS In mSALDOS
                        If rowSALDO.ClaveConcepto = "51C" Then
                            ' Descuento here is what would remain after this installment: with
                            ' Saldo 500 and installment 200 it is 300, and with Saldo 150 and
                            ' installment 200 it is -50.
                            Descuento = rowSALDO.Saldo - rowSALDO.Descuento
                            With mCONCEPTOS("51C")
                                ' With 300 remaining, the full installment of 200 is added; with
                                ' -50 (or exactly 0), only the 150 still owed is added. The amount
                                ' is added to whatever Total already held.
                                .Total += IIf(Descuento > 0, rowSALDO.Descuento, rowSALDO.Saldo)
                                ' Saldo is assigned rather than summed, so when several rows
                                ' match, the value from the last row is the one kept.
                                mCONCEPTOS("51C").Saldo = IIf(Descuento > 0, Descuento, 0)
                            End With
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' The exception is only displayed, and the rest of the payroll run continues with
            ' whatever 51C totals were already written.
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 52 from five percentage rates applied to an integrated daily salary over a
    ''' day count. When the worker had a movement in the period, the days are split between the
    ''' previous and the current integrated salary.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Cotizacion As Double, DiasPeriodo As Integer, DiasIncapa As Integer, DiasAusentis As Integer
            Dim SBC As Double, DiasCotiza As Double, DiasVigentes As Double, DiasMovimientoPeriodo As Double
            Dim CajaRetiro As Double, CajaPatronal As Double, Maternidad As Double, InvedezVejez As Double, Enfermedad As Double
            Dim TasaRetiro As Double, TasaPatronal As Double, TasaMaternidad As Double, TasaInvalidez As Double, TasaEnfermedad As Double
            Dim CVST As Integer, IVST As Integer
            Dim PrimaVacaciones As Double, PrimaDominical As Double
            Dim gConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPeriodo As CLS_PERIODO = mPERIODO
            Dim FacturaDia As Double, FacturaMes As Double

            With mTRABAJADOR
                ' The daily UMA serves as the unit for the retirement threshold and for the IVST
                ' and CVST caps below.
                FacturaDia = gPARAMS02.UMA_Diario
                FacturaMes = gPARAMS02.UMA_Diario

                ' If concept 50 was captured, the valid days are rebuilt from days worked minus
                ' vacation and DPXP days; otherwise the precomputed DVIG total is used.
                If mCONCEPTOS("50").Capturado Then
                    DiasVigentes = .DiasTrabajados - (mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)
                Else
                    DiasVigentes = mCONCEPTOS("DVIG").Total
                End If
            End With

            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3. The salary floor check
            ' at the end of the method can still reset it to zero.
            If gConceptos("52").Capturado = True Then
                If gConceptos("52").Cap1 <> 0 Then
                    gConceptos("52").Total = gConceptos("52").Cap1
                Else
                    If gConceptos("52").Cap2 <> 0 Then
                        gConceptos("52").Total = gConceptos("52").Cap2
                    Else
                        If gConceptos("52").Cap3 <> 0 Then
                            gConceptos("52").Total = gConceptos("52").Cap3
                        Else
                            gConceptos("52").Total = 0
                        End If
                    End If
                End If

            Else
                With mTRABAJADOR
                    ' With a movement, the days before it are charged at SalarioIntegradoAnterior
                    ' and the movement days at SueldoIntegrado. For example, 15 valid days and 5
                    ' movement days give 10 days at the old salary and 5 at the new one.
                    If .MovimientoEnPeriodoActual(mTRABAJADOR, gPeriodo.FechaInicial, gPeriodo.FechaFinal) = True Then

                        DiasCotiza = DiasVigentes - .DiasMovimiento
                        DiasMovimientoPeriodo = .DiasMovimiento
                        PrimaVacaciones = ((gConceptos("DVAC").Total * gConceptos("21").Total) + gConceptos("30").Total) / 365
                        PrimaDominical = (gConceptos("10").Total + gConceptos("19").Total + gConceptos("18").Total + gConceptos("17").Total + gConceptos("45").Total) / mTRABAJADOR.DiasTrabajados
                        'Salario Integrado del Periodo Anterior
                        SBC = mTRABAJADOR.SalarioIntegradoAnterior
                        ' Only the newest rate row dated no later than the period start is used. If no row
                        ' matches, the rates keep their earlier values, which are zero on the
                        ' first pass. A null column counts as zero.
                        Dim drPORCIMSS() As DataRow = dbPORCIMSS.Select("FECHA<=#" & gPeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        If drPORCIMSS.Length > 0 Then
                            Dim rPORCIMSS As DataRow = drPORCIMSS(0)
                            ' Each rate falls back to 0 when its column is null. IIf returns
                            ' Object, which is implicitly converted to the Double or Integer
                            ' variable.
                            TasaRetiro = IIf(Not IsDBNull(rPORCIMSS("cpt")), rPORCIMSS("cpt"), 0)
                            TasaPatronal = IIf(Not IsDBNull(rPORCIMSS("pdt")), rPORCIMSS("pdt"), 0)
                            TasaMaternidad = IIf(Not IsDBNull(rPORCIMSS("crpt")), rPORCIMSS("crpt"), 0)
                            TasaEnfermedad = IIf(Not IsDBNull(rPORCIMSS("ivt")), rPORCIMSS("ivt"), 0)
                            TasaInvalidez = IIf(Not IsDBNull(rPORCIMSS("cvt")), rPORCIMSS("cvt"), 0)
                            ' CVST and IVST are held in Integer variables, so any fractional value
                            ' in those columns is rounded on assignment.
                            CVST = IIf(Not IsDBNull(rPORCIMSS("cvst")), rPORCIMSS("cvst"), 0)
                            IVST = IIf(Not IsDBNull(rPORCIMSS("ivst")), rPORCIMSS("ivst"), 0)
                        End If
                        DiasPeriodo = DiasCotiza
                        DiasAusentis = mCONCEPTOS("DAUS").Total
                        DiasIncapa = mCONCEPTOS("DINCAP").Total
                        ' Only the salary above three daily UMAs is charged. With SBC 500, UMA
                        ' 100, rate 1.1 and 15 days this gives 200 × 0.011 × 15 = 33; with SBC 250
                        ' the result is negative and is clamped to 0.
                        CajaRetiro = (SBC - (FacturaDia * 3)) * (TasaRetiro / 100) * (DiasPeriodo + DiasAusentis) 'Nuevo Descuento si aplica


                        If CajaRetiro < 0 Then CajaRetiro = 0
                        ' The patronal and maternity parts charge the full SBC and include absence
                        ' days; the two capped parts below use only DiasPeriodo.
                        CajaPatronal = SBC * (TasaPatronal / 100) * (DiasPeriodo + DiasAusentis)
                        Maternidad = SBC * (TasaMaternidad / 100) * (DiasPeriodo + DiasAusentis)
                        ' The base is capped at IVST daily UMAs. With IVST 25 and UMA 100, a
                        ' salary of 3000 is charged on 2500, while a salary of 2000 is charged on
                        ' itself.
                        If .SalarioIntegradoAnterior >= IVST * FacturaDia Then
                            Enfermedad = (FacturaDia * IVST) * (TasaEnfermedad / 100) * (DiasPeriodo)
                        Else
                            Enfermedad = .SalarioIntegradoAnterior * (TasaEnfermedad / 100) * (DiasPeriodo)
                        End If
                        If .SalarioIntegradoAnterior >= CVST * FacturaDia Then
                            InvedezVejez = (FacturaDia * CVST) * (TasaInvalidez / 100) * (DiasPeriodo)
                        Else
                            InvedezVejez = .SalarioIntegradoAnterior * (TasaInvalidez / 100) * (DiasPeriodo)
                        End If

                        If CajaRetiro < 0 Then CajaRetiro = 0

                        '52-Retencion IMSS
                        Dim total52 As Double = CajaRetiro + CajaPatronal + Maternidad + Enfermedad + InvedezVejez

                        PrimaVacaciones = ((gConceptos("DVAC").Total * gConceptos("21").Total) + gConceptos("30").Total) / 365
                        PrimaDominical = (gConceptos("10").Total + gConceptos("19").Total + gConceptos("18").Total + gConceptos("17").Total + gConceptos("45").Total) / mTRABAJADOR.DiasTrabajados
                        'Salario Integrado de la Nomina Actual
                        SBC = mTRABAJADOR.SueldoIntegrado
                        ' The second part charges only the movement days at the current salary. It
                        ' reuses the rates and caps read for the first part, because the rate
                        ' table is not queried again.
                        DiasPeriodo = DiasMovimientoPeriodo
                        ' Absence days are already counted in the first part.
                        DiasAusentis = 0
                        DiasIncapa = mCONCEPTOS("DINCAP").Total
                        CajaRetiro = (SBC - (FacturaDia * 3)) * (TasaRetiro / 100) * (DiasPeriodo + DiasAusentis) 'Nuevo Descuento si aplica
                        If CajaRetiro < 0 Then CajaRetiro = 0
                        CajaPatronal = SBC * (TasaPatronal / 100) * (DiasPeriodo + DiasAusentis)
                        Maternidad = SBC * (TasaMaternidad / 100) * (DiasPeriodo + DiasAusentis)
                        If .SueldoIntegrado >= (IVST * FacturaDia) Then
                            Enfermedad = (FacturaDia * IVST) * (TasaEnfermedad / 100) * (DiasPeriodo)
                        Else
                            Enfermedad = .SueldoIntegrado * (TasaEnfermedad / 100) * (DiasPeriodo)
                        End If
                        If .SueldoIntegrado >= (CVST * FacturaDia) Then
                            InvedezVejez = (FacturaDia * CVST) * (TasaInvalidez / 100) * DiasPeriodo
                        Else
                            InvedezVejez = .SueldoIntegrado * (TasaInvalidez / 100) * DiasPeriodo
                        End If
                        If CajaRetiro < 0 Then CajaRetiro = 0

                        '52-Retencion IMSS
                        Dim totalActual As Double = CajaRetiro + CajaPatronal + Maternidad + Enfermedad + InvedezVejez

                        gConceptos("52A").Total = 0
                        ' 52 becomes the sum of the old-salary and new-salary parts, and 52A is
                        ' cleared.
                        gConceptos("52").Total = total52 + totalActual
                    Else

                        PrimaVacaciones = ((gConceptos("DVAC").Total * gConceptos("21").Total) + gConceptos("30").Total) / 365
                        PrimaDominical = (gConceptos("10").Total + gConceptos("19").Total + gConceptos("18").Total + gConceptos("17").Total + gConceptos("45").Total) / .DiasTrabajados
                        SBC = .SueldoIntegrado
                        ' This is the same newest-row lookup as in the movement branch, and it
                        ' leaves the rates at zero when no row is dated on or before the period
                        ' start.
                        Dim drPORCIMSS() As DataRow = dbPORCIMSS.Select("FECHA<=#" & gPeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                        If drPORCIMSS.Length > 0 Then
                            Dim rPORCIMSS As DataRow = drPORCIMSS(0)
                            TasaRetiro = IIf(Not IsDBNull(rPORCIMSS("cpt")), rPORCIMSS("cpt"), 0)
                            TasaPatronal = IIf(Not IsDBNull(rPORCIMSS("pdt")), rPORCIMSS("pdt"), 0)
                            TasaMaternidad = IIf(Not IsDBNull(rPORCIMSS("crpt")), rPORCIMSS("crpt"), 0)
                            TasaEnfermedad = IIf(Not IsDBNull(rPORCIMSS("ivt")), rPORCIMSS("ivt"), 0)
                            TasaInvalidez = IIf(Not IsDBNull(rPORCIMSS("cvt")), rPORCIMSS("cvt"), 0)
                            CVST = IIf(Not IsDBNull(rPORCIMSS("cvst")), rPORCIMSS("cvst"), 0)
                            IVST = IIf(Not IsDBNull(rPORCIMSS("ivst")), rPORCIMSS("ivst"), 0)
                        End If
                        ' Without a movement, all days are charged at the current salary: valid
                        ' days plus DPEND and vacation days, with absences added only to the
                        ' retirement, patronal and maternity parts.
                        DiasPeriodo = DiasVigentes + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total
                        DiasAusentis = mCONCEPTOS("DAUS").Total
                        DiasIncapa = mCONCEPTOS("DINCAP").Total
                        CajaRetiro = (SBC - (FacturaDia * 3)) * (TasaRetiro / 100) * (DiasPeriodo + DiasAusentis) 'Nuevo Descuento si aplica
                        If CajaRetiro < 0 Then CajaRetiro = 0
                        CajaPatronal = SBC * (TasaPatronal / 100) * (DiasPeriodo + DiasAusentis)
                        Maternidad = SBC * (TasaMaternidad / 100) * (DiasPeriodo + DiasAusentis)
                        If .SueldoIntegrado >= (IVST * FacturaDia) Then
                            Enfermedad = (FacturaDia * IVST) * (TasaEnfermedad / 100) * (DiasPeriodo)
                        Else
                            Enfermedad = .SueldoIntegrado * (TasaEnfermedad / 100) * (DiasPeriodo)
                        End If
                        If .SueldoIntegrado >= (CVST * FacturaDia) Then
                            InvedezVejez = (FacturaDia * CVST) * (TasaInvalidez / 100) * DiasPeriodo
                        Else
                            InvedezVejez = .SueldoIntegrado * (TasaInvalidez / 100) * DiasPeriodo
                        End If
                        If CajaRetiro < 0 Then CajaRetiro = 0
                        ' This assignment replaces any earlier total of 52, and 52A is cleared.
                        gConceptos("52").Total = CajaRetiro + CajaPatronal + Maternidad + Enfermedad + InvedezVejez
                        gConceptos("52A").Total = 0

                    End If
                End With
            End If

            ' This check runs after every branch, including the captured one, so a worker whose
            ' current integrated salary is below the scaled SalarioMinimoDf always ends with 52
            ' and 52A at zero.
            If mTRABAJADOR.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                gConceptos("52").Total = 0
                gConceptos("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 52B is set, to the first nonzero of Cap1 to Cap3; otherwise its Total is
    ''' left as it was.
    ''' </summary>
    Public Function d_52B_IMSS_PANT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gConceptos("52B").Capturado = True Then
                If gConceptos("52B").Cap1 <> 0 Then
                    gConceptos("52B").Total = gConceptos("52B").Cap1
                Else
                    If gConceptos("52B").Cap2 <> 0 Then
                        gConceptos("52B").Total = gConceptos("52B").Cap2
                    Else
                        If gConceptos("52B").Cap3 <> 0 Then
                            gConceptos("52B").Total = gConceptos("52B").Cap3
                        Else
                            gConceptos("52B").Total = 0
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_52B_IMSS_PANT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A captured nonzero Cap1 overwrites both, while an uncaptured
    ''' 53 copies the total of 45, so 45 must already hold its value for the period.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gConceptos("53").Capturado = True Then
                If gConceptos("53").Cap1 <> 0 Then
                    gConceptos("53").Total = gConceptos("53").Cap1
                    ' A captured 53 with Cap1 equal to 0 changes neither total.
                    gConceptos("45").Total = gConceptos("53").Cap1
                End If
            Else
                gConceptos("53").Total = gConceptos("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 54 and 54A to the same amount: the captured nonzero Cap1, or otherwise the total of
    ''' concept 42. A captured zero Cap1 leaves both untouched.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If gConceptos("54").Capturado = True Then
                If gConceptos("54").Cap1 <> 0 Then
                    gConceptos("54").Total = gConceptos("54").Cap1
                    gConceptos("54A").Total = gConceptos("54").Cap1
                End If
            Else
                gConceptos("54").Total = gConceptos("42").Total
                gConceptos("54A").Total = gConceptos("42").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 54B is set, to Cap1; uncaptured, its Total stays as it was. The method is
    ''' Overridable, so a derived class can replace this rule.
    ''' </summary>
    Public Overridable Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("54B").Capturado = True Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("54C").Capturado = True Then
                ' As with 54B, an uncaptured 54C keeps its existing Total.
                If mCONCEPTOS("54C").Cap1 <> 0 Then mCONCEPTOS("54C").Total = mCONCEPTOS("54C").Cap1 Else mCONCEPTOS("54C").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 55 from Cap1 when it is captured; otherwise it computes it through
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia from the totals of PERC, 51, 51A and 52, so those
    ''' concepts must be computed before this call.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim gConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim gPeriodo As CLS_PERIODO = mPERIODO
                If gConceptos("55").Capturado = True Then
                    ' A captured 55 takes Cap1 even when it is zero, unlike the concepts above
                    ' that check for a nonzero capture.
                    gConceptos("55").Total = gConceptos("55").Cap1
                Else
                    .LoadKardexBasico()
                    ' LoadKardexBasico runs on the worker before every uncaptured calculation. The
                    ' last five amounts passed are fixed at 0.
                    gConceptos("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(.ClaveCompania, .Clave, gPeriodo.TipoNomina, gPeriodo.Clave, gConceptos("PERC").Total, gConceptos("51").Total, gConceptos("51A").Total, gConceptos("52").Total, 0, 0, 0, 0, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
End Class
