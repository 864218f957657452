' Computes deduction totals for one worker in one period, with each method writing the Total of
' one concept key in the period's concept collection. Most methods let a captured amount (Cap1,
' then Cap2, then Cap3) override the rule; otherwise a rule based on the worker type, period flags
' or the gPARAMS02 parameters sets the amount. Some rules read totals of other keys ("56", "50",
' "DVAC", "DPXP", "DVIG", "DPEND"), so those must already be computed for the period before these
' methods run. The functions return no value, and callers see results only through the changed
' concept objects.
Imports Procnasa.LORVAVEX.COMMON.MISC
Imports LORVAVEX.ESPIRIT.CALCULO.COMMON
Imports LORVAVEX.ESPIRIT.CALCULO.COMMON.ENUMS
Imports LORVAVEX.ESPIRIT.DATOS.COMMON
Imports System.Windows.Forms

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Charges the "56B" amount so that the bimester's total reaches
    ''' gPARAMS02.PolizaSeguroInfonavit. Inside the nested With blocks the innermost target is
    ''' mANUALES, so the bare ".Item" calls read AcumuladoBimestral from the annual collection,
    ''' while Total is written to mCONCEPTOS. Example: with a policy amount of 300 and 120 already
    ''' accumulated, a middle or final period charges 180. An accumulated value of 300 or more
    ''' charges 0.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With mANUALES

                            ' Concept "56" must be computed before this runs; with no "56" amount
                            ' this concept is forced to zero and the rest is skipped.
                            If mCONCEPTOS.Item("56").Total = 0 Then
                                mCONCEPTOS.Item("56B").Total = 0
                                Exit Function
                            End If

                            ' When the concept was captured, the first nonzero of Cap1, Cap2 and
                            ' Cap3 wins.
                            If mCONCEPTOS.Item("56B").Capturado = True Then
                                If mCONCEPTOS.Item("56B").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                                ElseIf mCONCEPTOS.Item("56B").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap2
                                ElseIf mCONCEPTOS.Item("56B").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap3
                                Else
                                    ' Reached only when all three captured values are zero, so a
                                    ' captured concept with no amounts ends at 0 and never falls
                                    ' through to the policy rule.
                                    mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                                End If
                            Else
                                If (.Item("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("56B").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        ' Periods that are neither start nor end use the same
                                        ' top-up as the final period.
                                        mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("56B").AcumuladoBimestral
                                    End If
                                Else
                                    mCONCEPTOS.Item("56B").Total = 0
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            ' On any exception the error is shown with the method name, and Total keeps whatever
            ' value it held when the failure happened.
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the ladders below, a captured flag alone is enough to take Cap1, even when Cap1 is
    ''' zero. When the flag is off and all three values are zero, Total is left untouched.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado = True Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable so a derived form can replace the rule. When the concept is captured, Cap1 or 0
    ''' is used. Otherwise only trimmed worker types "SA" and "SB" get gPARAMS02.CuotaSindicalMonto,
    ''' and other types keep their existing Total rather than being zeroed.
    ''' </summary>
    Overridable Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges gPARAMS02.InscripcionSindical once, in the period where a sindicalized worker's last
    ''' movement is registered.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    If mCONCEPTOS.Item("58A").Capturado Then
                        If mCONCEPTOS.Item("58A").Cap1 <> 0 Then
                            mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                        Else
                            mCONCEPTOS.Item("58A").Total = 0
                        End If
                    Else
                        ' AndAlso guards only the null check on UltimoMovimiento; the plain And
                        ' and Or operators evaluate every operand, so a null TipoTrabajador ends
                        ' in the catch block. Inside the parentheses, And binds tighter than Or. A
                        ' match therefore needs the last-movement date within the period (bounds
                        ' inclusive) or a positive "DPEND" total. Example: movement "a" dated
                        ' inside the period with type "SB " qualifies.
                        If mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper() = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                            (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal _
                            Or mCONCEPTOS.Item("DPEND").Total > 0) Then
                            mCONCEPTOS.Item("58A").Total = gPARAMS02.InscripcionSindical
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable. When not captured, any worker type whose trimmed value begins with "S" gets the
    ''' fixed amount 2.5 set in code rather than from gPARAMS02; an empty type never matches, and
    ''' other types keep their Total.
    ''' </summary>
    Overridable Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If
                Else
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then .Item("58B").Total = 2.5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges a daily food amount of 20% of the base wage for each counted day, but only for
    ''' workers whose daily salary exceeds a threshold derived from that wage.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIAS_LABORADOS_CALCULO As Double
            Dim mFALTAS_WELDETEC As Double
            Dim mCAPITAL As Double
            Dim mCapital_Alimento As Double
            Dim mSalario_Minimo As Double

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' When concept "50" was captured, counted days are DiasTrabajados minus
                        ' vacation ("DVAC") and "DPXP" days; otherwise the "DVIG" total is used,
                        ' so those keys must already be computed.
                        If mCONCEPTOS.Item("50").Capturado = True Then
                            mDIAS_LABORADOS_CALCULO = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                        Else
                            mDIAS_LABORADOS_CALCULO = mCONCEPTOS.Item("DVIG").Total
                        End If

                        mFALTAS_WELDETEC = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                        mCAPITAL = mFALTAS_WELDETEC * 0.1666

                        ' The base wage is the daily UMA only when Aplica_Uma is exactly "SI"
                        ' (case and spaces matter); any other value uses SalarioMinimoDf.
                        mSalario_Minimo = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Threshold example: a base wage of 100 gives (100 * 0.2 / 8.33) * 100,
                        ' about 240.10, so only a SueldoDiario above that qualifies.
                        mCapital_Alimento = (((mSalario_Minimo * 0.2) / 8.33) * 100)

                        If mCONCEPTOS.Item("59").Capturado = True Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                            End If
                        Else
                            ' With the DescuentoComedor flag off, or a salary at or below the
                            ' threshold, Total keeps its prior value instead of being zeroed.
                            If mTRABAJADOR.SueldoDiario > mCapital_Alimento AndAlso gPARAMS02.DescuentoComedor Then
                                Dim mVIGENCIA As Double

                                mVIGENCIA = mDIAS_LABORADOS_CALCULO + mCONCEPTOS.Item("DPEND").Total

                                ' Example: a base wage of 100, 12 counted days and 2 "DPEND" days
                                ' gives 20 * 14 = 280.
                                mCONCEPTOS.Item("59").Total = (mSalario_Minimo * 0.2) * mVIGENCIA
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable. Captured values follow the Cap1, Cap2, Cap3 ladder, and all three zero leaves
    ''' Total unchanged. When not captured, "SA"/"SB" workers get gPARAMS02.SeguroVidaSindicato and
    ''' every other type is explicitly zeroed.
    ''' </summary>
    Overridable Public Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("60").Capturado Then
                        If mCONCEPTOS.Item("60").Cap1 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap1
                        ElseIf mCONCEPTOS.Item("60").Cap2 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap2
                        ElseIf mCONCEPTOS.Item("60").Cap3 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap3
                        End If
                    Else
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            mCONCEPTOS.Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            mCONCEPTOS.Item("60").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero captured value without checking the Capturado flag; with all three
    ''' zero, Total keeps its previous value.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 ladder with no rule behind it, so an amount appears only when one was
    ''' captured.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only captured values can set this concept; the worker With block has no effect on the
    ''' result.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only Cap1 counts, whatever the Capturado flag says, and a zero Cap1 clears Total. The saldo
    ''' collection passed in is not read.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If
        Catch ex As System.Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the amount comes from the worker's outstanding balance records with
    ''' concept key "63".
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("63").Capturado Then
                If mCONCEPTOS.Item("63").Cap1 <> 0 Then
                    mCONCEPTOS.Item("63").Total = mCONCEPTOS.Item("63").Cap1
                Else
                    mCONCEPTOS.Item("63").Total = 0
                End If
            Else
                Dim mINFONAVIT As Double
                Dim mSaldo As CLS_SALDOS
                Dim mRESTANTE As Double

                ' Total is reset first so a recalculation does not add onto a previous run, and a
                ' null saldo collection leaves it at 0.
                mCONCEPTOS.Item("63").Total = 0

                If Not (mSALDOS Is Nothing) Then
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "63" Then

                            ' The remainder decides the charge. Example: Saldo 500 with Descuento
                            ' 200 charges 200 and leaves 300; Saldo 150 with Descuento 200 charges
                            ' only the 150 still owed and leaves 0.
                            mINFONAVIT = mSaldo.Saldo - mSaldo.Descuento
                            mCONCEPTOS.Item("63").Total += IIf(mINFONAVIT > 0, mSaldo.Descuento, mSaldo.Saldo)
                            ' Amounts from several records with key "63" add up in Total, and
                            ' their remainders add up in Saldo.
                            mRESTANTE += IIf(mINFONAVIT > 0, mINFONAVIT, 0)
                            ' Saldo is written only when a matching record exists; with no "63"
                            ' record it keeps its prior value.
                            mCONCEPTOS.Item("63").Saldo = mRESTANTE
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only the captured case is handled, and a non-captured concept keeps whatever Total it
    ''' already had. The saldo and annual collections are not read.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("64").Capturado Then
                If mCONCEPTOS.Item("64").Cap1 <> 0 Then
                    mCONCEPTOS.Item("64").Total = mCONCEPTOS.Item("64").Cap1
                Else
                    mCONCEPTOS.Item("64").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles only the captured case: Cap1, or 0 when Cap1 is zero; the saldo collection is not
    ''' used.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, charges 20% of the general minimum wage per period day, but only for
    ''' workers with a non-blank Referencia.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mSalario As Double

                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    'Se usa el salario mínimo general y no el de la zona A.
                    mSalario = gPARAMS02.SalarioMinimoDf
                    With mTRABAJADOR
                        ' A Referencia of Nothing makes Trim throw and ends in the catch block, so
                        ' Total is left as it was.
                        If Not .Referencia.Trim() = "" Then
                            With mPERIODO
                                ' Dias comes from the period, not from days worked. Example: a
                                ' wage of 100 over 15 days gives 100 * 0.2 * 15 = 300.
                                mCONCEPTOS.Item("65").Total = mSalario * 0.2 * .Dias
                            End With
                        End If
                    End With
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only captured values apply; a non-captured concept keeps its existing Total, and the saldo
    ''' collection is unused.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Set only from captured values; with none nonzero, Total is not reset.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is treated as a number of days and multiplied by the daily salary, while Cap2 and Cap3
    ''' are taken as ready amounts. Example: Cap1 of 3 with SueldoDiario 250 gives 750.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65C").Cap1 <> 0 Then

                        mCONCEPTOS.Item("65C").Total = (mCONCEPTOS.Item("65C").Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf mCONCEPTOS.Item("65C").Cap2 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap2
                    ElseIf mCONCEPTOS.Item("65C").Cap3 <> 0 Then
                        mCONCEPTOS.Item("65C").Total = mCONCEPTOS.Item("65C").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Set from the first nonzero captured value; nothing is computed when none is captured.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-value ladder; a prior Total survives when all three values are zero.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Set from the first nonzero of Cap1, Cap2 and Cap3, with no Capturado check.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured values only, in Cap1, Cap2, Cap3 order.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero captured value; otherwise Total is left unchanged.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

End Class
