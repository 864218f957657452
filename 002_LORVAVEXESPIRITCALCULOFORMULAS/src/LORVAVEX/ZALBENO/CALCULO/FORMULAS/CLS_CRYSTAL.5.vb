' Computes payroll concept totals for one worker and one period by writing into a shared
' collection of concepts keyed by code, such as "77", "TOTA" or "DIASF". Most functions only
' honour a manual capture: when the concept is flagged as captured, Cap1 becomes its Total. Others
' derive a value: a union fee, a price for hours not worked, an overdraft lookup, cents moved from
' net pay into deductions, and day counts taken by filtering in-memory absence and incapacity
' tables. Functions that read other concepts (DNOM, TOTA, CHEQ, DEDU) depend on those being
' computed first. Every function catches its own errors and shows them in a message box instead of
' rethrowing, and none assigns a return value, so each returns Nothing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_CRYSTAL
        Implements I_FORMULARIO

#Region "PUBLICAS"

        ''' <summary>
        ''' Union fee for concept "77". A captured value wins. Otherwise only worker types whose
        ''' trimmed code starts with "SM" get a fee, and only for companies "001", "002" or "004".
        ''' In every other case Total keeps its prior value. d_77_HrsNoLaboradas_ also writes key
        ''' "77", so whichever of the two runs last decides the stored total.
        ''' </summary>
        Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim g_TRABAJADOR As CLS_TRABAJADORc

            Try
                g_CONCEPTOS = mCONCEPTOS
                g_TRABAJADOR = mTRABAJADOR

                ' A manual capture takes precedence: Cap1 is copied to Total and the function
                ' returns before any formula runs.
                If g_CONCEPTOS.Item("77").Capturado Then
                    g_CONCEPTOS.Item("77").Total = g_CONCEPTOS.Item("77").Cap1
                    Exit Function
                End If

                ' Mid with start 1 and length 2 takes the first two characters. A shorter code
                ' yields only what it has and fails the comparison.
                If Mid(g_TRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    If g_TRABAJADOR.ClaveCompania.Trim = "001" Or g_TRABAJADOR.ClaveCompania.Trim = "002" Then
                        ' Five percent of the daily wage, times the DNOM total, which must already
                        ' be computed. For example, SueldoDiario 400 and DNOM 15 give 400 × 0.05 ×
                        ' 15 = 300.
                        g_CONCEPTOS("77").Total = g_TRABAJADOR.SueldoDiario * 0.05 * g_CONCEPTOS.Item("DNOM").Total
                    End If

                    If g_TRABAJADOR.ClaveCompania.Trim = "004" Then
                        ' Company "004" gets a flat amount, independent of wage or days.
                        g_CONCEPTOS("77").Total = 284
                    End If
                End If

            Catch _err As Exception
                ' The error is shown and swallowed, so the caller carries on with whatever totals
                ' were set before the failure.
                MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured-only concept: when "78" is flagged captured, its Total becomes Cap1. When it is
        ''' not, nothing is written and Total keeps whatever the collection held. The functions that
        ''' follow use the same shape for their own keys.
        ''' </summary>
        Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("78").Capturado Then
                    g_CONCEPTOS.Item("78").Total = g_CONCEPTOS.Item("78").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same captured-only rule for key "78A". No formula applies when the concept is not
        ''' captured.
        ''' </summary>
        Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("78A").Capturado Then
                    g_CONCEPTOS.Item("78A").Total = g_CONCEPTOS.Item("78A").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & _err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Captured-only rule for key "79". Uncaptured, the total is left as it was.
        ''' </summary>
        Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("79").Capturado Then
                    g_CONCEPTOS.Item("79").Total = g_CONCEPTOS.Item("79").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & _err.Message)
            End Try
        End Function
        Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("80").Capturado Then
                    g_CONCEPTOS.Item("80").Total = g_CONCEPTOS.Item("80").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured-only rule for key "81". The worker and period arguments are not read.
        ''' </summary>
        Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("81").Capturado Then
                    g_CONCEPTOS.Item("81").Total = g_CONCEPTOS.Item("81").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_81_MULTA_SINDICAL_ : " & _err.Message)
            End Try
        End Function
        Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("82").Capturado Then
                    g_CONCEPTOS.Item("82").Total = g_CONCEPTOS.Item("82").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & _err.Message)
            End Try
        End Function
        Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("83").Capturado Then
                    g_CONCEPTOS.Item("83").Total = g_CONCEPTOS.Item("83").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & _err.Message)
            End Try
        End Function
        Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("84").Capturado Then
                    g_CONCEPTOS.Item("84").Total = g_CONCEPTOS.Item("84").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured-only rule for key "84A".
        ''' </summary>
        Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("84A").Capturado Then
                    g_CONCEPTOS.Item("84A").Total = g_CONCEPTOS.Item("84A").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_84A_LITE_SUPPORT_ : " & _err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Captured-only rule for key "69".
        ''' </summary>
        Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("69").Capturado Then
                    g_CONCEPTOS.Item("69").Total = g_CONCEPTOS.Item("69").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_69_NotasConsumo_ : " & _err.Message)
            End Try
        End Function
        Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("73").Capturado Then
                    g_CONCEPTOS.Item("73").Total = g_CONCEPTOS.Item("73").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_73_CuotaEMME_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Hours not worked, written to key "77". Total is first reset to 0, so an uncaptured
        ''' concept, or one with both captures at zero, ends at zero rather than keeping a prior
        ''' value. A nonzero Cap1 is read as hours and priced at an eighth of the daily wage. A
        ''' nonzero Cap2 is a direct amount and, because it is checked second, overrides the hours
        ''' result.
        ''' </summary>
        Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim g_TRABAJADOR As CLS_TRABAJADORc

            Try
                g_CONCEPTOS = mCONCEPTOS
                g_TRABAJADOR = mTRABAJADOR

                g_CONCEPTOS.Item("77").Total = 0

                If g_CONCEPTOS.Item("77").Capturado Then
                    If g_CONCEPTOS.Item("77").Cap1 <> 0 Then
                        ' For example, SueldoDiario 500 and Cap1 3 give 500 / 8 × 3 = 187.5.
                        g_CONCEPTOS.Item("77").Total = g_TRABAJADOR.SueldoDiario / 8 * g_CONCEPTOS.Item("77").Cap1
                    End If

                    If g_CONCEPTOS.Item("77").Cap2 <> 0 Then
                        ' When both Cap1 and Cap2 are nonzero, this assignment replaces the
                        ' hours-based amount.
                        g_CONCEPTOS.Item("77").Total = g_CONCEPTOS.Item("77").Cap2
                    End If
                End If

            Catch _err As Exception
                MessageBox.Show("d_77_HrsNoLaboradas_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured-only rule for key "85".
        ''' </summary>
        Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("85").Capturado Then
                    g_CONCEPTOS.Item("85").Total = g_CONCEPTOS.Item("85").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & _err.Message)
            End Try
        End Function
        Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("86").Capturado Then
                    g_CONCEPTOS.Item("86").Total = g_CONCEPTOS.Item("86").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured-only rule for key "87".
        ''' </summary>
        Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("87").Capturado Then
                    g_CONCEPTOS.Item("87").Total = g_CONCEPTOS.Item("87").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_87_FONDO_FIJO_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured-only rule for key "90".
        ''' </summary>
        Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("90").Capturado Then
                    g_CONCEPTOS.Item("90").Total = g_CONCEPTOS.Item("90").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Captured-only rule for key "91".
        ''' </summary>
        Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If g_CONCEPTOS.Item("91").Capturado Then
                    g_CONCEPTOS.Item("91").Total = g_CONCEPTOS.Item("91").Cap1
                    Exit Function
                End If

            Catch _err As Exception
                MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' The overdraft ignores the Capturado flag. Each run fetches the amount again and
        ''' overwrites Cap1 as well as Total, so a manually entered Cap1 does not survive the
        ''' calculation.
        ''' </summary>
        Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim m_Monto As Double

            Try
                g_CONCEPTOS = mCONCEPTOS

                ' The lookup is keyed by the trimmed worker key, the period's current sequence and
                ' the period key.
                m_Monto = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)

                g_CONCEPTOS.Item("99").Cap1 = m_Monto
                g_CONCEPTOS.Item("99").Total = g_CONCEPTOS.Item("99").Cap1

            Catch _err As Exception
                MessageBox.Show("d_99_SobreGiro_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Cuts net pay down to whole units and moves the removed fraction into AJUS and DEDU. The
        ''' previous adjustment carried on the worker is added in before cutting. Cash workers
        ''' ("EFECTIVO", matched case-insensitively after trimming) adjust TOTA; every other pay
        ''' type adjusts CHEQ. TOTA or CHEQ, and DEDU, must already hold their totals.
        ''' </summary>
        Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Try
                g_CONCEPTOS = mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero. TOTA 1234.56 plus
                    ' AJUSTE_anterior 0.30 gives 1234.86, which becomes 1234, so AJUS is 0.86,
                    ' TOTA is 1234 and DEDU grows by 0.86. A negative sum such as -5.40 truncates
                    ' to -5, leaving AJUS at -0.40. A sum outside the Int32 range makes CInt throw
                    ' before any total is written, and the catch only shows the message.
                    Dim lTotal As Int32 = CInt(Decimal.Truncate(CDec(g_CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                    g_CONCEPTOS.Item("AJUS").Total = g_CONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - lTotal
                    g_CONCEPTOS.Item("TOTA").Total = lTotal
                    ' Adding the removed fraction to deductions keeps the books consistent: what
                    ' left net pay reappears as a deduction.
                    g_CONCEPTOS.Item("DEDU").Total += g_CONCEPTOS.Item("AJUS").Total
                Else
                    ' Same truncation applied to CHEQ for non-cash payment, with the same worked
                    ' numbers and overflow behaviour.
                    Dim lTotal As Int32 = CInt(Decimal.Truncate(CDec(g_CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    g_CONCEPTOS.Item("AJUS").Total = g_CONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - lTotal
                    g_CONCEPTOS.Item("CHEQ").Total = lTotal
                    g_CONCEPTOS.Item("DEDU").Total += g_CONCEPTOS.Item("AJUS").Total
                End If

            Catch _err As Exception
                MessageBox.Show("d_AJUS_AJUSTES_ : " & _err.Message)
            End Try
        End Function
        ''' <summary>
        ''' Rounding applies only to cash payment; other pay types are untouched. Unlike AJUS, it
        ''' rounds to the nearest whole unit rather than truncating, and it ignores AJUSTE_anterior.
        ''' </summary>
        Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lAjuste As Double
            Dim lTotal As Double

            Try
                g_CONCEPTOS = mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero digits uses banker's rounding by default. So 1234.56
                    ' becomes 1235, 1234.50 becomes 1234, and 1235.50 becomes 1236.
                    lTotal = Math.Round(g_CONCEPTOS("TOTA").Total, 0)
                    lAjuste = g_CONCEPTOS.Item("TOTA").Total - lTotal
                    ' Rounding the difference to two decimals clears floating-point residue. For
                    ' 1234.56 the difference is about -0.44 and is stored as -0.44. A negative
                    ' REDO then lowers DEDU.
                    lAjuste = Math.Round(lAjuste, 2)
                    g_CONCEPTOS.Item("REDO").Total = lAjuste
                    g_CONCEPTOS.Item("TOTA").Total = lTotal
                    g_CONCEPTOS.Item("DEDU").Total += g_CONCEPTOS.Item("REDO").Total
                End If

            Catch _err As Exception
                MessageBox.Show("d_REDO_REDONDEO_ : " & _err.Message)
            End Try
        End Function

#End Region

#Region "COMPETENCIA"
        ''' <summary>
        ''' Unexcused absence days: counts rows of type 'F' in gdtFALTAS for this worker inside the
        ''' period window. It is Overridable, so a derived class can replace the rule. The count
        ''' runs only when PagoVigencia is "NO"; otherwise an uncaptured DIASF is left unchanged.
        ''' </summary>
        Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim g_TRABAJADOR As CLS_TRABAJADORc
            Dim g_PERIODO As CLS_PERIODO
            Dim g_Orden As String
            Dim g_Valor As Integer = 0
            Dim g_FechaFin As Date
            Dim g_FechaIni As Date

            Try
                g_TRABAJADOR = mTRABAJADOR
                g_CONCEPTOS = mCONCEPTOS
                g_PERIODO = mPERIODO

                If g_CONCEPTOS.Item("DIASF").Capturado Then
                    g_CONCEPTOS.Item("DIASF").Total = g_CONCEPTOS.Item("DIASF").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' A TipoCorteAusentismo of "A" selects the period's cutoff dates. Any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        g_FechaIni = g_PERIODO.FechaCorteInicial
                        g_FechaFin = g_PERIODO.FechaCorteFinal
                    Else
                        g_FechaIni = g_PERIODO.FechaInicial
                        g_FechaFin = g_PERIODO.FechaFinal
                    End If

                    ' When the worker's last movement date falls inside the window, counting
                    ' starts there. For example, a window from the 1st to the 15th with a last
                    ' movement on the 10th counts the 10th through the 15th only. A date outside
                    ' the window leaves the start unchanged.
                    If g_TRABAJADOR.FechaUltimoMov >= g_FechaIni And g_TRABAJADOR.FechaUltimoMov <= g_FechaFin Then
                        g_FechaIni = g_TRABAJADOR.FechaUltimoMov
                    End If

                    ' Both bounds are inclusive, and the dates are written day/month/year into the
                    ' filter text. The result is the number of matching rows, one per recorded
                    ' day.
                    g_Orden = "(cve146='" & g_TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(g_FechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(g_FechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                    Dim m_Rows() As DataRow = MOD_TABLAS.gdtFALTAS.Select(g_Orden)
                    g_Valor = m_Rows.Length


                    ' Payroll type "1" caps the count at 6, so 8 rows give 6.
                    If g_TRABAJADOR.ClaveTipoNomina.Trim = "1" And g_Valor > 6 Then g_Valor = 6

                    ' Cap1 also receives the count, so Cap1 and Total agree after the calculation.
                    g_CONCEPTOS.Item("DIASF").Cap1 = g_Valor
                    g_CONCEPTOS.Item("DIASF").Total = g_Valor
                End If
            Catch _Err As Exception
                MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & _Err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Paternity leave days use the same window and last-movement logic, but run regardless of
        ''' PagoVigencia. They count type 'PP' rows in gdtAUSENTISMOSc, with no cap.
        ''' </summary>
        Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim g_TRABAJADOR As CLS_TRABAJADORc
            Dim g_PERIODO As CLS_PERIODO
            Dim g_Orden As String
            Dim g_Valor As Integer = 0
            Dim g_FechaFin As Date
            Dim g_FechaIni As Date

            Try
                g_TRABAJADOR = mTRABAJADOR
                g_CONCEPTOS = mCONCEPTOS
                g_PERIODO = mPERIODO

                If g_CONCEPTOS.Item("DPXP").Capturado Then
                    g_CONCEPTOS.Item("DPXP").Total = g_CONCEPTOS.Item("DPXP").Cap1
                    Exit Function
                End If

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    g_FechaIni = g_PERIODO.FechaCorteInicial
                    g_FechaFin = g_PERIODO.FechaCorteFinal
                Else
                    g_FechaIni = g_PERIODO.FechaInicial
                    g_FechaFin = g_PERIODO.FechaFinal
                End If

                If g_TRABAJADOR.FechaUltimoMov >= g_FechaIni And g_TRABAJADOR.FechaUltimoMov <= g_FechaFin Then
                    g_FechaIni = g_TRABAJADOR.FechaUltimoMov
                End If

                g_Orden = "(cve146='" & g_TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(g_FechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(g_FechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                Dim m_Rows() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(g_Orden)
                g_Valor = m_Rows.Length

                g_CONCEPTOS.Item("DPXP").Cap1 = g_Valor
                g_CONCEPTOS.Item("DPXP").Total = g_Valor
            Catch _Err As Exception
                MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & _Err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Incapacity days count type 'I' rows in gdtINCAPACIDADES, matched on CLAVE_TRABAJADOR and
        ''' FECHA. The window is chosen by TipoCorteIncapacidades rather than the absence setting,
        ''' and the count runs only when PagoVigencia is "NO".
        ''' </summary>
        Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim g_TRABAJADOR As CLS_TRABAJADORc
            Dim g_PERIODO As CLS_PERIODO
            Dim g_Orden As String
            Dim g_Valor As Integer = 0
            Dim g_FechaFin As Date
            Dim g_FechaIni As Date

            Try
                g_TRABAJADOR = mTRABAJADOR
                g_CONCEPTOS = mCONCEPTOS
                g_PERIODO = mPERIODO

                If g_CONCEPTOS.Item("DINCAP").Capturado Then
                    g_CONCEPTOS.Item("DINCAP").Total = g_CONCEPTOS.Item("DINCAP").Cap1
                    Exit Function
                End If


                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        g_FechaIni = g_PERIODO.FechaCorteInicial
                        g_FechaFin = g_PERIODO.FechaCorteFinal
                    Else
                        g_FechaIni = g_PERIODO.FechaInicial
                        g_FechaFin = g_PERIODO.FechaFinal
                    End If

                    If g_TRABAJADOR.FechaUltimoMov >= g_FechaIni And g_TRABAJADOR.FechaUltimoMov <= g_FechaFin Then
                        g_FechaIni = g_TRABAJADOR.FechaUltimoMov
                    End If

                    g_Orden = "(CLAVE_TRABAJADOR='" & g_TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(g_FechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(g_FechaFin, "dd/MM/yyyy") & "') and (tipo ='I')"
                    Dim m_Rows() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(g_Orden)
                    g_Valor = m_Rows.Length

                    ' For payroll type "1", six or more rows become 7: 5 stays 5, 6 becomes 7, and
                    ' 9 becomes 7. This differs from the cap of 6 used for DIASF and DIASM.
                    If g_TRABAJADOR.ClaveTipoNomina.Trim = "1" And g_Valor >= 6 Then g_Valor = 7

                    g_CONCEPTOS.Item("DINCAP").Cap1 = g_Valor
                    g_CONCEPTOS.Item("DINCAP").Total = g_Valor
                End If
            Catch _Err As Exception
                MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & _Err.Message)
            End Try
        End Function

        ''' <summary>
        ''' Maternity days count type 'M' rows in the same table, using the same window and
        ''' last-movement rule as DINCAP.
        ''' </summary>
        Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Dim g_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim g_TRABAJADOR As CLS_TRABAJADORc
            Dim g_PERIODO As CLS_PERIODO
            Dim g_Orden As String
            Dim g_Valor As Integer = 0
            Dim g_FechaFin As Date
            Dim g_FechaIni As Date

            Try
                g_TRABAJADOR = mTRABAJADOR
                g_CONCEPTOS = mCONCEPTOS
                g_PERIODO = mPERIODO

                If g_CONCEPTOS.Item("DIASM").Capturado Then
                    g_CONCEPTOS.Item("DIASM").Total = g_CONCEPTOS.Item("DIASM").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        g_FechaIni = g_PERIODO.FechaCorteInicial
                        g_FechaFin = g_PERIODO.FechaCorteFinal
                    Else
                        g_FechaIni = g_PERIODO.FechaInicial
                        g_FechaFin = g_PERIODO.FechaFinal
                    End If

                    If g_TRABAJADOR.FechaUltimoMov >= g_FechaIni And g_TRABAJADOR.FechaUltimoMov <= g_FechaFin Then
                        g_FechaIni = g_TRABAJADOR.FechaUltimoMov
                    End If

                    g_Orden = "(CLAVE_TRABAJADOR='" & g_TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(g_FechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(g_FechaFin, "dd/MM/yyyy") & "') and (tipo ='M')"
                    Dim m_Rows() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(g_Orden)
                    g_Valor = m_Rows.Length

                    ' Payroll type "1" caps maternity days at 6, so 10 rows give 6.
                    If g_TRABAJADOR.ClaveTipoNomina.Trim = "1" And g_Valor > 6 Then g_Valor = 6

                    g_CONCEPTOS.Item("DIASM").Cap1 = g_Valor
                    g_CONCEPTOS.Item("DIASM").Total = g_Valor
                End If
            Catch _Err As Exception
                MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & _Err.Message)
            End Try
        End Function

#End Region

    End Class
End Namespace
