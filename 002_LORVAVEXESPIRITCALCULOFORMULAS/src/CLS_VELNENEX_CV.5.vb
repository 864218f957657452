' Computes payroll deduction amounts for a run of concept keys, "56" through "65B", by writing the
' Total (and for loan balances the Saldo) of the matching concept in the concepts collection
' passed in. A value captured by hand in Cap1, Cap2 or Cap3 usually takes priority over the
' computed formula. Several methods read totals that other formulas must already have set, such as
' "DVAC", "DPXP", "DPEND", "DVIG", "PERC" and "45". d_56B also reads the Total of "56", so
' d_56_CREDITO_INFONAVIT_ must run before it. Shared global tables and gPARAMS02 supply rates and
' amounts, and any exception is shown in a message box, leaving totals as they stood when it was
' thrown.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the Total of concept "56". A captured value takes Cap1 directly. Otherwise, when
    ''' Tipo_mov_infonavit is 1 the total is 0, and any other value picks a formula by TipoCredito:
    ''' 1 or 4 is a percentage of integrated salary, 2 is a monthly amount prorated by calendar
    ''' days, and 3 is a multiple of a factor or base wage. A TipoCredito outside 1 to 4 leaves the
    ''' Total unchanged. The function has no Return, so it returns Nothing.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                         'Implements I_FORMULARIO.d_56_CREDITO_INFONAVIT_
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR,
                conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                periodo As CLS_PERIODO = mPERIODO
            ' ===================== variables para descuento infonavit
            Dim cDiasTrabAux As Double, cSal_integrado As Double, cRangoCalculado As Double
            Dim rsx As DataRow(), ValorInfonavit As Double = 0.0, cLower_limit As Double
            Dim Dias_Bim As Integer = 0, diasBimestre As Integer
            ' ===================== dias faltas incapacidades
            Dim DiasFaltas As Integer = 0, DiasIncapacidades As Integer = 0,
                filtro As String, rowsx As DataRow(), cFechaBaja As Boolean = False, NumDiasMes As Double

            With periodo
                Dias_Bim = .Dias
                Dias_Bim = 15
                ' Counts the days in the calendar month that holds the period's start date, which
                ' is the divisor for TipoCredito 2.
                NumDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            End With

            With trabajador
                ' Vacation and DPXP days are subtracted here, but every formula below adds DVAC
                ' and DPXP back, so the effective day base is DiasTrabajados plus DPEND. For
                ' example, 15 worked days with DVAC 3, DPXP 0 and DPEND 0 give 12 here and 12 + 0
                ' + 3 + 0 = 15 in the formula.
                cDiasTrabAux = .DiasTrabajados - (conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)

                If conceptos.Item("56").Capturado Then
                    conceptos.Item("56").Total = conceptos.Item("56").Cap1
                Else
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        filtro = "(cve146='" & .Clave & "') and (fha194>='" & Format(periodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(periodo.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        rowsx = gdtFALTAS.Select(filtro)
                        DiasFaltas = rowsx.Length

                        filtro = "(CLAVE_TRABAJADOR = '" & .Clave & "') and (fecha>='" & Format(periodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(periodo.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        rowsx = gdtINCAPACIDADES.Select(filtro)
                        DiasIncapacidades = rowsx.Length
                        If ((If(.UltimoMovimiento = "A", True, False) Or If(.UltimoMovimiento = "R", True, False)) And (If(DateTime.Compare(.FechaUltimoMov, periodo.FechaInicial) >= 0 And DateTime.Compare(.FechaUltimoMov, periodo.FechaFinal) <= 0, True, False))) Then cFechaBaja = True

                        With mTRABAJADOR
                            ' Percentage credits: a grant dated on or before 30 Jan 1998 takes its
                            ' rate from the salary-range table, and any later grant uses
                            ' ValorCredito as the percentage itself.
                            If .TipoCredito = 1 Or .TipoCredito = 4 Then
                                'INFONAVIT PORCENTAJE
                                If CDate(.FechaOtorgamiento) <= New Date(1998, 1, 30) Then  'INFONAVIT PORCENTAJE VIEJO
                                    Dim cSalMin As Double, cSalInfonavit As Double
                                    ' The base wage is the daily UMA when the concept's AplicaUma
                                    ' is "SI"; any other value uses the DF minimum wage.
                                    cSalMin = IIf(conceptos.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    ' The range is integrated salary divided by the base wage, and
                                    ' the row with Rango_inferior below it and Rango_superior at
                                    ' or above it supplies the rate. For example, salary 300 over
                                    ' base 100 gives 3.0, which a 2.5 to 3.5 row would match. If
                                    ' no row matches, ValorInfonavit stays 0 and the total becomes
                                    ' 0.
                                    cSalInfonavit = .SueldoIntegrado

                                    'Rango CALCULADO INFONAVIT
                                    cRangoCalculado = cSalInfonavit / cSalMin
                                    'Obteniendo Rango Inferior
                                    rsx = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & cRangoCalculado & " AND Rango_superior >= " & cRangoCalculado)
                                    'Porcentaje infonavit
                                    If rsx.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 reads the table column of
                                        ' that name. Any other value is used as the percentage
                                        ' directly.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            ValorInfonavit = rsx(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            ValorInfonavit = rsx(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            ValorInfonavit = rsx(0)("30%")
                                        Else
                                            ValorInfonavit = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                    'FORMULA PRINCIPAL F4
                                    conceptos.Item("56").Total = ValorInfonavit * (.SueldoIntegrado * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)) / 100
                                Else
                                    'FORMULA PRINCIPAL F4 -- PORCENTAJE NUEVO
                                    conceptos.Item("56").Total = (.ValorCredito * (.SueldoIntegrado * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total))) / 100

                                End If

                            ' ValorCredito is a monthly amount paid per calendar day. For example,
                            ' 3000 in a 30-day month over a 15-day base gives 3000 / 30 * 15 =
                            ' 1500.
                            ElseIf .TipoCredito = 2 Then
                                conceptos.Item("56").Total = (.ValorCredito / NumDiasMes) * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)

                            ' Multiplication and division share one precedence and evaluate left
                            ' to right. With factor 80, ValorCredito 1.5, Dias_Bim 60 and 15 days,
                            ' the total is 80 * 1.5 * 2 / 60 * 15 = 60.
                            ElseIf .TipoCredito = 3 Then
                                'COFINAPO SUBSIDIO CASO ESPECIAL
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    Dim mFactor As Double = gPARAMS02.FactorSubcidio
                                    conceptos.Item("56").Total = mFactor * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)
                                Else
                                    ' With no positive FactorSubcidio, the daily UMA or minimum
                                    ' wage (chosen by AplicaUma) takes the factor's place in the
                                    ' same formula.
                                    Dim cValMedFalInc As Double = IIf(conceptos.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    diasBimestre = DiasBimestre_(mPERIODO.FechaInicial)
                                    conceptos.Item("56").Total = cValMedFalInc * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (cDiasTrabAux + conceptos.Item("DPEND").Total + conceptos.Item("DVAC").Total + conceptos.Item("DPXP").Total)
                                End If
                            End If
                        End With
                    Else
                        ' A Tipo_mov_infonavit of 1 forces the deduction to zero without
                        ' consulting the credit type.
                        conceptos.Item("56").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            ' The Total keeps whatever was assigned before the failure, which may be a value from
            ' an earlier calculation.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the Total of "56A" without checking
    ''' Capturado. When all three are zero, the Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                         'Implements I_FORMULARIO.d_56A_AJUSTE_INFONAVIT_

        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If conceptos.Item("56A").Cap1 <> 0 Then
                conceptos.Item("56A").Total = conceptos.Item("56A").Cap1
            ElseIf conceptos.Item("56A").Cap2 <> 0 Then
                conceptos.Item("56A").Total = conceptos.Item("56A").Cap2
            ElseIf conceptos.Item("56A").Cap3 <> 0 Then
                conceptos.Item("56A").Total = conceptos.Item("56A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the housing-insurance concept "56B" only for workers whose "56" Total is non-zero, so
    ''' the credit formula must run first. Otherwise this total is zero.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
                                         'Implements I_FORMULARIO.d_56B_SEGURO_VIVIENDA_
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR,
                periodo As CLS_PERIODO = mPERIODO,
                conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                anuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            If conceptos.Item("56").Total <> 0 Then

                ' A captured value uses the first non-zero of Cap1, Cap2 and Cap3.
                If conceptos.Item("56B").Capturado Then
                    If conceptos.Item("56B").Cap1 <> 0 Then
                        conceptos.Item("56B").Total = conceptos.Item("56B").Cap1
                    ElseIf conceptos.Item("56B").Cap2 <> 0 Then
                        conceptos.Item("56B").Total = conceptos.Item("56B").Cap2
                    ElseIf conceptos.Item("56B").Cap3 <> 0 Then
                        conceptos.Item("56B").Total = conceptos.Item("56B").Cap3
                    Else
                        ' Reached only when all three captures are zero, so this sets the Total to
                        ' zero.
                        conceptos.Item("56B").Total = conceptos.Item("56B").Cap1
                    End If
                Else
                    ' The full policy amount is charged at the start of a bimester, or when
                    ' nothing has accumulated for "56B" in the bimester. Otherwise only the
                    ' remainder is charged: policy 15 with 5 accumulated gives 10, and with 15
                    ' accumulated gives 0. An accumulated amount above the policy gives a negative
                    ' total.
                    If periodo.IsBimestreInicio Then
                        conceptos.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        If mANUALES.Item("56B").AcumuladoBimestral = 0 Then
                            conceptos.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            conceptos.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("56B").AcumuladoBimestral
                        End If
                    End If

                End If

            Else
                conceptos.Item("56B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the Total of concept "57". A captured value uses the first non-zero of Cap1, Cap2 and
    ''' Cap3, and leaves the Total unchanged if all are zero. Otherwise the Total is rebuilt from
    ''' the balance records whose ClaveConcepto is "57".
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
                                           'Implements I_FORMULARIO.d_57_FONACOT_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim monto As Double
            Dim saldo As CLS_SALDOS

            If conceptos.Item("57").Capturado Then
                If conceptos.Item("57").Cap1 <> 0 Then
                    conceptos.Item("57").Total = conceptos.Item("57").Cap1
                ElseIf conceptos.Item("57").Cap2 <> 0 Then
                    conceptos.Item("57").Total = conceptos.Item("57").Cap2
                ElseIf conceptos.Item("57").Cap3 <> 0 Then
                    conceptos.Item("57").Total = conceptos.Item("57").Cap3
                End If
            Else
                ' Resets before the loop so that each matching balance adds to a fresh Total. With
                ' no balance collection the deduction stays 0.
                conceptos.Item("57").Total = 0

                If mSALDOS Is Nothing = False Then
                    For Each saldo In mSALDOS
                        If saldo.ClaveConcepto = "57" Then
                            ' Charges the scheduled Descuento while it is smaller than the
                            ' balance, and otherwise charges the remaining balance and closes it.
                            ' Saldo 500 with Descuento 200 adds 200 and leaves 300. Saldo 150 adds
                            ' 150 and leaves 0. Saldo 200 with Descuento 200 gives a monto of 0,
                            ' so it adds the 200 balance. With several "57" records the Total sums
                            ' them all, but Saldo keeps only the last record's remainder.
                            monto = saldo.Saldo - saldo.Descuento
                            conceptos.Item("57").Total += IIf(monto > 0, saldo.Descuento, saldo.Saldo)
                            conceptos.Item("57").Saldo = IIf(monto > 0, monto, 0)

                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets union dues "58". A captured value uses Cap1, or 0 when Cap1 is zero. Otherwise SA or SB
    ''' workers get CuotaSindicalMonto and other types keep their current Total. Dues are then
    ''' cancelled when PERC minus "45" is zero, so both of those totals must be computed first.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_58_CUOTA_SINDICAL_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If conceptos.Item("58").Capturado Then
                If conceptos.Item("58").Cap1 <> 0 Then
                    conceptos.Item("58").Total = conceptos.Item("58").Cap1
                Else
                    conceptos.Item("58").Total = 0
                End If
            Else
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    conceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

                If conceptos.Item("PERC").Total - conceptos.Item("45").Total = 0 Then
                    'No genera cuota sindical
                    conceptos.Item("58").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the union registration fee "58A" only when the last movement is "A" (compared
    ''' upper-cased), the worker type is SA or SB, and either the movement date lies inside the
    ''' period or DPEND is positive. In VB, And binds tighter than Or, so the two date comparisons
    ''' form one condition before the Or with DPEND. When the condition fails, the Total is left
    ''' unchanged.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_58A_CUOTA_INSCRIP_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                anuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' A captured value uses Cap1, or 0 when Cap1 is zero.
            If conceptos.Item("58A").Capturado Then
                If conceptos.Item("58A").Cap1 <> 0 Then
                    conceptos.Item("58A").Total = conceptos.Item("58A").Cap1
                Else
                    conceptos.Item("58A").Total = 0
                End If
            Else
                If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial) >= 0 And DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) <= 0 Or conceptos.Item("DPEND").Total > 0) Then

                    conceptos.Item("58A").Total = gPARAMS02.InscripcionSindical
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the food deduction "59" from the daily UMA or minimum wage. It applies only when the
    ''' worker's daily salary exceeds a threshold and the DescuentoComedor parameter is on. If
    ''' either condition fails, the Total is left unchanged.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_59_ALIMENTOS_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                trabajador As CLS_TRABAJADORc = mTRABAJADOR,
                periodo As CLS_PERIODO = mPERIODO

            Dim DiasComp As Double, cDiasTrabAux As Double

            Dim CantidadFaltas As Double, cMontoDiario As Double, DifSueldos As Double,
                DsmCantidad As Double

            ' The day base depends on whether concept "50" was captured: DiasTrabajados minus DVAC
            ' when it was, otherwise the DVIG total.
            If conceptos.Item("50").Capturado Then
                cDiasTrabAux = trabajador.DiasTrabajados - conceptos.Item("DVAC").Total
            Else
                cDiasTrabAux = conceptos.Item("DVIG").Total
            End If

            CantidadFaltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(trabajador.Clave, periodo.FechaCorteInicial, periodo.FechaCorteFinal)
            DsmCantidad = CantidadFaltas * 0.1666

            cMontoDiario = CDbl(IIf(conceptos.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' The threshold is base * 0.2 / 8.33 * 100. For a base of 100, that is 20 / 8.33 *
            ' 100, about 240.10.
            DifSueldos = cMontoDiario * 0.2 / 8.33 * 100

            ' A captured value uses Cap1, or 0 when Cap1 is zero.
            If conceptos.Item("59").Capturado Then
                If conceptos.Item("59").Cap1 <> 0 Then
                    conceptos.Item("59").Total = conceptos.Item("59").Cap1
                Else
                    conceptos.Item("59").Total = 0
                End If
            Else
                If trabajador.SueldoDiario > DifSueldos Then
                    If gPARAMS02.DescuentoComedor Then
                        ' The deduction is 20% of the base wage per day over the day base plus
                        ' DPEND. A base of 100 over 15 days gives 100 * 0.2 * 15 = 300.
                        DiasComp = (cDiasTrabAux) + conceptos.Item("DPEND").Total
                        conceptos.Item("59").Total = cMontoDiario * 0.2 * DiasComp
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets union life insurance "60". A captured value uses the first non-zero capture, or leaves
    ''' the Total unchanged if all are zero. Otherwise SA or SB workers get SeguroVidaSindicato and
    ''' everyone else gets 0. The charge is cancelled when PERC minus "45" is zero, so those totals
    ''' must already be set.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_60_SEG_VIDA_CROC_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                trabajador As CLS_TRABAJADORc = mTRABAJADOR

            If conceptos.Item("60").Capturado Then
                If conceptos.Item("60").Cap1 <> 0 Then
                    conceptos.Item("60").Total = conceptos.Item("60").Cap1
                ElseIf conceptos.Item("60").Cap2 <> 0 Then
                    conceptos.Item("60").Total = conceptos.Item("60").Cap2
                ElseIf conceptos.Item("60").Cap3 <> 0 Then
                    conceptos.Item("60").Total = conceptos.Item("60").Cap3
                End If
            Else
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    conceptos.Item("60").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    conceptos.Item("60").Total = 0
                End If
                If conceptos.Item("PERC").Total - conceptos.Item("45").Total = 0 Then
                    'No se genera seguro de vida al sindicato
                    conceptos.Item("60").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the Total of "60A" regardless of
    ''' Capturado. If all are zero, the Total is left unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_60A_SEG_VIDA_CONFI_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If conceptos.Item("60A").Cap1 <> 0 Then
                conceptos.Item("60A").Total = conceptos.Item("60A").Cap1
            ElseIf conceptos.Item("60A").Cap2 <> 0 Then
                conceptos.Item("60A").Total = conceptos.Item("60A").Cap2
            ElseIf conceptos.Item("60A").Cap3 <> 0 Then
                conceptos.Item("60A").Total = conceptos.Item("60A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-non-zero capture rule as "60A", applied to "60B". No value is computed when
    ''' nothing is captured.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_60B_DEDUCCION_COMP_PTU_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If conceptos.Item("60B").Cap1 <> 0 Then
                conceptos.Item("60B").Total = conceptos.Item("60B").Cap1
            ElseIf conceptos.Item("60B").Cap2 <> 0 Then
                conceptos.Item("60B").Total = conceptos.Item("60B").Cap2
            ElseIf conceptos.Item("60B").Cap3 <> 0 Then
                conceptos.Item("60B").Total = conceptos.Item("60B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule, applied to "61". If all three captures are zero, the
    ''' existing Total stays.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_61_PAGO_X_CHEQUE_
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR,
                conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If conceptos.Item("61").Cap1 <> 0 Then
                conceptos.Item("61").Total = conceptos.Item("61").Cap1
            ElseIf conceptos.Item("61").Cap2 <> 0 Then
                conceptos.Item("61").Total = conceptos.Item("61").Cap2
            ElseIf conceptos.Item("61").Cap3 <> 0 Then
                conceptos.Item("61").Total = conceptos.Item("61").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total of "62" is Cap1, or 0 when Cap1 is zero. Neither Capturado nor the balance
    ''' collection is read.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
                                           'Implements I_FORMULARIO.d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_
        Try
            Dim monto As Double

            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets loan deduction "63". A captured value uses Cap1, or 0 when Cap1 is zero. Otherwise the
    ''' Total is summed from "63" balance records with the same rule as d_57_FONACOT_: the scheduled
    ''' Descuento while it is below the balance, else the remaining balance, with Saldo set to what
    ''' is left.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
                                           'Implements I_FORMULARIO.d_63_PRESTAMO_CAJA_AHORRO_
        Try
            Dim saldo As CLS_SALDOS,
                monto As Double

            If mCONCEPTOS.Item("63").Capturado Then
                If mCONCEPTOS.Item("63").Cap1 <> 0 Then
                    mCONCEPTOS.Item("63").Total = mCONCEPTOS.Item("63").Cap1
                Else
                    mCONCEPTOS.Item("63").Total = 0
                End If
            Else
                ' Reset so the loop sums from zero. With no balance collection the deduction
                ' remains 0.
                mCONCEPTOS.Item("63").Total = 0

                If mSALDOS Is Nothing = False Then
                    For Each saldo In mSALDOS
                        If saldo.ClaveConcepto = "63" Then
                            ' Saldo 80 with Descuento 100 gives a monto of -20, so the Total takes
                            ' the 80 balance and Saldo becomes 0.
                            monto = saldo.Saldo - saldo.Descuento

                            mCONCEPTOS.Item("63").Total += IIf(monto > 0, saldo.Descuento, saldo.Saldo)
                            mCONCEPTOS.Item("63").Saldo = IIf(monto > 0, monto, 0)

                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "64" only when it is captured: Cap1, or 0 when Cap1 is zero. An uncaptured concept
    ''' keeps its current Total, and the balance and annual collections are not read.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_64_CAJA_DE_AHORRO_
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
    ''' Same captured-only rule for "64A": Cap1, or 0 when Cap1 is zero. An uncaptured concept is
    ''' left untouched.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
                                           'Implements I_FORMULARIO.d_64A_CAJA_DE_AHORRO_DIC_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If conceptos.Item("64A").Capturado Then
                If conceptos.Item("64A").Cap1 <> 0 Then
                    conceptos.Item("64A").Total = conceptos.Item("64A").Cap1
                Else
                    conceptos.Item("64A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the housing deduction "65". When captured, Cap1 is a daily rate multiplied by the DVIG
    ''' total, while Cap2 or Cap3 is taken as a fixed amount, and 0 is used when all are zero. When
    ''' not captured, the charge applies only to workers with a non-blank Referencia.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_65_HABITACION_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                trabajador As CLS_TRABAJADORc = mTRABAJADOR,
                periodo As CLS_PERIODO = mPERIODO


            If conceptos.Item("65").Capturado Then
                If conceptos.Item("65").Cap1 <> 0 Then
                    conceptos.Item("65").Total = conceptos.Item("65").Cap1 * conceptos.Item("DVIG").Total
                ElseIf conceptos.Item("65").Cap2 <> 0 Then
                    conceptos.Item("65").Total = conceptos.Item("65").Cap2
                ElseIf conceptos.Item("65").Cap3 <> 0 Then
                    conceptos.Item("65").Total = conceptos.Item("65").Cap3
                Else
                    conceptos.Item("65").Total = 0
                End If
            Else
                'Por empleado
                Dim cValMedAlimen As Double = IIf(conceptos.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The charge is 20% of the daily UMA or minimum wage per period day. A base of 100
                ' over a 15-day period gives 100 * 0.2 * 15 = 300. A blank Referencia leaves the
                ' Total unchanged.
                If trabajador.Referencia.Trim <> "" Then
                    conceptos.Item("65").Total = cValMedAlimen * 0.2 * periodo.Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "65A" only when captured: Cap1, or 0 when Cap1 is zero. The balance collection is not
    ''' read, and an uncaptured concept keeps its Total.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
                                           'Implements I_FORMULARIO.d_65A_CxC_EMPLEADOS_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If conceptos.Item("65A").Capturado Then
                If conceptos.Item("65A").Cap1 <> 0 Then
                    conceptos.Item("65A").Total = conceptos.Item("65A").Cap1
                Else
                    conceptos.Item("65A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the Total of "65B" without checking
    ''' Capturado. If all are zero, the Total stays as it was.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
                                           'Implements I_FORMULARIO.d_65B_GAFETES_
        Try
            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If conceptos.Item("65B").Cap1 <> 0 Then
                conceptos.Item("65B").Total = conceptos.Item("65B").Cap1
            ElseIf conceptos.Item("65B").Cap2 <> 0 Then
                conceptos.Item("65B").Total = conceptos.Item("65B").Cap2
            ElseIf conceptos.Item("65B").Cap3 <> 0 Then
                conceptos.Item("65B").Total = conceptos.Item("65B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

End Class
