' Computes one worker's payroll concepts for a pay period. Most methods read captured inputs Cap1
' to Cap3 from a shared concept collection keyed by code and write that concept's Total, Exento
' and Gravado. They add the taxable part to the "PGR1" running total and the exempt part to
' "EXEN". All methods change the same collection in place, so call order matters: the proportional
' vacation premium reads the Total and Cap1 that the vacation methods (20, 20A) leave behind, and
' those two pass day counts through the "DVAC" concept. Exempt ceilings are multiples of the
' GetSalarioMinimo_ value and of settings in gPARAMS02.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO

#Region "CPS2a"
    ''' <summary>
    ''' Retroactive premium supplied already split: Cap1 is the taxable amount and Cap2 the exempt
    ''' amount. For example, Cap1=1000 and Cap2=200 give Total 1200, PGR1 +1000 and EXEN +200. None
    ''' of these functions assigns a return value, so results reach the caller only through the
    ''' collection.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PRIMA RETROACTIVO BIWEEKLY
        'SELTERA
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dblParte_Gravada As Double
        Dim dblParte_Exenta As Double
        Try
            collConceptos = mCONCEPTOS
            ' Both doubles start at 0, so a zero capture leaves its part at 0 and the sum stays
            ' correct.
            If collConceptos("14").Cap1 <> 0 Then dblParte_Gravada = collConceptos("14").Cap1
            If collConceptos("14").Cap2 <> 0 Then dblParte_Exenta = collConceptos("14").Cap2
            collConceptos("14").Total = dblParte_Gravada + dblParte_Exenta
            'les sumo el concepto al pgr1
            collConceptos("PGR1").Total += dblParte_Gravada
            collConceptos("EXEN").Total += dblParte_Exenta
            collConceptos("14").Exento = dblParte_Exenta
            collConceptos("14").Gravado = dblParte_Gravada
        Catch ex As Exception
            ' The error is only shown, not rethrown. Any totals already added before the failure
            ' stay in PGR1 and EXEN, and the caller continues.
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double shifts pay two daily wages per captured shift, with nothing exempt. For example,
    ''' Cap1=3 and SueldoDiario=400 give 3 × 800 = 2400.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            collConceptos = mCONCEPTOS
            ' Both branches produce the same result, because with Cap1 = 0 the multiplication also
            ' yields 0.
            If collConceptos("15").Capturado = True Then
                If collConceptos("15").Cap1 <> 0 Then
                    collConceptos("15").Total = collConceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    collConceptos("15").Total = 0
                End If
            Else
                collConceptos("15").Total = collConceptos("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            collConceptos("PGR1").Total += collConceptos("15").Total
            collConceptos("15").Exento = 0
            collConceptos("15").Gravado = collConceptos("15").Total - collConceptos("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonus paid as Cap1 days of daily wage plus a fixed amount in Cap2, fully taxable. For
    ''' example, Cap1=2, SueldoDiario=500 and Cap2=300 give 1300.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/* PAGO DE BONOS */
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim X As CLS_TRABAJADORc
        Try
            X = mTRABAJADOR
            collConceptos = mCONCEPTOS
            collConceptos("16").Total = (collConceptos("16").Cap1 * X.SueldoDiario) + collConceptos("16").Cap2
            collConceptos("PGR1").Total += collConceptos("16").Total
            collConceptos("16").Exento = 0
            collConceptos("16").Gravado = collConceptos("16").Total - collConceptos("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Event pay takes the captured Cap1 amount as-is and treats it as fully taxable.
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/* PAGO DE BONOS */
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim X As CLS_TRABAJADORc
        Try
            X = mTRABAJADOR
            collConceptos = mCONCEPTOS
            collConceptos("16A").Total = collConceptos("16A").Cap1
            collConceptos("PGR1").Total += collConceptos("16A").Total
            collConceptos("16A").Exento = 0
            collConceptos("16A").Gravado = collConceptos("16A").Total - collConceptos("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same handling as 16A: the Cap1 amount becomes the Total and all of it is taxable.
    ''' </summary>
    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/* PAGO DE BONOS */
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim X As CLS_TRABAJADORc
        Try
            X = mTRABAJADOR
            collConceptos = mCONCEPTOS
            collConceptos("16B").Total = collConceptos("16B").Cap1
            collConceptos("PGR1").Total += collConceptos("16B").Total
            collConceptos("16B").Exento = 0
            collConceptos("16B").Gravado = collConceptos("16B").Total - collConceptos("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay is Cap1 days at double daily wage plus a Cap2 amount. The whole Total is first
    ''' added to PGR1, then the exempt share is moved from PGR1 to EXEN.
    ''' </summary>
    Function p_17_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dblSALARIO_MINIMO As Double
        Dim X As CLS_TRABAJADORc
        Dim Y As CLS_PERIODO
        Try
            X = mTRABAJADOR
            collConceptos = mCONCEPTOS
            Y = mPERIODO
            ' The minimum wage sets the exemption ceiling used below.
            dblSALARIO_MINIMO = GetSalarioMinimo_(X, Y)
            collConceptos("17").Total = (collConceptos("17").Cap1 * X.SueldoDiario * 2) + collConceptos("17").Cap2
            collConceptos("PGR1").Total += collConceptos("17").Total
            collConceptos("17").Exento = 0
            ' Fewer than 2 days caps the exemption at 5 minimum wages; otherwise the cap is 10.
            ' The cap applies only when half the Total exceeds it, and otherwise Exento stays 0.
            ' For example, Total 800 with a minimum wage of 50 gives half 400 > 250, so Exento 250
            ' and Gravado 550.
            If collConceptos("17").Cap1 < 2 Then
                If ((collConceptos("17").Total / 2) > (dblSALARIO_MINIMO * 5)) Then collConceptos("17").Exento = dblSALARIO_MINIMO * 5
            Else
                If ((collConceptos("17").Total / 2) > (dblSALARIO_MINIMO * 10)) Then collConceptos("17").Exento = dblSALARIO_MINIMO * 10
            End If
            collConceptos("17").Gravado = collConceptos("17").Total - collConceptos("17").Exento
            ' This undoes the exempt part of the full Total added above, so PGR1 ends up with only
            ' Gravado.
            collConceptos("PGR1").Total -= collConceptos("17").Exento
            collConceptos("EXEN").Total += collConceptos("17").Exento
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium pays days × daily wage × gPARAMS02.PrimaDominical. Up to one minimum wage per
    ''' Sunday is exempt and goes to EX19; any excess is added to PGR1. Nothing is computed unless
    ''' the concept is Capturado.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/* PRIMA DOMINICAL PAGADA */
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dblSALARIO_MINIMO As Double
        Dim Y As CLS_PERIODO
        Dim X As CLS_TRABAJADORc
        Try
            X = mTRABAJADOR
            Y = mPERIODO
            collConceptos = mCONCEPTOS
            If collConceptos("19").Capturado = True Then
                ' The Cap2 test is true whether Cap2 is zero or not, so this branch runs whenever
                ' Cap1 = 0. It then takes the Sunday count from Cap2.
                If ((collConceptos("19").Cap1 = 0) And ((Not (collConceptos("19").Cap2 = 0)) Or collConceptos("19").Cap2 = 0)) Then
                    collConceptos("19").Total = collConceptos("19").Cap2 * X.SueldoDiario * gPARAMS02.PrimaDominical
                    dblSALARIO_MINIMO = GetSalarioMinimo_(X, Y)
                    ' The exemption limit is one minimum wage per Sunday in Cap2. If the Total
                    ' stays under it, the whole amount is exempt and PGR1 is untouched.
                    If collConceptos("19").Total > (dblSALARIO_MINIMO * collConceptos("19").Cap2) Then
                        '                 /*COLOCO LA PARTE EXENTA EN otroS PAGOS*/
                        collConceptos("EX19").Total = dblSALARIO_MINIMO * collConceptos("19").Cap2
                        collConceptos("PGR1").Total = collConceptos("PGR1").Total + (collConceptos("19").Total - (dblSALARIO_MINIMO * collConceptos("19").Cap2))
                        collConceptos("19").Exento = dblSALARIO_MINIMO * collConceptos("19").Cap2 '/*COLOCO LA PARTE EXENTA EN PRIMA DOMINICAL*/
                        collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                    Else
                        '                 /*COLOCO LA PARTE EXENTA EN BONOS*/
                        collConceptos("EX19").Total = collConceptos("19").Total '           /*COLOCO LA PARTE EXENTA EN PRIMA DOMINICAL*/
                        collConceptos("19").Exento = collConceptos("19").Total
                        collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                    End If
                Else
                    If Not (collConceptos("19").Cap1 = 0) Then
                        ' Exclusion lists are comma-delimited strings searched for ",value,". A
                        ' list therefore needs leading and trailing commas for its first and last
                        ' entries to match. A nonzero InStr position counts as True.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & X.TipoTrabajador.Trim & ",") Then GoTo SALIDA
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & X.ClaveDepartamento.Trim & ",") Then GoTo SALIDA
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & X.ClavePuesto.Trim & ",") Then GoTo SALIDA
                        ' Workers whose rest day is Sunday get no premium here. Like the list
                        ' checks above, this jumps past the EXEN update.
                        If X.Descanso1.Trim = "DOMINGO" Or X.Descanso2.Trim() = "DOMINGO" Then GoTo SALIDA
                        ' The Total uses the unclamped day count, computed before Cap1 is capped
                        ' on the next line.
                        collConceptos("19").Total = collConceptos("19").Cap1 * X.SueldoDiario * gPARAMS02.PrimaDominical
                        dblSALARIO_MINIMO = GetSalarioMinimo_(X, Y)
                        ' Only the exemption limit uses the capped count, and the cap is written
                        ' back into the collection. For example, Cap1=3, SueldoDiario=400 and
                        ' PrimaDominical=0.25 give Total 300. With a minimum wage of 80 the limit
                        ' is 160, so EX19=160 and PGR1 +140.
                        If (collConceptos("19").Cap1 > 2) Then collConceptos("19").Cap1 = 2
                        If collConceptos("19").Total > (dblSALARIO_MINIMO * collConceptos("19").Cap1) Then
                            '/*COLOCO LA PARTE EXENTA EN otroS PAGOS*/
                            collConceptos("EX19").Total = dblSALARIO_MINIMO * collConceptos("19").Cap1
                            collConceptos("PGR1").Total = collConceptos("PGR1").Total + (collConceptos("19").Total - (dblSALARIO_MINIMO * collConceptos("19").Cap1))
                            collConceptos("19").Exento = dblSALARIO_MINIMO * collConceptos("19").Cap1 '           /*COLOCO LA PARTE EXENTA EN PRIMA DOMINICAL*/
                            collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento '          /*COLOCO LA PARTE EXENTA EN PRIMADOMINICAL*/
                        Else
                            collConceptos("EX19").Total = collConceptos("19").Total '          /*COLOCO LA PARTE EXENTA EN BONOS*/
                            collConceptos("19").Exento = collConceptos("19").Total '          /*COLOCO LA PARTE EXENTA EN PRIMA DOMINICAL*/
                            collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                        End If
                    End If
                End If
            End If
            '         /* TOTAL DE PAGOS EXENTOS PARA EL CALCULO DE IMPUESTOS*/
            collConceptos("EXEN").Total = collConceptos("EXEN").Total + collConceptos("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' A jump to this label lands after End Try, so excluded workers skip adding EX19 to EXEN.
SALIDA:
    End Function
    ''' <summary>
    ''' Sunday premium without the exclusion lists or the 2-day cap. Only a nonzero Cap1 computes
    ''' anything; Capturado with Cap1 = 0 leaves concept 19 unchanged. EX19.Total, whatever it
    ''' holds, is still added to EXEN. For example, Cap1=2, SueldoDiario=300 and factor 0.25 give
    ''' 150. With a minimum wage of 100 the limit is 200, so all 150 is exempt.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_NORMAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/* PRIMA DOMINICAL PAGADA */
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim dblSALARIO_MINIMO As Double
        Dim Y As CLS_PERIODO
        Dim X As CLS_TRABAJADORc
        Try
            X = mTRABAJADOR
            Y = mPERIODO
            collConceptos = mCONCEPTOS
            If ((Not (collConceptos("19").Cap1 = 0)) Or collConceptos("19").Capturado = True) Then
                If Not (collConceptos("19").Cap1 = 0) Then
                    collConceptos("19").Total = collConceptos("19").Cap1 * X.SueldoDiario * gPARAMS02.PrimaDominical
                    dblSALARIO_MINIMO = GetSalarioMinimo_(X, Y)
                    If collConceptos("19").Total > (dblSALARIO_MINIMO * collConceptos("19").Cap1) Then
                        '/*COLOCO LA PARTE EXENTA EN otroS PAGOS*/
                        collConceptos("EX19").Total = dblSALARIO_MINIMO * collConceptos("19").Cap1
                        collConceptos("PGR1").Total = collConceptos("PGR1").Total + (collConceptos("19").Total - (dblSALARIO_MINIMO * collConceptos("19").Cap1))
                        collConceptos("19").Exento = dblSALARIO_MINIMO * collConceptos("19").Cap1 '          /*COLOCO LA PARTE EXENTA EN PRIMA DOMINICAL*/
                        collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento '          /*COLOCO LA PARTE EXENTA EN PRIMADOMINICAL*/
                    Else
                        collConceptos("EX19").Total = collConceptos("19").Total ' /*COLOCO LA PARTE EXENTA EN BONOS*/
                        collConceptos("19").Exento = collConceptos("19").Total '/*COLOCO LA PARTE EXENTA EN PRIMA DOMINICAL*/
                        collConceptos("19").Gravado = collConceptos("19").Total - collConceptos("19").Exento
                    End If
                End If
            End If
            '         /* TOTAL DE PAGOS EXENTOS PARA EL CALCULO DE IMPUESTOS*/
            collConceptos("EXEN").Total = collConceptos("EXEN").Total + collConceptos("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_NORMAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation pay in days × daily wage, fully taxable. Days come from the first nonzero of Cap1,
    ''' Cap2 and Cap3, or else from DVAC.Total when it is positive.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim X As CLS_TRABAJADORc
        Try
            X = mTRABAJADOR
            collConceptos = mCONCEPTOS
            If collConceptos("20").Cap1 <> 0 Then
                collConceptos("20").Total = collConceptos("20").Cap1 * X.SueldoDiario
                ' Only the Cap1 path publishes the day count in DVAC, and p_20A_VAC_NO_DISF_ later
                ' reads it. For example, Cap1=6 and SueldoDiario=500 give Total 3000 and DVAC 6.
                collConceptos("DVAC").Cap1 = collConceptos("20").Cap1
                collConceptos("DVAC").Total = collConceptos("DVAC").Cap1
            ElseIf collConceptos("20").Cap2 <> 0 Then
                collConceptos("20").Total = collConceptos("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf collConceptos("20").Cap3 <> 0 Then
                collConceptos("20").Total = collConceptos("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf collConceptos("DVAC").Total > 0 Then
                collConceptos("20").Total = X.SueldoDiario * collConceptos("DVAC").Total
                collConceptos("20").Cap1 = collConceptos("DVAC").Total
            End If
            collConceptos("PGR1").Total += collConceptos("20").Total
            collConceptos("20").Exento = 0
            collConceptos("20").Gravado = collConceptos("20").Total - collConceptos("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim X As CLS_TRABAJADORc
        Try
            collConceptos = mCONCEPTOS
            ' When not captured, days come from DVAC.Total, which may already hold what
            ' p_20_VACACIONES_ set if it ran first. When captured, Cap1 days are written back into
            ' DVAC.Cap1, including 0.
            If Not collConceptos("20A").Capturado Then
                collConceptos("20A").Total = mTRABAJADOR.SueldoDiario * collConceptos("DVAC").Total
                collConceptos("20A").Cap1 = collConceptos("DVAC").Total
            Else
                If Not (collConceptos("20A").Cap1 = 0) Then
                    collConceptos("20A").Total = collConceptos("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    collConceptos("DVAC").Cap1 = collConceptos("20A").Cap1
                Else
                    collConceptos("20A").Total = 0
                    collConceptos("DVAC").Cap1 = collConceptos("20A").Cap1
                End If
            End If
            collConceptos("PGR1").Total += collConceptos("20A").Total
            collConceptos("20A").Exento = 0
            collConceptos("20A").Gravado = collConceptos("20A").Total - collConceptos("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Chooses the vacation premium method from gPARAMS02.TipoPrimaVacacional: "P" for
    ''' proportional, "A" for anniversary. Any other value leaves concept 21 unchanged.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim collCONC_ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim eEX21 As CLS_CONCEPTO
        Dim X As CLS_TRABAJADORc
        Dim Y As CLS_PERIODO
        Try
            collConceptos = mCONCEPTOS
            X = mTRABAJADOR
            Y = mPERIODO
            collCONC_ANUALES = mCONCEPTOSANUALES
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(X, Y, collConceptos, collCONC_ANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(X, Y, collConceptos, collCONC_ANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation premium. The percentage comes from a seniority table, and up to 15
    ''' minimum wages are exempt. The exemption is reduced by the yearly EX21 accumulated so far
    ''' when annual concepts are supplied.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim collConceptos As CLS_COLLECTION_CONCEPTOS
        Dim collCONC_ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim eEX21 As CLS_CONCEPTO
        Dim dblEXENCION21 As Double
        Dim dblDIAS_VACACIONES As Integer = 0
        Dim dblPORC_VACACIONES As Double = 0
        Dim dblDIFERENCIA_PRIMA_VACAC As Double
        Dim drVacacionesLey() As DataRow
        Dim dSalarioMinimo As Double
        Dim anioIngreso As Double
        Dim X As CLS_TRABAJADORc
        Dim Y As CLS_PERIODO

        Try
            collConceptos = mCONCEPTOS
            X = mTRABAJADOR
            Y = mPERIODO
            collCONC_ANUALES = mCONCEPTOSANUALES
            ' The exemption ceiling is 15 minimum wages. For example, a minimum wage of 100 gives
            ' 1500.
            dSalarioMinimo = GetSalarioMinimo_(X, Y) * 15
            ' Seniority is the year in progress: whole days from hire to period start divided by
            ' 365, truncated, then plus 1. For example, 800 days gives 2.19, then 2, then 3.
            anioIngreso = DateDiff(DateInterval.Day, X.FechaIngreso, Y.FechaInicial) / 365
            anioIngreso = Decimal.Truncate(anioIngreso)
            anioIngreso += 1
            'TABLA DE PORCENTAJE DE PRIMA Y DIAS DE VACACIONES SEGUN ANTIGUEDAD
            drVacacionesLey = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & X.TipoTrabajador.Trim() & "' AND antiguedad = '" & anioIngreso & "'")
            ' The row is matched by worker type and seniority. If no row is found, the percentage
            ' stays 0 and the uncaptured or Cap1-based premium comes out 0. porcentaje_prima is
            ' stored as a percent, so 25 becomes 0.25.
            If (drVacacionesLey.Length > 0) Then
                dblDIAS_VACACIONES = drVacacionesLey(0).Item("dias_vacaciones")
                dblPORC_VACACIONES = drVacacionesLey(0).Item("porcentaje_prima")
                dblPORC_VACACIONES = dblPORC_VACACIONES / 100
            End If
            ' Captured inputs in precedence order: Cap1 days × wage × table percent; else Cap2 as
            ' a direct amount; else Cap3 percent of the 20 and 20A totals. The fraction used is
            ' written back into Cap2, overwriting the captured value.
            If (collConceptos("21").Capturado) Then
                If Not (collConceptos("21").Cap1 = 0) Then
                    collConceptos("21").Total = collConceptos("21").Cap1 * X.SueldoDiario * dblPORC_VACACIONES
                    collConceptos("21").Cap2 = dblPORC_VACACIONES

                ElseIf (Not (collConceptos("21").Cap2 = 0)) Then
                    collConceptos("21").Total = collConceptos("21").Cap2

                ElseIf (Not (collConceptos("21").Cap3 = 0)) Then
                    collConceptos("21").Total = ((collConceptos("20").Total + collConceptos("20A").Total)) * (collConceptos("21").Cap3 / 100)
                    collConceptos("21").Cap2 = (collConceptos("21").Cap3 / 100)
                Else
                    collConceptos("21").Total = 0
                End If
            Else
                ' When not captured, the premium is the table percent of both vacation totals. For
                ' example, 3000 + 0 at 25% gives 750, and Cap1 records the combined days.
                collConceptos("21").Total = ((collConceptos("20").Total + collConceptos("20A").Total)) * dblPORC_VACACIONES
                collConceptos("21").Cap1 = collConceptos("20").Cap1 + collConceptos("20A").Cap1
                collConceptos("21").Cap2 = dblPORC_VACACIONES
            End If
            ' With annual data, the remaining exemption is 15 minimum wages minus the EX21 already
            ' accumulated this year. The full amount applies when the period starts the year.
            If Not (collCONC_ANUALES Is Nothing) Then
                eEX21 = collCONC_ANUALES("EX21")
                '            'Verificando si la vacaciones del trabajador son en su aniversario.'
                If (Y.IsAnioInicio = True) Then
                    dblDIFERENCIA_PRIMA_VACAC = dSalarioMinimo
                Else
                    ' The amounts are compared through their string forms. Equal text means
                    ' nothing remains, and a negative difference is clamped to 0 below. For
                    ' example, 1500 - 1200 leaves 300, so a premium of 750 splits into 300 exempt
                    ' and 450 added to PGR1.
                    If dSalarioMinimo.ToString = eEX21.AcumuladoAnual.ToString Then dblDIFERENCIA_PRIMA_VACAC = 0 Else dblDIFERENCIA_PRIMA_VACAC = dSalarioMinimo - eEX21.AcumuladoAnual
                End If
                If (dblDIFERENCIA_PRIMA_VACAC < 0) Then dblDIFERENCIA_PRIMA_VACAC = 0
                ' If the remaining exemption exceeds the premium, all of it is exempt and nothing
                ' is added to PGR1. If they are exactly equal, the next branch runs and adds 0 to
                ' PGR1.
                If dblDIFERENCIA_PRIMA_VACAC > collConceptos("21").Total Then
                    collConceptos("EX21").Total = collConceptos("21").Total '         '/*COLOCO LA PARTE EXENTA EN PRIMA VACACIONAL*/
                    collConceptos("21").Exento = collConceptos("21").Total
                    collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                ElseIf dblDIFERENCIA_PRIMA_VACAC > 0 Then
                    collConceptos("EX21").Total = dblDIFERENCIA_PRIMA_VACAC ' '/*COLOCO LA PARTE EXENTA EN PRIMA VACACIONAL*/
                    '            coloco la diferencia de prima gravada en e/conceptoS PAGOS
                    eEX21 = collConceptos("PGR1")
                    eEX21.Total += collConceptos("21").Total - dblDIFERENCIA_PRIMA_VACAC
                    collConceptos("21").Exento = dblDIFERENCIA_PRIMA_VACAC ' '/*COLOCO LA PARTE EXENTA EN PRIMA VACACIONAL*/
                    collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                Else
                    ' With no exemption left, a fixed 0.01 is still marked exempt, even when the
                    ' premium is 0. Gravado is floored at 0 so it never turns negative.
                    collConceptos("EX21").Total = 0.01
                    collConceptos("21").Exento = 0.01 '             /*COLOCO LA PARTE EXENTA EN PRIMA VACACIONAL*/
                    collConceptos("21").Gravado = Math.Max(0, collConceptos("21").Total - collConceptos("21").Exento)
                    collConceptos("PGR1").Total += collConceptos("21").Gravado
                End If
            Else
                ' Without annual data, each call may exempt a full 15 minimum wages. For example,
                ' a premium of 2000 against 1500 gives 1500 exempt and 500 to PGR1.
                If ((collConceptos("21").Total > dSalarioMinimo) And collConceptos("21").Total > 0) Then
                    collConceptos("EX21").Total = dSalarioMinimo ' '/*COLOCO LA PARTE EXENTA EN PRIMA VACACIONAL*/
                    '            ''coloco la diferencia de prima gravada en e/conceptoS PAGOS
                    eEX21 = collConceptos("PGR1")
                    eEX21.Total = eEX21.Total + (collConceptos("21").Total - collConceptos("EX21").Total)
                    collConceptos("21").Exento = dSalarioMinimo ' '/*COLOCO LA PARTE EXENTA EN PRIMA VACACIONAL*/
                    collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                Else
                    collConceptos("EX21").Total = collConceptos("21").Total ' '/*COLOCO LA PARTE EXENTA EN PRIMA VACACIONAL*/
                    collConceptos("21").Exento = collConceptos("21").Total ' '/*COLOCO LA PARTE EXENTA EN PRIMA VACACIONAL*/
                    collConceptos("21").Gravado = collConceptos("21").Total - collConceptos("21").Exento
                End If
            End If
            ' Whichever path ran, the EX21 amount set above is added to the EXEN total.
            eEX21 = collConceptos("EXEN")
            eEX21.Total = eEX21.Total + collConceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
#End Region
End Class
