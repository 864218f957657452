' Computes one payroll deduction concept per method by writing the Total of that concept's entry
' in the mCONCEPTOS collection. Most methods take a manually captured amount (Cap1, or the first
' non-zero of Cap1 to Cap3) when one is present. A few derive the amount from the worker's
' company, branch, category and type, the daily wage, the period flags, the global parameters in
' gPARAMS02, and the monthly or bimonthly accumulations in mANUALES. Some read the totals of other
' concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must be resolved earlier in the same pass.
' Each method catches its own exceptions, and results flow only through the concept entries.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

#Region "MÉTODOS QUE RESUELVEN LAS FÓRMULAS DE LOS CONCEPTOS - (FÓRMULA AISLADA)"


    ' CONCEPTO - 56B - REEMBOLSO INFONAVIT
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Reimbursement is purely manual: a captured entry takes Cap1, and an uncaptured one keeps
        ' whatever Total it already held.
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' Inside nested With blocks a leading dot binds to the innermost object
                        ' (the worker here), so the concept collection has to be named explicitly.
                        If mCONCEPTOS.Item("56B").Capturado Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown to the user and swallowed, so the run continues and the
            ' concept keeps any Total assigned before the failure.
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 56A - Ajuste Infonavit
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Ignores Capturado and takes the first non-zero captured slot in the order Cap1, Cap2,
        ' Cap3.
        Try
            With mCONCEPTOS
                ' For example, Cap1 = 0 and Cap2 = 120 gives a Total of 120. When all three slots
                ' are zero, Total is left unchanged rather than set to zero.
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

    ' CONCEPTO - 56C - COMPLEMENTO INFONAVIT
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Uses the same first-non-zero rule over Cap1, Cap2 and Cap3 as concept 56A, and reads
        ' only mCONCEPTOS.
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
            ' The message label differs from the method name, so an error shown here must be
            ' traced by this text.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 58 - CUOTA SINDICAL
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Union dues: a captured amount wins; otherwise a flat CuotaSindicalMonto applies, or a
        ' per-company rule. A worker matching no branch keeps the Total already held.
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        Dim mMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                        ' Read once up front, but used only by the company 012 rule below.
                        Dim mSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoZona
                        '-----------------------------------------------------------------------

                        If mCONCEPTOS.Item("58").Capturado = True Then
                            ' A captured Cap1 overrides every company rule below.
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1

                        ' And binds tighter than Or, so the last parenthesised test stands alone.
                        ' A company 005 worker whose branch is not 005 gets CuotaSindicalMonto
                        ' whatever the category or amount; everyone else needs category S, a
                        ' non-zero amount and a company outside the listed codes.
                        ElseIf .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                        (.ClaveCompania.Trim <> "001" And _
                        .ClaveCompania.Trim <> "002" And _
                        .ClaveCompania.Trim <> "003" And _
                        .ClaveCompania.Trim <> "004" And _
                        .ClaveCompania.Trim <> "005" And _
                        .ClaveCompania.Trim <> "006" And _
                        .ClaveCompania.Trim <> "012") Or _
                        (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then

                            'FÓRMULA CRYSTAL -  LLAVE UNICA!!
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        ' Reached by category S workers of companies 001, 002, 003, 004, 005
                        ' (branch 005), 006 and 012, or of any company when CuotaSindicalMonto
                        ' is zero. Each company
                        ' rule below is a separate If, and a worker matching none keeps whatever
                        ' Total 58 already held.
                        ElseIf .CategoriaFactor.Trim = "S" Then

                            ' The first two characters of the trimmed worker type are compared, so
                            ' any type beginning with SM is excluded. Example: SueldoDiario 300 ×
                            ' 0.03 × DNOM 15 = 135.
                            If .ClaveCompania.Trim = "001" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then

                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total

                            End If

                            ' Same exclusion as 001 at a 2% rate: 300 × 0.02 × 15 = 90.
                            If .ClaveCompania.Trim = "002" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then

                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total

                            End If

                            ' Applies to every worker type, and the base days also include DVAC
                            ' and DPEND. Example: 300 × 0.03 × (15 + 2 + 1) = 162.
                            If .ClaveCompania.Trim = "003" Then

                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)

                            End If

                            ' Only the exact type SMA is excluded here, unlike the two-character
                            ' SM prefix test used for 001 and 002. The flat amount is charged in
                            ' the period that starts the month.
                            If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then

                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' At month end the flat amount is charged again only if nothing for
                            ' concept 58 has accumulated this month, so a month gets one charge
                            ' unless the first-period charge was missed.
                            If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mMANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then

                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' Company 005, branch 005 pays the flat amount only in the period that
                            ' closes the month. Its other branches were already handled by the
                            ' first ElseIf.
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then

                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            ' Flat 2% of the daily wage per nominal day, with no worker-type
                            ' exclusion.
                            If .ClaveCompania.Trim = "006" Then

                                mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total

                            End If

                            If .ClaveCompania.Trim = "012" Then

                                ' Half the zone minimum wage per period, for example 200 / 2 =
                                ' 100, independent of days worked.
                                mCONCEPTOS.Item("58").Total = mSALARIO_MINIMO / 2

                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 58A SEGURO VIDA CROC
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Life insurance for category S workers of companies 009 and 012, capped at 69 per month
        ' and charged in halves of 34.5. Other workers keep their existing Total.
        Try
            With mCONCEPTOS
                Dim mMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                With mPERIODO
                    With mTRABAJADOR

                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                            If .CategoriaFactor.Trim = "S" Then

                                If mCONCEPTOS.Item("58A").Capturado Then

                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1

                                ElseIf mPERIODO.IsMesFin And mMANUALES.Item("58A").AcumuladoMensual < 69 Then

                                    ' At month end the remainder up to 69 is charged. If 34.5 has
                                    ' already accumulated this month, 69 − 34.5 = 34.5 is charged;
                                    ' if nothing has, the full 69 is charged.
                                    mCONCEPTOS.Item("58A").Total = 69 - mMANUALES.Item("58A").AcumuladoMensual

                                Else

                                    ' This is the ordinary per-period half. It also applies at
                                    ' month end once the accumulated amount has reached 69.
                                    mCONCEPTOS.Item("58A").Total = 34.5

                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function


    ' CONCEPTO - 58B OTROS DESCUENTOS SINDICAL
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same pattern as 58A with a monthly cap of 5 charged as 2.5 per period, for
        ' category S workers of companies 009 and 012 only.
        Try
            With mCONCEPTOS
                Dim mMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                With mPERIODO
                    With mTRABAJADOR

                        If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                            If .CategoriaFactor.Trim = "S" Then

                                If mCONCEPTOS.Item("58B").Capturado Then

                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                ElseIf mPERIODO.IsMesFin And mMANUALES.Item("58B").AcumuladoMensual < 5 Then

                                    ' For example, with 2.5 already accumulated, month end charges
                                    ' 5 − 2.5 = 2.5; with 1 accumulated it charges 4.
                                    mCONCEPTOS.Item("58B").Total = 5 - mMANUALES.Item("58B").AcumuladoMensual

                                Else

                                    ' This is the regular half-amount per period, also used at
                                    ' month end once 5 or more has accumulated.
                                    mCONCEPTOS.Item("58B").Total = 2.5

                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    ' CONCEPTO - 59 - COMENDOR EMPLEADOS
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Employee dining deduction. Unlike most concepts here, it starts from zero and is then
        ' filled from a capture or from concepts 40 and 41.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim xSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf
                    Dim xTOPE As Double = (xSALARIO_MINIMO * 2) * 1.2

                    ' Resetting first makes a worker who matches no rule end at 0, instead of
                    ' carrying the Total from an earlier calculation.
                    mCONCEPTOS.Item("59").Total = 0

                    If mCONCEPTOS.Item("59").Capturado Then

                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                            ' Cap2 is multiplied by the Alimentos parameter. For example, Cap2 =
                            ' 10 with Alimentos = 25 gives 250. Cap1 takes precedence when it is
                            ' non-zero.
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If

                    Else

                        ' Concepts 40 and 41 must already hold their totals for this period, since
                        ' their sum is copied here as it stands.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                        End If


                        ' Company 009 gets the same sum whatever the category, so a category C
                        ' worker of 009 simply receives the same value twice.
                        If .ClaveCompania.Trim = "009" Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 60A SEGURO DE VIDA - CROC CLAUSULADO
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Life insurance for the union is reset to 0 and then set from a capture or from the
        ' SeguroVidaSindicato parameter.
        Try
            With mCONCEPTOS

                ' Without this reset, a worker who is neither captured nor in company 005, branch
                ' 005 would keep a stale Total.
                .Item("60A").Total = 0

                With mTRABAJADOR

                    If mCONCEPTOS.Item("60A").Capturado = True Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            ' Only category S workers of company 005 at branch 005 get the
                            ' parameter amount; every other uncaptured worker stays at 0.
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

    ' CONCEPTO - 61 ANTICIPO SUELDO PER-HR
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Salary advance, computed on every call without checking Capturado. Cap1 scales the daily
        ' wage and Cap2 is added as a fixed amount.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' For example, SueldoDiario 300, Cap1 2 and Cap2 100 give 300 × 2 + 100 = 700.
                    ' With both slots zero, the Total becomes 0.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Savings-fund loan: a captured entry takes Cap1, and an uncaptured one keeps its previous
    ''' Total.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function


    ' CONCEPTO - 65 OTRAS DEDUCCIONES
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Other deductions follow the same manual-only rule, with Cap1 applied only when captured.
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function


    ' CONCEPTO - 65A GASTOS FUNERALES 
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Funeral expenses: a captured Cap1 wins. Otherwise a fixed 5 applies to category S
        ' workers of company 001 whose type is not SMA.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado = True Then

                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        'FUNCIONARIO
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            ' This is a constant amount per period, not derived from any
                            ' parameter. Workers outside the rule keep their existing Total.
                            mCONCEPTOS.Item("65A").Total = 5
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 65B ANTICIPO CAJA CHICA 
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Petty-cash advance is manual only: Cap1 is used when captured, and the Total is
        ' otherwise untouched.
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then .Item("65B").Total = .Item("65B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Call-charge discount is manual only, with the same Cap1-when-captured rule.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 65F Reposicion Tarjeta
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Card replacement is manual only, with the same Cap1-when-captured rule.
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 66 - SEGURO DE VIVIENDA
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Housing insurance is charged only while concept 56 has a non-zero total. It is spread
        ' over the bimester, up to the PolizaSeguroInfonavit amount.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim mMANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                        ' Concept 56 must be resolved before this method. A zero total there
                        ' forces this concept to 0, whatever was captured.
                        If .Item("56").Total <> 0 Then

                            If .Item("66").Capturado Then

                                ' A captured entry takes the first non-zero of Cap1, Cap2 and
                                ' Cap3. If all three are zero, the Else below assigns Cap1, which
                                ' is then 0.
                                If .Item("66").Cap1 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    .Item("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If

                            ElseIf mMANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                ' The last period of the bimester charges exactly what is still
                                ' missing. For example, with a policy of 120 and 60 accumulated,
                                ' it charges 60.
                                If mPERIODO.IsBimestreFin Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mMANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' Other periods charge an even share, for example 120 / 4
                                    ' periods = 30. With PeriodosBimestre at zero, the Double
                                    ' division yields Infinity rather than raising an error.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                ' Once the bimonthly accumulation has reached the policy amount,
                                ' no further charge is made this bimester.
                                .Item("66").Total = 0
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


    ' CONCEPTO - 67 - HABITACION COMIDAS COMEDOR
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Housing and dining charge is manual only: Cap1 is used when captured, and the previous
        ' Total is kept otherwise.
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 68 RESPONSABILIDADES
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Responsibilities deduction is manual only, with the same Cap1-when-captured rule.
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 68A DESCUENTO DENTISTA
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Dentist discount is manual only, with the same Cap1-when-captured rule.
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 69 DESCUENTO TIENDA
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Store discount is manual only, with the same Cap1-when-captured rule.
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 70 - SEGURO AUTOMOVIL
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Car insurance is manual only, with the same Cap1-when-captured rule.
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 71D - DESCUENTO CALZADO
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Footwear discount is manual only, with the same Cap1-when-captured rule.
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 72 - FUNCIONARIOS EMPLEADOS
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This deduction is manual only, with the same Cap1-when-captured rule.
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 73 - CUOTA INGRESO E INCORPORACIÓN
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 73 is manual only. An uncaptured entry keeps the Total it already had.
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function

    ' CONCEPTO - 74 - CUOTA UNIFORMES
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uniform charge is manual only: Cap1 is used when captured, and nothing is derived from
        ' worker or period data.
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
