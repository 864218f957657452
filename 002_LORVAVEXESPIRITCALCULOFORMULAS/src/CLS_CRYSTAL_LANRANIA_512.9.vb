' Computes payroll deduction concepts for one worker and one period. Each function looks up its
' concept by key in mCONCEPTOS and writes that concept's Total, either from captured values (Cap1
' to Cap3) or from a rule built on worker fields, period flags and gPARAMS02 parameters. Results
' travel through the concept objects rather than through return values. Several rules read state
' set elsewhere: the shared MOD_TABLAS tables, monthly accumulations in mANUALES, and the Totals
' of other concepts such as DNOM, DVAC, 40 and 41, which must already hold this period's values.
' Each function catches its own errors and reports them in a message box.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports LORVAVEX.ESPIRIT.CLS_FUNCIONES
Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the Total of concept 56 in four ways. It takes a captured value if there is one, is
    ''' zero when Tipo_mov_infonavit is 1, and otherwise comes from credit type 1 or 4 (a percentage
    ''' of SueldoIntegrado), type 2 (a fixed monthly amount) or type 3 (a multiple of a daily base
    ''' spread over the bimester). For a TipoCredito outside 1 to 4, Total is left as it was.
    ''' Exceptions are shown and not rethrown, so the caller goes on with whatever Total held when
    ''' the failure happened.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mPORCENTAJE_INFONAVIT As Double = 0
        Try
            Dim objCONCEPTO As CLS_CONCEPTO
            Dim objPERIODO As CLS_PERIODO
            Dim objANUALES As CLS_COLLECTION_CONCEPTOS
            Dim objTRABAJADOR As CLS_TRABAJADORC
            objPERIODO = mPERIODO
            objANUALES = mANUALES
            objTRABAJADOR = mTRABAJADOR
            Dim mDiasMes As Double
            Dim mDiasporc As Double
            ' The month length used for proration is a flat 30 for category "C" and the real
            ' length of the period's starting month otherwise, so February gives 28 or 29 for the
            ' other categories.
            mDiasMes = IIf(objTRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(objPERIODO.FechaInicial.Year, objPERIODO.FechaInicial.Month))
            Dim mDiasPagos As Double
            Dim mINFONAVIT As Double
            Dim mAplicaInfonavit As Double
            Dim mSueldoIntegradoInfonavit As Double
            Dim mUMA As Double
            Dim mCreditoTr As Double
            Dim Sql As String
            Dim myRows As DataRow()
            Dim Dias As Integer
            Dim mAplicaFaltaMesFin As Integer = 0
            ' Adds one paid day for category "C" workers at the month-end period of a 31-day month
            ' when the period category starts with Q or M and PagoConfianza is on. Because
            ' mDiasMes is fixed at 30 for "C", this makes the paid days line up with the 31
            ' calendar days. VB's And evaluates every operand, so Mid and the other comparisons
            ' always run.
            If Date.DaysInMonth(objPERIODO.FechaInicial.Year, objPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And objTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                mAplicaFaltaMesFin = 1
            End If
            objCONCEPTO = mCONCEPTOS.ITEM("56")
            ' Among the captures, the first one that is not Nothing wins. For numeric captures
            ' Nothing compares as zero, so a zero Cap1 falls through to Cap2. If none is set,
            ' Total is forced to 0.
            If objCONCEPTO.Capturado Then
                If objCONCEPTO.Cap1 <> Nothing Then
                    objCONCEPTO.Total = objCONCEPTO.Cap1
                ElseIf objCONCEPTO.Cap2 <> Nothing Then
                    objCONCEPTO.Total = objCONCEPTO.Cap2
                ElseIf objCONCEPTO.Cap3 <> Nothing Then
                    objCONCEPTO.Total = objCONCEPTO.Cap3
                Else
                    objCONCEPTO.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' In proportional mode the paid days start from DiasCalculoInfonavit. Each
                        ' matching absence row (types F, O, P, R, S) and each incapacity row
                        ' (types I, M, T) dated from the credit start through the period end takes
                        ' off one day. For example, 15 days with 2 absences and 1 incapacity gives
                        ' 12. The result is floored at 0.
                        If mTRABAJADOR.InfonavitProporcional = True Then
                            mDiasPagos = mTRABAJADOR.DiasCalculoInfonavit
                            Sql = "(cve146='" & objTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(objTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(objPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            myRows = MOD_TABLAS.gdtFALTAS.Select(Sql)
                            Dias = myRows.Length
                            Sql = "(CLAVE_TRABAJADOR='" & objTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(objTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(objPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            myRows = MOD_TABLAS.gdtINCAPACIDADES.Select(Sql)
                            Dias = Dias + myRows.Length
                            mDiasPagos = mDiasPagos - Dias
                            If mDiasPagos <= 0 Then
                                mDiasPagos = 0
                            End If
                        Else
                            ' Outside proportional mode, paid days are the sum of the period's day
                            ' concepts, so DNOM, DVAC, DIASC, DPEND and SEPD must already be
                            ' computed.
                            mDiasPagos = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            mDiasPagos = mDiasPagos + mAplicaFaltaMesFin
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the date in the literal take their
                            ' percentage from the discount table. Later credits use ValorCredito
                            ' directly as the percentage.
                            If objTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                mUMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim DF As Double
                                ' DF is the integrated wage expressed in daily base units. For
                                ' example, a SueldoIntegrado of 300 with a base of 100 gives DF =
                                ' 3. That selects the row whose Rango_inferior is below 3 and
                                ' whose Rango_superior is 3 or more, so the lower bound is
                                ' exclusive and the upper bound inclusive.
                                DF = (objTRABAJADOR.SueldoIntegrado / mUMA)
                                Dim mRowsI As DataRow() = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & DF & " AND Rango_superior >= " & DF)
                                ' If no table row matches DF, mPORCENTAJE_INFONAVIT stays 0 and
                                ' the deduction comes out as 0. For a ValorCredito other than 20,
                                ' 25 or 30, the value itself is used as the percentage.
                                If mRowsI.Length > 0 Then
                                    If objTRABAJADOR.ValorCredito = 20 Then
                                        mPORCENTAJE_INFONAVIT = mRowsI(0)("20%")
                                    ElseIf objTRABAJADOR.ValorCredito = 25 Then
                                        mPORCENTAJE_INFONAVIT = mRowsI(0)("25%")
                                    ElseIf objTRABAJADOR.ValorCredito = 30 Then
                                        mPORCENTAJE_INFONAVIT = mRowsI(0)("30%")
                                    Else
                                        mPORCENTAJE_INFONAVIT = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                mPORCENTAJE_INFONAVIT = mTRABAJADOR.ValorCredito
                            End If
                            ' Percentage of the integrated wage over the paid days. For example,
                            ' 20 percent, SueldoIntegrado 300 and 15 days gives 20 × 300 × 15 /
                            ' 100 = 900. mCreditoTr holds the same rate applied over mDiasMes
                            ' days.
                            objCONCEPTO.Total = mPORCENTAJE_INFONAVIT * (mTRABAJADOR.SueldoIntegrado * mDiasPagos) / 100
                            mCreditoTr = mTRABAJADOR.SueldoIntegrado * mDiasMes * (mPORCENTAJE_INFONAVIT / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed monthly amount by paid days. For example,
                            ' ValorCredito 1500, mDiasMes 30 and 15 days gives 750.
                            objCONCEPTO.Total = (mTRABAJADOR.ValorCredito / mDiasMes) * mDiasPagos
                            mCreditoTr = mTRABAJADOR.ValorCredito
                            mCreditoTr = (mCreditoTr / 30) * mDiasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 multiplies ValorCredito by a daily base, doubles it to a
                            ' bimester amount, divides by the bimester's days and charges the paid
                            ' days. The base is FactorSubcidio when that is positive, otherwise
                            ' the UMA or the minimum wage, chosen by the concept's AplicaUma flag.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim mFactor_Subsidio
                                mFactor_Subsidio = gPARAMS02.FactorSubcidio
                                objCONCEPTO.Total = ((mFactor_Subsidio * mTRABAJADOR.ValorCredito * 2) / objPERIODO.Dias_Bim) * mDiasPagos
                                mCreditoTr = mFactor_Subsidio * mTRABAJADOR.ValorCredito
                                mCreditoTr = (mCreditoTr / 30) * mDiasMes
                            Else
                                Dim mSALARIO_MINIMO As Double
                                mSALARIO_MINIMO = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Evaluated left to right, so this equals the parenthesised form
                                ' used above. For example, base 100, ValorCredito 10, Dias_Bim 60
                                ' and 15 days gives 100 × 10 × 2 / 60 × 15 = 500.
                                objCONCEPTO.Total = (mSALARIO_MINIMO * mTRABAJADOR.ValorCredito * 2) / objPERIODO.Dias_Bim * mDiasPagos
                                mCreditoTr = mSALARIO_MINIMO * mTRABAJADOR.ValorCredito
                                mCreditoTr = (mCreditoTr / 30) * mDiasMes
                            End If
                        End If
                    End If
                Else
                    objCONCEPTO.Total = 0
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56B is set only from Cap1 and only when it is captured. Otherwise its Total is not
    ''' touched.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORC, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("56B").Capturado Then
                    .ITEM("56B").Total = .ITEM("56B").Cap1
                End If
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 56A and 56C take the first capture that is not Nothing, without checking Capturado.
    ''' Unlike concept 56, they keep their previous Total when all three captures are empty.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("56A").Cap1 <> Nothing Then
                    .ITEM("56A").Total = .ITEM("56A").Cap1
                ElseIf .ITEM("56A").Cap2 <> Nothing Then
                    .ITEM("56A").Total = .ITEM("56A").Cap2
                ElseIf .ITEM("56A").Cap3 <> Nothing Then
                    .ITEM("56A").Total = .ITEM("56A").Cap3
                End If

            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .ITEM("56C").Cap1 <> Nothing Then
                    .ITEM("56C").Total = .ITEM("56C").Cap1
                ElseIf .ITEM("56C").Cap2 <> Nothing Then
                    .ITEM("56C").Total = .ITEM("56C").Cap2
                ElseIf .ITEM("56C").Cap3 <> Nothing Then
                    .ITEM("56C").Total = .ITEM("56C").Cap3
                End If
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues for concept 58. A captured Cap1 overrides everything. Otherwise only category "S"
    ''' workers are charged, either a flat CuotaSindicalMonto or a rule specific to the company key.
    ''' Category "S" workers in companies not listed below get a Total only through the flat branch.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mSaldoSindical As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .ITEM("58").Capturado Then
                    .ITEM("58").Total = .ITEM("58").Cap1
                Else
                    ' Company "005" takes the flat amount here only with a branch other than
                    ' "005"; branch "005" is handled at month end below.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> Nothing And ((mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "005") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005")) Then
                        .ITEM("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Percentage rules scale the daily wage by the days concepts. For
                            ' example, company "001" with SueldoDiario 200 and DNOM 15 gives 200 ×
                            ' 0.03 × 15 = 90. Worker types starting with "SM" are excluded for
                            ' "001" and "002", but not for "006".
                            If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then 'sueldo diario * 3 %
                                .ITEM("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .ITEM("DNOM").Total
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then 'sueldo diario * 2 %
                                .ITEM("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .ITEM("DNOM").Total
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then 'sueldo diario * 3 %
                                .ITEM("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.ITEM("DNOM").Total + .ITEM("DVAC").Total + .ITEM("DPEND").Total)
                            End If
                            ' For company "004", the flat amount is charged at month start. At
                            ' month end it is charged only if nothing has accumulated yet this
                            ' month, so the worker pays it at most once in either place.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                                If mPERIODO.IsMesInicio Then
                                    .ITEM("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
                                If mANUALES("58").AcumuladoMensual = 0 Then
                                    If mPERIODO.IsMesFin Then
                                        .ITEM("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                End If
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                                If mPERIODO.IsMesFin Then
                                    .ITEM("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                .ITEM("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .ITEM("DNOM").Total
                            End If
                            ' Company "012" pays half the flat amount in each period it is
                            ' computed, rather than the full amount once.
                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                .ITEM("58").Total = gPARAMS02.CuotaSindicalMonto / 2
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    Dim mDADOA As Double
                    With mPERIODO
                        With mTRABAJADOR
                            ' Applies only to companies "009" and "012" with category "S". Any
                            ' other worker keeps the concept's existing Total.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS("58A").Capturado Then
                                        mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                                    Else
                                        ' Month end tops the month up to 69. For example, with
                                        ' 34.5 accumulated it charges 34.5, and with 0 accumulated
                                        ' it charges 69. At 69 or more accumulated, month end
                                        ' charges 0.
                                        If mPERIODO.IsMesFin And mANUALES("58A").AcumuladoMensual < 69 Then
                                            mDADOA = 69 - mANUALES("58A").AcumuladoMensual
                                            mCONCEPTOS("58A").Total = mDADOA
                                        ElseIf mPERIODO.IsMesFin Then
                                            mCONCEPTOS("58A").Total = 0
                                        Else
                                            mDADOA = 34.5
                                            mCONCEPTOS("58A").Total = 34.5
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    Dim mDADOB As Double
                    With mPERIODO
                        With mTRABAJADOR
                            ' Works like concept 58A, with a monthly target of 5 and 2.5 charged
                            ' in periods that are not the month end. For example, 2.5 accumulated
                            ' gives 2.5 at month end, 0 accumulated gives 5, and 5 or more gives
                            ' 0.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS("58B").Capturado Then
                                        mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                                    Else
                                        If mPERIODO.IsMesFin And mANUALES("58B").AcumuladoMensual < 5 Then
                                            mDADOB = 5 - mANUALES("58B").AcumuladoMensual
                                            mCONCEPTOS("58B").Total = mDADOB
                                        ElseIf mPERIODO.IsMesFin Then
                                            mCONCEPTOS("58B").Total = 0
                                        Else

                                            mCONCEPTOS("58B").Total = 2.5
                                        End If

                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mDesayuno As Double
                        Dim mSalarioMinimo As Double = IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mTOPE_MAXIMO_DESAYUNO As Double = mSalarioMinimo * 2 * 1.2
                        ' Total is reset first, so a capture with neither Cap1 nor Cap2 set, or a
                        ' worker who is not category "C", ends at 0.
                        mCONCEPTOS("59").Total = 0
                        If mCONCEPTOS("59").Capturado Then
                            If mCONCEPTOS("59").Cap1 <> Nothing Then
                                mCONCEPTOS("59").Total = mCONCEPTOS("59").Cap1

                            ElseIf mCONCEPTOS("59").Cap2 <> Nothing Then
                                ' Cap2 is a count multiplied by the Alimentos parameter. For
                                ' example, 3 with Alimentos 40 gives 120.
                                mCONCEPTOS("59").Total = (mCONCEPTOS("59").Cap2) * gPARAMS02.Alimentos

                            Else
                                mCONCEPTOS("59").Total = 0
                            End If
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                ' For category "C", the charge is the sum of the Totals that
                                ' concepts 40 and 41 hold at this point, so those must be computed
                                ' earlier in the run for the amount to be current.
                                mCONCEPTOS("59").Total = mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The reset to 0 means every worker except category "S" in company "005" and
                    ' branch "005" ends at zero unless a value is captured.
                    mCONCEPTOS("60A").Total = 0

                    If mCONCEPTOS("60A").Capturado Then
                        mCONCEPTOS("60A").Total = mCONCEPTOS("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim objTRABAJADOR As CLS_TRABAJADORC
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            objTRABAJADOR = mTRABAJADOR
            objCONCEPTOS = mCONCEPTOS
            ' Always recomputed, whether or not a value is captured. Cap1 counts days of daily
            ' wage and Cap2 adds a fixed amount. For example, SueldoDiario 200, Cap1 2 and Cap2 50
            ' gives 450.
            objCONCEPTOS("61").Total = objTRABAJADOR.SueldoDiario * objCONCEPTOS("61").Cap1 + objCONCEPTOS("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 63, 65, 65B, 65C and 65F copy Cap1 into Total only when captured. Otherwise their
    ''' Total is left unchanged.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("63").Capturado Then
                    .ITEM("63").Total = .ITEM("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("65").Capturado Then
                    .ITEM("65").Total = .ITEM("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("65A").Capturado Then
                        mCONCEPTOS("65A").Total = mCONCEPTOS("65A").Cap1
                    Else
                        ' Without a capture, a flat 5 is charged only to category "S" workers of
                        ' company "001" whose worker type is not "SMA". Everyone else keeps the
                        ' existing Total.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("65B").Capturado Then
                    .ITEM("65B").Total = .ITEM("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("65C").Capturado Then
                    .ITEM("65C").Total = .ITEM("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORC, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .ITEM("65F").Capturado Then
                    .ITEM("65F").Total = .ITEM("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
End Class
