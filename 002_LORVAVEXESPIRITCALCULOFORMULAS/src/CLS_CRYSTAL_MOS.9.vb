' Computes payroll deduction concepts for one worker in one period. Each function writes its
' result into the matching concept's Total in mCONCEPTOS; the function itself returns Nothing
' because no return value is ever assigned. Most follow one pattern: when the concept was
' captured, a Cap field becomes the Total, and otherwise a rule picks the amount from the worker's
' category factor, company code, credit type or the period's place in the month. Several rules
' read other concepts' totals and monthly accumulations in mANUALES, so those concepts must be
' computed first. Any exception is shown in a message box and swallowed, leaving the concept as it
' stood when the error occurred.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
'Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_GENERALES


Partial Public Class CLS_CRYSTAL_MOS
    Implements FORMULAS.I_FORMULARIO

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' DiasCobrados is the number of days charged, and it scales the credit amount in every
            ' credit type below. vValorCredito starts at 0, so a failed table lookup produces a
            ' zero Total.
            Dim DiasCobrados As Double, vDiasDelMes As Double
            Dim vRegs() As DataRow
            Dim vValorCredito As Double = 0.0, SalarioEntre2 As Double
            Dim MontoBim As Double, vImporte As Double, vFiltro As String = ""
            Dim PD0700 As Integer, INCAPACIDADES As Integer
            Dim vPeriodo As CLS_PERIODO,
            m52 As CLS_CONCEPTO

            vPeriodo = mPERIODO
            With mANUALES
                With mTRABAJADOR
                    vDiasDelMes = DateTime.DaysInMonth(vPeriodo.FechaInicial.Year, vPeriodo.FechaInicial.Month)
                    PD0700 = 0
                    ' And and Or here do not short-circuit, so every operand is evaluated. The
                    ' extra day applies only when the month has 31 days, the period category
                    ' starts with Q or M, the period closes the month, the worker's category
                    ' factor is C and the PagoConfianza parameter is set.
                    Dim AplicaPD0700 As Boolean =
                        vDiasDelMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                        mPERIODO.IsMesFin And
                        mTRABAJADOR.CategoriaFactor = "C" And
                        gPARAMS02.PagoConfianza

                    ' PD0700 is added only on the non-proportional path below. The proportional
                    ' path ignores it.
                    If AplicaPD0700 Then PD0700 = 1


                    ' m52 refers to concept "56", so writes to m52.Total land in the collection.
                    m52 = mCONCEPTOS("56")
                    With m52
                        ' For a captured concept the first nonzero of Cap1, Cap2 and Cap3 wins,
                        ' and if all three are zero the Total is reset to 0.
                        If .Capturado Then
                            If Not .Cap1 = 0 Then
                                .Total = .Cap1
                            ElseIf Not .Cap2 = 0 Then
                                .Total = .Cap2
                            ElseIf Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' When Tipo_mov_infonavit is 1 the deduction is forced to 0. A
                            ' TipoCredito outside 1 to 4 leaves the Total exactly as it came in.
                            If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                    ' The proportional path starts from DiasCalculoInfonavit and
                                    ' subtracts one day for each matching absence row, counted
                                    ' from the credit start date up to the period end. For
                                    ' example, 15 days with 2 rows in gdtFALTAS and 1 in
                                    ' gdtINCAPACIDADES gives 12 days.
                                    If mTRABAJADOR.InfonavitProporcional Then

                                        'Solo dias trabajados tomando en cuenta faltas, incapacidades y pds.
                                        DiasCobrados = mTRABAJADOR.DiasCalculoInfonavit
                                        ' The DataTable.Select filter compares the dates as
                                        ' dd/MM/yyyy literals. The worker key is trimmed so that
                                        ' padded keys still match.
                                        vFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim &
                                            "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") &
                                            "' and fha194<='" & Format(vPeriodo.FechaFinal, "dd/MM/yyyy") &
                                            "') and (tipo IN ('F','O','P','R','S'))"
                                        vRegs = gdtFALTAS.Select(vFiltro)
                                        ' INCAPACIDADES first holds the absence count from
                                        ' gdtFALTAS for types F, O, P, R and S. The incapacity
                                        ' rows are then added to it.
                                        INCAPACIDADES = vRegs.Length
                                        vFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim &
                                                  "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") &
                                                  "' and FECHA<='" & Format(vPeriodo.FechaFinal, "dd/MM/yyyy") &
                                                  "') and (tipo in ('I','M','T'))"

                                        vRegs = gdtINCAPACIDADES.Select(vFiltro)
                                        INCAPACIDADES = INCAPACIDADES + vRegs.Length
                                        DiasCobrados = DiasCobrados - INCAPACIDADES
                                        ' The day count is clamped at zero so that a large absence
                                        ' count cannot produce a negative deduction.
                                        If DiasCobrados <= 0 Then DiasCobrados = 0
                                    Else
                                        ' The non-proportional path sums the day concepts DNOM,
                                        ' DVAC, DIASC, DPEND and SEPD. Those concepts must already
                                        ' be calculated for this period.
                                        DiasCobrados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                        DiasCobrados = DiasCobrados + PD0700
                                    End If

                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                        ' Credits granted on or before the cutoff in the CDate
                                        ' literal take their percentage from the range table.
                                        ' Later credits use ValorCredito directly as the
                                        ' percentage.
                                        If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then

                                            ' SalarioEntre2 ends up as a ratio of SueldoIntegrado
                                            ' to the minimum wage from GetSalarioMinimo_. For
                                            ' example, 500 over 100 gives 5.
                                            SalarioEntre2 = GetSalarioMinimo_(mTRABAJADOR, vPeriodo)
                                            SalarioEntre2 = mTRABAJADOR.SueldoIntegrado / SalarioEntre2

                                            ' A row matches when Rango_inferior is below the ratio
                                            ' and Rango_superior is at or above it. With a ratio
                                            ' of 5, a row spanning 4 to 5 matches, but a row
                                            ' spanning 5 to 6 does not.
                                            vRegs =
                                                gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SalarioEntre2 & " AND Rango_superior >= " & SalarioEntre2)
                                            If vRegs.Length > 0 Then

                                                ' A ValorCredito of 20, 25 or 30 selects the column
                                                ' with that name. Any other value is used as the
                                                ' percentage itself.
                                                If mTRABAJADOR.ValorCredito = 20 Then '20% 
                                                    vValorCredito = vRegs(0).Item("20%")

                                                ElseIf mTRABAJADOR.ValorCredito = 25 Then '25%
                                                    vValorCredito = vRegs(0).Item("25%")

                                                ElseIf mTRABAJADOR.ValorCredito = 30 Then '30%
                                                    vValorCredito = vRegs(0).Item("30%")

                                                Else
                                                    vValorCredito = mTRABAJADOR.ValorCredito

                                                End If

                                            End If

                                        Else
                                            vValorCredito = mTRABAJADOR.ValorCredito

                                        End If

                                        ' The Total is the percentage of SueldoIntegrado times the
                                        ' charged days. For example, 25 × (400 × 15) / 100 = 1500.
                                        m52.Total = vValorCredito * (mTRABAJADOR.SueldoIntegrado * DiasCobrados) / 100
                                        ' vImporte applies the same percentage over every day of
                                        ' the month.
                                        vImporte = mTRABAJADOR.SueldoIntegrado * vDiasDelMes * (vValorCredito / 100)

                                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                        ' For fixed-amount credits, ValorCredito is spread over
                                        ' the days of the month and multiplied by the charged
                                        ' days. For example, 3100 / 31 × 15 = 1500.
                                        m52.Total = mTRABAJADOR.ValorCredito / vDiasDelMes * DiasCobrados
                                        vImporte = mTRABAJADOR.ValorCredito
                                        vImporte = vImporte / 30 * vDiasDelMes

                                    ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                        ' IIf evaluates both arguments. MontoBim is the daily UMA
                                        ' when Aplica_Uma is "SI" and otherwise SalarioMinimoDf.
                                        MontoBim = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        ' The amount per day is MontoBim × ValorCredito × 2,
                                        ' divided by the bimester's days, then scaled by the
                                        ' charged days. For example, 100 × 20 × 2 / 61 × 15 is
                                        ' about 983.61.
                                        m52.Total = MontoBim * mTRABAJADOR.ValorCredito * 2 / vPeriodo.Dias_Bim * DiasCobrados
                                        vImporte = MontoBim * mTRABAJADOR.ValorCredito
                                        vImporte = vImporte / 30 * vDiasDelMes

                                    End If

                                End If
                            Else
                                m52.Total = 0
                            End If

                        End If


                    End With
                End With
            End With
        Catch ex As System.Exception
            ' The error is displayed and swallowed, so concept "56" keeps whatever Total it had
            ' when the exception occurred.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                          ) As Object

        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' When 56B was not captured its Total is left untouched.
                        If mCONCEPTOS.Item("56B").Capturado Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                       ) As Object
        ' The Capturado flag is not checked here. Unlike concept 56, when all three Cap fields are
        ' zero the Total keeps its previous value instead of being reset.
        Try
            ' Se considera el ajuste del infonavit solo con dos valores
            ' 1ero) Tipo de descuento
            ' 2do) Valor del descuento
            With mCONCEPTOS
                If Not .Item("56A").Cap1 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf Not .Item("56A").Cap2 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf Not .Item("56A").Cap3 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Concept 56C follows the same rule: first nonzero of Cap1, Cap2 and Cap3,
                ' otherwise the Total is left as it was.
                If Not .Item("56C").Cap1 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf Not .Item("56C").Cap2 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf Not .Item("56C").Cap3 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch EX As System.Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & EX.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                         ) As Object
        Try
            ' vSMD is read only in the company "012" branch below.
            Dim vSMD As Double = gPARAMS02.SalarioMinimoZona
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("58").Capturado Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        ' And binds tighter than Or, so this reads as follows. Either the worker
                        ' is category S, the parameter amount is nonzero and the company is not
                        ' one of the listed codes, or the company is 005 with any branch other
                        ' than 005. The second alternative checks neither the category nor the
                        ' amount.
                        ElseIf .CategoriaFactor.Trim = "S" And Not gPARAMS02.CuotaSindicalMonto = 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012") Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ' The company checks below are independent Ifs. A company matching none of
                        ' them leaves the Total unchanged.
                        ElseIf .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "001" And Not Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                                ' For company 001, with SueldoDiario 200 and DNOM 15, the Total is
                                ' 200 × 0.03 × 15 = 90.
                                mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "002" And Not Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                                mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "003" Then
                                ' Company 003 also counts vacation and pending days. For example,
                                ' 200 × 0.03 × (15 + 2 + 1) = 108.
                                mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If
                            ' Company 004 charges the amount in the period that opens the month.
                            ' At month end it charges again only if nothing has accumulated yet
                            ' for concept 58 that month.
                            If .ClaveCompania.Trim = "004" And Not .TipoTrabajador.Trim = "SMA" And mPERIODO.IsMesInicio Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            If .ClaveCompania.Trim = "004" And Not .TipoTrabajador.Trim = "SMA" And mANUALES("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                            If .ClaveCompania.Trim = "006" Then
                                mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.02) * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "012" Then
                                ' Company 012 gets half of SalarioMinimoZona, with no dependence
                                ' on the days worked.
                                mCONCEPTOS.Item("58").Total = (vSMD / 2)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' Concept 58A is computed only for companies 009 and 012 and category
                            ' S. Everyone else keeps the incoming Total.
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' At month end the Total tops the month up to 69, and
                                        ' otherwise each period charges 34.5. For example, 34.5
                                        ' already accumulated gives 34.5, and 0 accumulated gives
                                        ' 69.
                                        If mPERIODO.IsMesFin And mANUALES("58A").AcumuladoMensual < 69 Then
                                            ' If the month already reached 69 or more, this branch
                                            ' is skipped and the else branch charges 34.5 again.
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58A").Total = 34.5
                                        End If
                                    End If
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                            ) As Object
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' This uses the same top-up rule with a monthly target of
                                        ' 5 and 2.5 per period. For example, 2.5 accumulated at
                                        ' month end gives 2.5.
                                        If mPERIODO.IsMesFin And mANUALES("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58B").Total = 2.5
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        Dim vSMD As Double = gPARAMS02.SalarioMinimoDf
                        Dim vMontoComedor As Double

                        vMontoComedor = vSMD * 2 * 1.2

                        ' The Total is reset first, so a worker with no capture and a category
                        ' other than C ends with 0.
                        mCONCEPTOS.Item("59").Total = 0.0

                        If mCONCEPTOS.Item("59").Capturado Then
                            If Not mCONCEPTOS.Item("59").Cap1 = 0 Then ' Ya tenemos el monto a descontar
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            ElseIf Not mCONCEPTOS.Item("59").Cap2 = 0 Then
                                ' Cap2 is multiplied by the Alimentos parameter. For example, 4 ×
                                ' 50 = 200.
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos

                            Else
                                mCONCEPTOS.Item("59").Total = 0.0
                            End If
                        Else

                            If .CategoriaFactor.Trim = "C" Then
                                ' Category C workers are charged the sum of concepts 40 and 41,
                                ' which must be computed before this one.
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                            End If

                        End If
                    End With
                End With
            End With
        Catch EX As System.Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & EX.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The reset means only a capture or the company 005 branch 005 case produces a
                    ' nonzero Total.
                    mCONCEPTOS.Item("60A").Total = 0.0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" Then
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End With
            End With
        Catch EX As System.Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & EX.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' This runs whether or not the concept was captured. Cap1 counts days of daily
                    ' salary and Cap2 adds a flat amount. For example, 300 × 2 + 50 = 650.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Concept 63 takes its captured Cap1 and is otherwise left untouched.
                If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try

    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Concept 65 passes Cap1 through only when it was captured.
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    ' Outside a capture, only category S workers in company 001 whose type is not
                    ' "SMA" get the fixed amount of 5. Others keep their previous Total.
                    ElseIf .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And Not .TipoTrabajador.Trim = "SMA" Then
                        mCONCEPTOS.Item("65A").Total = 5
                    End If
                End With
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' When 65B was not captured its Total keeps the value it already had.
                If .Item("65B").Capturado Then .Item("65B").Total = .Item("65B").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Concept 65C copies Cap1 into the Total only when captured.
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Concept 65F is likewise a direct capture pass-through with no derived rule.
                If .Item("65F").Capturado Then .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

End Class
