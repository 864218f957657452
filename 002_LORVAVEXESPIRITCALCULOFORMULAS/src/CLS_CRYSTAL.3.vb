' Computes payroll concept amounts for one worker and period, for concepts 41B through 45, and
' writes them into the shared concept collection by key rather than returning them. Each routine
' uses the captured Cap values when the item's Capturado flag is set. Otherwise it derives the
' amount from day counts, daily salary, company and worker keys, stored balances or the gPARAMS02
' parameters. Most routines add their taxable amount to PGR1 and set Exento/Gravado, and the 42
' and 45 routines also add to the EXEN total. Day-count concepts such as DVIG, DAUS, DIASO and
' DPEND must already hold this period's values, and 44Z must run after 44, 44A and 28. A failure
' shows a message box and ends that routine, and any writes already made stay in place.
Imports LORVAVEX.ESPIRIT.CALCULO.Forms
Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Imports System.Convert
Imports System.Double
Imports System.Runtime.CompilerServices.RuntimeHelpers
Imports System.Decimal

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 41B and adds all of it to PGR1 as taxable. A captured value wins. Otherwise
    ''' only company 005 with branch 005 copies 40B's Cap1, so any other worker keeps whatever Total
    ''' 41B already had.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mtr As CLS_TRABAJADORc
                mtr = mTRABAJADOR
                ' Exento is forced to zero below, so Gravado always equals Total.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mtr.ClaveCompania.Trim = "005" And mtr.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 41C from daily salary and mirrors the same amount into 40B's Total, Exento and
    ''' Gravado. For example, a captured Cap1 of 2 with SueldoDiario 300 gives 600 in both 41C and
    ''' 40B.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DifDAUS As Double
        Try
            With mCONCEPTOS
                Dim mtr As CLS_TRABAJADORc
                mtr = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mtr.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' Only company 002, category S, worker type SNA or SPA, and department 304 or
                    ' 1022 qualify. Everyone else keeps 41C's prior Total and 40B is left
                    ' untouched.
                    If mtr.ClaveCompania.Trim = "002" And mtr.CategoriaFactor = "S" And (mtr.TipoTrabajador.Trim = "SNA" Or mtr.TipoTrabajador.Trim = "SPA") And (mtr.ClaveDepartamento.Trim = "304" Or mtr.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mtr.SueldoDiario
                        ' DAUS and DIASO must already be computed. For example, DAUS 2 and DIASO 1
                        ' give a difference of 1, which cancels the award. DAUS 1 and DIASO 1 give
                        ' 0, which keeps it, unless DIASR is nonzero.
                        DifDAUS = .Item("DAUS").Total - .Item("DIASO").Total
                        If DifDAUS > 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                ' Whatever 41C holds is added to PGR1, including a Total left over from before
                ' when no branch assigned one.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the captured Cap1 when present, otherwise keeps the existing Total, and counts the
    ''' whole amount as taxable in PGR1.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then .Item("41D").Total = .Item("41D").Cap1
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-or-keep pattern as 41D, applied to concept 41E.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then .Item("41E").Total = .Item("41E").Cap1
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 42, records all of it as exempt in EX42 and EXEN, and may reduce concept 13
    ''' for certain workers. MOD_CALCULO "F" removes the DVAC days from the cap and, unless the item
    ''' is marked IsFiniquito, clears the item and its captured state.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim mp As CLS_PERIODO
        Dim mtr As CLS_TRABAJADORc
        Dim FTA As Double
        Dim vCompEjecutiva As Boolean
        Dim drDATOSEXTRAS() As DataRow

        Dim DiasBase As Double
        Dim DAUSBase As Double
        Dim DiasAusencia As Double
        Dim Base As Double
        Dim FactLiquidar As Double
        Dim PorcFondoAhorro As Double
        Dim FondoAhorro As Double
        Dim FondoAhorroMaximo As Double
        Dim Ingreso As Double
        Dim DiasMes As Integer
        Try
            mp = mPERIODO
            mtr = mTRABAJADOR
            With mCONCEPTOS
                ' Worked cap: with a zone minimum of 100, the monthly ceiling is 100*30*10*0.13 =
                ' 3900, which is 130 per day. With DNOM 15 and no extra days, the cap is 1950. The
                ' cap only limits the computed branch; captured amounts are not capped.
                Ingreso = gPARAMS02.SalarioMinimoZona
                FactLiquidar = .Item("DVAC").Total
                If MOD_CALCULO = "F" Then
                    FactLiquidar = 0
                End If

                FondoAhorroMaximo = (Ingreso * 30 * 10) * 0.13
                FondoAhorroMaximo = FondoAhorroMaximo / 30 * (.Item("DNOM").Total + FactLiquidar + .Item("SEPD").Total + .Item("DPEND").Total)
                DiasMes = mp.Dias
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        FondoAhorro = mCONCEPTOS.Item("42").Total
                    Else
                        FondoAhorro = 0
                        mCONCEPTOS.Item("42").Total = FondoAhorro
                    End If
                    ' Clearing Capturado and all three Cap fields means a captured amount is not
                    ' carried into this calculation mode.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        FondoAhorro = 0
                        mCONCEPTOS.Item("42").Cap1 = FondoAhorro
                        mCONCEPTOS.Item("42").Cap2 = FondoAhorro
                        mCONCEPTOS.Item("42").Cap3 = FondoAhorro
                        mCONCEPTOS.Item("42").Total = FondoAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    .Item("42").Exento = FondoAhorro
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                Else

                    ' InStr returns a nonzero position when the key appears anywhere in the
                    ' parameter text, and that counts as True. Leaving here skips every write
                    ' below, so 42, EX42 and EXEN keep their previous values for excluded
                    ' departments or positions.
                    If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) Then Exit Function
                    DiasBase = (.Item("DVIG").Total + FactLiquidar + .Item("SEPD").Total + .Item("DPEND").Total)

                    ' Worked days: DVIG 15 with no liquidation, DIASC, DPEND or SEPD days, plus
                    ' DAUS 2, DINCAP 1 and DIASO 1, gives absences 2+1-1 = 2 and a base of 13. A
                    ' negative result is floored to zero.
                    DAUSBase = (FactLiquidar + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total)
                    DiasAusencia = .Item("DAUS").Total + .Item("DINCAP").Total - .Item("DIASO").Total
                    DiasBase = (.Item("DVIG").Total + DAUSBase) - DiasAusencia

                    If DiasBase <= 0 Then
                        DiasBase = 0
                    End If

                    ' The first character of the trimmed worker type selects the rate: S uses
                    ' FondoAhorroSp, and anything else, including a blank type, uses
                    ' FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        PorcFondoAhorro = gPARAMS02.FondoAhorroSp
                    Else
                        PorcFondoAhorro = gPARAMS02.FondoAhorroCp
                    End If
                    ' Example: SueldoDiario 200 * 13 days * a rate of 0.1 = 260. This is then
                    ' compared with the prorated cap computed above.
                    FondoAhorro = mtr.SueldoDiario * DiasBase * PorcFondoAhorro

                    ' Cap1 keeps the day base so the computed days stay visible on the item, while
                    ' Total holds the amount.
                    .Item("42").Cap1 = DiasBase 'TOMA LA CANTIDAD DE DIAS BASE PARA EL FONDO DE AHORRO
                    .Item("42").Total = FondoAhorro
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        FondoAhorro = 0
                        mCONCEPTOS.Item("42").Cap1 = FondoAhorro
                        mCONCEPTOS.Item("42").Cap2 = FondoAhorro
                        mCONCEPTOS.Item("42").Cap3 = FondoAhorro
                        mCONCEPTOS.Item("42").Total = FondoAhorro
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    ' The cap is applied after the finiquito reset, so a zeroed amount stays zero.
                    ' The capped value is written to Total below, not here.
                    If FondoAhorro > FondoAhorroMaximo Then
                        FondoAhorro = FondoAhorroMaximo
                    End If
                End If
                ' These common writes run for both branches. The full amount is exempt, so Gravado
                ' ends as zero, and EXEN accumulates EX42 for this period.
                .Item("42").Total = FondoAhorro
                .Item("EX42").Total = FondoAhorro
                .Item("EXEN").Total += .Item("EX42").Total
                .Item("42").Exento = FondoAhorro
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                ' Payroll type 6 zeroes the 42 and EX42 items after EXEN has already been
                ' increased.
                If mp.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If

                'AQUI DEBE IR EL AJUSTE DE FONDO DE AHORRO PARA COMPAÑIA: 001 Y EL TRABAJADOR TENGO PUESTO DE COMPETENCIA EJECUTIVA (COMP_EJECUTIVA) EN LA TABLA DATOS EXTRAS
                If mtr.ClaveCompania.Trim = "001" Then
                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' string stays well formed. Only the first matching row is read, and a DBNull
                    ' COMP_EJECUTIVA counts as False.
                    drDATOSEXTRAS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mtr.Clave.Trim.Replace("'", "''") & "'")
                    vCompEjecutiva = False
                    If drDATOSEXTRAS.Length > 0 Then
                        vCompEjecutiva = IIf(Not IsDBNull(drDATOSEXTRAS(0).Item("COMP_EJECUTIVA")), drDATOSEXTRAS(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If vCompEjecutiva Then
                        ' Concept 13 is reduced by the final 42 Total only when 13 is positive,
                        ' and its full remainder is then treated as taxable. Because this comes
                        ' last, it sees the value after the type-6 zeroing.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 42A from the first nonzero of Cap1, Cap2 and Cap3, or zero if all three are
    ''' zero. Uncaptured items keep their Total. Both Exento and Gravado are set to zero, and
    ''' nothing is added to PGR1.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, otherwise the prior Total stays, and the whole amount is added
    ''' to PGR1 as taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then .Item("43").Total = .Item("43").Cap1
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 44 from the first nonzero captured field. Without a capture it takes the Saldo
    ''' of balance 54 when the saldos collection has that entry, and otherwise keeps its Total.
    ''' Exento and Gravado are both zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mst As CLS_SALDO_F
        Try
            With mCONCEPTOS.Item("44")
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same selection as concept 44, but the fallback uses balance 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mst As CLS_SALDO_F
        Try
            With mCONCEPTOS.Item("44A")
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
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 43 from the first nonzero captured field. Otherwise it uses the yearly
    ''' accumulation of 54 minus half of 71's current Total, for example 10000 - 2000/2 = 9000.
    ''' Exento, Gravado and PGR1 are not touched, and it writes the same item that
    ''' p_43_ValesGasolina_ writes.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as the worker version, but writes concept 43A. It derives the uncaptured amount
    ''' from the same 54 and 71 values.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z, so those three must already be final. If the item is
    ''' captured and all three Cap fields are zero, 44Z keeps its prior Total.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source concepts are zeroed in both branches, which leaves the combined
                ' amount only in 44Z. Because of this, running the routine twice without
                ' recomputing them yields zero on the uncaptured path.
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
    ''' <summary>
    ''' Computes concept 45 by captured amount, company-specific rules or a salary percentage,
    ''' limits computed amounts to a ceiling, and splits the result into exempt and taxable parts.
    ''' Only the taxable part goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mp As CLS_PERIODO
        Dim mtr As CLS_TRABAJADORc
        Dim DiasBase As Double
        Dim DiasBaseAusentismo As Double
        Dim DifDias As Double
        Dim DiasPeriodoMensual As Double
        Dim PromDiasBaseMensual As Double
        Dim Valor As Double
        Dim DiasMes As Integer
        Dim TotDespensa As Double
        Dim Ingreso As Double
        Dim VD As Double
        Dim SRetener As Double
        Dim PorRetencion As Double
        Dim Valor2018 As Double

        Try
            mp = mPERIODO
            mtr = mTRABAJADOR
            With mCONCEPTOS
                ' Period days net of absences. PromDiasBaseMensual adds the same net figure from
                ' the month's accumulated values, so month-end rules see the whole month's days.
                DiasBase = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasBase = DiasBase - .Item("DAUS").Total
                DiasBaseAusentismo = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                DiasBaseAusentismo = DiasBaseAusentismo - mANUALES.Item("DAUS").AcumuladoMensual
                PromDiasBaseMensual = DiasBase + DiasBaseAusentismo
                ' The calendar length of the period's starting month, for example 29 for a period
                ' starting in February of a leap year. The 009 rules and the 003 and 006 month-end
                ' rules divide by it.
                DiasMes = System.DateTime.DaysInMonth(Year(mp.FechaInicial), Month(mp.FechaInicial))

                Ingreso = gPARAMS02.SalarioMinimoZona
                ' Ceiling for computed amounts: the zone minimum times 15 plus DPEND days, for
                ' example 100*15 = 1500. It is applied only outside the captured branch.
                VD = Ingreso * (15 + .Item("DPEND").Total)
                Valor = 0

                ' A captured item uses Cap1, and a zero Cap1 yields zero; Cap2 and Cap3 are
                ' ignored here.
                If .Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then
                        Valor = .Item("45").Cap1
                    Else
                        Valor = 0
                    End If


                Else
                    If mtr.CategoriaFactor.Trim = "S" Then
                        ' Companies outside this list get SueldoDiario * DiasBase *
                        ' ValesDespensaSp. Companies 002, 003 and 006 outside month-end periods,
                        ' and 009 with another TipoFactor, match no rule and keep Valor at zero.
                        If mtr.ClaveCompania.Trim <> "009" And mtr.ClaveCompania.Trim <> "012" And mtr.ClaveCompania.Trim <> "002" And mtr.ClaveCompania.Trim <> "003" And mtr.ClaveCompania.Trim <> "006" Then


                            TotDespensa = gPARAMS02.ValesDespensaSp
                            Valor = (mtr.SueldoDiario * DiasBase * TotDespensa)
                        Else
                            If mtr.ClaveCompania.Trim = "009" And mtr.TipoFactor.Trim = "SPB" Then
                                ' Example: 135 / 30 days * 14 base days = 63. SNB uses 350 the
                                ' same way, giving about 163.33.
                                Valor = 135 / DiasMes * DiasBase
                            End If
                            If mtr.ClaveCompania.Trim = "009" And mtr.TipoFactor.Trim = "SNB" Then
                                Valor = 350 / DiasMes * DiasBase
                            End If

                            If mtr.ClaveCompania.Trim = "012" Then
                                Valor = gPARAMS02.ValesDespensaSc / mp.Dias * (DiasBase + .Item("DIASO").Total)
                            End If

                            ' Tops up to 250 for the month. With 100 already accumulated, DiasMes
                            ' 30 and 20 month days, the result is 150/30*20 = 100. The DIASO sum
                            ' is then added directly, not prorated, so 2 overtime days give 102.
                            If mtr.ClaveCompania.Trim = "006" And mp.IsMesFin Then
                                DifDias = 250 - mANUALES.Item("45").AcumuladoMensual
                                Valor = (DifDias / DiasMes) * PromDiasBaseMensual + (.Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual)
                            End If

                            'Vales De Despensa segun: "Validar variaciones"
                            If mtr.ClaveCompania.Trim = "002" And mp.IsMesFin And mtr.TipoFactor.Trim = "SPA" And PromDiasBaseMensual >= 21 Then
                                Valor = (440)
                            End If
                            If mtr.ClaveCompania.Trim = "002" And mp.IsMesFin And mtr.TipoFactor.Trim = "SNA" And PromDiasBaseMensual > 21 Then
                                Valor = (470)
                            End If

                            If mtr.ClaveCompania.Trim = "003" And mp.IsMesFin Then
                                '$530 x mes
                                Valor = (530 / DiasMes) * PromDiasBaseMensual
                            End If
                        End If
                    Else
                        ' Categories other than S add DIASO to the salary-percentage base, except
                        ' company 009, which uses 8% of SueldoDiario per base day.
                        If mtr.ClaveCompania.Trim <> "009" Then
                            TotDespensa = gPARAMS02.ValesDespensaCp
                            Valor = (mtr.SueldoDiario * (DiasBase + .Item("DIASO").Total) * TotDespensa)
                        ElseIf mtr.ClaveCompania.Trim = "009" Then
                            Valor = (mtr.SueldoDiario * 0.08) * DiasBase
                        End If

                    End If
                    If Valor > VD Then Valor = VD
                End If

                .Item("45").Total = Valor

                ' VD is reused as the exemption limit: zone minimum times net days. Example: Valor
                ' 1800, minimum 100, DiasBase 14 gives a limit of 1400, so 1400 is exempt and 400
                ' is taxable and added to PGR1.
                VD = Ingreso * (DiasBase)

                ' IIf evaluates both arguments, which is harmless here because both are plain
                ' values. The result is the smaller of Total and the limit.
                Valor2018 = IIf(.Item("45").Total <= VD, .Item("45").Total, VD)

                .Item("EX49").Total = Valor2018
                .Item("EXEN").Total += .Item("EX49").Total

                .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                .Item("45").Exento = Valor2018
                .Item("45").Gravado = (.Item("45").Total - .Item("45").Exento)
            End With
        Catch ex As Exception
            ' The worker key in the message identifies which employee failed, since this routine
            ' runs once per worker.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mtr.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
