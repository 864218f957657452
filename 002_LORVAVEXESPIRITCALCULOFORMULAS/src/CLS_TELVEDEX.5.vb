' Computes payroll concepts for a savings fund and its interest, fund refunds and settlements,
' gasoline and grocery vouchers, and incapacity payments. Each method reads and writes entries of
' the shared concepts collection, which are keyed by code strings. Where an entry is marked
' Capturado, hand-entered values (Cap1, then Cap2, then Cap3, or Cap1 alone) override the computed
' amount, and Total is then split into Exento and Gravado. Results travel only through the
' collection: no method assigns its Object return value, so callers get Nothing. Several methods
' add into running totals (EXEN, EX46, PGR1) or read entries that other methods fill, so call
' order matters: 46A fills 46B, 46C and 46D, and 44Z consumes and zeroes 44, 44A and 28.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Savings-fund contribution for concept 42. It takes a captured Cap1, or computes an amount
    ''' from counted days, the daily wage and concept 14. In mode "F" the amount is cleared unless
    ''' IsFiniquito is set. The result is then capped at UmaQ and reported as fully exempt.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object

        Dim DiasTotales As Double = 0.0
        Dim DiasCalculo As Double = 0.0
        Dim Inasistencias As Double = 0.0
        Dim Faltas As Double = 0.0

        Try

            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim FondoAhorro As Double
            Dim AportacionEmpresa As Double
            Dim Uma As Double = gPARAMS02.UMA_Diario
            With mCONCEPTOS

                ' Cap derived from the daily UMA parameter. Example: Uma 100 gives 100 × 30.4166 ×
                ' 10 × 0.13 / 2 = 1977.079.
                Dim UmaQ As Double = (Uma * 30.4166 * 10 * 0.13) / 2

                Dim DiasPeriodo As Integer = Periodo.Dias

                ' For a captured entry, Cap1 alone is the amount: a zero Cap1 yields zero rather
                ' than falling back to Cap2 or Cap3 as other methods here do.
                If mCONCEPTOS.Item("42").Capturado Then

                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        FondoAhorro = mCONCEPTOS.Item("42").Total
                    Else
                        FondoAhorro = 0
                        mCONCEPTOS.Item("42").Total = FondoAhorro
                    End If

                    ' In mode "F", an entry without IsFiniquito is wiped, including its captures
                    ' and the Capturado flag, so the next call of this method takes the computed
                    ' branch.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        FondoAhorro = 0
                        mCONCEPTOS.Item("42").Cap1 = FondoAhorro
                        mCONCEPTOS.Item("42").Cap2 = FondoAhorro
                        mCONCEPTOS.Item("42").Cap3 = FondoAhorro
                        mCONCEPTOS.Item("42").Total = FondoAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    mCONCEPTOS.Item("42").Exento = FondoAhorro
                    mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                Else

                    DiasCalculo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total
                    Faltas = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DDESC").Total + mCONCEPTOS.Item("SEPD").Total
                    Inasistencias = mCONCEPTOS.Item("DAUS").Total

                    ' Days are DNOM plus the DVAC, DIASC, DPEND, DDESC and SEPD totals, minus
                    ' DAUS, and are floored at zero below. Example: DNOM 15, DVAC 2, DAUS 1 and
                    ' the others 0 give 16.
                    DiasCalculo = mCONCEPTOS.Item("DNOM").Total + Faltas - Inasistencias


                    If DiasCalculo <= 0 Then
                        DiasCalculo = 0
                    End If


                    Dim AporFondoAhorro As Double
                    ' A first letter "S" in the trimmed TipoTrabajador selects the FondoAhorroSp
                    ' rate; any other type, including an empty one, uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        AporFondoAhorro = gPARAMS02.FondoAhorroSp
                    Else
                        AporFondoAhorro = gPARAMS02.FondoAhorroCp
                    End If

                    ' Example: daily wage 400, 16 days, concept 14 total 200 and rate 0.1 give
                    ' (6400 + 200) × 0.1 = 660 before the cap.
                    FondoAhorro = (Trabajador.SueldoDiario * DiasCalculo + mCONCEPTOS.Item("14").Total) * AporFondoAhorro

                    ' Cap1 keeps the day count used, so the entry shows its basis after the run.
                    mCONCEPTOS.Item("42").Cap1 = DiasCalculo
                    mCONCEPTOS.Item("42").Total = FondoAhorro

                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        FondoAhorro = 0
                        mCONCEPTOS.Item("42").Cap1 = FondoAhorro
                        mCONCEPTOS.Item("42").Cap2 = FondoAhorro
                        mCONCEPTOS.Item("42").Cap3 = FondoAhorro
                        mCONCEPTOS.Item("42").Total = FondoAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                End If

                ' The cap applies to captured and computed amounts alike, so a Cap1 above UmaQ is
                ' cut down to UmaQ.
                If FondoAhorro > UmaQ Then
                    FondoAhorro = UmaQ
                End If

                mCONCEPTOS.Item("42").Total = FondoAhorro
                ' EX42 is overwritten, but EXEN is incremented, so each further call for the same
                ' worker adds the exempt amount to EXEN again.
                mCONCEPTOS.Item("EX42").Total = FondoAhorro
                mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX42").Total

                ' After the cap the whole amount is exempt, so Gravado always ends at zero here.
                mCONCEPTOS.Item("42").Exento = FondoAhorro
                mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento


            End With
        Catch ex As Exception
            ' On error the message names the method, and entries already written keep their new
            ' values.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest for concept 42A. Only a captured entry sets Total, using the first non-zero of
    ''' Cap1, Cap2 and Cap3, or else zero; an uncaptured entry keeps whatever Total it already has.
    ''' Exento and Gravado are both forced to zero.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("42A")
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
                .Exento = 0 : .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gasoline vouchers for concept 43. The first non-zero capture replaces Total without checking
    ''' Capturado; if all three are zero, the prior Total stands. The amount is added to PGR1 on
    ''' every call and is fully taxable, since Exento is zero.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worker's fund refund for concept 44. A captured value wins, as in 42A. Otherwise Total comes
    ''' from the "54" balance in mSALDOS when that balance exists, and is left unchanged when it
    ''' does not. Exento and Gravado are zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mANUALES
                With mCONCEPTOS("44")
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
                    Else
                        If mSALDOS("54") IsNot Nothing Then .Total = mSALDOS("54").Saldo
                    End If
                    .Exento = 0 : .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as the worker refund, applied to concept 44A and fed by the "54A" balance.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mANUALES
                With mCONCEPTOS("44A")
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
                    Else
                        If mSALDOS("54A") IsNot Nothing Then .Total = mSALDOS("54A").Saldo
                    End If
                    .Exento = 0 : .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settlement for concept 43. Captured values win, as in 42A. Otherwise Total is the annual
    ''' accumulation of 54 minus half of concept 71's Total; division binds first, so AcumuladoAnual
    ''' 1000 and a 71 Total of 200 give 1000 − 100 = 900. Because this shares key "43" with
    ''' p_43_ValesGasolina_, whichever method runs later sets the final Total.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("43")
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
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as the concept 43 settlement, for 43A, using the annual accumulation of 54A and the
    ''' same half of 71.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("43A")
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
                Else
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combined settlement 44Z. A captured entry uses the first non-zero Cap, and if all three are
    ''' zero the existing Total stays. An uncaptured entry sums the totals of 44, 44A and 28.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0.0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0.0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The three source totals are zeroed in both branches, so their amounts appear
                ' only under 44Z. A second uncaptured call then sums zeros and leaves 44Z at zero.
                .Item("44").Total = 0 : .Item("44A").Total = 0 : .Item("28").Total = 0
                .Item("44Z").Exento = 0 : .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers for concept 45. Days worked give a monthly cap from the UMA or the minimum
    ''' wage, prorated over the month. The voucher amount comes from a monthly factor for "S" types
    ''' or a wage fraction for others. The result is rounded, capped and reported in EX49.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim ValesBrutos As Double
        Dim DiasMes As Integer
        Dim DiasCalculo As Double
        Dim DiasP As Integer
        Dim DiasTot As Integer
        Dim DiasB As Integer
        Dim DiasI As Integer
        Dim UmaMes As Double
        Dim FactorVales As Double
        Dim FechaI As Date
        Dim FechaB As Date
        Dim FechaP As Date
        Dim ValesExenta As Double
        Dim ValesMes As Double
        Try
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim UmaDiario = 1.16
            Const DiasIMSS As Double = 30.4
            Dim DiasQuincena As Integer
            ' Proration divides by the real length of the month holding FechaInicial, which is 28
            ' to 31 days.
            DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            ' Sum of paid-day totals. Non-"S" workers then lose the DINCAP, DIASM and DIAST days,
            ' and every worker loses the DIASF through DIASX counts. There is no floor at zero
            ' here, unlike concept 42, so large deductions make DiasCalculo negative.
            DiasCalculo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total
            If Not Mid(Trabajador.TipoTrabajador.Trim(), 1, 1) = "S" Then
                DiasCalculo = DiasCalculo - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
            End If

            DiasCalculo = DiasCalculo - (mCONCEPTOS.Item("DIASF").Total)
            DiasCalculo = DiasCalculo - (mCONCEPTOS.Item("DIASJ").Total)
            DiasCalculo = DiasCalculo - (mCONCEPTOS.Item("DIASP").Total)
            DiasCalculo = DiasCalculo - (mCONCEPTOS.Item("DIASR").Total)
            DiasCalculo = DiasCalculo - (mCONCEPTOS.Item("DIASS").Total)
            DiasCalculo = DiasCalculo - (mCONCEPTOS.Item("DIASX").Total)

            ' Aplica_Uma must be exactly "SI" to use the daily UMA; any other value, including
            ' lower case, falls back to SalarioMinimoDf.
            Dim UmaF As Double = IIf(Trabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UmaMes = UmaF * DiasIMSS
            ' Rounds to whole units: a fraction above 0.5 goes up, and exactly 0.5 goes down.
            ' Example: 108.57 × 30.4 = 3300.528 becomes 3301.
            If UmaMes - CDbl(Decimal.Truncate(UmaMes)) > 0.5 Then
                UmaMes = CDbl(Decimal.Truncate(UmaMes) + 1)
            Else
                UmaMes = CDbl(Decimal.Truncate(UmaMes))
            End If

            ' Example: 3301 over a 31-day month for 15 days gives 1597.258, which the rounding
            ' below turns into 1597.
            UmaMes = (UmaMes / DiasMes) * DiasCalculo

            If UmaMes - CDbl(Decimal.Truncate(UmaMes)) > 0.5 Then
                UmaMes = CDbl(Decimal.Truncate(UmaMes) + 1)
            Else
                UmaMes = CDbl(Decimal.Truncate(UmaMes))
            End If


            With mCONCEPTOS

                ' A captured entry takes Cap1 as both Total and Exento, with no cap, and leaves
                ' Gravado as it was. EX49 is assigned here, not added to, unlike EXEN in concept
                ' 42.
                If .Item("45").Capturado Then

                    .Item("45").Total = .Item("45").Cap1
                    .Item("45").Exento = .Item("45").Cap1
                    .Item("EX49").Total = .Item("45").Total

                Else

                    ValesBrutos = 0
                    .Item("45").Total = 0
                    ' Cap3 stores the day count used.
                    .Item("45").Cap3 = DiasCalculo

                    FactorVales = 0
                    ' "S" types prorate the ValesDespensaSc amount over the month's days. Others
                    ' get the ValesDespensaCp fraction of wage times days; example: wage 400, 15
                    ' days and factor 0.1 give 600.
                    If Mid(Trabajador.TipoTrabajador.Trim(), 1, 1) = "S" Then
                        FactorVales = gPARAMS02.ValesDespensaSc
                        ValesBrutos = (FactorVales / DiasMes) * DiasCalculo
                    Else
                        FactorVales = gPARAMS02.ValesDespensaCp
                        ValesBrutos = (Trabajador.SueldoDiario * DiasCalculo) * FactorVales
                    End If

                    If ValesBrutos - CDbl(Decimal.Truncate(ValesBrutos)) > 0.5 Then
                        ValesBrutos = CDbl(Decimal.Truncate(ValesBrutos) + 1)
                    Else
                        ValesBrutos = CDbl(Decimal.Truncate(ValesBrutos))
                    End If

                    ' The cap keeps Total at or below UmaMes, so ValesMes equals Total and Gravado
                    ' ends at zero in this branch.
                    If ValesBrutos > UmaMes Then
                        ValesBrutos = UmaMes
                    End If
                    .Item("45").Total = ValesBrutos

                    ValesMes = IIf(.Item("45").Total <= UmaMes, .Item("45").Total, UmaMes)

                    .Item("45").Exento = ValesMes
                    .Item("45").Gravado = .Item("45").Total - ValesMes
                    .Item("EX49").Total = ValesMes
                End If
            End With
        Catch ex As Exception
            ' The message adds the worker's key to identify the failing record.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Incapacity subsidy for concept 46, computed only when Subsidio_Incap is non-zero. Cap1 is
    ''' multiplied by 40% of the daily wage, Cap2 by the full daily wage, and Cap3 is taken as a
    ''' direct amount. With all three at zero, Total keeps its prior value. Subsidio_Incap 1 makes
    ''' the amount fully taxable; any other non-zero value makes it fully exempt. Example: wage 500
    ''' and Cap1 3 give 500 × 0.4 × 3 = 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then

                        Dim valor As Double

                        If mCONCEPTOS.Item("46").Cap1 <> 0.0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0.0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0.0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If

                        mCONCEPTOS.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, mCONCEPTOS.Item("46").Total)
                        mCONCEPTOS.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, mCONCEPTOS.Item("46").Total, 0)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity split. A captured 46A takes Cap1 and leaves 46B to 46D alone. Otherwise the
    ''' worker's row in gdtINCAPACIDADESANTI sets the totals of 46A, 46B, 46C and 46D at once, so
    ''' the 46B, 46C and 46D methods must run after this one to report them. With no matching row or
    ''' an unlisted tipo, all four totals become zero.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim Duracion As Integer
        Dim Tipo As String
        Dim Clasificacion As String
        Dim I40 As Double
        Dim I60 As Double
        Dim I46C As Double
        Dim I46D As Double
        Try
            With mCONCEPTOS
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("46A").Capturado Then
                    .Item("46A").Total = .Item("46A").Cap1
                Else
                    Dim Filtro As String
                    Dim rows() As DataRow
                    Dim row As DataRow
                    ' Single quotes in the key are doubled so the DataTable filter expression
                    ' stays a valid literal.
                    Filtro = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "')"
                    rows = gdtINCAPACIDADESANTI.Select(Filtro)

                    If rows.Length > 0 Then
                        ' Only the first matching row is used; any further rows for the same
                        ' worker are ignored.
                        row = rows(0)
                        Duracion = row("duracion")
                        Tipo = row("tipo")
                        Clasificacion = row("clasificacion")

                        I40 = 0 : I60 = 0

                        I46C = 0 : I46D = 0

                        ' For tipo EG with a clasificacion starting with "2", three days are
                        ' dropped: a duration of 7 becomes 4, while 3 or less stays as it is.
                        If Tipo.Trim = "EG" Then
                            If Mid(Clasificacion, 1, 1) = "2" Then
                                If Duracion > 3 Then
                                    Duracion = Duracion - 3
                                End If
                            End If
                        End If

                        ' Only a TipoFactor equal to one of the listed types takes this branch:
                        ' the list and the value are wrapped in commas.
                        If InStr(",CB,CC,CD,CE,SA,", "," & mTRABAJADOR.TipoFactor.Trim() & ",") <> 0 Then
                            If Tipo.Trim = "EG" Then
                                ' Example: wage 500 and 4 days give 800 to 46A and 1200 to 46B.
                                I40 = mTRABAJADOR.SueldoDiario * Duracion * 0.4
                                I60 = mTRABAJADOR.SueldoDiario * Duracion * 0.6
                                I46C = 0 : I46D = 0
                            ElseIf Tipo.Trim = "AT" Or Tipo.Trim = "RT" Then
                                I40 = 0 : I60 = 0
                                I46C = mTRABAJADOR.SueldoIntegrado * Duracion
                                I46D = 0
                            ElseIf Tipo.Trim = "POS" Or Tipo.Trim = "ENL" Or Tipo.Trim = "PRE" Or Tipo.Trim = "MAT" Then
                                I40 = 0 : I60 = 0
                                I46C = 0
                                I46D = mTRABAJADOR.SueldoIntegrado * Duracion
                            End If
                        Else
                            ' Outside the listed factor types, EG pays only the 60% share, based
                            ' on SueldoIntegrado rather than SueldoDiario, and 46A gets nothing.
                            If Tipo.Trim = "EG" Then
                                I40 = 0
                                I60 = mTRABAJADOR.SueldoIntegrado * Duracion * 0.6
                                I46C = 0 : I46D = 0
                            ElseIf Tipo.Trim = "AT" Or Tipo.Trim = "RT" Then
                                I40 = 0 : I60 = 0
                                I46C = mTRABAJADOR.SueldoIntegrado * Duracion
                                I46D = 0
                            ElseIf Tipo.Trim = "POS" Or Tipo.Trim = "ENL" Or Tipo.Trim = "PRE" Or Tipo.Trim = "MAT" Then
                                I40 = 0 : I60 = 0
                                I46C = 0
                                I46D = mTRABAJADOR.SueldoIntegrado * Duracion
                            End If
                        End If
                    End If
                    ' This also runs when no row matched; the Double locals then hold their
                    ' default of zero.
                    mCONCEPTOS("46A").Total = I40 : mCONCEPTOS("46B").Total = I60 : mCONCEPTOS("46C").Total = I46C : mCONCEPTOS("46D").Total = I46D
                End If
                ' 46A is always fully exempt, and its exempt part is added to EX46, which
                ' accumulates across 46A to 46D.
                mCONCEPTOS("46A").Exento = mCONCEPTOS("46A").Total : mCONCEPTOS("46A").Gravado = 0
                mCONCEPTOS("EX46").Total = mCONCEPTOS("EX46").Total + mCONCEPTOS("46A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46B uses Cap1 when captured, and otherwise keeps the total written by 46A. It is
    ''' fully exempt and added to EX46, so a second call counts it twice there.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46B").Capturado Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If
                .Item("46B").Exento = .Item("46B").Total : .Item("46B").Gravado = 0
                .Item("EX46").Total = .Item("EX46").Total + .Item("46B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 46C: a captured Cap1 overrides the total from 46A, and the full amount is
    ''' exempt and added to EX46.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46C").Capturado Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If
                .Item("46C").Exento = .Item("46C").Total : .Item("46C").Gravado = 0
                .Item("EX46").Total = .Item("EX46").Total + .Item("46C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 46D: a captured Cap1 overrides the total from 46A, and the full amount is
    ''' exempt and added to EX46.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If
                .Item("46D").Exento = .Item("46D").Total : .Item("46D").Gravado = 0
                .Item("EX46").Total = .Item("EX46").Total + .Item("46D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function


End Class
