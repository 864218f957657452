' Computes payroll concept amounts for one worker and one period: savings fund, its interest and
' refunds, grocery vouchers, disability subsidy, net-salary adjustment, manual adjustments and the
' withheld tax. Each routine reads and writes entries of the shared concept collection, looked up
' by code string. Results go into each concept's Total, Exento and Gravado, and the taxable
' remainders are added into PSGR or PGR1. The monthly-accumulated collection or the balances
' collection supplies what was already paid this month. Routines that read the Totals of "42",
' "PGR1" or "PSGR" need those filled earlier in the same run. Every routine catches its exceptions
' and shows a message box instead of rethrowing, so a failed lookup can leave some totals written
' and others not.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DB_Processes
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_VELNENEX_CV : Implements I_FORMULARIO
#Region "FONDO DE AHORRO"

    ''' <summary>
    ''' Produces the savings fund amount of concept 42, its exempt part and the mirrored totals in
    ''' 54, 54A and EX42. It adds the non-exempt remainder to PSGR, so calling it twice in one run
    ''' adds that remainder twice.
    ''' </summary>
    Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCLASE As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lCONCEPTOS_PERIODO As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim UMA As Double
            Dim UMEEX As Double
            Dim TopeMensual As Double
            Dim IntTOPE As Double
            Dim lDiasMes As Integer

            Dim lDiasBase As Double
            Dim lFADiarioBase As Double
            Dim lFA As Double


            ' Each limit chooses its base separately: the AplicaUma text "SI" picks UMA_Diario for
            ' the cap, and the Exento_UMA flag picks it for the exempt limit; otherwise
            ' SalarioMinimoDf is used.
            UMA = IIf(mCONCEPTOS.ITEM("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMEEX = IIf(mCONCEPTOS.ITEM("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' IntTOPE is half of UMA*30*10*0.13. For example, UMA 100 gives 3900 and so IntTOPE
            ' 1950; the next assignment replaces TopeMensual, so IntTOPE is the only value taken
            ' from UMA.
            TopeMensual = (UMA * 30 * 10) * 0.13
            IntTOPE = (TopeMensual) / 2
            TopeMensual = UMEEX * 30 * 10 * 0.13
            ' The exempt limit is reduced by what EX42 already accumulated this month. For
            ' example, 3900 - 3000 leaves 900, while 3900 - 4500 gives -600, which the next line
            ' clamps to 0.
            TopeMensual = TopeMensual - lCONCEPTOS_PERIODO.ITEM("EX42").AcumuladoMensual
            TopeMensual = IIf(TopeMensual <= 0, 0, TopeMensual)

            lDiasMes = lCLASE.Dias

            ''Calculo de los dias
            lDiasBase = lCONCEPTOS.ITEM("DVIG").Total + lCONCEPTOS.ITEM("DVAC").Total + lCONCEPTOS.ITEM("DPXP").Total


            ' A captured amount is used as the total as it stands; IntTOPE is not applied on this
            ' path, and only Exento is limited by the remaining exempt limit.
            If mCONCEPTOS.ITEM("42").Capturado Then
                mCONCEPTOS.ITEM("42").Total = mCONCEPTOS.ITEM("42").Cap1
                lFADiarioBase = mCONCEPTOS.ITEM("42").Total

                If lFADiarioBase > TopeMensual Then
                    mCONCEPTOS.ITEM("42").Exento = TopeMensual
                Else
                    mCONCEPTOS.ITEM("42").Exento = lFADiarioBase
                End If
            Else

                ' Worker types "SA" and "SB" use the FondoAhorroSp rate; every other type uses
                ' FondoAhorroCp.
                If lTRABAJADOR.TipoTrabajador.Trim = "SA" Or lTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    lFA = gPARAMS02.FondoAhorroSp
                Else
                    lFA = gPARAMS02.FondoAhorroCp
                End If

                ' The base is daily salary × paid days × rate. For example, 200 × 15 × 0.13 = 390.
                lFADiarioBase = lTRABAJADOR.SueldoDiario * lDiasBase * lFA

                Dim lSueldoVariableMeraExtra As Double      ''Maniobras Especiales
                Dim lSueldoVarHEM As Double      ''Horas Extras

                Dim lSueldoVariableMeraExtraFA As Double      ''Maniobras Especiales
                Dim lSueldoVarHEMFA As Double      ''Horas Extras


                ''MANIOBRAS ESPECIALES
                If lCONCEPTOS.ITEM("05").Total >= 0 Then
                    ' A negative total in concept 05 skips this branch, so its contribution stays
                    ' at the local default of 0.
                    lSueldoVariableMeraExtra = lCONCEPTOS.ITEM("05").Total
                    lSueldoVariableMeraExtraFA = lSueldoVariableMeraExtra * lFA
                End If

                ''HORAS EXTRAS
                If lCONCEPTOS.ITEM("14").Total <> 0 Then
                    ' Any nonzero total in concept 14 is applied, including a negative one, which
                    ' lowers the base.
                    lSueldoVarHEM = lCONCEPTOS.ITEM("14").Total

                    lSueldoVarHEMFA = lSueldoVarHEM * lFA
                End If

                ' Both variable contributions are added at the same rate as the salary base,
                ' before the IntTOPE cap is applied.
                lFADiarioBase = lFADiarioBase + lSueldoVariableMeraExtraFA
                lFADiarioBase = lFADiarioBase + lSueldoVarHEMFA


                ''Restriccion
                If lFADiarioBase > IntTOPE Then
                    ' The calculated amount never exceeds IntTOPE; with UMA 100, a base of 2100
                    ' becomes 1950.
                    lFADiarioBase = IntTOPE
                End If

                ' Exento is the smaller of the amount and the remaining monthly exempt limit. For
                ' example, 390 against 300 remaining gives Exento 300.
                If lFADiarioBase > TopeMensual Then
                    mCONCEPTOS.ITEM("42").Exento = TopeMensual
                Else
                    mCONCEPTOS.ITEM("42").Exento = lFADiarioBase
                End If

            End If

            ' The same amount is written to 42, 54A and 54. On the captured path this is Cap1.
            mCONCEPTOS.ITEM("42").Total = lFADiarioBase

            mCONCEPTOS.ITEM("54A").Total = lFADiarioBase
            mCONCEPTOS.ITEM("54").Total = lFADiarioBase

            mCONCEPTOS.ITEM("EX42").Total = mCONCEPTOS.ITEM("42").Exento

            ' Only the part above the exemption is added to PSGR. In the example, 390 - 300 adds
            ' 90.
            mCONCEPTOS.ITEM("PSGR").Total += (mCONCEPTOS.ITEM("42").Total - mCONCEPTOS.ITEM("EX42").Total)

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Treats the interest of concept 42A as fully exempt: the Total is Cap1 when captured,
    ''' otherwise the Total already present is kept, and the exempt amount is mirrored into EX42A.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim lCONCEPTO As CLS_CONCEPTO

            lCONCEPTO = mCONCEPTOS.ITEM("42A")

            If lCONCEPTO.Capturado Then
                lCONCEPTO.Total = lCONCEPTO.Cap1
            End If

            ' Gravado is forced to 0 whatever the total, so this concept never adds to a taxable
            ' base.
            lCONCEPTO.Exento = lCONCEPTO.Total
            lCONCEPTO.Gravado = 0

            mCONCEPTOS.ITEM("EX42A").Total = lCONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets the worker-side refund of concept 44. When captured, the first nonzero of Cap1, Cap2
    ''' and Cap3 is used (Cap1 0 and Cap2 500 give 500), or 0 when all three are zero. Otherwise the
    ''' balance of 54 is taken plus this period's 42 total.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim lCONCEPTO As CLS_CONCEPTO

            lCONCEPTO = mCONCEPTOS.ITEM("44")

            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0.0
                End If

                lCONCEPTO.Exento = lCONCEPTO.Total
                ' EX44 is assigned here but only added to by p_44A, so this routine has to run
                ' before p_44A for EX44 to hold both refunds.
                mCONCEPTOS.ITEM("EX44").Total = lCONCEPTO.Exento
            Else

                ' When no balance of 54 exists, the Total and Exento already on the concept are
                ' kept, and the 42 amount is added on top of them.
                If Not mSALDOS.ITEM("54") Is Nothing Then
                    lCONCEPTO.Total = mSALDOS.ITEM("54").Saldo
                    lCONCEPTO.Exento = mSALDOS.ITEM("54").Saldo
                End If

                ' This period's contribution is added to the stored balance, so the refund
                ' includes the current period. For example, a balance of 5000 plus 390 gives 5390,
                ' all of it exempt.
                lCONCEPTO.Total += mCONCEPTOS.ITEM("42").Total
                lCONCEPTO.Exento += mCONCEPTOS.ITEM("42").Total
                mCONCEPTOS.ITEM("EX44").Total = lCONCEPTO.Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the company-side refund of concept 44A, mirroring p_44 but using the 54A balance. Its
    ''' exempt amount is accumulated into EX44 instead of replacing it.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            Dim lCONCEPTO As CLS_CONCEPTO

            lCONCEPTO = mCONCEPTOS.ITEM("44A")

            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0.0
                End If

                lCONCEPTO.Exento = lCONCEPTO.Total

                ' Adding instead of assigning keeps the worker-side amount that p_44 already wrote
                ' into EX44.
                mCONCEPTOS.ITEM("EX44").Total += lCONCEPTO.Exento
            Else

                If Not mSALDOS.ITEM("54A") Is Nothing Then
                    lCONCEPTO.Total = mSALDOS.ITEM("54A").Saldo
                    lCONCEPTO.Exento = mSALDOS.ITEM("54A").Saldo
                End If

                lCONCEPTO.Total += mCONCEPTOS.ITEM("42").Total
                lCONCEPTO.Exento += mCONCEPTOS.ITEM("42").Total
                mCONCEPTOS.ITEM("EX44").Total += lCONCEPTO.Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

#End Region

#Region "VALES DE DESPENSA"

    ''' <summary>
    ''' Computes the grocery vouchers of concept 45 and the exempt amount in 49 and EX49. Absences
    ''' of type 'O' found in gdtFALTAS count as base days. The amount is capped by a day-based limit
    ''' and split against a monthly exempt limit.
    ''' </summary>
    Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lCONCEPTOS_PERIODO As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim UMA, UMAEX, VDEX, VD1, VD, VD2 As Double
            Dim DiasBases As Double
            Dim DFaltas As Integer = 0
            Dim Vales As Double
            lTRABAJADOR = mTRABAJADOR

            Dim lDFaltasbases As DataRow()
            Dim lINICIO As Date
            Dim lFALTAS1 As String
            Dim sueldodiarioV As Double
            ' Absences are counted from the last movement date when it falls inside the period;
            ' otherwise they are counted from the period's cut start date.
            If lTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And lTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                lINICIO = lTRABAJADOR.FechaUltimoMov
            Else
                lINICIO = lPERIODO.FechaCorteInicial
            End If

            ' Builds a DataTable.Select filter on worker key, date range and type 'O'. Single
            ' quotes in the key are doubled so that the filter literal stays intact.
            lFALTAS1 = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
            "(fha194>='" & Format(lINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(lPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" &
            " and (tipo='O')"

            lDFaltasbases = MOD_TABLAS.gdtFALTAS.Select(lFALTAS1)

            ' Each matching row counts as one absence day, and that day count is also valued at
            ' the daily salary for the non-"S" formula.
            DFaltas = lDFaltasbases.Length
            sueldodiarioV = lTRABAJADOR.SueldoDiario * DFaltas
            ''Calculo de los dias
            DiasBases = lCONCEPTOS.ITEM("DVIG").Total + lCONCEPTOS.ITEM("DVAC").Total + lCONCEPTOS.ITEM("DPEND").Total + lCONCEPTOS.ITEM("DPXP").Total + DFaltas

            ' As in the savings fund, the cap and the exempt limit choose between UMA_Diario and
            ' SalarioMinimoDf through separate flags.
            UMA = IIf(mCONCEPTOS.ITEM("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            UMAEX = IIf(mCONCEPTOS.ITEM("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The default cap is the base × 15.2, rounded by Redondea. For example, 100 gives
            ' 1520.
            VD1 = UMA * 15.2
            VD1 = Redondea(VD1)

            ' The monthly exempt limit is base × 30 minus the EX49 amount already accumulated this
            ' month, floored at 0. For example, 3000 - 2500 leaves 500.
            VDEX = UMAEX * 30
            VDEX = VDEX - lCONCEPTOS_PERIODO.ITEM("EX49").AcumuladoMensual
            VDEX = IIf(VDEX <= 0, 0, VDEX)
            VDEX = Redondea(VDEX)
            ' A captured amount is used as both total and exempt amount, with no cap and no exempt
            ' limit applied.
            If mCONCEPTOS.ITEM("45").Capturado Then
                VD = mCONCEPTOS.ITEM("45").Cap1
                VD = Redondea(VD)
                Vales = VD
            Else
                ' Types whose first letter is "S" get a per-day rate × base days. For example, 50
                ' × 15 = 750.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    VD2 = gPARAMS02.ValesDespensaSc
                    VD = VD2 * DiasBases
                    VD = Redondea(VD)
                Else

                    ' Other types apply the rate to concepts 01, 05 and 20 plus the absence-day
                    ' salary. Their cap is replaced by 165 prorated over the period days; for
                    ' example, 165 / 15 × 15 = 165.
                    VD2 = gPARAMS02.ValesDespensaCp


                    VD = (mCONCEPTOS.ITEM("01").Total + mCONCEPTOS.ITEM("05").Total + mCONCEPTOS.ITEM("20").Total + sueldodiarioV) * VD2
                    VD = Redondea(VD)
                    VD1 = 165 / mPERIODO.Dias * DiasBases
                    VD1 = Redondea(VD1)
                End If

                ' The total is capped first, then the exempt amount is the smaller of it and the
                ' exempt limit. For example, VD 800 with VD1 750 becomes 750; with VDEX 600 the
                ' exempt part is 600 and 150 goes to PSGR.
                If VD > VD1 Then VD = VD1
                If VD > VDEX Then

                    Vales = VDEX
                Else
                    Vales = VD

                End If
            End If

            ' Nothing is written when the amount is 0 or negative, so these concepts keep whatever
            ' values they already had.
            If VD > 0 Then
                mCONCEPTOS.ITEM("45").Total = VD
                mCONCEPTOS.ITEM("45").Exento = Vales

                mCONCEPTOS.ITEM("49").Total = Vales
                mCONCEPTOS.ITEM("49").Exento = Vales
                mCONCEPTOS.ITEM("EX49").Total = Vales
                mCONCEPTOS.ITEM("PSGR").Total += (mCONCEPTOS.ITEM("45").Total - mCONCEPTOS.ITEM("45").Exento)
            End If

        Catch ex As Exception
            ' lTRABAJADOR is declared before the Try so that the message can include the worker
            ' key.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Computes the disability subsidy of concept 46 only when Subsidio_Incap is nonzero. Cap1 is
    ''' paid at 40% of the daily salary per day, so 3 days at 200 give 240. Cap2 days are paid at
    ''' the full salary, and Cap3 is an amount taken as is.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap Then

                If lCONCEPTOS.ITEM("46").Cap1 <> 0 Then
                    lCONCEPTOS.ITEM("46").Total = lTRABAJADOR.SueldoDiario * 0.4 * lCONCEPTOS.ITEM("46").Cap1
                ElseIf lCONCEPTOS.ITEM("46").Cap2 <> 0 Then
                    lCONCEPTOS.ITEM("46").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS.ITEM("46").Cap2
                ElseIf lCONCEPTOS.ITEM("46").Cap3 <> 0 Then
                    lCONCEPTOS.ITEM("46").Total = lCONCEPTOS.ITEM("46").Cap3
                End If

                ' Setting 1 makes the whole subsidy taxable and setting 2 makes it exempt; any
                ' other nonzero setting leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    lCONCEPTOS.ITEM("46").Exento = 0
                    lCONCEPTOS.ITEM("46").Gravado = lCONCEPTOS.ITEM("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    lCONCEPTOS.ITEM("46").Exento = lCONCEPTOS.ITEM("46").Total
                    lCONCEPTOS.ITEM("46").Gravado = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the net-salary adjustment of concept 50 from the first nonzero capture. It adds the
    ''' Total to the taxable base PGR1 and marks all of it as taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS.ITEM("50").Cap1 <> 0 Then
                lCONCEPTOS.ITEM("50").Total = lCONCEPTOS.ITEM("50").Cap1
            ElseIf lCONCEPTOS.ITEM("50").Cap2 <> 0 Then
                lCONCEPTOS.ITEM("50").Total = lCONCEPTOS.ITEM("50").Cap2
            ElseIf lCONCEPTOS.ITEM("50").Cap3 <> 0 Then
                lCONCEPTOS.ITEM("50").Total = lCONCEPTOS.ITEM("50").Cap3
            End If

            ' The Total is added even when no capture exists, so any value already on concept 50
            ' also reaches PGR1.
            mCONCEPTOS.ITEM("PGR1").Total += lCONCEPTOS.ITEM("50").Total

            lCONCEPTOS.ITEM("50").Exento = 0.0
            lCONCEPTOS.ITEM("50").Gravado = (lCONCEPTOS.ITEM("50").Total - lCONCEPTOS.ITEM("50").Exento)

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Manual adjustment of concept 890Z: a captured Cap1 replaces the Total; otherwise the Total
    ''' is left untouched.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If lCONCEPTOS.ITEM("890Z").Capturado Then
                lCONCEPTOS.ITEM("890Z").Total = lCONCEPTOS.ITEM("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Manual adjustment of concept 590Z: a captured Cap1 replaces the Total; otherwise the Total
    ''' is left untouched.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS.ITEM("590Z").Capturado Then
                lCONCEPTOS.ITEM("590Z").Total = lCONCEPTOS.ITEM("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

#Region "Procedimiento para el calculo de reglamento 86"
    'Solo aplica para conceptos PTU(31), ISRPTU(31C), PTU ANT(04A)
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Sets 51B to the extra tax owed on concepts 31, 31C and 04A whose Reglamento is 86. For
        ' each one, it spreads the amount to a monthly share, computes the tax increase that this
        ' share causes over the salary alone, and applies that marginal rate to the whole amount.
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Dim PTUEstimado, SueldoFinalEstimado, ISRMensual86Estimado, DIFEN As Double

        Dim Pporc, ISR31proporcional, ISR31Cproporcional, ISR04Aproporcional As Double

        Dim lTablasIsptAcumulado As New CLS_IMPUESTOS
        Dim lTablasIsptSinReglamento As New CLS_IMPUESTOS
        Dim lTablasIsptConReglamento As New CLS_IMPUESTOS


        Try

            Dim lDiasMes As Integer
            Dim lSueldoDiarioEstimado As Double
            ' The month length comes from the period's start date, so a period that crosses months
            ' uses the first month.
            lDiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

            ' Despite its name, this holds a monthly salary: daily × days in the month. For
            ' example, 200 × 30 = 6000.
            lSueldoDiarioEstimado = mTRABAJADOR.SueldoDiario * lDiasMes


            'calcula ISR solo salarios SE dentro de 51B
            lTablasIsptAcumulado.CalculoReglamento113SinSubsEmp_(lSueldoDiarioEstimado)
            ' For 31 only the non-exempt part counts. Pporc is that amount ÷ 365 × 30.4; for
            ' example, 3650 gives 304.
            If lCONCEPTOS.ITEM("31").Reglamento = 86 Then

                PTUEstimado = lCONCEPTOS.ITEM("31").Total - lCONCEPTOS.ITEM("EX31").Total
                Pporc = PTUEstimado / 365 * 30.4

                SueldoFinalEstimado = lSueldoDiarioEstimado + Pporc
                ' NUEVA FORMA DE CAMBIOS EN ISR CLS_IMPUESTOS---------------------
                lTablasIsptConReglamento.CalculoReglamento113SinSubsEmp_(SueldoFinalEstimado)

                ' The tax increase is the tax on salary plus share minus the tax on salary alone.
                ISRMensual86Estimado = lTablasIsptConReglamento.ISPT - lTablasIsptAcumulado.ISPT

                ' DIFEN is the marginal rate on the share. For example, an increase of 30.4 on 304
                ' gives 0.1, so 3650 × 0.1 = 365. A zero share skips the division.
                If Pporc <> 0 Then
                    DIFEN = ISRMensual86Estimado / Pporc
                    ISR31proporcional = PTUEstimado * DIFEN
                Else
                    ISR31proporcional = 0
                End If
            Else
                ISR31proporcional = 0.0
            End If

            ' Unlike 31, the full Total of 31C is used without subtracting an exempt part. The
            ' same tax object is recalculated for each concept and its ISPT is read right after
            ' each call.
            If lCONCEPTOS.ITEM("31C").Reglamento = 86 Then

                PTUEstimado = lCONCEPTOS.ITEM("31C").Total
                Pporc = PTUEstimado / 365 * 30.4

                SueldoFinalEstimado = lSueldoDiarioEstimado + Pporc

                ' NUEVA FORMA DE CAMBIOS EN ISR CLS_IMPUESTOS---------------------
                lTablasIsptConReglamento.CalculoReglamento113SinSubsEmp_(SueldoFinalEstimado)

                ISRMensual86Estimado = lTablasIsptConReglamento.ISPT - lTablasIsptAcumulado.ISPT

                If Pporc <> 0 Then
                    DIFEN = ISRMensual86Estimado / Pporc
                    ISR31Cproporcional = lCONCEPTOS.ITEM("31C").Total * DIFEN
                Else
                    ISR31Cproporcional = 0
                End If
            Else
                ISR31Cproporcional = 0.0
            End If

            ' 04A repeats the same marginal-rate steps with its full Total.
            If lCONCEPTOS.ITEM("04A").Reglamento = 86 Then

                PTUEstimado = lCONCEPTOS.ITEM("04A").Total
                Pporc = PTUEstimado / 365 * 30.4

                SueldoFinalEstimado = lSueldoDiarioEstimado + Pporc

                ' NUEVA FORMA DE CAMBIOS EN ISR CLS_IMPUESTOS---------------------
                lTablasIsptConReglamento.CalculoReglamento113SinSubsEmp_(SueldoFinalEstimado)

                ISRMensual86Estimado = lTablasIsptConReglamento.ISPT - lTablasIsptAcumulado.ISPT

                If Pporc <> 0 Then
                    DIFEN = ISRMensual86Estimado / Pporc
                    ISR04Aproporcional = lCONCEPTOS.ITEM("04A").Total * DIFEN
                Else
                    ISR04Aproporcional = 0
                End If
            Else
                ISR04Aproporcional = 0
            End If

            ' A concept whose Reglamento is not 86 contributes 0 to the sum.
            lCONCEPTOS.ITEM("51B").Total = ISR31proporcional + ISR04Aproporcional + ISR31Cproporcional

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try


    End Function
#End Region


#Region "PROYECTA IMPUESTO QUINCENAL"

    ''' <summary>
    ''' Delegates the whole table-based tax calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla,
    ''' so it only adds the error message.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the tax IMP1, the credit CRED and the net result split into 51 (payable) and 51A
    ''' (in favour). It converts the taxable base to a monthly figure and looks up the brackets with
    ''' it. Then it either prorates the monthly figure or subtracts what was already accumulated
    ''' this month.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS_PERIODO As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim ISPTMensualGravado As Double

            Dim LimiteInferior As Double
            Dim Excedente As Double
            Dim CuotaFija As Double

            Dim ImpuestoNeto As Double

            Dim CREDITO_AL_SALARIO As Double

            Dim lMes As Double

            'CALCULO DEL SUELDO EN EL PERIODO CON SUS VARIABLES
            Dim lDiasBase As Double


            ' Paid days of this period; they are used both to project to a month and to prorate
            ' back.
            lDiasBase = lCONCEPTOS.ITEM("DVIG").Total + lCONCEPTOS.ITEM("DVAC").Total + lCONCEPTOS.ITEM("DPEND").Total + lCONCEPTOS.ITEM("DPXP").Total
            Dim lDiasBaseAcum As Double
            lDiasBaseAcum = lCONCEPTOS_PERIODO.ITEM("DVIG").AcumuladoMensual + lCONCEPTOS_PERIODO.ITEM("DPEND").AcumuladoMensual + lCONCEPTOS_PERIODO.ITEM("DVAC").AcumuladoMensual + lCONCEPTOS_PERIODO.ITEM("DPXP").AcumuladoMensual
            'Se calcula el sueldo proyectado
            If lPERIODO.IsMesInicio Then

                ' In the first period of the month, PGR1 plus PSGR is scaled to 30.4166 days. For
                ' example, 3000 over 15 days gives 6083.32; with zero days the base is 0, to avoid
                ' dividing.
                If lDiasBase > 0 Then
                    lMes = (lCONCEPTOS.ITEM("PGR1").Total + lCONCEPTOS.ITEM("PSGR").Total) / lDiasBase * 30.4166
                Else
                    lMes = 0.0
                End If
            Else
                ' Later periods use the real month-to-date base: current plus accumulated PGR1 and
                ' PSGR.
                lMes = lCONCEPTOS.ITEM("PGR1").Total + lCONCEPTOS_PERIODO.ITEM("PGR1").AcumuladoMensual + lCONCEPTOS.ITEM("PSGR").Total + lCONCEPTOS_PERIODO.ITEM("PSGR").AcumuladoMensual
            End If

            ' A captured PGR1 replaces the base on every path, and the projection then leaves PSGR
            ' out.
            If lCONCEPTOS.ITEM("PGR1").Cap1 <> 0 Then
                lCONCEPTOS.ITEM("PGR1").Total = lCONCEPTOS.ITEM("PGR1").Cap1

                'Si captura el sueldo calcula el sueldo proporcional a 30.4 el cual sirve a la tabla del mes
                lMes = If(lDiasBase > 0, lCONCEPTOS.ITEM("PGR1").Total / lDiasBase * 30.4166, 0.0)

            ElseIf lCONCEPTOS.ITEM("PGR1").Cap2 <> 0 Then
                lCONCEPTOS.ITEM("PGR1").Total = lCONCEPTOS.ITEM("PGR1").Cap2

                'Si captura el sueldo calcula el sueldo proporcional a 30.4 el cual sirve a la tabla del mes
                lMes = If(lDiasBase > 0, lCONCEPTOS.ITEM("PGR1").Total / lDiasBase * 30.4166, 0.0)

            ElseIf lCONCEPTOS.ITEM("PGR1").Cap3 <> 0 Then
                lCONCEPTOS.ITEM("PGR1").Total = lCONCEPTOS.ITEM("PGR1").Cap3

                'Si captura el sueldo calcula el sueldo proporcional a 30.4 el cual sirve a la tabla del mes
                lMes = If(lDiasBase > 0, lCONCEPTOS.ITEM("PGR1").Total / lDiasBase * 30.4166, 0.0)

            End If

            Dim lTablasImpuestos113 As CLS_TABLAS_IMPUESTOS
            Dim lTablasImpuestos114 As CLS_TABLAS_IMPUESTOS
            Dim lTablasImpuestos115 As CLS_TABLAS_IMPUESTOS

            lTablasImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lMes)  ''Base impuesto
            lTablasImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lMes) ''Base impuesto
            lTablasImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lMes)  ''Credito

            LimiteInferior = lTablasImpuestos113.LimiteInferior
            CuotaFija = lTablasImpuestos113.CuotaFija
            Excedente = (lTablasImpuestos113.Excedente / 100)

            ' Bracket formula: (base − lower limit) × rate% + fixed fee. For example, 6083.32 with
            ' limit 5000, rate 10 and fee 300 gives 408.33.
            ISPTMensualGravado = (lMes - LimiteInferior) * Excedente + CuotaFija

            ' The first period takes its share of the monthly tax by days (408.33 / 30.4166 × 15 ≈
            ' 201.37); later periods take the monthly tax minus the IMP1 already accumulated.
            If lPERIODO.IsMesInicio Then
                lCONCEPTOS.ITEM("IMP1").Total = ISPTMensualGravado / 30.4166 * lDiasBase
            Else
                lCONCEPTOS.ITEM("IMP1").Total = ISPTMensualGravado - lCONCEPTOS_PERIODO.ITEM("IMP1").AcumuladoMensual
            End If

            ' The credit follows the same rule, using the CuotaFija from table 115.
            If lPERIODO.IsMesInicio Then
                CREDITO_AL_SALARIO = lTablasImpuestos115.CuotaFija / 30.4166 * lDiasBase
            Else
                CREDITO_AL_SALARIO = lTablasImpuestos115.CuotaFija - lCONCEPTOS_PERIODO.ITEM("CRED").AcumuladoMensual
            End If

            lCONCEPTOS.ITEM("CRED").Total = CREDITO_AL_SALARIO

            ' A nonzero capture overrides the calculated credit, with Cap1 taking priority over
            ' Cap2 and Cap2 over Cap3.
            If lCONCEPTOS.ITEM("CRED").Cap1 <> 0 Then
                lCONCEPTOS.ITEM("CRED").Total = lCONCEPTOS.ITEM("CRED").Cap1
            ElseIf lCONCEPTOS.ITEM("CRED").Cap2 <> 0 Then
                lCONCEPTOS.ITEM("CRED").Total = lCONCEPTOS.ITEM("CRED").Cap2
            ElseIf lCONCEPTOS.ITEM("CRED").Cap3 <> 0 Then
                lCONCEPTOS.ITEM("CRED").Total = lCONCEPTOS.ITEM("CRED").Cap3
            End If


            ' A positive net goes to 51 and anything else goes to 51A as a negative value; a zero
            ' net sets both to 0.
            ImpuestoNeto = lCONCEPTOS.ITEM("IMP1").Total - lCONCEPTOS.ITEM("CRED").Total

            If ImpuestoNeto > 0 Then
                lCONCEPTOS.ITEM("51").Total = ImpuestoNeto
                lCONCEPTOS.ITEM("51A").Total = 0.0
            Else
                lCONCEPTOS.ITEM("51").Total = 0.0
                lCONCEPTOS.ITEM("51A").Total = ImpuestoNeto
            End If

            'DEVOLUCION ISR  PORCENTUAL
            If lPERIODO.IsMesFin And (lCONCEPTOS.ITEM("PERC").Total > 0) Then
                'Recalcula el Impuesto antes del Credito de Periodo y mensualidad
                Dim DiasMes As Integer
                Dim TotalMensual As Double

                ' Days in the month of the period start are used to prorate the credit for the
                ' refund.
                DiasMes = System.DateTime.DaysInMonth(DateAndTime.Year(lPERIODO.FechaInicial), DateAndTime.Month(lPERIODO.FechaInicial))
                TotalMensual = 0
                ' Counts the month's days, current plus accumulated, minus absence days and the
                ' absolute value of disability days, whichever sign they are stored with.
                TotalMensual += lCONCEPTOS.ITEM("DVIG").Total + lCONCEPTOS.ITEM("SEPD").Total + lCONCEPTOS.ITEM("DPEND").Total + lCONCEPTOS.ITEM("DVAC").Total
                TotalMensual -= (lCONCEPTOS.ITEM("DAUS").Total + IIf(lCONCEPTOS.ITEM("DINCAP").Total < 0, lCONCEPTOS.ITEM("DINCAP").Total * -1, lCONCEPTOS.ITEM("DINCAP").Total))

                TotalMensual += lCONCEPTOS_PERIODO.ITEM("DVIG").AcumuladoMensual + lCONCEPTOS_PERIODO.ITEM("SEPD").AcumuladoMensual + lCONCEPTOS_PERIODO.ITEM("DPEND").AcumuladoMensual + lCONCEPTOS_PERIODO.ITEM("DVAC").AcumuladoMensual
                TotalMensual -= (lCONCEPTOS_PERIODO.ITEM("DAUS").AcumuladoMensual + IIf(lCONCEPTOS_PERIODO.ITEM("DINCAP").AcumuladoMensual < 0, lCONCEPTOS_PERIODO.ITEM("DINCAP").AcumuladoMensual * -1, lCONCEPTOS_PERIODO.ITEM("DINCAP").AcumuladoMensual))


                ' When refunds apply and IMP1 is negative, concept 800 gets that amount as a
                ' positive value. 51A becomes the credit prorated by the counted days, stored as
                ' negative; for example, 300 / 30 × 28 gives -280.
                If lTRABAJADOR.Aplica_Dev_ISR And lCONCEPTOS.ITEM("IMP1").Total < 0 Then
                    lCONCEPTOS.ITEM("800").Total = lCONCEPTOS.ITEM("IMP1").Total * -1

                    lCONCEPTOS.ITEM("51").Total = 0
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("CRED").Total / DiasMes * TotalMensual * -1

                    '' ES MEJOR FUNCIONALMENTE CUANDO NO SE TIENEN SUELDOS PARA MANDAR A TIMBRAR
                    If lCONCEPTOS.ITEM("PERC").Total <= 0 Then
                        lCONCEPTOS.ITEM("IMP1").Total = 0
                        lCONCEPTOS.ITEM("CRED").Total = 0
                        lCONCEPTOS.ITEM("800").Total = 0
                    End If
                ElseIf lTRABAJADOR.Aplica_Dev_ISR = False And lCONCEPTOS.ITEM("IMP1").Total < 0 Then
                    ' Without refund entitlement, a negative tax zeroes all four concepts, so no
                    ' amount in favour is reported.
                    lCONCEPTOS.ITEM("IMP1").Total = 0.0
                    lCONCEPTOS.ITEM("CRED").Total = 0.0
                    lCONCEPTOS.ITEM("51").Total = 0.0
                    lCONCEPTOS.ITEM("51A").Total = 0.0
                End If
            End If


            ' For a captured 51, the first nonzero capture wins; when all are zero the final
            ' branch still runs and forces the Total to 0.
            If lCONCEPTOS.ITEM("51").Capturado Then

                If lCONCEPTOS.ITEM("51").Cap1 <> 0 Then
                    lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap1
                ElseIf lCONCEPTOS.ITEM("51").Cap2 <> 0 Then
                    lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap2
                ElseIf lCONCEPTOS.ITEM("51").Cap3 <> 0 Then
                    lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap3
                ElseIf lCONCEPTOS.ITEM("51").Cap1 = 0 Then
                    lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap1
                End If

            End If

            ' 51A follows the same capture rule as 51, also forcing 0 when every capture is zero.
            If lCONCEPTOS.ITEM("51A").Capturado Then

                If lCONCEPTOS.ITEM("51A").Cap1 <> 0 Then
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap1
                ElseIf lCONCEPTOS.ITEM("51A").Cap2 <> 0 Then
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap2
                ElseIf lCONCEPTOS.ITEM("51A").Cap3 <> 0 Then
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap3
                ElseIf lCONCEPTOS.ITEM("51A").Cap1 = 0 Then
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap1
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects the month's tax from this period's base times the sequences left in the month, plus
    ''' what has accumulated. It subtracts the tax and credit already accumulated and divides the
    ''' rest evenly across the remaining sequences.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS_PERIODO As CLS_COLLECTION_CONCEPTOS = mANUALES


            Dim LimiteInferior As Double
            Dim Excedente As Double
            Dim CuotaFija As Double

            Dim CuotaFijaBase As Double


            Dim lSecuencias As Integer

            Dim lBaseTotal As Double


            ' Remaining sequences include the current one, so 2 sequences with the current at 1
            ' gives 2; the value is forced to at least 1 to avoid dividing by zero.
            lSecuencias = lPERIODO.SecuenciasMes - lPERIODO.SecuenciaActual + 1

            If lSecuencias <= 0 Then lSecuencias = 1

            ' A captured Cap1 is taken as the complete projected base, with no multiplying and no
            ' accumulated amount added.
            If lCONCEPTOS.ITEM("PGR1").Capturado Then
                lCONCEPTOS.ITEM("PGR1").Total = lCONCEPTOS.ITEM("PGR1").Cap1
                lBaseTotal = lCONCEPTOS.ITEM("PGR1").Total
            Else
                ' For example, 3000 × 2 + 0 = 6000 in the first sequence and 3000 × 1 + 3000 =
                ' 6000 in the second, so both project the same month.
                lBaseTotal = lCONCEPTOS.ITEM("PGR1").Total * lSecuencias + lCONCEPTOS_PERIODO.ITEM("PGR1").AcumuladoMensual
            End If

            Dim lTablasImpuestos113 As CLS_TABLAS_IMPUESTOS
            Dim lTablasImpuestos114 As CLS_TABLAS_IMPUESTOS
            Dim lTablasImpuestos115 As CLS_TABLAS_IMPUESTOS

            ' With no positive taxable base, tax, credit and SUBS are all zeroed instead of being
            ' looked up.
            If lCONCEPTOS.ITEM("PGR1").Total > 0 Then
                lTablasImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lBaseTotal)  ''Base impuesto
                lTablasImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lBaseTotal)  ''Base impuesto
                lTablasImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lBaseTotal)  ''Credito

                If lCONCEPTOS.ITEM("IMP1").Capturado Then
                    lCONCEPTOS.ITEM("IMP1").Total = lCONCEPTOS.ITEM("IMP1").Cap1
                Else
                    ' Tax on the projected base minus the IMP1 already withheld this month.
                    LimiteInferior = lTablasImpuestos113.LimiteInferior
                    CuotaFija = lTablasImpuestos113.CuotaFija
                    Excedente = (lTablasImpuestos113.Excedente / 100)

                    ''Se obtiene de la base imponible
                    lCONCEPTOS.ITEM("IMP1").Total = ((lBaseTotal - LimiteInferior) * Excedente + CuotaFija) - lCONCEPTOS_PERIODO.ITEM("IMP1").AcumuladoMensual
                End If

                If lCONCEPTOS.ITEM("CRED").Capturado Then
                    lCONCEPTOS.ITEM("CRED").Total = lCONCEPTOS.ITEM("CRED").Cap1
                Else
                    CuotaFijaBase = lTablasImpuestos115.CuotaFija
                    lCONCEPTOS.ITEM("CRED").Total = CuotaFijaBase - lCONCEPTOS_PERIODO.ITEM("CRED").AcumuladoMensual
                End If


                ' Dividing spreads what remains evenly: 600 still owed over 2 sequences gives 300
                ' now. Captured IMP1 and CRED are divided as well.
                lCONCEPTOS.ITEM("IMP1").Total = lCONCEPTOS.ITEM("IMP1").Total / lSecuencias
                lCONCEPTOS.ITEM("CRED").Total = lCONCEPTOS.ITEM("CRED").Total / lSecuencias
            Else
                lCONCEPTOS.ITEM("IMP1").Total = 0
                lCONCEPTOS.ITEM("CRED").Total = 0
                lCONCEPTOS.ITEM("SUBS").Total = 0
            End If


            Dim ImpuestoNeto As Double
            ImpuestoNeto = lCONCEPTOS.ITEM("IMP1").Total - lCONCEPTOS.ITEM("CRED").Total
            ' A net of exactly 0 matches neither branch, so 51 and 51A keep their previous values.
            If ImpuestoNeto > 0 Then
                lCONCEPTOS.ITEM("51").Total = ImpuestoNeto
                lCONCEPTOS.ITEM("51A").Total = 0.0
            ElseIf ImpuestoNeto < 0 Then
                lCONCEPTOS.ITEM("51").Total = 0.0
                lCONCEPTOS.ITEM("51A").Total = ImpuestoNeto
            End If


            ' A captured 51 forces 51A to 0. If both are captured, the 51A block runs last and its
            ' value wins.
            If lCONCEPTOS.ITEM("51").Capturado Then
                lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap1
                lCONCEPTOS.ITEM("51A").Total = 0.0
            End If

            If lCONCEPTOS.ITEM("51A").Capturado Then
                lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap1
                lCONCEPTOS.ITEM("51").Total = 0.0
            End If

        Catch ex As Exception
            ' The worker key is included so that a failure can be traced to one employee.
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "IMPUESTO SOBRE NOMINA"

#End Region

End Class
