' Computes the Total of single payroll deduction concepts for one worker and one period, reading
' and writing entries of the concepts collection by concept code. Most methods copy a captured
' amount into Total. A few derive Total instead, from the worker's company, branch, category, type
' and daily salary, from the period's month and bimester flags, from running amounts in mANUALES
' and from parameters in gPARAMS02. Several read other concepts' totals (DNOM, DVAC, DPEND, 40,
' 41, 56), so those concepts must be computed before these methods run. Each method catches its
' own errors and shows them in a message box without rethrowing, so Total keeps whatever value it
' held when the error struck.
Option Strict Off
Option Explicit On
Imports CN_Datos
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO
    ''' <summary>
    ''' Takes the first non-zero capture in the order Cap1, Cap2, Cap3, so Cap1=0, Cap2=150, Cap3=80
    ''' gives 150. When all three are zero no branch runs and Total keeps its earlier value rather
    ''' than being reset.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            ' A missing "56A" key or any other error only shows this message, and the calculation
            ' goes on with the concept as it was.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same first-non-zero rule as the 56A method, for concept 56C; the body reads only
    ''' mCONCEPTOS.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured value overrides every rule. Otherwise a flat union amount or a per-company
    ''' formula is chosen. Any worker who matches no rule keeps the Total held before the call,
    ''' because nothing resets it here.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            ' AplicaUma must equal "SI" to pick the daily UMA; any other value,
                            ' blank included, picks the minimum-wage parameter. The result is used
                            ' only by the company 012 rule.
                            Dim UMA As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' When captured, only Cap1 is used, so a captured Cap1 of zero sets
                            ' Total to zero.
                            If mCONCEPTOS.Item("58").Capturado Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            Else
                                ' VB gives And precedence over Or, so this reads as (category
                                ' S with a non-zero flat amount and a company other than
                                ' 001-006 and 012) Or (company 005 outside branch 005).
                                ' The second part checks neither category nor amount, so those
                                ' workers get whatever CuotaSindicalMonto holds, zero
                                ' included. Company 005 branch 005 falls through to the
                                ' month-end case below.
                                If (mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) _
                                                    And (mTRABAJADOR.ClaveCompania.Trim <> "001" And
                                                    mTRABAJADOR.ClaveCompania.Trim <> "002" And
                                                    mTRABAJADOR.ClaveCompania.Trim <> "003" And
                                                    mTRABAJADOR.ClaveCompania.Trim <> "004" And
                                                    mTRABAJADOR.ClaveCompania.Trim <> "005" And
                                                    mTRABAJADOR.ClaveCompania.Trim <> "006" And
                                                    mTRABAJADOR.ClaveCompania.Trim <> "012") _
                                                    Or (mTRABAJADOR.ClaveCompania.Trim = "005" And
                                                    mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                Else
                                    ' Reached by category S workers at companies 001 to 006 and
                                    ' 012, and also by other companies when CuotaSindicalMonto is
                                    ' zero; the latter match none of the checks below. Company 005
                                    ' workers get here only in branch 005. Each If sets Total
                                    ' independently and no two can match the same company.
                                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                        ' Mid takes the first two characters, so every type
                                        ' starting with "SM" is excluded here. Example:
                                        ' SueldoDiario 400 and DNOM total 7 give 400 × 0.03 × 7 =
                                        ' 84.
                                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                        End If
                                        ' Same base as company 001 at 2%: 400 × 0.02 × 7 = 56.
                                        If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                        End If
                                        ' No type exclusion, and the base adds DVAC and DPEND to
                                        ' DNOM. Example: 400 × 0.03 × (7 + 2 + 1) = 120.
                                        If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                        End If
                                        ' Company 004 excludes only the exact type "SMA", not
                                        ' every "SM" prefix, and charges the flat amount in the
                                        ' month's first period.
                                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                        ' At month end the flat amount is charged only if nothing
                                        ' has yet accumulated for 58 in the month. A month whose
                                        ' start period already carried the charge is therefore not
                                        ' charged twice. A period flagged as both start and end
                                        ' sets the same value once.
                                        If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                        ' Only month-end periods charge; in other periods this
                                        ' worker's Total keeps its earlier value.
                                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                        End If
                                        ' Company 006 uses 2% with no type exclusion.
                                        If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                            mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                        End If
                                        'NOMINA ESPEJO UMA EN VEZ DEL CUOTA SINDICAL
                                        If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                            ' Half the chosen daily rate. Example: a daily UMA of
                                            ' 100 gives 50.
                                            mCONCEPTOS.Item("58").Total = UMA / 2
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to category S workers of companies 009 and 012; all others keep their earlier
    ''' Total. A captured Cap1 wins. Otherwise 34.5 is charged each period and the month-end period
    ''' tops the month up to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' Example: at month end with 34.5 accumulated the charge
                                        ' is 34.5, and with nothing accumulated it is 69. Once 69
                                        ' or more has accumulated, the Else branch charges 34.5
                                        ' again.
                                        If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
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
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same structure as 58A with a monthly target of 5 and 2.5 per period. Example: at month end
    ''' with 2.5 accumulated the charge is 2.5, and with 0 accumulated it is 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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
                                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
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
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is first set to zero, so a worker who is neither captured nor in category C ends this
    ''' call with 59 at zero.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim UMA As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim NTP11 As Double
                        NTP11 = UMA * 2 * 1.2
                        mCONCEPTOS.Item("59").Total = 0
                        ' When captured, Cap1 is an amount and Cap2 a count multiplied by
                        ' gPARAMS02.Alimentos. Example: Cap1=0, Cap2=5, Alimentos=30 gives 150;
                        ' both zero gives 0.
                        If mCONCEPTOS.Item("59").Capturado Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' Uncaptured category C workers are charged the sum of concepts 40 and
                            ' 41, which must already hold this period's totals.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets 60A to zero, then uses captured Cap1. Failing that, it charges SeguroVidaSindicato in
    ''' every period, but only to category S workers of company 005 branch 005.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs whether or not the concept is captured: Cap1 counts daily salaries and Cap2 adds a
    ''' fixed amount. Example: SueldoDiario 400, Cap1 3 and Cap2 200 give 1400. With both at zero,
    ''' any earlier Total is overwritten with 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    mCONCEPTOS.Item("61").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies captured Cap1 into Total. When the concept is not captured Total is left as it was,
    ''' which is the pattern of every capture-only method below.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, like 63: Cap1 becomes Total, otherwise Total is untouched.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise 5 is charged to category S workers of company 001 unless the
    ''' type is exactly "SMA"; the 58 rule for this company instead excludes every "SM" prefix.
    ''' mSALDOS is not read.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only; an uncaptured 65B keeps its earlier Total.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only; Cap2 and Cap3 are ignored for 65C.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Capture-only; no worker or period data affects 65F.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges 66 only while concept 56 has a non-zero Total, so 56 must be computed first;
    ''' otherwise 66 is set to zero. Captured values take the first non-zero of Cap1 to Cap3.
    ''' Uncaptured, the policy amount is spread over the bimester's periods.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                If mCONCEPTOS.Item("66").Capturado Then
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        ' Reached only when Cap1, Cap2 and Cap3 are all zero, so
                                        ' Total becomes zero.
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else

                                    ' Example: a policy of 300 over 4 periods charges 75 per
                                    ' period. At bimester end with 225 accumulated the charge is
                                    ' 75, and with 200 accumulated it is 100. Once the
                                    ' accumulation reaches 300, the charge is 0.
                                    If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                        If mPERIODO.IsBimestreFin Then
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                        Else
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                        End If
                                    Else
                                        mCONCEPTOS.Item("66").Total = 0
                                    End If
                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only; Cap1 is taken even when it is zero.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, same pattern as 63.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only; an uncaptured 68A keeps its prior Total.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only; the worker and period arguments are not read.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, same pattern as 63.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only; only Cap1 counts for 71D.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, same pattern as 63.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only; an uncaptured 73 keeps its earlier value.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only, same pattern as 63.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only; this differs from the 59 rule, which derives its amount from concepts 40 and
    ''' 41.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

End Class
