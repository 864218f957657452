' Computes per-worker amounts for payroll concepts, each found by a string key such as "58" or
' "66", and writes every result into that concept's Total in the collection passed in. Each method
' follows the same path: a hand-keyed value (Capturado with Cap1 to Cap3) usually wins, and
' otherwise a rule decides the amount from the worker's company key, branch key, category and
' daily salary, the period flags and the global gPARAMS02 parameters. Some rules read Totals that
' other concepts must already hold: DNOM, DVAC and DPEND for 58, 40 and 41 for 59, and 56 for 66,
' so those must be calculated earlier in the same run. Accumulations in the mANUALES collection
' cap the amounts charged at month or bimester end. No method sets a return value or lets an
' exception escape; errors are shown in a message box and the run continues.
#Region " IMPORTS "
Imports Microsoft.Win32
Imports LORVAVEX.ESPIRIT.CALCULO.MODULOS
Imports LORVAVEX.ESPIRIT.CALCULO.TOOLS
Imports Procnasa.Escritura
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Convert

#End Region


Partial Public Class CLS_IXNOMEX_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets concept 56A to the first nonzero of Cap1, Cap2 and Cap3, checked in that order, and a
    ''' negative amount counts as nonzero. Example: Cap1 0, Cap2 150 and Cap3 80 give Total 150. If
    ''' all three are zero, Total is not touched and keeps the value it had on entry.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '--- 56 AJUSTE A INFONAVIT ---
        Try
            With mCONCEPTOS
                ' Capturado is not checked here, so a nonzero capture applies whether or not the
                ' concept is flagged as captured.
                If (.Item("56A").Cap1 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf (.Item("56A").Cap2 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf (.Item("56A").Cap3 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception

            ' The exception is reported and swallowed, so the caller sees a normal return and 56A
            ' keeps whatever Total it had before the failure.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero selection as 56A, here for concept 56C. Cap1 350 gives 350 even
    ''' when Cap2 is also set, and three zero captures leave Total unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '_________________________________________________________
        '******** Complemento Infonavit por certeza ***********
        '_________________________________________________________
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
        '_____________________________________________________________________________________________
        '_____________________________________________________________________________________________
    End Function

    ''' <summary>
    ''' Resolves concept 58 in three layers. A captured Cap1 overrides everything. Next, a flat
    ''' gPARAMS02.CuotaSindicalMonto applies to the companies the long test lets through. Last come
    ''' company-specific rules for category "S" workers. When nothing matches, Total is left as it
    ''' was on entry and is not reset to zero.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
            ) As Object
        Try

            Dim MontoUma As Double
            With mCONCEPTOS
                ' IIf evaluates both parameter properties and returns Object, which is converted
                ' to Double here. The UMA value is chosen only when 58's AplicaUma equals "SI"
                ' exactly, with no trim. MontoUma is used only by the company 012 rule below.
                MontoUma = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            End With

            With mCONCEPTOS
                ' Inside this nested With, a leading dot refers to mTRABAJADOR. That is why every
                ' concept lookup below spells out mCONCEPTOS, and the outer With has no effect on
                ' them.
                With mTRABAJADOR
                    ' A captured 58 takes Cap1 as it stands, so capturing a zero suppresses every
                    ' rule below.
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    Else
                        ' And binds tighter than Or, so this reads as (category "S", a nonzero
                        ' CuotaSindicalMonto, and a company other than 001, 002, 003, 004, 006 and
                        ' 012) or (company 005 on a branch other than 005). The second half
                        ' ignores category and parameter. VB And and Or do not short-circuit, so
                        ' every Trim call runs.
                        If (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012")) _
                            Or (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            ' Reached by category "S" workers of companies 001, 002, 003, 004, 006
                            ' or 012, or by category "S" workers of any company when
                            ' CuotaSindicalMonto is zero. The company checks below are separate
                            ' Ifs rather than an ElseIf chain, so a later match overwrites an
                            ' earlier one.
                            If .CategoriaFactor.Trim = "S" Then

                                'Compañía 001
                                If .ClaveCompania.Trim = "001" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    ' Charges a share of pay over the DNOM days and skips worker
                                    ' types whose first two trimmed characters are "SM". Example:
                                    ' SueldoDiario 500 and DNOM 15 give 500 × 0.03 × 15 = 225.
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                End If

                                'Compañía 002
                                If .ClaveCompania.Trim = "002" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    ' Same form as company 001 at 0.02, so 500 × 0.02 × 15 = 150.
                                    ' The same "SM" prefix exclusion applies.
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                End If

                                'Compañía 003
                                If .ClaveCompania.Trim = "003" Then
                                    ' The day base adds DVAC and DPEND to DNOM, and all three must
                                    ' already be computed. There is no worker-type exclusion here.
                                    ' Example: SueldoDiario 400 with 15, 2 and 1 days gives 400 ×
                                    ' 0.03 × 18 = 216.
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total _
                                                                                + mCONCEPTOS.Item("DVAC").Total _
                                                                                + mCONCEPTOS.Item("DPEND").Total
                                                                               )
                                End If

                                'Compañía 004
                                If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" Then
                                    ' Company 004 charges the flat parameter in the period flagged
                                    ' IsMesInicio. The exclusion compares the whole trimmed type
                                    ' with "SMA", unlike the two-character prefix test used for
                                    ' 001 and 002.
                                    If mPERIODO.IsMesInicio Then
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                End If

                                If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" Then
                                    ' A month-end fallback: the flat amount is charged at IsMesFin
                                    ' only if mANUALES shows nothing accumulated for 58 that
                                    ' month. A period flagged as both start and end gets the same
                                    ' amount from both blocks.
                                    If mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                End If

                                'Compañía 005
                                If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                    'cuota intersidical
                                    If mPERIODO.IsMesFin Then
                                        ' Charged only in the period flagged IsMesFin. In other
                                        ' periods this block leaves Total unchanged.
                                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                End If

                                'Compañía 006
                                If .ClaveCompania.Trim = "006" Then
                                    ' Company 006 uses 0.02 of SueldoDiario times DNOM and has no
                                    ' worker-type exclusion. For example, 300 × 0.02 × 14 = 84.
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                End If

                                'Compañía 012
                                If .ClaveCompania.Trim = "012" Then
                                    ' Half of MontoUma, not multiplied by days, so the amount
                                    ' depends only on AplicaUma and the chosen parameter. A
                                    ' parameter of 100 gives 50.
                                    mCONCEPTOS.Item("58").Total = MontoUma / 2
                                End If
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' Like every handler in this class, it shows the method label and the message and then
            ' returns without rethrowing.
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies only to category "S" workers of companies 009 and 012, and for anyone else Total is
    ''' not touched. A captured Cap1 wins. Otherwise a fixed 34.5 is charged each period, and at
    ''' month end the amount is topped up to 69 from the month's accumulation.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
            ) As Object

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        ' Only the innermost With governs leading dots, so the company and
                        ' category tests below read mTRABAJADOR. The outer three With blocks are
                        ' not used by any dotted reference.
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' At month end with less than 69 accumulated in mANUALES,
                                        ' the remainder is charged: an accumulation of 34.5 gives
                                        ' 69 − 34.5 = 34.5, and 0 gives 69. A non-final period, or
                                        ' an accumulation of 69 or more, falls to the fixed 34.5.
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
    ''' Same structure as 58A for concept 58B, limited to category "S" workers of companies 009 and
    ''' 012, using a monthly ceiling of 5 and a per-period amount of 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(
           ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
           ) As Object
        '--- 58B OTROS DESCUENTOS SINDICAL---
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
                                        ' Example: an accumulation of 2.5 at month end gives 5 −
                                        ' 2.5 = 2.5, and 0 gives 5. Accumulations of 5 or more, or
                                        ' a period that is not month end, get 2.5.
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

    '___________________________________________________________________
    '***************** 59 Comedor Empleados *******************
    '_________________________________________________________
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim MontoUma As Double
                    Dim Multi As Double
                    ' The leading dot here refers to the concepts collection, so 59's own
                    ' AplicaUma picks between UMA_Diario and SalarioMinimoDf.
                    MontoUma = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Multi = (MontoUma * 2) * 1.2

                    ' Resetting first means that any path assigning nothing else ends at zero,
                    ' rather than keeping a value left from before. This covers an uncaptured
                    ' worker outside category "C".
                    .Item("59").Total = 0

                    If .Item("59").Capturado Then
                        If .Item("59").Cap1 <> 0 Then
                            ' Cap1, when nonzero, wins over Cap2. A nonzero Cap1 is used as a
                            ' direct amount.
                            .Item("59").Total = .Item("59").Cap1
                        ElseIf .Item("59").Cap2 <> 0 Then
                            ' Cap2 is multiplied by gPARAMS02.Alimentos. Example: Cap2 10 with
                            ' Alimentos 25 gives 250.
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If
                    Else
                        ' Uncaptured category "C" workers are charged the sum of the Totals of
                        ' concepts 40 and 41, so those must be computed earlier in the run. For
                        ' example, 120 and 30 give 150.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("59").Total = .Item("40").Total + .Item("41").Total
                            Exit Function
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function


    '_______________________________________________________________________
    '******** 60A Seguro de Vida *******************
    '_______________________________________________________________________
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' Zeroed first, so workers outside the rule below end at zero instead of
                    ' keeping a previous Total.
                    mCONCEPTOS.Item("60A").Total = 0
                    ' si lo esta capturando
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                ' Only an uncaptured category "S" worker of company 005 on branch
                                ' 005 gets gPARAMS02.SeguroVidaSindicato. Every other uncaptured
                                ' worker keeps the zero set above.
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

    '_____________________________________________________________________________________________
    '_____________________________________________________________________________________________
    Public Function d_61_ANTICIPO_SUELDO_(
         ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
         ) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Overwrites Total on every call, captured or not, as SueldoDiario times Cap1
                    ' plus a fixed Cap2. Example: 300 × 5 + 200 = 1700. With both captures at zero
                    ' the result is 0.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    '_____________________________________________________________________________________________
    Public Function d_63_PRES_CAJA_AHORRO_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ) As Object

        '--- 63  PRESTAMO CAJA DE AHORRO ---
        Try
            With mCONCEPTOS
                ' Applies the capture-only pattern: Cap1 is copied only when Capturado is set.
                ' Otherwise Total is left unchanged, so a value assigned earlier in the run
                ' survives.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    '_____________________________________________________________________________________________
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                            ) As Object

        Try
            With mCONCEPTOS
                ' Same capture-only rule for concept 65. A captured Cap1 of zero sets Total to
                ' zero, while an uncaptured concept is not touched.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try


    End Function

    '_________________________________________________________________________
    '******** 65A GASTOS FUNERALES *************
    '_________________________________________________________________________
    Public Function d_65A_GASTOS_FUNERALES_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION
            ) As Object

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 overrides the default amount, even when Cap1 is zero.
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' The uncaptured default of 5 applies only to category "S" workers of
                        ' company 001 whose trimmed type is not exactly "SMA". Other workers keep
                        ' their existing Total because there is no reset.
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

    '_________________________________________________________________________
    '************* 65B. ANTICIPO DE CAJA CHICA ***************
    '_________________________________________________________________________
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
       ) As Object

        Try

            With mCONCEPTOS
                ' Captured-only, like 63. Without capture, 65B's Total stays as it was.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    '_________________________________________________________________________
    '************* 65C  DescuentoLlamadas ***************
    '_________________________________________________________________________
    Public Function d_65C_DescuentoLlamadas_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
       ) As Object

        Try
            With mCONCEPTOS
                ' Captured-only as well. The worker and period arguments play no part in the
                ' amount.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    '_________________________________________________________________________
    '************* 65F  Reposicion de Tarjeta ***************
    '_________________________________________________________________________
    Public Function d_65F_ReposicionTarjeta_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
       ) As Object

        Try
            With mCONCEPTOS
                ' Captured-only. Total equals Cap1 whenever Capturado is set.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

    '_________________________________________________________
    '*************@__ 66 SEGURO DE CASA ***************
    '________________________________________________________
    Public Function d_66_SEGURO_VIVIENDA_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
        ) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES
                            'verifica que haya minimo un sueldo sobre el cual descontar seguro vivienda
                            If mCONCEPTOS.Item("56").Total <> 0 Then
                                ' For a captured 66, the first nonzero of Cap1, Cap2 and Cap3 is
                                ' used. The final Else copies Cap1, which is zero there, so three
                                ' zero captures give 0.
                                If mCONCEPTOS.Item("66").Capturado Then
                                    If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                    ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                    Else
                                        mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                    End If
                                Else
                                    ' The innermost With is mANUALES, so AcumuladoBimestral is
                                    ' read from that collection, not from the current concepts.
                                    ' Once the accumulation reaches PolizaSeguroInfonavit, nothing
                                    ' more is charged.
                                    If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                        ' Example with PolizaSeguroInfonavit 30 and
                                        ' PeriodosBimestre 4: each non-final period charges 7.5.
                                        ' After three periods the accumulation is 22.5, so the
                                        ' bimester-end charge is 30 − 22.5 = 7.5. With 15
                                        ' accumulated, the last period charges 15.
                                        If mPERIODO.IsBimestreFin Then
                                            'si es fin de bimestre, Para Mensual: descuenta lo necesario hasta llegar al tope bimestral
                                            'si es fin de bimestre, Para Quincenal: descuenta lo necesario hasta llegar al tope bimestral
                                            mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                        Else
                                            'si no es fin de bimestre, divide entre los periodos de pago q contenga el bimestre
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

    '_____________________________________________________________________________________________
    Public Function d_67_HABITACION_(
         ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
         ) As Object

        Try
            With mCONCEPTOS
                ' Captured-only. An uncaptured 67 keeps its prior Total.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    '_____________________________________________________________________________________________
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           ) As Object


        Try
            With mCONCEPTOS
                ' Same capture-only rule for concept 68.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    '_________________________________________________________
    '_____________
    '_________________________________________________________
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           ) As Object


        Try
            With mCONCEPTOS
                ' Captured-only for concept 68A. Total follows Cap1 exactly, including negative
                ' amounts.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           ) As Object


        Try
            With mCONCEPTOS
                ' Captured-only for concept 69. Nothing else in the arguments affects the amount.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

    '_________________________________________________________
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                    ) As Object

        'Procedimiento Seguro Automovil
        Try
            With mCONCEPTOS
                ' Captured-only for concept 70.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function


    '_________________________________________________________
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                    ) As Object

        Try
            With mCONCEPTOS
                ' Captured-only for concept 71D. Without capture, Total is not reset.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function

    '_________________________________________________________
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                    ) As Object

        Try
            With mCONCEPTOS
                ' Captured-only for concept 72.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    '_____________________________________________________________________________________________
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                    ) As Object

        Try
            With mCONCEPTOS
                ' Captured-only for concept 73.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function

    '_____________________________________________________________________________________________
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                    ) As Object

        Try
            With mCONCEPTOS
                ' Captured-only for concept 74. A captured zero clears the amount.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function

    '_____________________________________________________________________________________________
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                    ) As Object

        'Procedimiento Descuentos comedor
        Try
            With mCONCEPTOS
                ' Captured-only for concept 75. Any failure here is shown with the method label
                ' and does not stop the calculation.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function

End Class
