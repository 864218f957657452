' Calculates payroll concepts: attendance and productivity bonuses, savings-fund contributions,
' interest, refunds and settlements, and grocery vouchers. Each method reads and writes
' CLS_CONCEPTO entries in the shared concepts collection, looked up by key. It sets a concept's
' Total either from captured values (Cap1, Cap2, Cap3) or from a formula, then fills Exento and
' Gravado. Several methods add their Total into the running "PGR1" or "EXEN" concepts, so each
' should run once per calculation. p_44Z must run after the methods that fill "44", "44A" and
' "28", because it zeroes them. Errors are shown in a message box, and any concepts already
' changed stay changed.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

    ''' <summary>
    ''' Takes the total from Cap2 when it is nonzero, otherwise from Cap1. For company "012" in a
    ''' period whose IsMesFin is set, it adds a fixed amount chosen by characters 5 to 7 of the
    ''' trimmed job key. For example, "ABCD605" yields "605" and adds 100. The three code groups do
    ''' not overlap, so at most one amount is added. The final total is mirrored into "53E", added
    ''' to "PGR1", and treated as fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oPERIODO As CLS_PERIODO

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            ' When the concept was not captured, Total keeps whatever value it already had, and
            ' the bonuses below are added on top of it.
            If oCONCEPTOS("41A").Capturado Then
                If oCONCEPTOS("41A").Cap2 <> 0 Then
                    oCONCEPTOS("41A").Total = oCONCEPTOS("41A").Cap2
                Else
                    oCONCEPTOS("41A").Total = oCONCEPTOS("41A").Cap1
                End If
            End If

            If oTRABAJADOR.ClaveCompania.Trim = "012" And oPERIODO.IsMesFin Then
                'bono $100.00 cuando entre en nomina 4.
                If Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                    oCONCEPTO = oCONCEPTOS("41A")
                    oCONCEPTO.Total = oCONCEPTO.Total + 100
                End If

                'bono $150 cuando entre en nomina 4
                If Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                    oCONCEPTO = oCONCEPTOS("41A")
                    oCONCEPTO.Total = oCONCEPTO.Total + 150
                End If

                'bono $80 cuando vengan en nomina 4.
                If Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(oTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                    oCONCEPTO = oCONCEPTOS("41A")
                    oCONCEPTO.Total = oCONCEPTO.Total + 80
                End If
            End If

            ' "53E" is copied after the bonus, so it always equals the final 41A total, extra
            ' amount included.
            oCONCEPTOS("53E").Total = oCONCEPTOS("41A").Total

            oCONCEPTO = oCONCEPTOS("PGR1")
            ' "PGR1" accumulates with +=, so running this method twice in one calculation counts
            ' 41A twice.
            oCONCEPTO.Total += oCONCEPTOS("41A").Total

            ' With Exento fixed at zero, Gravado equals Total.
            oCONCEPTOS("41A").Exento = 0
            oCONCEPTOS("41A").Gravado = oCONCEPTOS("41A").Total - oCONCEPTOS("41A").Exento

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured value uses Cap1. Otherwise only company "005" with branch "005" gets a value, and
    ''' it is copied from Cap1 of concept "40B", meaning that concept's captured input, not its
    ''' Total. All other workers keep the existing Total. The result is added to "PGR1" and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim oTRABAJADOR As CLS_TRABAJADORc

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            If oCONCEPTOS("41B").Capturado Then
                oCONCEPTOS("41B").Total = oCONCEPTOS("41B").Cap1
            Else
                If oTRABAJADOR.ClaveCompania.Trim = "005" And oTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    oCONCEPTOS("41B").Total = oCONCEPTOS("40B").Cap1
                End If
            End If

            oCONCEPTO = oCONCEPTOS("PGR1")
            oCONCEPTO.Total += oCONCEPTOS("41B").Total

            oCONCEPTOS("41B").Exento = 0
            oCONCEPTOS("41B").Gravado = oCONCEPTOS("41B").Total - oCONCEPTOS("41B").Exento


        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 counts days and is multiplied by the daily wage, so Cap1 = 2 with
    ''' SueldoDiario = 300 gives 600. Without capture, only workers matching the company, category,
    ''' type and department filter get one daily wage. The result is mirrored into "40B" in both
    ''' paths, added to "PGR1", and is fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim oTRABAJADOR As CLS_TRABAJADORc

            Dim Diferencia As Double

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            If oCONCEPTOS("41C").Capturado Then
                ' In the captured path, "40B" is overwritten unconditionally with the same amount.
                oCONCEPTOS("41C").Total = oCONCEPTOS("41C").Cap1 * oTRABAJADOR.SueldoDiario

                oCONCEPTOS("40B").Total = oCONCEPTOS("41C").Total
                oCONCEPTOS("40B").Exento = 0
                oCONCEPTOS("40B").Gravado = oCONCEPTOS("40B").Total - oCONCEPTOS("40B").Exento
            Else
                If oTRABAJADOR.ClaveCompania.Trim = "002" And oTRABAJADOR.CategoriaFactor = "S" And _
                    (oTRABAJADOR.TipoTrabajador.Trim = "SNA" Or oTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                    (oTRABAJADOR.ClaveDepartamento.Trim = "304" Or oTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    oCONCEPTOS("41C").Total = oTRABAJADOR.SueldoDiario

                    ' A nonzero difference between "DAUS" and "DIASO", or any nonzero "DIASR",
                    ' cancels the day's pay. For example, DAUS = 2 and DIASO = 1 give 1, so the
                    ' total becomes 0.
                    Diferencia = oCONCEPTOS("DAUS").Total - oCONCEPTOS("DIASO").Total
                    If Diferencia <> 0 Or oCONCEPTOS("DIASR").Total <> 0 Then
                        oCONCEPTOS("41C").Total = 0
                    End If

                    ' "40B" is only touched for workers that pass the filter; for everyone else it
                    ' keeps its prior values.
                    oCONCEPTOS("40B").Total = oCONCEPTOS("41C").Total
                    oCONCEPTOS("40B").Exento = 0
                    oCONCEPTOS("40B").Gravado = oCONCEPTOS("40B").Total - oCONCEPTOS("40B").Exento

                End If
            End If


            oCONCEPTO = oCONCEPTOS("PGR1")
            oCONCEPTO.Total += oCONCEPTOS("41C").Total

            oCONCEPTOS("41C").Exento = 0
            oCONCEPTOS("41C").Gravado = oCONCEPTOS("41C").Total - oCONCEPTOS("41C").Exento


        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total when captured, otherwise leaves Total as it was. The amount is then
    ''' added to "PGR1" and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("41D").Capturado Then
                oCONCEPTOS("41D").Total = oCONCEPTOS("41D").Cap1
            End If

            oCONCEPTO = oCONCEPTOS("PGR1")
            oCONCEPTO.Total += oCONCEPTOS("41D").Total

            oCONCEPTOS("41D").Exento = 0
            oCONCEPTOS("41D").Gravado = oCONCEPTOS("41D").Total - oCONCEPTOS("41D").Exento

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 41D: captured Cap1 becomes the total, which is added to "PGR1" and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("41E").Capturado Then
                oCONCEPTOS("41E").Total = oCONCEPTOS("41E").Cap1
            End If

            oCONCEPTO = oCONCEPTOS("PGR1")
            oCONCEPTO.Total += oCONCEPTOS("41E").Total

            oCONCEPTOS("41E").Exento = 0
            oCONCEPTOS("41E").Gravado = oCONCEPTOS("41E").Total - oCONCEPTOS("41E").Exento

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund amount for concept "42". A captured amount is used as given.
    ''' Otherwise the amount is paid days times daily wage times a rate, capped by a limit derived
    ''' from the zone minimum wage. The whole amount is exempt, is copied to "EX42", and is added to
    ''' "EXEN". Mode "F" clears the concept unless IsFiniquito is set, and payroll type 6 zeroes the
    ''' result.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        'Calcula el Fondo de Ahorro.
        'Calcula Trabajadores que aportan al Fondo de Ahorro
        'Este generalmente no aportan

        Dim DiasBase, Diferencia As Double
        Dim SalarioMinimoZona As Double
        Dim FondoAhorroBase, FondoAhorroTotal As Double
        Dim FondoAhorroAporta As Double
        Dim Diasf As Double
        Dim Dias As Integer
        Dim Tope As Double
        Dim Cuota As Double
        Dim SueMinMen As Double
        Dim DerVacAus As Double = 0
        Dim DerVacEmp As Double = 0
        Dim DerVac As Double = 0
        Dim RestaVac As Double = 0

        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim sSQL As String
        Dim RowsTRA As DataRow()

        Try
            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            SalarioMinimoZona = gPARAMS02.SalarioMinimoZona

            ' In mode "F" the vacation days are dropped from both the cap and the day count below.
            DerVac = oCONCEPTOS("DVAC").Total

            If MOD_CALCULO = "F" Then
                DerVac = 0
            End If

            ' The cap is 13% of ten monthly minimum wages, scaled to paid days. With
            ' SalarioMinimoZona = 100, this gives 3900 a month, which is 130 a day. Multiplied by
            ' 15 days, that is 1950.
            SueMinMen = SalarioMinimoZona * 30 * 10 * 0.13 '(13 %)


            SueMinMen = SueMinMen / 30 * (oCONCEPTOS("DNOM").Total + DerVac + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DIASO").Total)

            '**************************************************************************************************
            ' Obtener Dias Laborados y Base de Pago 1
            '**************************************************************************************************
            Dias = oPERIODO.Dias

            'Modificar Formula 42 para que en caso de que venga capturada lo verifique y no se bloquee

            If mCONCEPTOS("42").Capturado Then
                ' A zero Cap1 on a captured concept forces a total of 0 rather than computing one.
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    FondoAhorroTotal = mCONCEPTOS("42").Total
                Else
                    FondoAhorroTotal = 0
                    mCONCEPTOS("42").Total = FondoAhorroTotal
                End If

                ' In mode "F" a concept not flagged IsFiniquito is fully cleared, and Capturado is
                ' reset so later steps treat it as not captured.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    FondoAhorroTotal = 0
                    mCONCEPTOS("42").Cap1 = FondoAhorroTotal
                    mCONCEPTOS("42").Cap2 = FondoAhorroTotal
                    mCONCEPTOS("42").Cap3 = FondoAhorroTotal
                    mCONCEPTOS("42").Total = FondoAhorroTotal
                    mCONCEPTOS("42").Capturado = False
                End If
                oCONCEPTOS("42").Exento = FondoAhorroTotal
                oCONCEPTOS("42").Gravado = oCONCEPTOS("42").Total - oCONCEPTOS("42").Exento
            Else
                ' InStr returns a position, so any match counts as true. The key is wrapped in
                ' commas so "12" does not match "112". The parameter lists therefore need leading
                ' and trailing commas for their first and last entries to match.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                    ' These early exits leave "42" as it was and skip the "EXEN" addition and the
                    ' payroll-type-6 reset below.
                    Exit Function
                End If

                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & oTRABAJADOR.ClavePuesto.Trim & ",") Then
                    Exit Function
                End If

                Diasf = oCONCEPTOS("DVIG").Total + DerVac + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total
                DerVacAus = DerVac + oCONCEPTOS("DIASC").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("SEPD").Total
                Diferencia = oCONCEPTOS("DAUS").Total - oCONCEPTOS("DIASO").Total
                ' Paid days are DVIG plus vacation, DIASC, DPEND and SEPD, minus the net of DAUS
                ' over DIASO. For example, 15 + 0 - (2 - 1) = 14.
                Diasf = (oCONCEPTOS("DVIG").Total + DerVacAus) - Diferencia


                If Diasf <= 0 Then
                    Diasf = 0
                End If

                ' Worker types starting with "S" use the FondoAhorroSp rate; all others use
                ' FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    FondoAhorroAporta = gPARAMS02.FondoAhorroSp
                Else
                    FondoAhorroAporta = gPARAMS02.FondoAhorroCp
                End If

                ' For example, 300 × 14 × 0.13 = 546.
                FondoAhorroTotal = oTRABAJADOR.SueldoDiario * Diasf * FondoAhorroAporta

                ' Cap1 stores the computed day count, so the concept shows the days that were
                ' used.
                oCONCEPTOS("42").Cap1 = Diasf
                oCONCEPTOS("42").Total = FondoAhorroTotal

                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                    FondoAhorroTotal = 0
                    mCONCEPTOS("42").Cap1 = FondoAhorroTotal
                    mCONCEPTOS("42").Cap2 = FondoAhorroTotal
                    mCONCEPTOS("42").Cap3 = FondoAhorroTotal
                    mCONCEPTOS("42").Total = FondoAhorroTotal
                    mCONCEPTOS("42").Capturado = False
                End If


                ' Only the computed path is capped; a captured amount passes through uncapped.
                If FondoAhorroTotal > SueMinMen Then
                    FondoAhorroTotal = SueMinMen
                End If
            End If

            ' These lines run for both paths and overwrite the Total and Exento set earlier. The
            ' full amount is exempt, so Gravado ends at 0.
            oCONCEPTOS("42").Total = FondoAhorroTotal
            oCONCEPTOS("EX42").Total = FondoAhorroTotal
            oCONCEPTO = oCONCEPTOS("EXEN")
            oCONCEPTO.Total += oCONCEPTOS("EX42").Total

            oCONCEPTOS("42").Exento = FondoAhorroTotal
            oCONCEPTOS("42").Gravado = oCONCEPTOS("42").Total - oCONCEPTOS("42").Exento


            ' This reset runs after the amount has already been added to "EXEN", so "EXEN" keeps
            ' it.
            If oPERIODO.TipoNomina = 6 Then
                oCONCEPTOS("42").Total = 0
                oCONCEPTOS("EX42").Total = 0
                oCONCEPTOS("42").Exento = 0
                oCONCEPTOS("42").Gravado = 0
            End If


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero. An
    ''' uncaptured one keeps its Total. Exento and Gravado are set to 0, and nothing is added to
    ''' "PGR1" or "EXEN".
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("42A")

            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            End If

            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies captured Cap1 into concept "43", adds it to "PGR1", and treats it as fully taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes "43" Total, so whichever runs later sets
    ''' the final value.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("43").Capturado Then
                oCONCEPTOS("43").Total = oCONCEPTOS("43").Cap1
            End If

            oCONCEPTO = oCONCEPTOS("PGR1")
            oCONCEPTO.Total += oCONCEPTOS("43").Total

            oCONCEPTOS("43").Exento = 0
            oCONCEPTOS("43").Gravado = oCONCEPTOS("43").Total - oCONCEPTOS("43").Exento

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0. Otherwise the total
    ''' is the balance of "54" in the balances collection, if that entry exists. If it does not, the
    ''' total is left unchanged. Exento and Gravado are zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44")

            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                ' The Is Nothing check lets workers with no "54" balance pass without an error.
                If Not (mSALDOS("54") Is Nothing) Then
                    oCONCEPTO.Total = mSALDOS("54").Saldo
                End If
            End If

            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_44, but for concept "44A", using the "54A" balance.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("44A")

            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                If Not (mSALDOS("54A") Is Nothing) Then
                    oCONCEPTO.Total = mSALDOS("54A").Saldo
                End If
            End If

            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0. Otherwise the total
    ''' is the yearly accumulated "54" minus half of the "71" total; for example, 5000 - 800 / 2 =
    ''' 4600. Exento and Gravado are not touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43")

            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_43_LiquidacionFondoAhorroTrabajador but writes "43A". It also reads "54" and "71",
    ''' so both produce the same computed amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("43A")

            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines the two fund refunds and concept "28" into "44Z". A captured concept takes the
    ''' first nonzero of Cap1, Cap2 and Cap3. If all three are zero, Total is left unchanged rather
    ''' than set to 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("44Z").Capturado Then
                If oCONCEPTOS("44Z").Cap1 <> 0 Then
                    oCONCEPTOS("44Z").Total = oCONCEPTOS("44Z").Cap1
                ElseIf oCONCEPTOS("44Z").Cap2 <> 0 Then
                    oCONCEPTOS("44Z").Total = oCONCEPTOS("44Z").Cap2
                ElseIf oCONCEPTOS("44Z").Cap3 <> 0 Then
                    oCONCEPTOS("44Z").Total = oCONCEPTOS("44Z").Cap3
                End If
            Else

                ' For example, 1000 + 1000 + 50 = 2050. This reads the totals left by p_44 and
                ' p_44A, so those must run first.
                oCONCEPTOS("44Z").Total = oCONCEPTOS("44").Total + oCONCEPTOS("44A").Total + oCONCEPTOS("28").Total

            End If
            ' The source concepts are zeroed in both paths, so their amounts appear only in "44Z".
            ' Any later reader of "44", "44A" or "28" sees 0.
            oCONCEPTOS("44").Total = 0
            oCONCEPTOS("44A").Total = 0
            oCONCEPTOS("28").Total = 0

            oCONCEPTOS("44Z").Exento = 0
            oCONCEPTOS("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes grocery vouchers for concept "45". The amount is the daily wage times base days
    ''' times a rate, for "S" category workers only, unless a value was captured. The result is
    ''' capped at a daily reference amount times (15 + "DPEND"), and the capped amount is recorded
    ''' as exempt in "49".
    ''' </summary>
    Public Function p_45_ValesDespensa( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS

        Dim DiasBase, DerVac, Faltas, Diferencia, FiniquitoKam As Double
        Dim Dias As Double
        Dim IndexMes, DiasMes As Integer
        Dim DiasAcum, DerVacAcu, FaltasAcu, DiferenciaAcu, AcumuladoMensual, Incapacidad As Double
        Dim Diasf As Double
        Dim ValesDespensa, ValesDespensaAporta As Double
        Dim Tope As Double
        Dim ValeDespensaTope As Double

        Try

            oPERIODO = mPERIODO
            oTRABAJADOR = mTRABAJADOR

            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES

            DiasBase = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DPEND").Total
            ' Base days are DVIG, DVAC, SEPD and DPEND, minus the net of DAUS over DIASO.
            DiasBase = DiasBase - (oCONCEPTOS("DAUS").Total - oCONCEPTOS("DIASO").Total)

            ' A worker hired inside the period is counted from the hire date to the period end,
            ' both days included. For example, a hire on the 10th with the period ending on the
            ' 15th gives 5 + 1 = 6 days.
            If oTRABAJADOR.FechaIngreso >= oPERIODO.FechaInicial And oTRABAJADOR.FechaIngreso <= oPERIODO.FechaFinal Then
                Dias = DateDiff(DateInterval.Day, oTRABAJADOR.FechaIngreso, oPERIODO.FechaFinal) + 1
                DiasBase = Dias
            End If

            DerVacAcu = oANUALES("DVIG").AcumuladoMensual + oANUALES("DVAC").AcumuladoMensual + oANUALES("SEPD").AcumuladoMensual + oANUALES("DPEND").AcumuladoMensual
            DerVacAcu = DerVacAcu - (oANUALES("DAUS").AcumuladoMensual - oANUALES("DIASO").AcumuladoMensual)
            AcumuladoMensual = DiasBase + DerVacAcu
            IndexMes = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))

            ' The daily reference is UMA_Diario when Aplica_Uma is "SI", otherwise
            ' SalarioMinimoDf. For example, 100 × (15 + 0) = 1500 is the cap.
            ValeDespensaTope = IIf(oTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ValesDespensa = ValeDespensaTope * (15 + oCONCEPTOS("DPEND").Total)
            Diferencia = 0
            If oCONCEPTOS("45").Capturado Then
                If oCONCEPTOS("45").Cap1 <> 0 Then
                    Diferencia = oCONCEPTOS("45").Cap1
                Else
                    Diferencia = 0
                End If
            Else
                ' An uncaptured worker whose category is not "S" gets 0. For example, 300 × 15 ×
                ' 0.4 = 1800 for an "S" worker, which the cap below cuts to 1500.
                If oTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ValesDespensaAporta = gPARAMS02.ValesDespensaSp
                    Diferencia = oTRABAJADOR.SueldoDiario * DiasBase * ValesDespensaAporta
                End If
            End If

            ' The cap applies to captured amounts as well as computed ones.
            If Diferencia > ValesDespensa Then
                Diferencia = ValesDespensa
            End If

            oCONCEPTOS("45").Total = Diferencia
            ' Because the total is already capped, Tope always equals it. "49" therefore holds the
            ' whole amount as exempt, and "45" ends with Gravado 0.
            Tope = IIf(oCONCEPTOS("45").Total <= ValesDespensa, oCONCEPTOS("45").Total, ValesDespensa)
            oCONCEPTOS("49").Total = Tope
            oCONCEPTOS("49").Exento = Tope
            'pendiente definir si el verdadro o gravado pues no es ni verdad ni totalmente gravado, es concepto a parte
            oCONCEPTOS("45").Gravado = oCONCEPTOS("45").Total - oCONCEPTOS("49").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
