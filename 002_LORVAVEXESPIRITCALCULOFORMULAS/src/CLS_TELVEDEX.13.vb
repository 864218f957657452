' Computes one worker's deduction concepts for a payroll period, plus the unjustified-absence day
' count. Each method reads the capture fields (Capturado, Cap1, Cap2, Cap3) of one entry in the
' concepts collection and writes that entry's Total. When nothing was captured, several methods
' fall back to values from gPARAMS02, the annual or bimestral accumulations, or the global data
' tables. The adjustment and rounding methods rewrite TOTA or CHEQ and add the removed fraction
' into DEDU, so they rely on those totals already being computed. Every method catches its own
' exceptions and shows them in a message box instead of raising them to the caller, so a failing
' step leaves later concepts unaffected.
Imports System.Windows.Forms

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Total takes the first nonzero capture field, checked in the order Cap1, Cap2, Cap3; for
    ''' example Cap1 = 0 and Cap2 = 150 gives 150. When all three are zero Total is not touched and
    ''' keeps whatever value it already had.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS ' 15-MAR-2010 SE HACE LA CONFIGURACION YA QUE SE ESTA CAPTURANDO POR CONSOLE MANUAL 46-C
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
    ''' When the concept is captured, Total comes from Cap1; otherwise the existing Total is kept.
    ''' In both cases the whole Total is then marked exempt and nothing taxable.
    ''' </summary>
    Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("57A").Capturado Then .Item("57A").Total = .Item("57A").Cap1
                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try

    End Function
    '/////////////
    ' Concepto 58
    '/////////////
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/////////////////////////////////////////////////////////////////////////////////////
        '/ concepto:se crea el concepto 58 -> CUOTA SINDICAL
        '/////////////////////////////////////////////////////////////////////////////////////
        Dim ua As Double
        Try
            With mCONCEPTOS
                Dim mPeriodoN As CLS_PERIODO = mPERIODO
                Dim mTrabajadorN As CLS_TRABAJADORc = mTRABAJADOR
                ' Total is reset to zero first, so that an uncaptured concept outside a month-end
                ' period ends at zero instead of carrying an earlier value.
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                ElseIf mPeriodoN.IsMesFin Then
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Total is never reset here, so when the concept is not captured and the condition below is
    ''' false, Total keeps its previous value.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPeriodoN As CLS_PERIODO = mPERIODO
                ' Reset before the capture check: an uncaptured concept yields zero, and a
                ' captured one takes Cap1 even when Cap1 is zero.
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPeriodoN As CLS_PERIODO = mPERIODO
                Dim mTrabajadorN As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALESN As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim anualvigente As Double
                Dim anualPagados As Double
                .Item("58C").Total = 0
                ' A captured Cap1 wins; otherwise only "S" workers in a month-end period receive
                ' the 2 percent calculation below.
                If .Item("58C").Capturado Then
                    .Item("58C").Total = .Item("58C").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                    If mPeriodoN.IsMesFin Then
                        ' The day base is this period's DVIG plus DVAC minus DAUS. Example:
                        ' SueldoDiario 300, DVIG 30, DVAC 0, DAUS 2 gives 28 days, and 300 × 28 ×
                        ' 0.02 = 168.
                        anualvigente = .Item("DVIG").Total + .Item("DVAC").Total - .Item("DAUS").Total
                        anualPagados = mANUALESN.Item("DVIG").AcumuladoMensual - mANUALESN.Item("DAUS").AcumuladoMensual
                        .Item("58C").Total = mTrabajadorN.SueldoDiario * anualvigente * 0.02

                    End If


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '/////////////////////////////////////////////////////////////////////////////////////
        '/ fecha:24.04.07
        '/ concepto:se crea el concepto 59 que siempre es negativo
        '/////////////////////////////////////////////////////////////////////////////////////
        Dim ua As Double
        Dim dias As Integer
        Dim pasocomedor As Double

        Try
            With mCONCEPTOS
                Dim mTrabajadorN As CLS_TRABAJADORc = mTRABAJADOR
                Dim mperiodoN As CLS_PERIODO = mPERIODO

                ua = gPARAMS02.UMA_Diario()
                pasocomedor = ua * 2 * 1.2 'PasoComedor
                'Comedor 
                .Item("59").Total = 0
                ' A captured Cap1 is used directly, and a captured zero gives zero; only
                ' uncaptured concepts get the day-based calculation.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' Payable days start from current, pending and DIASC days and subtract every
                    ' absence, incapacity and DFXV total. For example 15 current days minus 2
                    ' absences and 1 incapacity day gives 12. Because dias is an Integer,
                    ' fractional totals are rounded on each assignment.
                    dias = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DIASC").Total
                    dias = dias - (.Item("DIASF").Total + .Item("DIASJ").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASX").Total + .Item("DIASO").Total)
                    dias = dias - (.Item("DINCAP").Total + .Item("DFXV").Total)

                    ' The computed day count is kept in Cap2 even when no discount ends up being
                    ' charged.
                    .Item("59").Cap2 = dias
                    Dim p As String = ""
                    ' Single quotes in the worker key are doubled so that the key cannot break the
                    ' filter expression; only the first matching row is used.
                    Dim dtDATOSEXTRAS As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTrabajadorN.Clave.Trim.Replace("'", "''") & "'")
                    If dtDATOSEXTRAS.Length > 0 Then
                        ' A null uso_comedor column, like a missing row, leaves p empty.
                        p = IIf(IsDBNull(dtDATOSEXTRAS(0).Item("uso_comedor")) = False, dtDATOSEXTRAS(0).Item("uso_comedor"), "")
                    End If
                    ' The discount applies when the global DescuentoComedor flag is on and the
                    ' first letter of uso_comedor is not "N"; an empty value counts as using the
                    ' canteen. Example: Alimentos 20 and 12 days gives 240.
                    If gPARAMS02.DescuentoComedor And Not Mid(p.Trim.ToUpper, 1, 1) = "N" Then
                        .Item("59").Total = gPARAMS02.Alimentos * dias
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Only a captured concept sets Total; otherwise Total is left as it was.
                If .Item("60A").Capturado Then .Item("60A").Total = .Item("60A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)

        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorN As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Computed whether or not the concept is captured: Cap1 is multiplied by the daily
                ' salary and Cap2 is added as a flat amount. Example: SueldoDiario 250, Cap1 2,
                ' Cap2 100 gives 600.
                .Item("61").Total = mTrabajadorN.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Uses the same Cap1, Cap2, Cap3 precedence as concept 56C; all zeros leave Total
                ' unchanged.
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    '//////////////////////////////////////////////////////////////////////////////////
    '// fecha : 13 oct 2009
    '//////////////////////////////////////////////////////////////////////////////////
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured concept sets Total; the balances collection passed in is not
                ' consulted.
                If .Item("65A").Capturado Then .Item("65A").Total = .Item("65A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same formula as concept 61: Cap1 daily-salary multiples plus the flat Cap2
                ' amount, applied regardless of Capturado.
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured concept sets Total; otherwise the previous value stays.
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is copied without checking Capturado, so an empty capture overwrites Total
                ' with zero.
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim periodo As CLS_PERIODO
            Dim trabajador As CLS_TRABAJADORc
            trabajador = mTRABAJADOR
            periodo = mPERIODO

            With mCONCEPTOS
                Dim mCONCEPTOSN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mANUALESN As CLS_COLLECTION_CONCEPTOS = mANUALES
                'Solo aplicar si esta dado de alta.
                If mCONCEPTOSN.Item("56").Total <> 0 Then
                    'SE CAMBIA LA MISMA LOGICA DEL INFONAVIT 10 BIMESTRES  1-dic-2009
                    If .Item("66").Capturado Then
                        'Inicio=04/04/2008
                        If .Item("66").Cap1 <> 0 Then
                            ' The first nonzero capture field wins. When all are zero the final
                            ' Else assigns Cap1, which is zero, so a captured-but-empty concept
                            ' ends at zero.
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                        'Fin=04/04/2008
                    Else
                        ' Uncaptured, the charge is the part of the PolizaSeguroInfonavit premium
                        ' not yet accumulated in the bimester. Example: premium 30 with 10
                        ' accumulated gives 20 at bimester end and in middle periods, while a
                        ' bimester-start period charges the full 30. Once the accumulation reaches
                        ' the premium the charge is zero.
                        If mANUALESN.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If periodo.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESN.Item("66").AcumuladoBimestral
                            ElseIf periodo.IsBimestreInicio Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESN.Item("66").AcumuladoBimestral
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Items 67A, 67B, 69, 73, 85 and 86 copy Cap1 to Total without checking Capturado,
                ' so an empty capture writes zero.
                .Item("67A").Total = .Item("67A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function
    Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67B").Total = .Item("67B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ua As Double
        Try
            With mCONCEPTOS
                Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
                Dim Per As CLS_PERIODO = mPERIODO

                ' The overdraft amount comes from CLS_CONCEPTO.GetSobreGiro using the trimmed
                ' worker key, the period's current sequence and its key. It overwrites any
                ' captured Cap1 before being copied to Total.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(Trab.Clave.Trim(), Per.SecuenciaActual, Per.Clave)
                .Item("99").Total = .Item("99").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)

        End Try

    End Function

    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dAJUSTE As Integer
        Dim dCONCEPTO As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                ' Cash payments, matched case-insensitively on "EFECTIVO", adjust TOTA; every
                ' other payment type adjusts CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' Net pay plus the previous adjustment is truncated toward zero to a whole
                    ' amount. Example: TOTA 1234.67 plus AJUSTE_anterior 0.20 gives 1234.87, so
                    ' dAJUSTE is 1234, AJUS is 0.87 and TOTA becomes 1234. A negative sum such as
                    ' -5.3 truncates to -5, leaving AJUS at -0.3.
                    dAJUSTE = Convert.ToInt32(Decimal.Truncate(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - dAJUSTE
                    .Item("TOTA").Total = dAJUSTE
                    dCONCEPTO = .Item("DEDU")
                    ' The fraction taken off net pay is added to DEDU, so it is accounted for as a
                    ' deduction. If Convert.ToInt32 overflows, the exception is caught before any
                    ' total is written.
                    dCONCEPTO.Total += .Item("AJUS").Total
                Else
                    ' Same truncation as the cash branch, applied to CHEQ.
                    dAJUSTE = Convert.ToInt32(Decimal.Truncate(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - dAJUSTE
                    .Item("CHEQ").Total = dAJUSTE
                    dCONCEPTO = .Item("DEDU")
                    dCONCEPTO.Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dAJUSTE As Double
        Dim eiAJUSTE As Double
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' Math.Round uses banker's rounding by default: 1234.50 becomes 1234 but
                    ' 1235.50 becomes 1236. Non-cash payments are never rounded here.
                    eiAJUSTE = Math.Round(.Item("TOTA").Total, 0)
                    dAJUSTE = .Item("TOTA").Total - eiAJUSTE
                    ' The difference is rounded to two decimals to drop floating-point residue.
                    ' Example: 1234.67 rounds to 1235, so REDO is -0.33, which lowers DEDU by
                    ' 0.33.
                    dAJUSTE = Math.Round(dAJUSTE, 2)
                    .Item("REDO").Total = dAJUSTE
                    .Item("TOTA").Total = eiAJUSTE
                    Dim dCONCEPTO As CLS_CONCEPTO = .Item("DEDU")
                    dCONCEPTO.Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cFechaInicio As Date
        Dim cFechaCorte As Date
        Dim eiNoFaltas As Integer
        Dim trabajador As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim cQUERY As String
        Dim dtREGISTROS As DataRow()

        Try

            '//////////////////////////
            '// Cambio fecha: 17-10-2007
            '//////////////////////////
            '/**** Calcula las faltas

            trabajador = mTRABAJADOR
            With mCONCEPTOS
                PERIODO = mPERIODO
                eiNoFaltas = 0
                ' A captured Cap1 always wins. Without a capture, absences are counted only when
                ' PagoVigencia is "NO"; otherwise Total keeps its previous value.
                If .Item("DIASF").Capturado Then
                    '/***** DiasFT
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        ' Type "A" uses the period's absence cutoff dates, and any other value
                        ' uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            cFechaInicio = PERIODO.FechaCorteInicial
                            cFechaCorte = PERIODO.FechaCorteFinal
                        Else
                            cFechaInicio = PERIODO.FechaInicial
                            cFechaCorte = PERIODO.FechaFinal
                        End If


                        '/* Validar que la fecha del ultimo cambio sea tomada como la fecha
                        '/* de inicio, siempre y cuando se encuentre dentro del periodo.
                        If trabajador.FechaUltimoMov >= cFechaInicio And trabajador.FechaUltimoMov <= cFechaCorte Then
                            cFechaInicio = trabajador.FechaUltimoMov
                        End If
                        ' Matches the worker's key with quotes doubled, dates within the window
                        ' inclusive at both ends, and type 'F'. The dates are written into the
                        ' filter as dd/MM/yyyy text.
                        cQUERY = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(cFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(cFechaCorte, "dd/MM/yyyy") & "') and (tipo ='F')"

                        '/***** Buscar la fecha de corte - Validaciones
                        dtREGISTROS = gdtFALTAS.Select(cQUERY)
                        ' Each matching row counts as one absence day, so duplicate rows for the
                        ' same date are counted twice.
                        eiNoFaltas = dtREGISTROS.Length

                        '/*****Si el trabajador es Sabatino y reporta 7 faltas, sólo que dos días no trabaja, no le debera de quitar el sabado
                        If Mid(PERIODO.Categoria, 1, 1) = "S" And eiNoFaltas > 6 Then
                            eiNoFaltas = 6
                        End If
                        ' The count is stored in both Cap1 and Total, so the calculated value is
                        ' kept alongside the result.
                        .Item("DIASF").Cap1 = eiNoFaltas
                        .Item("DIASF").Total = eiNoFaltas

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

End Class
