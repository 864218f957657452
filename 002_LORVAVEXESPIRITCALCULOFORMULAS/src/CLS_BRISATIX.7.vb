' Each method computes one payroll concept in the shared mCONCEPTOS collection, which is keyed by
' string codes, setting its Total and usually its Exento and Gravado split. Most follow one
' pattern: a captured value (Cap1, then Cap2, then Cap3) takes priority, and otherwise the amount
' comes from other concepts, from mSALDOS balances, from gPARAMS02 parameters, or from the
' gdtINCAPACIDADESANTI table. Several methods add into running accumulators (PGR1, PSGR, EX46) or
' overwrite EX49, so calling one twice in the same run counts its amount twice.
' p_44Z_LIQFAEMPTRAB_ consumes and zeroes the totals of 44, 44A and 28, and
' p_46A_INCAPACIDAD_AL_40 fills 46B to 46D before their own methods mark them exempt, so call
' order matters. Every method catches its own exceptions and shows a message box, so the
' collection can be left partly updated.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets concept 43 from its first nonzero capture field and books all of it as taxable.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Capturado is not checked here, so any nonzero Cap1 wins over Cap2 and Cap3. If
                ' all three are zero, Total keeps whatever value it already had.
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                ' The accumulator is increased on every call and is never reset here, so a second
                ' call in the same run adds the amount again. With Exento fixed at 0, Gravado
                ' equals Total.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            ' Fields already assigned before the exception stay assigned. Later methods that read
            ' them will see the partial state.
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 44 from captured values or, if nothing was captured, from the balance stored
    ''' under "54".
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
                With mCONCEPTOS.Item("44")
                    ' When captured and every Cap field is zero, Total is forced to 0 rather than
                    ' keeping its old value.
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
                        ' If no "54" balance exists, Total is left unchanged instead of being
                        ' cleared.
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                        End If
                    End If
                    ' The amount is neither exempt nor taxable and is not added to PGR1. It
                    ' reaches the totals only when p_44Z_LIQFAEMPTRAB_ sums it into 44Z.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the 44 method for concept 44A, falling back to the "54A" balance.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES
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
                        ' A missing "54A" balance leaves 44A's Total as it was.
                        If Not mSALDOS.Item("54A") Is Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept "43", the same concept p_43_ValesGasolina_ writes, so whichever of the two
    ''' runs later decides its Total. Exento and Gravado are not touched here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Division binds before subtraction, so only the 71 total is halved. For
                    ' example, an annual 54 of 10000 and a 71 total of 3000 give 10000 - 1500 =
                    ' 8500.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 43A with the same capture rules and the same formula from 54 and 71 as the
    ''' 43 method.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' 43A ends up with the same non-captured value as 43, because the formula
                    ' reads only 54 and 71.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines the totals of 44, 44A and 28 into 44Z. It must run after those three have been
    ''' calculated.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured and all Cap fields are zero, 44Z keeps its previous Total.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 44 = 1000, 44A = 1000 and 28 = 150 give 44Z = 2150.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source totals are cleared even on the captured path, so their amounts appear
                ' only through 44Z. A second non-captured call would then set 44Z to 0.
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
    ''' Computes food vouchers (concept 45) for the period, caps them by prorated and exempt limits,
    ''' and records the exempt part in EX49 and the taxable part in PSGR.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES
                            Dim SalarioMd, SalarioExento As Double
                            Dim UMA As Double = 1.16
                            Dim DiasP_Mes As Integer
                            ' The number of days in the calendar month containing the period's
                            ' start date is the divisor for the proration below. A 31-day month
                            ' gives 31.
                            DiasP_Mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                            'SE CALCULAN LOS DÍAS LABORADOS ********************************************************************************************************************************
                            Dim DiasLab As Double
                            ' Worked days start as the sum of the day-count concepts. Absence-type
                            ' concepts are then subtracted, so the result can fall to zero or
                            ' below.
                            DiasLab = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DFXV").Total _
                                            + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                            ' Only the first character of the trimmed worker type is checked.
                            ' Types beginning with "S" keep the DINCAP, DIASM and DIAST days.
                            If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S") Then
                                DiasLab -= (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                            End If
                            DiasLab -= mCONCEPTOS.Item("DIASF").Total
                            DiasLab -= mCONCEPTOS.Item("DIASJ").Total
                            DiasLab -= mCONCEPTOS.Item("DIASP").Total
                            DiasLab -= mCONCEPTOS.Item("DIASR").Total
                            DiasLab -= mCONCEPTOS.Item("DIASS").Total
                            DiasLab -= mCONCEPTOS.Item("DIASX").Total
                            'CALCULA EL SALARIO MINIMO DIARIO QUE APLICA AL MES EN EL PERIODO *********************************************************************************************
                            SalarioMd = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            SalarioExento = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            'CALCULA EL LIMITE EXENTO MENSUAL POR VALES DESPENSA
                            Dim Limite_Exento, Limite_por_Dias, ValesPorDia, ValesDespensa, ValesExento As Double
                            ' For example, SalarioMd = 100, a 30-day month and DiasLab = 15 give
                            ' 100 × 30.4 = 3040, then 3040 / 30 × 15 = 1520.
                            Limite_por_Dias = SalarioMd * 30.4
                            Limite_por_Dias = Limite_por_Dias / DiasP_Mes * DiasLab
                            ' The exempt limit is monthly and is reduced by the EX49 already
                            ' accumulated this month. With SalarioExento = 100 and 1000
                            ' accumulated, it is 3040 − 1000 = 2040.
                            Limite_Exento = SalarioExento * 30.4
                            Limite_Exento -= .Item("EX49").AcumuladoMensual
                            ' A negative remainder is clamped to 0, so nothing more is exempt once
                            ' the monthly limit is used up.
                            Limite_Exento = IIf(Limite_Exento <= 0, 0, Limite_Exento)
                            ' A captured Cap1 is taken as is. Only the exempt limit applies to it,
                            ' not the prorated Limite_por_Dias cap.
                            If mCONCEPTOS.Item("45").Capturado Then
                                ValesDespensa = mCONCEPTOS.Item("45").Cap1
                                If ValesDespensa > Limite_Exento Then
                                    ValesExento = Limite_Exento
                                Else
                                    ValesExento = ValesDespensa
                                End If
                            Else
                                ValesDespensa = 0
                                mCONCEPTOS.Item("45").Total = 0
                                ' Cap3 is overwritten with the computed worked days on every
                                ' non-captured run.
                                mCONCEPTOS.Item("45").Cap3 = DiasLab
                                ValesPorDia = 0
                                ' For "S" workers, the parameter is prorated by worked days. For
                                ' example, 1200 / 30 × 15 = 600.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    ValesPorDia = gPARAMS02.ValesDespensaSc
                                    ValesDespensa = ValesPorDia / DiasP_Mes * DiasLab
                                Else
                                    ValesPorDia = gPARAMS02.ValesDespensaCp
                                    ' For other workers, the parameter is a multiplier on daily
                                    ' salary times worked days. For example, 200 × 15 × 0.1 = 300.
                                    ValesDespensa = (mTRABAJADOR.SueldoDiario * DiasLab) * ValesPorDia
                                End If

                                ' The amount cannot exceed the prorated limit computed above.
                                If ValesDespensa > Limite_por_Dias Then ValesDespensa = Limite_por_Dias

                                ' The exempt part is whichever is smaller, the voucher amount or
                                ' the remaining exempt limit. The rest becomes taxable at the PSGR
                                ' step.
                                If ValesDespensa > Limite_Exento Then
                                    ValesExento = Limite_Exento
                                Else
                                    ValesExento = ValesDespensa
                                End If
                            End If
                            ' Nothing is written when the amount is zero or negative. On the
                            ' captured path with Cap1 = 0, 45 keeps its old Total and EX49 is not
                            ' updated.
                            If ValesDespensa > 0 Then
                                mCONCEPTOS.Item("45").Total = ValesDespensa
                                ' EX49 is assigned, not added to, so it holds only this concept's
                                ' exempt amount for the current run.
                                mCONCEPTOS.Item("EX49").Total = ValesExento
                                mCONCEPTOS.Item("45").Exento = ValesExento
                                ' Only the taxable remainder (Total − Exento) is added to PSGR.
                                ' For example, 1520 − 1000 = 520.
                                mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the incapacity subsidy 46 from one of three capture forms and splits it according
    ''' to a global mode.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A Subsidio_Incap of 0 disables the whole calculation and leaves 46
                    ' untouched.
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            ' Cap1 is a day count paid at 40% of the daily salary: 300 × 0.4 × 5
                            ' days = 600. Cap2 is a day count at the full daily salary, and Cap3
                            ' is a direct amount.
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                        End If
                        ' Mode 1 makes the amount fully taxable and mode 2 makes it fully exempt.
                        ' Any other nonzero mode leaves Exento and Gravado as they were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits a worker's incapacity into concepts 46A to 46D from the first matching incapacity
    ''' row, then books 46A as fully exempt.
    ''' </summary>
    Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("46A").Capturado Then
                        mCONCEPTOS.Item("46A").Total = mCONCEPTOS.Item("46A").Cap1
                    Else
                        Dim rowsINCAPACIDADES() As DataRow
                        Dim rowINCAPACIDADES As DataRow
                        Dim filter As String
                        ' The filter matches the worker's trimmed Clave, which is embedded
                        ' directly inside single quotes.
                        filter = "(CLAVE_TRABAJADOR = '" & .Clave.Trim & "')"
                        rowsINCAPACIDADES = gdtINCAPACIDADESANTI.Select(filter)
                        Dim duracion As Integer
                        Dim tipo, clasificacion As String
                        Dim EGNOFAC, EGFAC, ATROFAC, ATRFAC As Double
                        If rowsINCAPACIDADES.Length > 0 Then
                            ' Only the first matching row is used. With no rows, all four amounts
                            ' stay at the zero they were initialized to, and 46A to 46D are set to
                            ' 0.
                            rowINCAPACIDADES = rowsINCAPACIDADES(0)
                            duracion = rowINCAPACIDADES("duracion")
                            tipo = rowINCAPACIDADES("tipo")
                            clasificacion = rowINCAPACIDADES("clasificacion")
                            'NO PAGADA
                            EGNOFAC = 0
                            EGFAC = 0
                            ATROFAC = 0
                            ATRFAC = 0

                            ' For EG incapacities whose clasificacion starts with "2", the first 3
                            ' days are dropped when the duration exceeds 3: 7 days become 4, while
                            ' 3 days stay 3. Unlike tipo, clasificacion is not trimmed before this
                            ' check.
                            If tipo.Trim = "EG" Then
                                If Mid(clasificacion, 1, 1) = "2" Then
                                    If duracion > 3 Then
                                        duracion = duracion - 3
                                    End If
                                End If
                            End If
                            ' InStr returns the match position, and any nonzero position counts as
                            ' True. For example, ",CD," is found at 7.
                            If InStr(",CB,CC,CD,CE,SA,", "," & .TipoFactor.Trim & ",") Then
                                'INCAPACIDADES EXENTAS
                                If tipo.Trim = "EG" Then
                                    ' For the listed factor types, EG splits the daily-salary
                                    ' amount 40/60: 200 × 4 days = 800 gives 320 to 46A and 480 to
                                    ' 46B.
                                    EGNOFAC = (.SueldoDiario * duracion) * 0.4
                                    EGFAC = (.SueldoDiario * duracion) * 0.6
                                    ATROFAC = 0
                                    ATRFAC = 0
                                Else
                                    ' AT and RT go entirely to 46C at the integrated salary. Tipos
                                    ' not named in any branch leave all four amounts at 0.
                                    If tipo.Trim = "AT" Or tipo.Trim = "RT" Then
                                        EGNOFAC = 0
                                        EGFAC = 0
                                        ATROFAC = .SueldoIntegrado * duracion
                                        ATRFAC = 0
                                    End If

                                    If tipo.Trim = "POS" Or tipo.Trim = "ENL" Or tipo.Trim = "PRE" Or tipo.Trim = "MAT" Then
                                        EGNOFAC = 0
                                        EGFAC = 0
                                        ATROFAC = 0
                                        ATRFAC = .SueldoIntegrado * duracion
                                    End If
                                End If
                            Else
                                ' For other factor types, only the 60% part is paid, and it is
                                ' based on the integrated salary rather than the daily salary, so
                                ' 46A gets 0.
                                If tipo.Trim = "EG" Then
                                    EGNOFAC = 0
                                    EGFAC = (.SueldoIntegrado * duracion) * 0.6
                                    ATROFAC = 0
                                    ATRFAC = 0
                                Else
                                    If tipo.Trim = "AT" Or tipo.Trim = "RT" Then
                                        EGNOFAC = 0
                                        EGFAC = 0
                                        ATROFAC = .SueldoIntegrado * duracion
                                        ATRFAC = 0
                                    End If

                                    If tipo.Trim = "POS" Or tipo.Trim = "ENL" Or tipo.Trim = "PRE" Or tipo.Trim = "MAT" Then
                                        EGNOFAC = 0
                                        EGFAC = 0
                                        ATROFAC = 0
                                        ATRFAC = .SueldoIntegrado * duracion
                                    End If
                                End If
                            End If
                        End If
                        ' 46B to 46D are written only on the non-captured path. Their own methods
                        ' later copy these totals into Exento and add them to EX46.
                        mCONCEPTOS.Item("46A").Total = EGNOFAC
                        mCONCEPTOS.Item("46B").Total = EGFAC
                        mCONCEPTOS.Item("46C").Total = ATROFAC
                        mCONCEPTOS.Item("46D").Total = ATRFAC
                    End If
                    ' 46A is always fully exempt. When captured, the amount comes from Cap1.
                    mCONCEPTOS.Item("46A").Exento = mCONCEPTOS.Item("46A").Total
                    mCONCEPTOS.Item("46A").Gravado = 0

                    ' EX46 collects the exempt parts of 46A to 46E. It is only ever added to, so
                    ' each method must run once per calculation.
                    mCONCEPTOS.Item("EX46").Total += mCONCEPTOS.Item("46A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Books concept 46B as fully exempt, optionally overriding it with Cap1, and adds it to EX46.
    ''' </summary>
    Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Without a capture, the Total set earlier (for example by the 46A method) is
                ' kept.
                If .Item("46B").Capturado Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If
                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = 0

                .Item("EX46").Total += .Item("46B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 46B, for concept 46C.
    ''' </summary>
    Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Captured Cap1 replaces whatever 46A's method computed for this concept.
                If .Item("46C").Capturado Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If
                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = 0

                .Item("EX46").Total += .Item("46C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 46B, for concept 46D.
    ''' </summary>
    Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46D").Capturado Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If
                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = 0

                .Item("EX46").Total += .Item("46D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 46B, for concept 46E. No method here computes 46E, so without a capture it keeps its
    ''' prior Total.
    ''' </summary>
    Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46E").Capturado Then
                    .Item("46E").Total = .Item("46E").Cap1
                End If
                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = 0

                .Item("EX46").Total += .Item("46E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 47 from Cap1 when captured and books it fully taxable into PGR1.
    ''' </summary>
    Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("47").Capturado Then
                    .Item("47").Total = .Item("47").Cap1
                End If
                ' Without a capture, the existing Total is still added to PGR1.
                .Item("PGR1").Total += .Item("47").Total
                .Item("47").Exento = 0
                .Item("47").Gravado = .Item("47").Total - .Item("47").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 47 for concept 48: the captured Cap1 or the existing Total goes fully
    ''' taxable into PGR1.
    ''' </summary>
    Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("48").Capturado Then
                    .Item("48").Total = .Item("48").Cap1
                End If
                .Item("PGR1").Total += .Item("48").Total
                .Item("48").Exento = 0
                .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 49Y, fully taxable and accumulated into PGR1.
    ''' </summary>
    Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado Then
                    .Item("49Y").Total = .Item("49Y").Cap1
                End If
                .Item("PGR1").Total += .Item("49Y").Total
                .Item("49Y").Exento = 0
                .Item("49Y").Gravado = .Item("49Y").Total - .Item("49Y").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 49Z, fully taxable and accumulated into PGR1.
    ''' </summary>
    Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Z").Capturado Then
                    .Item("49Z").Total = .Item("49Z").Cap1
                End If
                .Item("PGR1").Total += .Item("49Z").Total
                .Item("49Z").Exento = 0
                .Item("49Z").Gravado = .Item("49Z").Total - .Item("49Z").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 50 from its first nonzero capture field without checking Capturado, adds it to
    ''' PGR1, and books it fully taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If Cap1 to Cap3 are all zero, the prior Total is kept and still added to PGR1.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

End Class
