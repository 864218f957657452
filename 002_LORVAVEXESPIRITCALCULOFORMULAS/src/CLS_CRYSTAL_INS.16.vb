' Computes the amount of one concept per method for a worker and a period, writing it into that
' concept's Total inside the concept collection passed in, keyed by code such as "58" or "66".
' Each method reads the worker (company, branch, category, type, daily salary), the period flags
' and sometimes yearly accumulations in mANUALES, plus global parameters in gPARAMS02. Many
' methods only copy a captured amount. Others derive the amount from salary, day counts or the
' Totals of concepts such as DNOM, DVAC, DPEND, 40, 41 and 56, so those must be calculated before
' the methods here run. None returns a value, and any exception is shown in a message box naming
' the method and then swallowed, so the calculation run continues.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math

Partial Public Class CLS_CRYSTAL_INS

#Region "Deducciones"

    ''' <summary>
    ''' Does not look at Capturado: the first non-zero of Cap1, Cap2, Cap3 becomes Total, so Cap1 =
    ''' 0, Cap2 = 150 gives 150. If all three are zero, Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero pick over Cap1, Cap2 and Cap3 as concept 56A, applied to concept 56C.
    ''' mANUALES, mSALDOS and mTIEMPoEXTRA are accepted but not read, and Total is left unchanged
    ''' when all captures are zero.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' A captured amount always wins. Otherwise the result depends on company, branch, worker type
    ''' and period flags, and only category "S" workers can receive a calculated amount.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' IIf evaluates both parameters and picks the daily UMA when the concept
                        ' is flagged "SI", otherwise the minimum wage. It is only used for company
                        ' 012 below.
                        Dim mUMA As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If mCONCEPTOS("58").Capturado = True Then
                            mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1
                        Else

                            'Estos trabajaores tienen una compania que no paga cuatas y puede por ende dar de baja a los trabajadores
                            If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                              And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" _
                               And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012") Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                                ' VB's And binds tighter than Or. This line is reached for a
                                ' category "S" worker with a non-zero CuotaSindicalMonto whose
                                ' company is not 001, 002, 003, 004, 006 or 012. It is also
                                ' reached for any worker of company 005 whose branch is not 005,
                                ' whatever the category or amount. A category "S" worker of
                                ' company 005, branch 005, also lands here when the amount is
                                ' non-zero, because 005 is not in the excluded list.
                                mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                            Else
                                ' None of the cases below resets Total first, so a worker who
                                ' matches none of them keeps the Total the concept already held.
                                If .CategoriaFactor.Trim = "S" Then

                                    ' Any type whose first two characters are "SM" is skipped.
                                    ' Example: daily salary 300 and DNOM total 7 give 300 * 0.03 *
                                    ' 7 = 63.
                                    If .ClaveCompania.Trim = "001" And Mid(.TipoTrabajador.Trim(), 1, 2) <> "SM" Then 'Aplica para todos menos para SMA y SM
                                        mCONCEPTOS("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS("DNOM").Total
                                    End If

                                    If .ClaveCompania.Trim = "002" And Mid(.TipoTrabajador.Trim(), 1, 2) <> "SM" Then  'Aplica para todos menos para SMA y SM
                                        mCONCEPTOS("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS("DNOM").Total
                                    End If

                                    ' Company 003 charges 3% on every type, over the sum of the
                                    ' DNOM, DVAC and DPEND day totals. Example: salary 200 and 5 +
                                    ' 2 + 0 days give 200 * 0.03 * 7 = 42.
                                    If .ClaveCompania.Trim = "003" Then
                                        mCONCEPTOS("58").Total = .SueldoDiario * 0.03 * (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total)
                                    End If

                                    ' For company 004, workers other than "SMA" are charged the
                                    ' flat amount in the period that starts the month.
                                    If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                        mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If

                                    ' At month end the flat amount is charged again only when
                                    ' nothing was accumulated for 58 this month. A period that is
                                    ' both start and end of month gets the same value from both
                                    ' tests.
                                    If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mANUALES("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                        mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If

                                    ' Because the first test already took company 005 / branch 005
                                    ' category "S" workers whenever CuotaSindicalMonto is
                                    ' non-zero, this branch is only reached when that amount is
                                    ' zero.
                                    If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                        mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If

                                    If .ClaveCompania.Trim = "006" Then
                                        mCONCEPTOS("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS("DNOM").Total
                                    End If

                                    ' Company 012 is charged half of the daily UMA or minimum wage
                                    ' chosen in mUMA, with no day count involved.
                                    If .ClaveCompania.Trim = "012" Then
                                        mCONCEPTOS("58").Total = mUMA / 2
                                    End If

                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only companies 009 and 012, category "S", get this concept. A captured Cap1 overrides the
    ''' calculation.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR

                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then

                                    If mCONCEPTOS("58A").Capturado = True Then
                                        mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                                    Else
                                        ' Spreads a monthly amount of 69 over the month: 34.5 per
                                        ' ordinary period, and at month end whatever is still
                                        ' missing. Example: 34.5 already accumulated gives 69 -
                                        ' 34.5 = 34.5. An accumulation of 69 or more gives Max(0,
                                        ' …) = 0, so the month never goes above 69 through this
                                        ' path.
                                        If mPERIODO.IsMesFin Then
                                            mCONCEPTOS("58A").Total = Max(0, 69 - mANUALES("58A").AcumuladoMensual)
                                        Else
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

    ''' <summary>
    ''' Same scheme as 58A for companies 009 and 012, category "S", with a monthly amount of 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR

                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS("58B").Capturado = True Then
                                        mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                                    Else
                                        ' Ordinary periods charge 2.5 each. At month end the
                                        ' remainder to 5 is charged, floored at 0. Example: 2.5
                                        ' already accumulated gives 2.5, and 5 or more gives 0.
                                        If mPERIODO.IsMesFin Then
                                            mCONCEPTOS("58B").Total = Max(0, 5.0 - mANUALES("58B").AcumuladoMensual)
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

    ''' <summary>
    ''' Total is reset to 0 first, so a worker who is not captured and matches no rule ends with 0
    ''' rather than a stale value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mUMA As Double = IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mCCS As Double = mUMA * 2 * 1.2

                        mCONCEPTOS("59").Total = 0
                        If mCONCEPTOS("59").Capturado Then
                            ' With a capture, Cap1 is taken as an amount. Cap2 is only used when
                            ' Cap1 is 0, and is multiplied by gPARAMS02.Alimentos. Example: Cap2 =
                            ' 3 and Alimentos = 40 give 120.
                            If mCONCEPTOS("59").Cap1 <> 0 Then
                                mCONCEPTOS("59").Total = mCONCEPTOS("59").Cap1
                            ElseIf mCONCEPTOS("59").Cap2 <> 0 Then
                                mCONCEPTOS("59").Total = mCONCEPTOS("59").Cap2 * gPARAMS02.Alimentos
                            Else
                                mCONCEPTOS("59").Total = 0
                            End If

                        Else
                            ' Category "C" workers and company 009 workers both get the sum of the
                            ' Totals of concepts 40 and 41. Both tests assign the same value, so
                            ' matching both gives the same result. Concepts 40 and 41 must already
                            ' be calculated for this period.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS("59").Total = mCONCEPTOS("40").Total + mCONCEPTOS("41").Total
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "009" Then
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

    ''' <summary>
    ''' Reset to 0 so that non-matching workers end with no amount. A captured Cap1 is taken as is.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS("60A").Total = 0
                    If mCONCEPTOS("60A").Capturado = True Then
                        mCONCEPTOS("60A").Total = mCONCEPTOS("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            ' Company 005 with branch 005 gets the flat SeguroVidaSindicato amount
                            ' once per period.
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato
                            Else
                                ' Companies 021 and 022 with branch 021 or 022 get the same
                                ' parameter per day in DNOM. Example: 10 * 7 days = 70. Any other
                                ' company or branch stays at 0.
                                If (.ClaveCompania.Trim = "021" Or .ClaveCompania.Trim = "022") And (.ClaveSucursal.Trim = "021" Or .ClaveSucursal.Trim = "022") Then
                                    mCONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato * mCONCEPTOS("DNOM").Total
                                End If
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
    ''' Always calculated, with no Capturado check: Cap1 is a number of days at the daily salary and
    ''' Cap2 a fixed amount added on top. Example: salary 250, Cap1 = 2 and Cap2 = 100 give 600.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is not captured, Total is left untouched. The same holds for every
    ''' copy-only method that follows.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 65. Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A captured Cap1 wins. Otherwise only category "S" workers of company 001 whose type is not
    ''' exactly "SMA" get a fixed 5. Everyone else keeps their prior Total. mSALDOS is not read.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("65A").Capturado Then
                        mCONCEPTOS("65A").Total = mCONCEPTOS("65A").Cap1
                    Else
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

    ''' <summary>
    ''' Copies the captured Cap1 for concept 65B, with no other rule.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 65C, with no other rule.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 65F, with no other rule.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Depends on concept 56 already holding its Total for this period. When 56 is 0, this concept
    ''' is forced to 0 even if a capture exists.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("56").Total <> 0 Then
                            ' With a capture the first non-zero of Cap1, Cap2, Cap3 is used. When
                            ' all are zero the final branch assigns Cap1, which is 0 at that
                            ' point.
                            If .Item("66").Capturado = True Then
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            Else
                                ' Without a capture, the PolizaSeguroInfonavit amount is spread
                                ' over the bimester until the bimonthly accumulation reaches it.
                                ' Example: a policy of 300 with 4 periods per bimester charges 75
                                ' per period. At bimester end it charges what is missing, for
                                ' instance 300 - 225 = 75. Once the accumulation reaches the
                                ' policy amount it charges 0.
                                If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                                    Else
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    .Item("66").Total = 0
                                End If
                            End If
                        Else
                            .Item("66").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 for concept 67, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 68, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 68A, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 69, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 70, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 71D, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 72, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 73, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 74, leaving Total unchanged otherwise.
    ''' </summary>
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Copies the captured Cap1 for concept 75, leaving Total unchanged otherwise. Unlike concept
    ''' 59, nothing is derived from concepts 40 and 41 here.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region

End Class
