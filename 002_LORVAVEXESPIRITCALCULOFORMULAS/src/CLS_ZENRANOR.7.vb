' Computes payroll deduction and day-count concepts for one worker in one period. Each method
' reads and writes entries of the shared concept collection, keyed by concept code. Most
' deductions follow one pattern: when the concept was captured by hand, its Cap1 (or Cap2/Cap3)
' value becomes the Total. Otherwise a rule built from global parameters (gPARAMS02) and global
' data tables fills it in. Several methods read totals that other concepts already hold (PERC,
' DVIG, DPEND, SEPD, DAUS, 56, TOTA, CHEQ, DEDU), so they must run after those concepts are
' computed, and every method catches its own exceptions and shows them in a message box instead of
' propagating them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Resets 58B to zero first. Only a captured, non-zero Cap1 becomes the total; an uncaptured
    ''' concept, or a capture with Cap1 of zero, ends at zero.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim PER As CLS_PERIODO
        Try
            COL = mCONCEPTOS : PER = mPERIODO

            COL("58B").Total = 0
            If COL("58B").Capturado = True Then
                If COL("58B").Cap1 <> 0 Then
                    COL("58B").Total = COL("58B").Cap1
                Else
                    COL("58B").Total = 0
                End If
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Meal deduction. A captured Cap1 is taken as the amount, and a captured Cap2 as a count of
    ''' meals priced at gPARAMS02.Alimentos. When nothing is captured, the meal count is derived
    ''' from the worker's paid-day concepts.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim PER As CLS_PERIODO
        Dim TRB As CLS_TRABAJADORc
        Dim ltSueldosDiarios, laSalariminimoadf As Double
        Dim LetraComedor As String
        Dim Dias As Integer
        Dim DIAS_INCA As Integer
        Dim dr() As DataRow
        Dim tcomedor As Double
        Try
            COL = mCONCEPTOS : TRB = mTRABAJADOR : PER = mPERIODO
            laSalariminimoadf = gPARAMS02.SalarioMinimoDf
            ltSueldosDiarios = laSalariminimoadf * 2 * 1.2


            ' The reset means every path that assigns nothing leaves the deduction at zero.
            COL("59").Total = 0
            If COL("59").Capturado = True Then
                If COL("59").Cap1 <> 0 Then
                    COL("59").Total = COL("59").Cap1
                ElseIf COL("59").Cap2 <> 0 Then
                    COL("59").Total = COL("59").Cap2 * gPARAMS02.Alimentos
                Else
                    COL("59").Total = 0
                End If
            Else
                LetraComedor = ""
                Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' A fixed allowance of two days is subtracted from the meal-day count below.
                DIAS_INCA = 2

                ' Looks up the worker's extra data by key. When there is no row, or uso_comedor is
                ' null, LetraComedor stays empty.
                dr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRB.Clave.Trim & "'")
                If dr.Length > 0 Then
                    LetraComedor = IIf(Not IsDBNull(dr(0).Item("uso_comedor")), dr(0).Item("uso_comedor"), "")
                End If

                ' Applies only when three conditions hold: the global switch is on, the worker's
                ' perceptions total (PERC) is positive, and the first letter of uso_comedor,
                ' uppercased, is not N. An empty letter passes the last test, because Mid then
                ' returns an empty string.
                If gPARAMS02.DescuentoComedor And COL("PERC").Total > 0 And Mid(LetraComedor.Trim.ToUpper, 1, 1) <> "N" Then
                    ' Days are DVIG + DPEND + SEPD - DAUS, floored at zero, then reduced by the
                    ' two allowance days. For example, 15 + 0 + 0 - 3 = 12, minus 2 gives 10
                    ' meals, so the total is 10 × Alimentos. Cap3 keeps the count even when it is
                    ' negative (a floored 1 becomes -1), and the total is then zero.
                    tcomedor = COL("DVIG").Total
                    tcomedor = tcomedor + COL("DPEND").Total
                    tcomedor = tcomedor + COL("SEPD").Total
                    tcomedor = tcomedor - COL("DAUS").Total
                    tcomedor = IIf(tcomedor < 0, 0, tcomedor)
                    tcomedor = tcomedor - DIAS_INCA
                    COL("59").Cap3 = tcomedor

                    COL("59").Total = IIf(tcomedor > 0, gPARAMS02.Alimentos * tcomedor, 0)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58B: reset to zero, then a captured non-zero Cap1 becomes the total.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            COL("60A").Total = 0
            If COL("60A").Capturado = True Then
                If COL("60A").Cap1 <> 0 Then
                    COL("60A").Total = COL("60A").Cap1
                Else
                    COL("60A").Total = 0
                End If
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance. A captured non-zero Cap1 is a number of days times the worker's daily
    ''' salary; for example, 3 days at 400 gives 1200. Otherwise Cap2 is taken as a direct amount.
    ''' There is no reset, so an uncaptured 61 keeps whatever total it already held.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim TRB As CLS_TRABAJADORc
        Try
            TRB = mTRABAJADOR : COL = mCONCEPTOS
            If COL("61").Capturado = True Then
                If COL("61").Cap1 <> 0 Then
                    COL("61").Total = TRB.SueldoDiario * COL("61").Cap1
                Else
                    COL("61").Total = COL("61").Cap2
                End If
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, whatever the Capturado flag says. When all
    ''' three are zero, the total is left unchanged.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            If COL("65").Cap1 <> 0 Then
                COL("65").Total = COL("65").Cap1
            ElseIf COL("65").Cap2 <> 0 Then
                COL("65").Total = COL("65").Cap2
            ElseIf COL("65").Cap3 <> 0 Then
                COL("65").Total = COL("65").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-Cap1 rule as 58B but without a prior reset, so an uncaptured 65A keeps its
    ''' previous total. The saldos argument is not read.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            If COL("65A").Capturado = True Then
                If COL("65A").Cap1 <> 0 Then
                    COL("65A").Total = COL("65A").Cap1
                Else
                    COL("65A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a number of days at the worker's daily salary, plus Cap2 as a fixed amount; for
    ''' example, 2 × 350 + 100 = 800. Computed whether or not the concept was captured.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            COL("65B").Total = COL("65B").Cap1 * mTRABAJADOR.SueldoDiario + COL("65B").Cap2
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            ' The total mirrors Cap1 unconditionally, so a zero or missing capture gives a zero
            ' deduction.
            COL("65C").Total = COL("65C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            ' The total mirrors Cap1 unconditionally, with no check of the Capturado flag.
            COL("65E").Total = COL("65E").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only when concept 56 has a non-zero total this period; otherwise 66 is forced to
    ''' zero.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim COL, ANUAL As CLS_COLLECTION_CONCEPTOS, PER As CLS_PERIODO, TRB As CLS_TRABAJADORc
        Try
            TRB = mTRABAJADOR : PER = mPERIODO
            COL = mCONCEPTOS
            ANUAL = mANUALES
            If COL("56").Total <> 0 Then
                ' Captured values take priority in the order Cap1, Cap2, Cap3. When all three are
                ' zero, the last branch assigns Cap1, which is zero.
                If COL("66").Capturado = True Then
                    If COL("66").Cap1 <> 0 Then
                        COL("66").Total = COL("66").Cap1
                    ElseIf COL("66").Cap2 <> 0 Then
                        COL("66").Total = COL("66").Cap2
                    ElseIf COL("66").Cap3 <> 0 Then
                        COL("66").Total = COL("66").Cap3
                    Else
                        COL("66").Total = COL("66").Cap1
                    End If
                Else
                    ' Without a capture, the policy amount gPARAMS02.PolizaSeguroInfonavit is
                    ' charged against what the annual collection has already accumulated for the
                    ' bimester. Once AcumuladoBimestral reaches the policy amount, nothing more is
                    ' charged.
                    If ANUAL("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' At bimester end, and in periods that are neither start nor end, only the
                        ' remainder is charged; for example, policy 15 with 10 accumulated gives
                        ' 5. At bimester start the full amount is charged, whatever was
                        ' accumulated. If a period is flagged as both start and end, the end
                        ' branch wins.
                        If PER.IsBimestreFin = True Then
                            COL("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUAL("66").AcumuladoBimestral
                        ElseIf PER.IsBimestreInicio Then
                            COL("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            COL("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUAL("66").AcumuladoBimestral
                        End If
                    Else
                        COL("66").Total = 0
                    End If

                End If
            Else
                COL("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            ' The total mirrors Cap1 unconditionally.
            COL("69").Total = COL("69").Cap1
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            ' The total mirrors Cap1 unconditionally.
            COL("73").Total = COL("73").Cap1
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            ' The total mirrors Cap1 unconditionally.
            COL("85").Total = COL("85").Cap1
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS

            ' The total mirrors Cap1 unconditionally.
            COL("86").Total = COL("86").Cap1
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Try
            COL = mCONCEPTOS
            Dim PER As CLS_PERIODO
            Dim TRB As CLS_TRABAJADORc : TRB = mTRABAJADOR : PER = mPERIODO
            ' The overdraft comes from CLS_CONCEPTO.GetSobreGiro, keyed by the trimmed worker key,
            ' the period's current sequence and the period key. It is stored in Cap1 and then
            ' copied to Total, so any manual capture is overwritten.
            COL("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(TRB.Clave.Trim, PER.SecuenciaActual, PER.Clave)
            COL("99").Total = COL("99").Cap1
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Carries fractions forward. Net pay plus the previous adjustment is truncated to whole units,
    ''' and the fractional remainder becomes the AJUS total, which is also added to DEDU. Cash-paid
    ''' workers (TipoPago EFECTIVO, case-insensitive) use TOTA; all others use CHEQ.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim cTotal As Integer
        Try
            COL = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Example: TOTA 1234.56 plus AJUSTE_anterior 0.30 is 1234.86. Truncation gives
                ' 1234, so AJUS is 0.86 and TOTA becomes 1234. Truncation goes toward zero, so a
                ' negative sum leaves a negative remainder.
                cTotal = CInt(Decimal.Truncate(CDec(COL("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                ' The remainder must be taken from the old TOTA before TOTA is overwritten with
                ' the truncated value.
                COL("AJUS").Total = COL("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - cTotal
                COL("TOTA").Total = cTotal
                COL("DEDU").Total += COL("AJUS").Total
            Else
                ' Same truncation as the cash branch, applied to the check amount CHEQ.
                cTotal = CInt(Decimal.Truncate(CDec(COL("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                COL("AJUS").Total = COL("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - cTotal
                COL("CHEQ").Total = cTotal
                COL("DEDU").Total += COL("AJUS").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds a cash worker's net pay to whole units. The difference, rounded to two decimals, is
    ''' recorded as REDO and added to DEDU. Workers not paid in cash are left untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim ajuste As Double, cTotal As Double
        Try
            COL = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with no mode uses banker's rounding: 100.50 goes to 100 and 101.50 to
                ' 102. For 1234.60 the result is 1235, so REDO is -0.40.
                cTotal = Math.Round(COL("TOTA").Total, 0)
                ajuste = COL("TOTA").Total - cTotal
                ajuste = Math.Round(ajuste, 2)
                COL("REDO").Total = ajuste
                COL("TOTA").Total = cTotal
                COL("DEDU").Total += COL("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days as rows of tipo F in gdtFALTAS for the worker within a date
    ''' window, one day per row. A captured Cap1 overrides the count. When gPARAMS02.PagoVigencia is
    ''' not NO, nothing is computed and DIASF keeps its previous values.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim laFechaBusquedaI As Date
        Dim laFechaBusquedaF As Date

        Dim llCantRegis As Integer
        Dim PER As CLS_PERIODO
        Dim filAux() As System.Data.DataRow
        Dim strBusqueda As String
        Dim TRB As CLS_TRABAJADORc
        Try
            TRB = mTRABAJADOR : COL = mCONCEPTOS : PER = mPERIODO

            llCantRegis = 0

            If COL("DIASF").Capturado = True Then
                COL("DIASF").Total = COL("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Cut-off type A uses the period's cut-off dates; any other value uses the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        laFechaBusquedaI = PER.FechaCorteInicial
                        laFechaBusquedaF = PER.FechaCorteFinal
                    Else
                        laFechaBusquedaI = PER.FechaInicial
                        laFechaBusquedaF = PER.FechaFinal
                    End If
                    ' If the worker's last movement date falls inside the window, the window
                    ' starts there, so rows dated before that movement are not counted.
                    If TRB.FechaUltimoMov >= laFechaBusquedaI And TRB.FechaUltimoMov <= laFechaBusquedaF Then
                        laFechaBusquedaI = TRB.FechaUltimoMov
                    End If

                    ' The filter compares fha194 with window dates written as dd/MM/yyyy text,
                    ' restricted to this worker's key and tipo F.
                    strBusqueda = "(cve146='" & TRB.Clave.Trim & "') and (fha194>='" & Format(laFechaBusquedaI, "dd/MM/yyyy") & "' and fha194<='" & Format(laFechaBusquedaF, "dd/MM/yyyy") & "') and (tipo ='F')"


                    filAux = gdtFALTAS.Select(strBusqueda)
                    llCantRegis = filAux.Length()


                    ' For payroll type 1 the count is capped at 6; for example, 8 matching rows
                    ' yield 6.
                    If TRB.ClaveTipoNomina.Trim = "1" And llCantRegis > 6 Then
                        llCantRegis = 6
                    End If
                    ' Cap1 and Total both receive the count, so later readers of either see the
                    ' same value.
                    COL("DIASF").Cap1 = llCantRegis
                    COL("DIASF").Total = llCantRegis
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity-leave rows (tipo PP) in gdtAUSENTISMOSc. It uses the same window rules as
    ''' DIASF but has no PagoVigencia check, so it runs under every setting, and it has no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim laFechaBusquedaI As Date
        Dim laFechaBusquedaF As Date

        Dim llCantRegis As Integer
        Dim PER As CLS_PERIODO
        Dim filAux() As System.Data.DataRow
        Dim strBusqueda As String
        Dim TRB As CLS_TRABAJADORc
        Try
            TRB = mTRABAJADOR : COL = mCONCEPTOS : PER = mPERIODO

            llCantRegis = 0

            If COL("DPXP").Capturado = True Then
                COL("DPXP").Total = COL("DPXP").Cap1
            Else
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    laFechaBusquedaI = PER.FechaCorteInicial
                    laFechaBusquedaF = PER.FechaCorteFinal
                Else
                    laFechaBusquedaI = PER.FechaInicial
                    laFechaBusquedaF = PER.FechaFinal
                End If
                ' Starts counting at the last movement date when that date lies inside the window.
                If TRB.FechaUltimoMov >= laFechaBusquedaI And TRB.FechaUltimoMov <= laFechaBusquedaF Then
                    laFechaBusquedaI = TRB.FechaUltimoMov
                End If

                strBusqueda = "(cve146='" & TRB.Clave.Trim & "') and (fha194>='" & Format(laFechaBusquedaI, "dd/MM/yyyy") & "' and fha194<='" & Format(laFechaBusquedaF, "dd/MM/yyyy") & "') and (tipo ='PP')"
                filAux = gdtAUSENTISMOSc.Select(strBusqueda)
                llCantRegis = filAux.Length()

                COL("DPXP").Cap1 = llCantRegis
                COL("DPXP").Total = llCantRegis
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim laFechaBusquedaI As Date
        Dim laFechaBusquedaF As Date

        Dim llCantRegis As Integer
        Dim PER As CLS_PERIODO
        Dim filAux() As System.Data.DataRow
        Dim strBusqueda As String
        Dim TRB As CLS_TRABAJADORc
        Try
            TRB = mTRABAJADOR : COL = mCONCEPTOS : PER = mPERIODO

            llCantRegis = 0

            If COL("DINCAP").Capturado = True Then
                COL("DINCAP").Total = COL("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        laFechaBusquedaI = PER.FechaCorteInicial
                        laFechaBusquedaF = PER.FechaCorteFinal
                    Else
                        laFechaBusquedaI = PER.FechaInicial
                        laFechaBusquedaF = PER.FechaFinal
                    End If

                    ' Starts counting at the last movement date when that date lies inside the
                    ' window.
                    If TRB.FechaUltimoMov >= laFechaBusquedaI And TRB.FechaUltimoMov <= laFechaBusquedaF Then
                        laFechaBusquedaI = TRB.FechaUltimoMov
                    End If

                    strBusqueda = "(CLAVE_TRABAJADOR='" & TRB.Clave.Trim & "') and (FECHA>='" & Format(laFechaBusquedaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(laFechaBusquedaF, "dd/MM/yyyy") & "') and (tipo ='I')"
                    filAux = gdtINCAPACIDADES.Select(strBusqueda)
                    llCantRegis = filAux.Length()

                    If TRB.ClaveTipoNomina.Trim = "1" And llCantRegis >= 6 Then
                        llCantRegis = 7
                    End If
                    COL("DINCAP").Cap1 = llCantRegis
                    COL("DINCAP").Total = llCantRegis
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as DINCAP but for rows of tipo M. For payroll type 1 the count is capped at 6;
    ''' for example, 9 rows yield 6.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim COL As CLS_COLLECTION_CONCEPTOS
        Dim laFechaBusquedaI As Date
        Dim laFechaBusquedaF As Date

        Dim llCantRegis As Integer
        Dim PER As CLS_PERIODO
        Dim filAux() As System.Data.DataRow
        Dim strBusqueda As String
        Dim TRB As CLS_TRABAJADORc
        Try
            TRB = mTRABAJADOR : COL = mCONCEPTOS : PER = mPERIODO

            llCantRegis = 0

            If COL("DIASM").Capturado = True Then
                COL("DIASM").Total = COL("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        laFechaBusquedaI = PER.FechaCorteInicial
                        laFechaBusquedaF = PER.FechaCorteFinal
                    Else
                        laFechaBusquedaI = PER.FechaInicial
                        laFechaBusquedaF = PER.FechaFinal
                    End If

                    If TRB.FechaUltimoMov >= laFechaBusquedaI And TRB.FechaUltimoMov <= laFechaBusquedaF Then
                        laFechaBusquedaI = TRB.FechaUltimoMov
                    End If

                    ' Matches this worker's rows of tipo M whose FECHA lies within the window,
                    ' compared as dd/MM/yyyy text.
                    strBusqueda = "(CLAVE_TRABAJADOR='" & TRB.Clave.Trim & "') and (FECHA>='" & Format(laFechaBusquedaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(laFechaBusquedaF, "dd/MM/yyyy") & "') and (tipo ='M')"
                    filAux = gdtINCAPACIDADES.Select(strBusqueda)

                    llCantRegis = filAux.Length()

                    If TRB.ClaveTipoNomina.Trim = "1" And llCantRegis > 6 Then
                        llCantRegis = 6
                    End If
                    COL("DIASM").Cap1 = llCantRegis
                    COL("DIASM").Total = llCantRegis
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
