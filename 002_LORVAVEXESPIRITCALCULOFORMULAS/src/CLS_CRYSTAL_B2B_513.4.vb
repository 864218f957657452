' Computes one worker's payroll concepts for a period: attendance and productivity bonuses, the
' savings fund and its interest, and the savings fund returns and liquidations. Every method reads
' and writes entries of the shared concept collection, keyed by code. A captured value (Capturado
' with Cap1..Cap3) overrides the calculation; otherwise the amount comes from worker data, day
' concepts or balances. Call order matters: 41B reads 40B and 41C writes 40B, 44Z takes in and
' zeroes 44, 44A and 28, and two methods write concept 43. Exceptions are shown in a message box
' and swallowed, so fields written before a failure stay in the collection.
Imports LORVAVEX.ESPIRIT.CLS_FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes 41A. A captured Cap2 wins over Cap1 only when it is nonzero. Then, for company
    ''' "012" in periods flagged IsMesFin, it adds a fixed amount chosen by the position key. The
    ''' result is copied to 53E, added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim lPeriodo As CLS_PERIODO = mPERIODO
                '--- Asignando Valor 
                If .Item("41A").Capturado Then
                    ' A captured Cap2 of 0 falls back to Cap1, so Cap2 cannot be used to force a
                    ' zero.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' When nothing is captured, Total keeps its incoming value, so the amounts below
                ' add on top of it. VB's And does not short-circuit, so both sides are always
                ' evaluated.
                If lTrabajador.ClaveCompania.Trim = "012" And lPeriodo.IsMesFin Then
                    ' Mid(...,5,3) takes three characters from 1-based position 5. For example, a
                    ' trimmed key "ABCD605X" gives "605" and adds 100. The three code groups do
                    ' not overlap, so at most one amount is added.
                    If Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "605" Or Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "615" Or Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "610" Or Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "612" Or Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "613" Or Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "616" Or Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "601" Or Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "607" Or Mid(lTrabajador.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                '=> B2B 53E ====================================
                .Item("53E").Total = .Item("41A").Total

                ' Sumando Percepcion Gravada
                .Item("PGR1").Total += .Item("41A").Total

                ' Exento is forced to zero so Gravado equals Total. PGR1 above has already
                ' received the full amount.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            ' The exception is not rethrown, so the caller carries on with whatever was written to
            ' the collection before the failure.
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 41B. A captured value takes Cap1. Uncaptured workers of company "005" and branch
    ''' "005" receive 40B's Cap1. Any other uncaptured worker keeps the incoming Total, which is
    ''' still added to PGR1 as fully taxable.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                '--- Asignando Valor 
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If lTrabajador.ClaveCompania.Trim = "005" And lTrabajador.ClaveSucursal.Trim = "005" Then
                        ' This reads 40B's captured Cap1, not its Total, so the result does not
                        ' depend on whether p_41C has already written 40B.Total.
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                '--- Sumando Percepcion Gravada
                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 41C. In the captured case Cap1 is a count of days times SueldoDiario; for example,
    ''' Cap1 2 with SueldoDiario 300 gives 600. Whenever 41C is set, 40B is given the same amount
    ''' and made fully taxable.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim IDEX As Double
                '--- Asignando Valor 
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * lTrabajador.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' Unlike the other fields tested here, CategoriaFactor is compared without
                    ' Trim, so a padded "S " does not qualify.
                    If lTrabajador.ClaveCompania.Trim = "002" And lTrabajador.CategoriaFactor = "S" And (lTrabajador.TipoTrabajador.Trim = "SNA" Or lTrabajador.TipoTrabajador.Trim = "SPA") And (lTrabajador.ClaveDepartamento.Trim = "304" Or lTrabajador.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = lTrabajador.SueldoDiario
                        ' IDEX is DAUS minus DIASO. For example, DAUS 15 and DIASO 14 give IDEX 1,
                        ' which cancels the payment, as does any nonzero DIASR.
                        IDEX = .Item("DAUS").Total - .Item("DIASO").Total
                        If IDEX <> 0 Or .Item("DIASR").Total <> 0 Then '- El 41C solo lo paga cuando labora todos los dias ----
                            .Item("41C").Total = 0
                        End If
                        ' 40B is written only for eligible or captured workers; for everyone else
                        ' it keeps the value it came in with.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                '--- Sumando Percepcion Gravada
                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 41D. A captured Cap1 replaces Total; otherwise the incoming Total is kept. The
    ''' whole amount goes to PGR1 and is taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '--- Asignando Valor 
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1
                '--- Sumando Percepcion Gravada
                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 41E in the same way as 41D: a captured Cap1 replaces Total, and the full amount is
    ''' added to PGR1 as taxable.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                '--- Asignando Valor 
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
                '--- Sumando Percepcion Gravada
                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings fund 42. The amount is either captured or SueldoDiario times the
    ''' eligible days times a factor chosen by worker type. It is capped by a prorated 13% limit,
    ''' and its exempt part is limited by the monthly exemption left over. The exempt part goes to
    ''' EX42 and the taxable remainder to PSGR. MOD_CALCULO "F" drops vacation days and clears 42
    ''' unless it is IsFiniquito; TipoNomina 6 zeroes 42; company "001" executives have 42 taken out
    ''' of concept 13.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            With mPERIODO
                Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim lConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim MANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim lSalarioMinimo, lTopeMM, lExencion As Double
                Dim mDIAS_FQT As Integer
                Dim TOTAL_DIAS, DIASVAC, DIASPAGO As Double
                Dim IDG As Double = 0 'Ingresos Dias Guardados
                Dim LiquidacionDiasFaIntActivas As Double = 0
                ' The cap base and the exemption base are chosen by separate flags (AplicaUma "SI"
                ' and Exento_UMA), so one can use UMA_Diario while the other uses SalarioMinimoDf.
                lSalarioMinimo = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lSalarioExencion As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                DIASVAC = lConceptos.Item("DVAC").Total
                ' In mode "F", vacation days count neither toward the cap's days nor toward the
                ' paid days.
                If MOD_CALCULO = "F" Then DIASVAC = 0


                Dim drE As DataRow()

                '##############################################################################
                '- TOPE DE 13%
                '##############################################################################
                lTopeMM = lSalarioMinimo * 30 * 10 * 0.13
                ' Worked example: a base of 100 gives 100*30*10*0.13 = 3900 per 30 days; with DNOM
                ' 15 and the other day concepts at 0, the cap is 3900/30*15 = 1950.
                lTopeMM = lTopeMM / 30 * (lConceptos.Item("DNOM").Total + DIASVAC + lConceptos.Item("SEPD").Total + lConceptos.Item("DPEND").Total + lConceptos.Item("DIASO").Total)
                lExencion = lSalarioExencion * 30 * 10 * 0.13
                ' The monthly exemption is reduced by what EX42 has already accumulated this month
                ' in the second collection, then floored at zero. For example, 3900 - 3000 leaves
                ' 900, while an accumulation of 4000 leaves 0.
                lExencion = lExencion - MANUAL.Item("EX42").AcumuladoMensual
                lExencion = IIf(lExencion <= 0, 0, lExencion)


                mDIAS_FQT = .Dias

                '--- Validando Si esta Capturado
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        DIASPAGO = mCONCEPTOS.Item("42").Total
                    Else
                        DIASPAGO = 0
                        mCONCEPTOS.Item("42").Total = DIASPAGO
                    End If

                    ' Clearing Cap1..Cap3 and Capturado means later reads of 42 do not treat it as
                    ' captured in mode "F".
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        DIASPAGO = 0
                        mCONCEPTOS.Item("42").Cap1 = DIASPAGO
                        mCONCEPTOS.Item("42").Cap2 = DIASPAGO
                        mCONCEPTOS.Item("42").Cap3 = DIASPAGO
                        mCONCEPTOS.Item("42").Total = DIASPAGO
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    lConceptos.Item("42").Exento = DIASPAGO
                Else

                    ' InStr returns a positive position when the key is found, which converts to
                    ' True. The parameter lists must have a comma around every key, e.g.
                    ' ",304,1022,". The GoTo skips all remaining steps, so 42 keeps its incoming
                    ' Total and nothing is added to PSGR.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," + lTrabajador.ClaveDepartamento.Trim + ",") Then GoTo salirProceso
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," + lTrabajador.ClavePuesto.Trim + ",") Then GoTo salirProceso

                    TOTAL_DIAS = lConceptos.Item("DVIG").Total + DIASVAC + lConceptos.Item("SEPD").Total + lConceptos.Item("DPEND").Total
                    IDG = DIASVAC + lConceptos.Item("DIASC").Total + lConceptos.Item("DPEND").Total + lConceptos.Item("SEPD").Total
                    LiquidacionDiasFaIntActivas = lConceptos.Item("DAUS").Total - lConceptos.Item("DIASO").Total
                    ' Paid days are DVIG plus IDG minus (DAUS - DIASO). For example, DVIG 15, IDG
                    ' 0, DAUS 2 and DIASO 0 give 13 days. A negative result is clamped to 0 below.
                    TOTAL_DIAS = lConceptos.Item("DVIG").Total + IDG - LiquidacionDiasFaIntActivas

                    If TOTAL_DIAS <= 0 Then TOTAL_DIAS = 0

                    Dim FactorFondoAhorro As Double
                    ' Only the first character of the trimmed TipoTrabajador decides the factor:
                    ' "S" selects FondoAhorroSp, anything else FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FactorFondoAhorro = gPARAMS02.FondoAhorroSp
                    Else
                        FactorFondoAhorro = gPARAMS02.FondoAhorroCp
                    End If

                    ' Example: SueldoDiario 500 times 13 days times a factor of 0.1 gives 650.
                    DIASPAGO = lTrabajador.SueldoDiario * TOTAL_DIAS * FactorFondoAhorro

                    ' Cap1 keeps the day count, while Total holds the money amount.
                    lConceptos.Item("42").Cap1 = TOTAL_DIAS

                    lConceptos.Item("42").Total = DIASPAGO
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        DIASPAGO = 0
                        mCONCEPTOS.Item("42").Cap1 = DIASPAGO
                        mCONCEPTOS.Item("42").Cap2 = DIASPAGO
                        mCONCEPTOS.Item("42").Cap3 = DIASPAGO
                        mCONCEPTOS.Item("42").Total = DIASPAGO
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    ' The capped amount is then split into exempt and taxable parts. For example,
                    ' 650 stays under a cap of 1950; with 900 of exemption left it is all exempt,
                    ' and with 500 left, 500 is exempt and 150 is taxable.
                    If DIASPAGO > lTopeMM Then DIASPAGO = lTopeMM

                    If DIASPAGO > lExencion Then
                        lConceptos.Item("42").Exento = lExencion
                    Else
                        lConceptos.Item("42").Exento = DIASPAGO
                    End If
                End If

                ' This rewrites Total with the capped amount, replacing the uncapped value written
                ' earlier. In the captured branch it writes the same value again.
                lConceptos.Item("42").Total = DIASPAGO

                lConceptos.Item("EX42").Total = lConceptos.Item("42").Exento

                ' PSGR is updated before the TipoNomina check below, so zeroing 42 there does not
                ' undo this addition.
                lConceptos.Item("PSGR").Total += lConceptos.Item("42").Total - lConceptos.Item("EX42").Total
                If .TipoNomina = 6 Then
                    lConceptos.Item("42").Total = 0
                    lConceptos.Item("EX42").Total = 0
                    lConceptos.Item("42").Exento = 0
                    lConceptos.Item("42").Gravado = 0
                End If

                If lTrabajador.ClaveCompania.Trim = "001" Then
                    ' Single quotes are doubled so a worker key containing one does not break the
                    ' DataTable.Select filter string.
                    drE = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & lTrabajador.Clave.Trim.Replace("'", "''") & "'")
                    Dim CompensacionEjecutiva As Boolean = False
                    If drE.Length > 0 Then
                        ' Only the first matching row is read, and a DBNull COMP_EJECUTIVA counts
                        ' as False.
                        CompensacionEjecutiva = IIf(Not IsDBNull(drE(0)("COMP_EJECUTIVA")), drE(0)("COMP_EJECUTIVA"), False)
                    End If
                    If CompensacionEjecutiva Then
                        ' The deduction happens only when 13 is positive. Its Total can end up
                        ' negative if 42 is larger, and 13 is then fully taxable.
                        If lConceptos.Item("13").Total > 0 Then
                            lConceptos.Item("13").Total -= lConceptos.Item("42").Total
                            lConceptos.Item("13").Exento = 0
                            lConceptos.Item("13").Gravado = lConceptos.Item("13").Total - lConceptos.Item("13").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
' Target of the department and position exclusions above; normal execution also falls through to
' it.
salirProceso:
    End Function


    ''' <summary>
    ''' Computes 42A. A captured value takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all
    ''' are zero; otherwise Total is kept. Exento and Gravado are both zeroed, and nothing is added
    ''' to PGR1 or PSGR.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS.Item("42A")

            '---Validamos Si Esta Capturado
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            End If

            '-----------------------------------------
            mConcepto.Exento = 0
            mConcepto.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Computes 43 from a captured Cap1 and adds it to PGR1 as fully taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes 43, so whichever runs last decides its
    ''' Total.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '--- Asignando Valor 
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                '--- Sumando Percepcion Gravada
                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 44. A captured value takes the first nonzero Cap, without touching Exento, Gravado
    ''' or EX44. Otherwise the saldo of balance 54 becomes the Total, fully exempt, and is added to
    ''' EX44.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO
        Dim lExento As Double

        Try
            '=========================================================================================================
            '--- Devolucion Fondo de Ahorro Empleado
            '=========================================================================================================
            Dim lManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            mConcepto = mCONCEPTOS.Item("44")

            '---Validamos Si Esta Capturado
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                '---Validamos Si Tiene Saldos
                If mSALDOS.Item("54") IsNot Nothing Then
                    ' The balance lookup is checked against Nothing first, so a worker with no 54
                    ' balance keeps 44 unchanged.
                    mConcepto.Total = mSALDOS.Item("54").Saldo
                    mConcepto.Exento = mConcepto.Total
                    mConcepto.Gravado = 0

                    '---Retencion 
                    mCONCEPTOS.Item("EX44").Total += mConcepto.Total
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like p_44_DevolucionFondoAhorroTrabajador but for 44A and balance 54A. Both add to
    ''' EX44, which ends up holding the sum of the two returns.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mConcepto As CLS_CONCEPTO
        Dim lExento As Double

        Try
            '=========================================================================================================
            '--- Devolucion Fondo de Ahorro Empresa
            '=========================================================================================================
            Dim lManuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            mConcepto = mCONCEPTOS.Item("44A")

            '---Validamos Si Esta Capturado
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                '---Validamos Si Tiene Saldos
                If mSALDOS.Item("54A") IsNot Nothing Then
                    mConcepto.Total = mSALDOS.Item("54A").Saldo
                    mConcepto.Exento = mConcepto.Total
                    mConcepto.Gravado = 0

                    '---Retencion 
                    mCONCEPTOS.Item("EX44").Total += mConcepto.Total
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 43 from the accumulated annual balance. Division binds tighter than subtraction, so
    ''' 10000 - 3000/2 gives 8500. Exento and Gravado are not set here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '=========================================================================================================
            '--- Liquidacion Fondo de Ahorro Trabajador (La empresa ) ----- ESTO ES PARA SER PAGADO EL 28 DE NOVIEMBRE DE CADA AÑO
            '=========================================================================================================
            Dim mConcepto As CLS_CONCEPTO

            '--- Liquidacion Fondo de Ahorro Trabajador
            mConcepto = mCONCEPTOS.Item("43")
            '---Validamos Si Esta Capturado
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                '-- liquidacion al trabajador
                mConcepto.Total = (mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured 43A uses the same formula and the same concepts 54 and 71 as 43, so the two come
    ''' out equal unless one is captured.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '=========================================================================================================
            '--- Liquidacion Fondo de Ahorro Empresa (Empresa) -----
            '=========================================================================================================

            Dim mConcepto As CLS_CONCEPTO

            '--- Liquidacion Fondo de Ahorro Empresa
            mConcepto = mCONCEPTOS.Item("43A")
            '---Validamos Si Esta Capturado
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                mConcepto.Total = (mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z and then zeroes them, so it must run after the methods that
    ''' fill them. A capture with all Caps zero leaves the incoming 44Z Total unchanged.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '---Validamos Si Esta Capturado
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 of 5000, 44A of 5000 and 28 of 200 give 10200.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The sources are zeroed in the captured branch as well, so a captured 44Z
                ' replaces their amounts rather than adding to them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function


End Class
