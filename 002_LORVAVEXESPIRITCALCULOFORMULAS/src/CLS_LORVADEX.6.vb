' Computes payroll deduction concepts 56A through 65G for one worker and one period by writing the
' Total, and for some concepts the Saldo, of entries in the concept collection, looked up by
' concept code. Many concepts use a first-nonzero rule over the captured amounts: Cap1, else Cap2,
' else Cap3 becomes the Total. Some fall back to a value derived from other sources when not
' captured: concepts already totalled in the same collection (56, 40, DVIG, DPEND, DVAC), annual
' accumulations in mANUALES, balance records in mSALDOS, or the global parameters in gPARAMS02.
' Those source concepts must therefore be calculated before these methods run. Every method
' catches any exception, shows its own name with the message in a MessageBox and returns, leaving
' whatever totals were already written.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO

#Region "CALCULOS 50-65"

#Region "56A -AJUSTE_INFONAVIT"
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the 56A total, without checking Capturado.
    ''' When all three are zero the Total is not touched, so any earlier value stays. Example: Cap1
    ''' 0, Cap2 150, Cap3 90 gives 150.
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
            ' The error is shown and swallowed, so the caller carries on to the next concept with
            ' 56A as it stood.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "56B -SEGURO_VIVIENDA"
    ''' <summary>
    ''' Sets 56B only while concept 56 has a nonzero total in the same collection, so 56 must be
    ''' calculated first. A captured amount wins. Otherwise the amount is a share of an annual
    ''' ceiling of 13, measured against the bimonthly accumulation held for 56B in mANUALES.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim xmPERIODO As CLS_PERIODO = mPERIODO
                ' With 56 at zero, 56B is forced to 0 even if amounts were captured for it.
                If .Item("56").Total <> 0 Then
                    If .Item("56B").Capturado = True Then
                        If .Item("56B").Cap1 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap1
                        ElseIf .Item("56B").Cap2 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap2
                        ElseIf .Item("56B").Cap3 <> 0 Then
                            .Item("56B").Total = .Item("56B").Cap3
                        Else
                            ' Reached only when all three captured amounts are zero, so this
                            ' writes 0.
                            .Item("56B").Total = .Item("56B").Cap1
                        End If
                    Else
                        ' At the end of a bimester the charge is whatever is still missing to
                        ' reach 13. An accumulation of 9.75 gives 3.25 and 13 gives 0. An
                        ' accumulation above 13 gives a negative total.
                        If xmPERIODO.IsBimestreFin = True Then
                            .Item("56B").Total = 13 - mANUALES.Item("56B").AcumuladoBimestral
                        Else
                            ' Outside the bimester end, the fixed 3.25 is charged while it still
                            ' fits under 13. With 6.5 accumulated, 9.75 ≤ 13, so 3.25 is charged.
                            ' With 11 accumulated, 14.25 > 13 and the next branches decide.
                            If mANUALES.Item("56B").AcumuladoBimestral + 3.25 <= 13 Then
                                .Item("56B").Total = 3.25
                            ElseIf xmPERIODO.IsBimestreInicio Then
                                ' When the fixed share no longer fits and the period opens a
                                ' bimester, the full 13 is charged regardless of the accumulation.
                                .Item("56B").Total = 13
                            Else
                                ' Otherwise only the gap to 13 is charged: 11 accumulated gives 2.
                                .Item("56B").Total = 13 - mANUALES.Item("56B").AcumuladoBimestral
                            End If
                        End If
                    End If
                Else
                    .Item("56B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "57 - FONACOT"
    ''' <summary>
    ''' FONACOT deduction. When captured, the first nonzero of Cap1, Cap2 and Cap3 is the total; if
    ''' all are zero the previous Total stays. When not captured, the total is rebuilt from the
    ''' balance records whose concept key is "57".
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xSALDOS As CLS_SALDOS
        Dim xSALDO_FINAL As Double
        Try
            With mCONCEPTOS
                If .Item("57").Capturado = True Then
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' Starts at zero because the loop below adds with +=; without this, a second
                    ' run over the same collection would add the discounts again.
                    .Item("57").Total = 0
                    ' With no balance collection the total stays 0 and Saldo is not written.
                    If mSALDOS IsNot Nothing Then
                        For Each xSALDOS In mSALDOS
                            If xSALDOS.ClaveConcepto = "57" Then
                                ' xSALDO_FINAL is what would remain after this period's discount.
                                ' Saldo 500 with Descuento 200 leaves 300 > 0, so 200 is charged.
                                xSALDO_FINAL = xSALDOS.Saldo - xSALDOS.Descuento
                                ' A balance that the discount would exhaust is charged only what
                                ' is left. Saldo 150 with Descuento 200 charges 150, not 200.
                                .Item("57").Total += IIf(xSALDO_FINAL > 0, xSALDOS.Descuento, xSALDOS.Saldo)
                                ' The remaining balance is floored at 0. With several "57" records
                                ' the Total sums all of them, but Saldo is overwritten on each
                                ' pass and keeps the last record's remainder.
                                .Item("57").Saldo = IIf(xSALDO_FINAL > 0, xSALDO_FINAL, 0)
                            End If
                        Next
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "58 -CUOTA_SINDICAL"
    ''' <summary>
    ''' Overridable, so a derived class can replace the union dues rule.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim xmPeriodo As CLS_PERIODO = mPERIODO
                ' Only Cap1 counts for a captured 58; Cap2 and Cap3 are ignored, and a zero Cap1
                ' sets the total to 0.
                If .Item("58").Capturado = True Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' Only workers whose trimmed TipoTrabajador starts with "S" get computed dues;
                    ' Mid on an empty string returns "" and does not match. Other workers keep the
                    ' previous Total.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ' Dues are daily wage × CuotaSindicalMonto × paid days, where paid days is
                        ' DVIG + DPEND + DVAC, so those day concepts must already be totalled.
                        ' Example: wage 300, factor 0.02 and days 7 + 0 + 0 give 42.
                        .Item("58").Total = xmTRABAJADOR.SueldoDiario * gPARAMS02.CuotaSindicalMonto * (.Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "58A - CUOTA_INSCRIPCION"
    ''' <summary>
    ''' Charges a one-time inscription fee from global parameters when a worker qualifies in this
    ''' period; a captured Cap1 overrides it.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xmANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("58A").Capturado = True Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' All three groups must hold. First, the last movement is "A" in any case;
                    ' AndAlso skips ToUpper when it is Nothing. Second, the trimmed worker type is
                    ' exactly "SA" or "SB". Third, the movement date lies in the period, ends
                    ' included, or DPEND > 0. The outer And and Or do not short-circuit, so every
                    ' part is evaluated; a Nothing TipoTrabajador raises an error that the Catch
                    ' reports.
                    If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And _
                       (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                       ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or .Item("DPEND").Total > 0) Then
                        ' When the conditions fail nothing is written, so the previous 58A Total
                        ' remains.
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "59 -ALIMENTACION"
    ''' <summary>
    ''' Food concept. A captured Cap1 is used as is, and a zero Cap1 gives 0; otherwise the value is
    ''' derived from concept 40.
    ''' </summary>
    Public Function d_59_ALIMENTACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim xmPERIODO As CLS_PERIODO = mPERIODO
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Copies concept 40 and adds 0.5 only when 40 is nonzero, so 40 must be
                    ' computed first. A value of 12 gives 12.5, and 0 stays 0.
                    .Item("59").Total = .Item("40").Total
                    If .Item("40").Total <> 0 Then
                        .Item("59").Total = .Item("59").Total + 0.5
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTACION_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "60 -CUOTA POR_DEFUNCION"
    ''' <summary>
    ''' Overridable. Acts only when 60 is captured: the first nonzero of Cap1, Cap2 and Cap3, else
    ''' 0. When not captured the Total is left unchanged.
    ''' </summary>
    Public Overridable Function d_60_CUOTA_POR_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    Else
                        .Item("60").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_CUOTA_POR_DEFUNCION_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "60A -MULTA_SINDICATO"
    ''' <summary>
    ''' Same first-nonzero rule over Cap1, Cap2 and Cap3 without a Capturado check; all zeros leave
    ''' the previous Total.
    ''' </summary>
    Public Function d_60A_MULTA_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_60A_MULTA_SINDICATO_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "60B -DEDUCCION_COMP_PTU"
    ''' <summary>
    ''' First-nonzero rule over the three captured amounts; when all are zero the existing 60B total
    ''' is kept.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region "61 -PAGO CH"
    ''' <summary>
    ''' Writes concept "61" with the same first-nonzero rule as d_61_PAGO_CON_CHEQUE_, so either
    ''' method gives the same Total for the same captured amounts.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "61 -PAGO CON CH"
    ''' <summary>
    ''' Same key and rule as d_61_PAGO_X_CHEQUE_; all-zero amounts leave the existing "61" total in
    ''' place.
    ''' </summary>
    Public Function d_61_PAGO_CON_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_CON_CHEQUE_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "62 -DESCUENTO_PRESTAMO_FONDO_AHORRO"
    ''' <summary>
    ''' Reads only Cap1, without checking Capturado. Unlike the first-nonzero methods, a zero Cap1
    ''' clears the total to 0.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim xSALDOS As CLS_SALDOS
            With mCONCEPTOS
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "63 -PRESTAMO_CAJA_AHORRO"
    ''' <summary>
    ''' Savings-fund loan. A captured Cap1 is used, and a zero Cap1 gives 0. When not captured, the
    ''' total is summed from the "63" balance records with the same exhaust-the-balance rule as
    ''' FONACOT.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim xSALDOS As CLS_SALDOS
            Dim xSALDO_FINAL As Double
            Dim xCONCEPTO As CLS_CONCEPTO
            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                Else
                    ' Reset before accumulating with += so a recalculation does not add the
                    ' discounts twice.
                    .Item("63").Total = 0
                    If mSALDOS IsNot Nothing Then
                        For Each xSALDOS In mSALDOS
                            If xSALDOS.ClaveConcepto = "63" Then
                                ' Saldo 80 with Descuento 100 gives -20, so only 80 is charged and
                                ' the balance becomes 0. Saldo 300 with Descuento 100 charges 100
                                ' and leaves 200.
                                xSALDO_FINAL = xSALDOS.Saldo - xSALDOS.Descuento
                                xCONCEPTO = mCONCEPTOS.Item("63")
                                xCONCEPTO.Total += IIf(xSALDO_FINAL > 0, xSALDOS.Descuento, xSALDOS.Saldo)
                                ' With several "63" records the Total sums all of them, but Saldo
                                ' holds only the last record's remainder.
                                .Item("63").Saldo = IIf(xSALDO_FINAL > 0, xSALDO_FINAL, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "64 -CAJA_DE_AHORRO"
    ''' <summary>
    ''' Acts only when 64 is captured: Cap1, or 0 when Cap1 is zero. When it is not captured the
    ''' Total stays as it was.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("64").Capturado = True Then
                    If .Item("64").Cap1 <> 0 Then
                        .Item("64").Total = .Item("64").Cap1
                    Else
                        .Item("64").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "64A -CAJA_DE_AHORRO_DIC"
    ''' <summary>
    ''' Same rule as concept 64, applied to 64A.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado = True Then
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
#End Region

#Region "65 -HABITACION"
    ''' <summary>
    ''' Housing deduction. When captured, Cap1 is a daily amount while Cap2 and Cap3 are flat
    ''' amounts. When not captured, it is a percentage of the parameter SalarioMinimoDf per period
    ''' day.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim xmPERIODO As CLS_PERIODO = mPERIODO
                Dim xTOPE As Double
                If .Item("65").Capturado = True Then
                    If .Item("65").Cap1 <> 0 Then
                        ' Cap1 50 with DVIG 7 gives 350, so DVIG must be totalled before this
                        ' runs.
                        .Item("65").Total = .Item("65").Cap1 * .Item("DVIG").Total
                    ElseIf .Item("65").Cap2 <> 0 Then
                        .Item("65").Total = .Item("65").Cap2
                    ElseIf .Item("65").Cap3 <> 0 Then
                        .Item("65").Total = .Item("65").Cap3
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    xTOPE = gPARAMS02.SalarioMinimoDf
                    ' Charged only when the worker has a nonblank Referencia; a blank one leaves
                    ' the previous Total. A Nothing Referencia raises an error that the Catch
                    ' reports.
                    If xmTRABAJADOR.Referencia.Trim <> "" Then
                        ' 20% of the ceiling times the period days: a ceiling of 200 over 15 days
                        ' gives 600.
                        .Item("65").Total = xTOPE * 0.2 * xmPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "65A -CxC_EMPLEADOS"
    ''' <summary>
    ''' Acts only when captured: Cap1, or 0 when Cap1 is zero. When it is not captured, 65A keeps
    ''' its earlier value.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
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
#End Region

#Region "65B - GAFETES"
    ''' <summary>
    ''' First-nonzero rule over Cap1, Cap2 and Cap3 with no Capturado check; all zeros keep the
    ''' previous Total.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region "65C - DIAS_PAGADOS_EXE"
    ''' <summary>
    ''' Overridable. Cap1 counts days and is paid at the worker's daily wage: 2 days at 300 gives
    ''' 600. Cap2 and Cap3 are taken as flat amounts, and all zeros leave the Total as it was.
    ''' </summary>
    Public Overridable Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xmTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * xmTRABAJADOR.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "65D - LIBROS_INGLES"
    ''' <summary>
    ''' First nonzero of the three captured amounts becomes the 65D total; otherwise the previous
    ''' value remains.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region "65E - OTRAS_DEDUCCIONES"
    ''' <summary>
    ''' Same first-nonzero rule for 65E; all-zero captured amounts do not reset the total.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region "65F - TARJETA_SALUD"
    ''' <summary>
    ''' First-nonzero rule for 65F, with no Capturado check.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region "65G -UNIFORMES"
    ''' <summary>
    ''' First nonzero of Cap1, Cap2 and Cap3 becomes the 65G total; all zeros leave it unchanged.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#End Region

End Class
