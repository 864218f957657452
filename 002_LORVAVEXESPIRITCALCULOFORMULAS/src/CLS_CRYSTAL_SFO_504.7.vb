' Computes the payroll deduction concepts of one worker for one pay period, each method writing
' the Total of its own concept in the shared mCONCEPTOS collection. Most methods copy a captured
' amount (Capturado, Cap1 to Cap3); the rest derive the amount from worker fields, global
' parameters in gPARAMS02 and, in some cases, yearly accumulations in mANUALES used to top up
' monthly or bimonthly quotas. Several methods read Totals of other concepts ("DNOM", "DVAC",
' "DPEND", "40", "41", "56"), so those must already be computed when these run. Every method
' catches its own exceptions, shows them in a message box and returns Nothing.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.MODULOS
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SFO_504 : Implements I_FORMULARIO

#Region "Methods"

#Region "56A AJUSTE INFONAVIT NETO A INTEGRAR"
    ''' <summary>
    ''' Takes the first non-zero capture in the order Cap1, Cap2, Cap3. For example, Cap1 = 0, Cap2
    ''' = 150 and Cap3 = 200 give a Total of 150. When all three are zero, Total is not written and
    ''' keeps whatever value it already had.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
            ' The exception is swallowed after the message, so the caller's sequence of concepts
            ' carries on and this Total stays as it was when the failure happened.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "56C COMPLEMENTO INFONAVIT BIMESTRAL CAPTURA"
    ''' <summary>
    ''' Uses the same first-non-zero rule as 56A over Cap1, Cap2 and Cap3; only the concept
    ''' collection is read. With all captures at zero, Total is left unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
#End Region

#Region "58 Cuota Sindical"
    ''' <summary>
    ''' Union dues follow a fixed order. A capture wins outright. Otherwise a flat amount,
    ''' gPARAMS02.CuotaSindicalMonto, is charged to most companies, while a list of specific company
    ''' keys gets its own rule in the Else branch. Keys are compared after Trim, so padded values
    ''' still match.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The daily base is the UMA when the concept is flagged "SI", else the DF
                        ' minimum wage. Only the company "012" rule below uses it.
                        Dim UMA As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("58").Capturado Then
                            .Item("58").Total = .Item("58").Cap1
                        Else

                            ' And binds tighter than Or, so this reads as (category "S" And amount
                            ' <> 0 And company not in the listed keys) Or (company "005" And
                            ' branch <> "005"). The second part needs neither category "S" nor a
                            ' non-zero amount. For example, company "005", branch "003", category
                            ' "C" still gets the flat amount. And/Or do not short-circuit, so
                            ' every Trim call runs.
                            If mTRABAJADOR.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
                              (mTRABAJADOR.ClaveCompania.Trim() <> "001" And mTRABAJADOR.ClaveCompania.Trim() <> "002" And mTRABAJADOR.ClaveCompania.Trim() <> "003" And mTRABAJADOR.ClaveCompania.Trim() <> "004" And mTRABAJADOR.ClaveCompania.Trim() <> "006" And mTRABAJADOR.ClaveCompania.Trim() <> "012" And mTRABAJADOR.ClaveCompania.Trim() <> "005") _
                               Or (mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() <> "005") Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            Else
                                ' Only category "S" workers fall into these company rules. Each is
                                ' a separate If, not ElseIf. A worker matching none of them, or
                                ' any non-"S" worker here, gets no write, and Total keeps its
                                ' earlier value.
                                If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                                    ' Mid(…, 1, 2) tests the first two characters, so any worker
                                    ' type starting with "SM" is excluded. Example: SueldoDiario
                                    ' 400 and DNOM Total 15 days give 400 × 0.03 × 15 = 180.
                                    If mTRABAJADOR.ClaveCompania.Trim() = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                                    End If
                                    ' Same shape as company "001" but at 2%. Example: 400 × 0.02 ×
                                    ' 15 = 120.
                                    If mTRABAJADOR.ClaveCompania.Trim() = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                                    End If
                                    ' Company "003" has no worker-type exclusion and counts days
                                    ' from three concepts. Example: 300 × 0.03 × (14 + 1 + 0) =
                                    ' 135.
                                    If mTRABAJADOR.ClaveCompania.Trim() = "003" Then
                                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                                    End If
                                    ' Company "004" charges the flat amount in the period flagged
                                    ' as month start. Here the exclusion is the exact type "SMA",
                                    ' not a prefix.
                                    If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mPERIODO.IsMesInicio Then
                                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    ' At month end, company "004" is charged only if the concept's
                                    ' monthly accumulation is still zero. So a month already
                                    ' charged at its start is not charged again, as long as that
                                    ' accumulation includes the earlier charge. Both this rule and
                                    ' the month-start rule set the same value.
                                    If mTRABAJADOR.ClaveCompania.Trim() = "004" And mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And mANUALES("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    ' Company "005" branch "005" is the only "005" case that
                                    ' reaches here, because other "005" branches were caught
                                    ' above. It is charged only in the month-end period.
                                    If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" And mPERIODO.IsMesFin Then
                                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                    End If
                                    If mTRABAJADOR.ClaveCompania.Trim() = "006" Then
                                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                                    End If
                                    ' Company "012" pays half the daily base chosen at the start.
                                    ' Example: a daily base of 100 gives a Total of 50.
                                    If mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                                        .Item("58").Total = UMA / 2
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
#End Region

#Region "58A SEGURO VIDA CROC CONCESIONARIA"
    ''' <summary>
    ''' Only category "S" workers of companies "009" and "012" are handled; for everyone else Total
    ''' is not touched. A capture replaces the computed amount. Otherwise each period charges 34.5,
    ''' and the month-end period charges whatever brings the month to 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If .ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012" Then
                            If .CategoriaFactor.Trim() = "S" Then
                                If mCONCEPTOS("58A").Capturado Then
                                    mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                                Else
                                    ' Example: after one period of 34.5 the month-end charge is 69
                                    ' − 34.5 = 34.5. With nothing accumulated, it is the full 69.
                                    If mPERIODO.IsMesFin And mANUALES("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS("58A").Total = 69 - mANUALES("58A").AcumuladoMensual
                                    Else
                                        mCONCEPTOS("58A").Total = 34.5
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "58B OTROS DESCUENTOS SINDICALES CONCESIONARIA"
    ''' <summary>
    ''' Uses the same scheme as 58A for companies "009" and "012", category "S": 2.5 per period,
    ''' with the month-end period completing the month to 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If .ClaveCompania.Trim() = "009" Or .ClaveCompania.Trim() = "012" Then
                            If .CategoriaFactor.Trim() = "S" Then
                                If mCONCEPTOS("58B").Capturado Then
                                    mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                                Else
                                    ' Example: with 2.5 already accumulated, the month-end period
                                    ' charges 5 − 2.5 = 2.5. With zero accumulated, it charges 5.
                                    If mPERIODO.IsMesFin And mANUALES("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS("58B").Total = 5 - mANUALES("58B").AcumuladoMensual
                                    Else
                                        mCONCEPTOS("58B").Total = 2.5
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "59 Comedor Empleados"
    ''' <summary>
    ''' The cafeteria deduction is reset to zero first, so any case not covered below ends at zero
    ''' rather than keeping a stale value. A capture is read either as an amount in Cap1 or as a
    ''' count in Cap2 priced by gPARAMS02.Alimentos.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim UMA As Double = IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim UMA15 As Double = UMA * 2 * 1.2

                        .Item("59").Total = 0
                        If .Item("59").Capturado Then
                            If mCONCEPTOS("59").Cap1 <> 0 Then
                                mCONCEPTOS("59").Total = mCONCEPTOS("59").Cap1
                            ElseIf mCONCEPTOS("59").Cap2 <> 0 Then
                                ' Example: Cap2 = 10 and Alimentos = 25 give 250. Cap1 takes
                                ' priority whenever it is non-zero.
                                mCONCEPTOS("59").Total = mCONCEPTOS("59").Cap2 * gPARAMS02.Alimentos
                            Else
                                .Item("59").Total = 0
                            End If
                        Else
                            ' For category "C", the deduction mirrors the sum of concepts "40" and
                            ' "41". Those Totals must already be calculated for the current
                            ' period.
                            If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then 'Homologacion con "40"
                                .Item("59").Total = .Item("40").Total + .Item("41").Total
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "60A Contrato Seguro Vida"
    ''' <summary>
    ''' Life insurance is reset to zero, then taken from Cap1 if captured. Otherwise it is set to
    ''' gPARAMS02.SeguroVidaSindicato only for category "S" workers of company "005", branch "005";
    ''' everyone else stays at zero.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("60A").Total = 0
                    If .Item("60A").Capturado Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                            If mTRABAJADOR.ClaveCompania.Trim() = "005" And mTRABAJADOR.ClaveSucursal.Trim() = "005" Then
                                .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "61 Anticipo de Sueldo"
    ''' <summary>
    ''' The advance is a number of days in Cap1, paid at the daily salary, plus a fixed amount in
    ''' Cap2. Example: SueldoDiario 400, Cap1 = 2, Cap2 = 100 give 900. This runs without checking
    ''' Capturado, so with both captures at zero it writes 0 over any earlier Total.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + (.Item("61").Cap2)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "63 Préstamos Caja Ahorro"
    ''' <summary>
    ''' This is a pure capture pass-through. When nothing is captured, Total is left as it was.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "65 Otras Deducciones"
    ''' <summary>
    ''' Copies Cap1 only when captured. Otherwise no write happens.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "65A Gastos Funerales"
    ''' <summary>
    ''' A capture wins. Otherwise a fixed 5 is charged to category "S" workers of company "001"
    ''' whose type is not exactly "SMA". Total is untouched for everyone else.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("65A").Capturado Then
                        mCONCEPTOS("65A").Total = mCONCEPTOS("65A").Cap1
                    Else
                        If .CategoriaFactor.Trim() = "S" And .ClaveCompania.Trim() = "001" And .TipoTrabajador.Trim() <> "SMA" Then
                            mCONCEPTOS("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "65B Anticipo Caja Chica"
    ''' <summary>
    ''' Copies the captured Cap1; an uncaptured concept keeps its previous Total.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "65C Descuento Llamadas Telefonicas"
    ''' <summary>
    ''' Telephone charges exist only as captured amounts; Cap1 is copied when Capturado is set.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "65F Deduccion Tarjetas"
    ''' <summary>
    ''' Like the other capture-only concepts, only Cap1 is copied, and only when captured.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
#End Region

#Region "66 Descuento Poliza Seguro Vivienda"
    ''' <summary>
    ''' The housing policy is charged only when concept "56" already has a non-zero Total for this
    ''' period; otherwise it is forced to zero. So "56" must be computed before this method.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("56").Total <> 0 Then
                            If .Item("66").Capturado Then
                                ' Takes the first non-zero capture among Cap1 to Cap3. If all are
                                ' zero, the final Else writes Cap1, which is 0.
                                If .Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS("66").Total = .Item("66").Cap1
                                ElseIf .Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS("66").Total = .Item("66").Cap2
                                ElseIf .Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS("66").Total = .Item("66").Cap3
                                Else
                                    .Item("66").Total = .Item("66").Cap1
                                End If
                            Else
                                'SI LA ACUMULACION DE LA POLIZA ES MENOR AL CUENTA MAESTRA CALCULA, AL ULTIMO DEL BIMESTRE LE CUADRA
                                If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' The bimester's last period charges exactly the remainder.
                                    ' Example: policy 300 over 4 periods charges 75 per period, so
                                    ' with 225 accumulated the last period charges 300 − 225 = 75.
                                    If mPERIODO.IsBimestreFin Then
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                                    Else
                                        .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    ' Once the bimonthly accumulation reaches the policy amount,
                                    ' nothing more is charged for the rest of the bimester.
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
#End Region

#Region "67 Habitacion"
    ''' <summary>
    ''' Uses capture-only logic: Cap1 is copied when captured, otherwise Total stays unchanged.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "68 Descuento Responsabilidades"
    ''' <summary>
    ''' Copies the captured Cap1 and computes nothing else.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "68A Descuento Dentista"
    ''' <summary>
    ''' Copies Cap1 only when Capturado is set.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "69 Descuento Tienda Electrónico"
    ''' <summary>
    ''' Store purchases are taken only from the captured Cap1.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "70 Seguro Automovil"
    ''' <summary>
    ''' Copies the captured Cap1; an uncaptured concept keeps its existing Total.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "71D Descuento Calzado"
    ''' <summary>
    ''' Uses capture-only logic on Cap1.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "72 Funcionarios Empleados"
    ''' <summary>
    ''' Copies Cap1 when captured and otherwise leaves Total as it was.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "73 Renta de Equipos"
    ''' <summary>
    ''' Equipment charges come only from the captured Cap1.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "74 Uniformes"
    ''' <summary>
    ''' Copies the captured Cap1 for uniforms.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "75 Descuentos Comedor"
    ''' <summary>
    ''' Copies the captured Cap1 only. Unlike concept "59", this Total is not reset to zero first.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region
End Class
