' Computes payroll concept totals for one worker in one period: deductions, the cash rounding and
' carry-over adjustment of the net amount, and counts of unjustified-absence, paternity-leave and
' disability days. Each method receives the worker, the period and the concept collection, and
' works only by writing Total, and sometimes Cap1 or Cap3, on items looked up by concept key; none
' returns a value. Most give priority to captured values (Capturado with Cap1, Cap2, Cap3) and
' otherwise derive the amount from the gPARAMS02 settings and the DataTables in MOD_TABLAS.
' Several read totals that other calculations must fill first, such as PERC, DVIG, DAUS, 56, TOTA,
' CHEQ and DEDU, so call order matters. Any exception is shown in a message box and leaves the
' items as they were at that point.
Imports System.Windows.Forms

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO


#Region "TRATAMIENTO DE CONCEPTOS POR LA RUTINA CODIFICADA"
    ''' <summary>
    ''' Sets the total of concept 59. A captured Cap1 is used as a fixed amount; otherwise a
    ''' captured Cap2 is multiplied by gPARAMS02.Alimentos. Without capture, the charge is a day
    ''' count times Alimentos, where the days are DVIG + DPEND + SEPD − DAUS, floored at zero, minus
    ''' rest days for the period category. Example: DVIG 15, DAUS 2 gives 13; in a Q period with no
    ''' extra days 13 − 2 = 11, so Total = 11 × Alimentos.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Dim Oemp As CLS_TRABAJADORc
        Dim OPeriodo As CLS_PERIODO
        Try
            Dim Descuento As Double
            Dim Usar As String
            Dim Dias_del_Mes As Integer
            Dim OtrosPagosADD As Integer
            Dim SueldoMinimo As Double
            Dim Tope065SM As Double
            Dim dr() As System.Data.DataRow

            Oconc = mCONCEPTOS
            Oemp = mTRABAJADOR
            OPeriodo = mPERIODO
            SueldoMinimo = gPARAMS02.SalarioMinimoDf
            Tope065SM = SueldoMinimo * 2 * 1.2
            '*******************************************************
            '*** Comedor Para Empleados
            '*******************************************************
            Oconc.Item("59").Total = 0
            ' The total is reset to zero just above, so an item that is captured with both Cap1
            ' and Cap2 at zero ends at zero rather than keeping an earlier value.
            If Oconc.Item("59").Capturado Then
                If Oconc.Item("59").Cap1 <> 0 Then
                    Oconc.Item("59").Total = Oconc.Item("59").Cap1
                ElseIf Oconc.Item("59").Cap2 <> 0 Then
                    Oconc.Item("59").Total = Oconc.Item("59").Cap2 * gPARAMS02.Alimentos
                Else
                    Oconc.Item("59").Total = 0
                End If
            Else
                Usar = ""
                ' The month length comes from the period's start date, not its end date, so a
                ' period that crosses into February is judged by its first month.
                Dias_del_Mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                OtrosPagosADD = 0
                ' Only February has 28 or 29 days, so the extra subtraction applies only to a
                ' month-end Q period of a worker whose type starts with "C" when PagoConfianza is
                ' on. A 28-day month adds 2, making the Q deduction 4 days; a 29-day month adds 1,
                ' making it 3.
                If Dias_del_Mes = 28 And Mid(OPeriodo.Categoria, 1, 1) = "Q" And OPeriodo.IsMesFin And Mid(Oemp.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    OtrosPagosADD = 2
                End If
                If Dias_del_Mes = 29 And Mid(OPeriodo.Categoria, 1, 1) = "Q" And OPeriodo.IsMesFin And Mid(Oemp.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    OtrosPagosADD = 1
                End If

                ' Single quotes in the worker key are doubled so the key stays a valid literal
                ' inside the DataTable.Select filter; if several rows match, only the first is
                ' read.
                dr = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Oemp.Clave.Trim.Replace("'", "''") & "'")
                If dr.Length > 0 Then
                    ' A missing row or a null uso_comedor leaves Usar empty, and an empty value
                    ' does not start with "N", so such workers still get the discount.
                    Usar = IIf(IsDBNull(dr(0).Item("uso_comedor")) = False, dr(0).Item("uso_comedor"), "")
                End If
                ' The discount also requires the PERC total to be positive, so a worker with no
                ' PERC total keeps a zero total for concept 59.
                If gPARAMS02.DescuentoComedor And Oconc.Item("PERC").Total > 0 And Mid(Usar.Trim.ToUpper, 1, 1) <> "N" Then
                    Descuento = Oconc.Item("DVIG").Total + Oconc.Item("DPEND").Total + Oconc.Item("SEPD").Total
                    Descuento = Descuento - Oconc.Item("DAUS").Total
                    ' The floor at zero comes before the rest-day subtraction, so the count can
                    ' still go negative; the check on the total below turns that into a zero
                    ' charge, while Cap3 keeps the negative count.
                    Descuento = IIf(Descuento < 0, 0, Descuento)
                    If Mid(OPeriodo.Categoria, 1, 1) = "S" Then
                        Descuento = Descuento - 1
                    End If
                    If Mid(OPeriodo.Categoria, 1, 1) = "Q" Then
                        Descuento = Descuento - (2 + OtrosPagosADD)
                    End If
                    Oconc.Item("59").Cap3 = Descuento
                    Oconc.Item("59").Total = IIf(Descuento > 0, (gPARAMS02.Alimentos * Descuento), 0)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60A is reset to zero and then takes only a captured Cap1; an uncaptured item always
    ''' ends at zero.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Dim Oemp As CLS_TRABAJADORc
        Dim OPeriodo As CLS_PERIODO
        Try
            Oconc = mCONCEPTOS
            Oconc.Item("60A").Total = 0
            If Oconc.Item("60A").Capturado Then
                If Oconc.Item("60A").Cap1 <> 0 Then
                    Oconc.Item("60A").Total = Oconc.Item("60A").Cap1
                Else
                    Oconc.Item("60A").Total = 0
                End If
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Computed without checking Capturado: Cap1 is a number of days priced at the daily wage and
    ''' Cap2 a fixed amount added on. Example: SueldoDiario 300, Cap1 2, Cap2 50 gives 650.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Dim Oemp As CLS_TRABAJADORc

            Oemp = mTRABAJADOR
            Oconc = mCONCEPTOS

            Oconc.Item("61").Total = (Oemp.SueldoDiario * Oconc.Item("61").Cap1) + Oconc.Item("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 regardless of Capturado; when all three are
    ''' zero the total is not touched and keeps whatever value it already had.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS

        Try
            Oconc = mCONCEPTOS
            If Oconc.Item("65").Cap1 <> 0 Then
                Oconc.Item("65").Total = Oconc.Item("65").Cap1
            ElseIf Oconc.Item("65").Cap2 <> 0 Then
                Oconc.Item("65").Total = Oconc.Item("65").Cap2
            ElseIf Oconc.Item("65").Cap3 <> 0 Then
                Oconc.Item("65").Total = Oconc.Item("65").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured item takes Cap1, or zero when Cap1 is zero; an uncaptured item keeps its existing
    ''' total.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        '65A
        Try
            Oconc = mCONCEPTOS
            If Oconc.Item("65A").Capturado Then
                If Oconc.Item("65A").Cap1 <> 0 Then
                    Oconc.Item("65A").Total = Oconc.Item("65A").Cap1
                Else
                    Oconc.Item("65A").Total = 0
                End If
            Else
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 days at the daily wage plus the fixed amount in Cap2, computed on every call. Example:
    ''' Cap1 1.5, SueldoDiario 200, Cap2 20 gives 320.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Oconc = mCONCEPTOS
            Oconc.Item("65B").Total = Oconc.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + Oconc.Item("65B").Cap2
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into the total on every call, whether or not the item is captured.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Oconc = mCONCEPTOS
            Oconc.Item("65C").Total = Oconc.Item("65C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as 65C: the total is always Cap1.
    ''' </summary>
    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Oconc = mCONCEPTOS
            Oconc.Item("65E").Total = Oconc.Item("65E").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66 is charged only when concept 56 already has a nonzero total, so 56 must be
    ''' calculated first. A captured item takes its first nonzero Cap, or zero. Otherwise the amount
    ''' tops up the annual item's AcumuladoBimestral to gPARAMS02.PolizaSeguroInfonavit. Example:
    ''' policy 15 with 10 accumulated gives 5; with 15 or more accumulated it gives 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Dim Oanu As CLS_COLLECTION_CONCEPTOS
        Dim Oemp As CLS_TRABAJADORc
        Dim Operiodo As CLS_PERIODO
        Dim Diferencia As Double

        Try

            Oemp = mTRABAJADOR
            Operiodo = mPERIODO

            Oconc = mCONCEPTOS
            Oanu = mANUALES
            If Oconc.Item("56").Total <> 0 Then
                ' Every captured branch exits, so the policy calculation below runs only for
                ' uncaptured items.
                If Oconc.Item("66").Capturado Then
                    If Oconc.Item("66").Cap1 <> 0 Then
                        Oconc.Item("66").Total = Oconc.Item("66").Cap1
                        Exit Function
                    ElseIf Oconc.Item("66").Cap2 <> 0 Then
                        Oconc.Item("66").Total = Oconc.Item("66").Cap2
                        Exit Function
                    ElseIf Oconc.Item("66").Cap3 <> 0 Then
                        Oconc.Item("66").Total = Oconc.Item("66").Cap3
                        Exit Function
                    Else
                        Oconc.Item("66").Total = Oconc.Item("66").Cap1
                        Exit Function
                    End If
                End If
                ' At a bimester start the full policy amount is charged, whatever amount is
                ' accumulated; at the bimester end and in between periods, only the missing
                ' difference is charged.
                If Oanu.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    If Operiodo.IsBimestreFin Then
                        Oconc.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - Oanu.Item("66").AcumuladoBimestral
                        Exit Function
                    ElseIf Operiodo.IsBimestreInicio Then
                        Oconc.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Exit Function
                    Else
                        Oconc.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - Oanu.Item("66").AcumuladoBimestral
                        Exit Function
                    End If
                Else
                    Oconc.Item("66").Total = 0
                    Exit Function
                End If

            Else
                Oconc.Item("66").Total = 0
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured items take Cap1; uncaptured ones keep their existing total.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Oconc = mCONCEPTOS
            If Oconc.Item("69").Capturado Then
                Oconc.Item("69").Total = Oconc.Item("69").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as concept 69: Cap1 when captured, otherwise unchanged.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Oconc = mCONCEPTOS
            If Oconc.Item("73").Capturado Then
                Oconc.Item("73").Total = Oconc.Item("73").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a number of hours priced at one eighth of the daily wage; a nonzero Cap2 is a fixed
    ''' amount that overrides it. Example: SueldoDiario 400, Cap1 3 gives 150; with Cap2 80 as well,
    ''' the total is 80.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Oconc = mCONCEPTOS
            Dim Oemp As CLS_TRABAJADORc

            Oemp = mTRABAJADOR

            Oconc.Item("77").Total = 0
            If Oconc.Item("77").Capturado Then
                If Oconc.Item("77").Cap1 <> 0 Then
                    Oconc.Item("77").Total = Oemp.SueldoDiario / 8 * Oconc.Item("77").Cap1
                End If
                If Oconc.Item("77").Cap2 <> 0 Then
                    Oconc.Item("77").Total = Oconc.Item("77").Cap2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured items take Cap1; uncaptured ones keep their existing total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Oconc = mCONCEPTOS
            If Oconc.Item("85").Capturado Then
                Oconc.Item("85").Total = Oconc.Item("85").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture rule as concept 85.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Oconc = mCONCEPTOS
            If Oconc.Item("86").Capturado Then
                Oconc.Item("86").Total = Oconc.Item("86").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is filled from CLS_CONCEPTO.GetSobreGiro using the worker key, the period's current
    ''' sequence and the period key, and the total mirrors it, so any captured Cap1 is overwritten.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Dim Saldo As Double
        Try
            Oconc = mCONCEPTOS
            Oconc.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
            Oconc.Item("99").Total = Oconc.Item("99").Cap1
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
        End Try
    End Function


#Region "TRATAMIENTO DE CONCEPTOS DE AJUSTE"
    ''' <summary>
    ''' Cash workers have TOTA adjusted and everyone else CHEQ; the comparison trims and upper-cases
    ''' TipoPago. The net plus the worker's previous adjustment is truncated toward zero, the
    ''' fraction goes to AJUS and is added to DEDU. Example: TOTA 1234.56 and AJUSTE_anterior 0.30
    ''' give 1234.86, so TOTA becomes 1234 and AJUS 0.86. A net of −5.4 gives −5 and AJUS −0.4.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Oconc As CLS_COLLECTION_CONCEPTOS
            Dim ajuste As Integer
            Oconc = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' CInt throws when the sum is outside the Integer range; the exception is caught
                ' below, before AJUS or the net amount changes.
                ajuste = CInt(Math.Truncate(CDec(Oconc.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                Oconc.Item("AJUS").Total = (Oconc.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - ajuste
                Oconc.Item("TOTA").Total = ajuste
                Oconc.Item("DEDU").Total += Oconc.Item("AJUS").Total
            Else
                ajuste = CInt(Math.Truncate(CDec(Oconc.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                Oconc.Item("AJUS").Total = (Oconc.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - ajuste
                Oconc.Item("CHEQ").Total = ajuste
                Oconc.Item("DEDU").Total += Oconc.Item("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only cash workers are rounded. Math.Round without a mode rounds halves to even, so 10.50
    ''' becomes 10 and 11.50 becomes 12. The difference, rounded to cents, goes to REDO and is added
    ''' to DEDU; it is negative when the net rounds up. Example: 99.70 becomes 100, with REDO −0.30.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Dim redondeo As Double
        Dim parte_entera As Double

        Try
            Oconc = mCONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                parte_entera = Math.Round(Oconc.Item("TOTA").Total)
                redondeo = Oconc.Item("TOTA").Total - parte_entera
                redondeo = Math.Round(redondeo, 2)
                Oconc.Item("REDO").Total = redondeo
                Oconc.Item("TOTA").Total = parte_entera
                Oconc.Item("DEDU").Total += Oconc.Item("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' A captured item takes Cap1. Otherwise the count runs only when PagoVigencia is "NO"; in any
    ''' other case the total is left unchanged. The window uses the cut dates when
    ''' TipoCorteAusentismo is "A" and the period dates otherwise, and each matching row of
    ''' gdtFALTAS with tipo F counts as one day.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Dim DiasIncapacidad As Integer
            Dim DS As DateTime
            Dim DF As DateTime
            Dim Oemp As CLS_TRABAJADORc
            Dim OperDO As CLS_PERIODO
            Dim dr() As System.Data.DataRow
            Dim selectText As String
            Oemp = mTRABAJADOR
            Oconc = mCONCEPTOS
            OperDO = mPERIODO
            DiasIncapacidad = 0

            If Oconc.Item("DIASF").Capturado Then
                Oconc.Item("DIASF").Total = Oconc.Item("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    DS = OperDO.FechaCorteInicial
                    DF = OperDO.FechaCorteFinal
                Else
                    DS = OperDO.FechaInicial
                    DF = OperDO.FechaFinal
                End If

                ' A last movement date inside the window moves the window start to that date, so
                ' earlier rows are not counted. Example: a window of the 1st to the 15th with a
                ' movement on the 10th counts only the 10th to the 15th.
                If Oemp.FechaUltimoMov >= DS And Oemp.FechaUltimoMov <= DF Then
                    DS = Oemp.FechaUltimoMov
                End If
                selectText = "(cve146='" & Oemp.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(DS, "dd/MM/yyyy") & "' and fha194<='" & Format(DF, "dd/MM/yyyy") & "') and (tipo ='F')"
                dr = MOD_TABLAS.gdtFALTAS.Select(selectText)
                DiasIncapacidad = dr.Length
                ' For nomina type "1" the count is capped at 6; any other type keeps the raw row
                ' count.
                If Oemp.ClaveTipoNomina.Trim = "1" And DiasIncapacidad > 6 Then
                    DiasIncapacidad = 6
                End If
                Oconc.Item("DIASF").Cap1 = DiasIncapacidad
                Oconc.Item("DIASF").Total = DiasIncapacidad
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same window rules as the unjustified-absence count, but it runs without the PagoVigencia
    ''' check and has no cap; it counts rows of gdtAUSENTISMOSc with tipo PP, and Cap1 and Total
    ''' receive the same count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Dim DiasIncapacidad As Integer
            Dim DS As DateTime
            Dim DF As DateTime
            Dim Oemp As CLS_TRABAJADORc
            Dim OperDO As CLS_PERIODO
            Dim dr() As System.Data.DataRow
            Oemp = mTRABAJADOR
            Oconc = mCONCEPTOS
            OperDO = mPERIODO
            DiasIncapacidad = 0
            Dim selectText As String

            If Oconc.Item("DPXP").Capturado Then
                Oconc.Item("DPXP").Total = Oconc.Item("DPXP").Cap1
            Else
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    DS = OperDO.FechaCorteInicial
                    DF = OperDO.FechaCorteFinal
                Else
                    DS = OperDO.FechaInicial
                    DF = OperDO.FechaFinal
                End If

                If Oemp.FechaUltimoMov >= DS And Oemp.FechaUltimoMov <= DF Then
                    DS = Oemp.FechaUltimoMov
                End If
                selectText = "(cve146='" & Oemp.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(DS, "dd/MM/yyyy") & "' and fha194<='" & Format(DF, "dd/MM/yyyy") & "') and (tipo ='PP')"

                dr = MOD_TABLAS.gdtAUSENTISMOSc.Select(selectText)
                DiasIncapacidad = dr.Length

                Oconc.Item("DPXP").Cap1 = DiasIncapacidad
                Oconc.Item("DPXP").Total = DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like the absence count, but the window choice follows TipoCorteIncapacidades, and rows come
    ''' from gdtINCAPACIDADES using the CLAVE_TRABAJADOR and FECHA columns with tipo I. With
    ''' PagoVigencia other than "NO" and no capture, the total is left unchanged.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Oconc As CLS_COLLECTION_CONCEPTOS
        Try
            Dim DiasIncapacidad As Integer
            Dim DS As DateTime
            Dim DF As DateTime
            Dim Oemp As CLS_TRABAJADORc
            Dim OperDO As CLS_PERIODO
            Dim dr() As System.Data.DataRow
            Dim selectText As String
            Oemp = mTRABAJADOR
            Oconc = mCONCEPTOS
            OperDO = mPERIODO
            DiasIncapacidad = 0
            If Oconc.Item("DINCAP").Capturado Then
                Oconc.Item("DINCAP").Total = Oconc.Item("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        DS = OperDO.FechaCorteInicial
                        DF = OperDO.FechaCorteFinal
                    Else
                        DS = OperDO.FechaInicial
                        DF = OperDO.FechaFinal
                    End If

                    If Oemp.FechaUltimoMov >= DS And Oemp.FechaUltimoMov <= DF Then
                        DS = Oemp.FechaUltimoMov
                    End If

                    selectText = "(CLAVE_TRABAJADOR='" & Oemp.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(DS, "dd/MM/yyyy") & "' and FECHA<='" & Format(DF, "dd/MM/yyyy") & "') and (tipo ='I')"

                    dr = MOD_TABLAS.gdtINCAPACIDADES.Select(selectText)
                    DiasIncapacidad = dr.Length

                    ' For nomina type "1" a count of 6 or more becomes 7, so 6 rows give 7 days;
                    ' counts of 5 or less are kept as they are.
                    If Oemp.ClaveTipoNomina.Trim = "1" And DiasIncapacidad >= 6 Then
                        DiasIncapacidad = 7
                    End If
                    Oconc.Item("DINCAP").Cap1 = DiasIncapacidad
                    Oconc.Item("DINCAP").Total = DiasIncapacidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function

End Class
