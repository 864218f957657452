' Computes payroll concept amounts for one worker and one period: fund contributions and refunds,
' their combined liquidation, grocery vouchers, an incapacity subsidy, a net salary adjustment and
' tax withholding against an employment credit. Each method reads and writes CLS_CONCEPTO entries
' keyed by code ("42", "DVIG", "PGR1") in the current-period collection, takes month-to-date
' figures from AcumuladoMensual in the annual collection, and reads rates and limits from
' gPARAMS02. A concept flagged Capturado usually takes a hand-entered Cap1/Cap2/Cap3 value instead
' of the formula. Several methods read totals that others write, so p_44 and p_44A must run before
' p_44Z, p_45 before d_53, and p_50 before either tax method. Every method catches its own
' exceptions, shows them in a message box and returns normally, leaving whatever it had already
' written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.ESQUEMAS
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Minetra

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the total of concept "42" for the period, either from the captured Cap1 or as daily
    ''' wage × payable days × a percentage that depends on worker type, capped by a limit
    ''' proportional to the days worked. The result goes only into the concept collection; the
    ''' function returns no value.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                          ByVal MOD_CALCULO As String)

        Try

            Dim DIA_VIGENTE As Double = 0
            Dim DIA_INA As Double = 0
            Dim DIA_INCAP_ALTA As Double = 0
            Dim Dias_PagarFA As Double
            Dim I_IngresoBase As Boolean

            Dim PGR1 As Double

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mANUAL As CLS_CONCEPTO

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            Dim Importe_Propio As Double
            Dim Importe_Cargo As Double
            Dim ImporteTotal As Double

            Dim FACTOR As Double
            Dim IngresoBase As Double

            Dim PorcFondoAhorro As Double

            Dim MAXIMODEDUCCIONES As Double


            Dim mSalarMinimo As Double
            ' The cap below is built from the zone minimum wage. This is not the UMA/minimum-wage
            ' choice that p_45 uses.
            mSalarMinimo = gPARAMS02.SalarioMinimoZona


            Dim DIA_INCAP As Double
            Dim Dias_ValeDespensa As Integer

            DIA_INCAP = CONCEPTOS.Item("DVAC").Total

            ' In mode "F" the DVAC days are left out of both the cap and the payable days computed
            ' below.
            If MOD_CALCULO = "F" Then DIA_INCAP = 0


            ' Simplifies to minimum wage × 1.3 per day. Example: wage 100 gives 100 × 30 × 10 ×
            ' 0.13 = 3900, then 3900 / 30 = 130 per day, and 15 DNOM days with the other day
            ' counts at zero give a cap of 1950.
            MAXIMODEDUCCIONES = mSalarMinimo * 30 * 10 * 0.13
            MAXIMODEDUCCIONES = MAXIMODEDUCCIONES / 30 * (CONCEPTOS.Item("DNOM").Total + DIA_INCAP + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DIASO").Total)

            Dias_ValeDespensa = PERIODO.Dias

            ' A captured amount is used as-is (0 when Cap1 is zero) and, unlike the computed path,
            ' is not held to MAXIMODEDUCCIONES.
            If mCONCEPTOS.Item("42").Capturado Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    ImporteTotal = mCONCEPTOS.Item("42").Total
                Else
                    ImporteTotal = 0
                    mCONCEPTOS.Item("42").Total = ImporteTotal
                End If

                ' In mode "F", a concept not marked IsFiniquito is wiped: all three captures and
                ' the total are zeroed and the Capturado flag is cleared. A later recalculation
                ' therefore takes the computed path.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    ImporteTotal = 0
                    mCONCEPTOS.Item("42").Cap1 = ImporteTotal

                    mCONCEPTOS.Item("42").Cap2 = ImporteTotal
                    mCONCEPTOS.Item("42").Cap3 = ImporteTotal
                    mCONCEPTOS.Item("42").Total = ImporteTotal
                    mCONCEPTOS.Item("42").Capturado = False

                End If
            Else
                ' InStr returns a position, and any non-zero position counts as True. Wrapping the
                ' key in commas matches whole entries only if the parameter list is itself
                ' delimited with commas at both ends. A match jumps past the final write, so the
                ' "42" total keeps its previous value.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") Then
                    GoTo Salir_
                End If

                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") Then
                    GoTo Salir_
                End If

                DIA_VIGENTE = CONCEPTOS.Item("DVIG").Total + DIA_INCAP + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total

                DIA_INA = DIA_INCAP + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("SEPD").Total
                ' Absence days beyond DIASO are later subtracted from the payable days. Because
                ' DIASO is subtracted here, it ends up adding those days back.
                DIA_INCAP_ALTA = CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DIASO").Total


                ''DIAS A PAGAR EN FA
                Dias_PagarFA = CONCEPTOS.Item("DVIG").Total + DIA_INA - DIA_INCAP_ALTA

                ' Clamping keeps heavy absences from producing a negative contribution.
                If Dias_PagarFA <= 0 Then
                    Dias_PagarFA = 0
                End If


                ' Only the first character of TipoTrabajador decides the rate: "S" uses
                ' FondoAhorroSp, anything else uses FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    PorcFondoAhorro = gPARAMS02.FondoAhorroSp
                Else
                    PorcFondoAhorro = gPARAMS02.FondoAhorroCp
                End If

                ' The rate is applied as a plain multiplier. Example: DVIG 15, DAUS 2, the other
                ' counts 0 gives 13 days, and with wage 200 and rate 0.13 the result is 200 × 13 ×
                ' 0.13 = 338.
                ImporteTotal = TRABAJADOR.SueldoDiario * Dias_PagarFA * PorcFondoAhorro


                ' On the computed path Cap1 is overwritten with the day count, not an amount.
                CONCEPTOS.Item("42").Cap1 = Dias_PagarFA
                CONCEPTOS.Item("42").Total = ImporteTotal

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    ImporteTotal = 0
                    mCONCEPTOS.Item("42").Cap1 = ImporteTotal

                    mCONCEPTOS.Item("42").Cap2 = ImporteTotal
                    mCONCEPTOS.Item("42").Cap3 = ImporteTotal
                    mCONCEPTOS.Item("42").Total = ImporteTotal
                    mCONCEPTOS.Item("42").Capturado = False
                End If


                ' The cap is applied after the "F" wipe, so a wiped zero stays zero.
                If ImporteTotal > MAXIMODEDUCCIONES Then
                    ImporteTotal = MAXIMODEDUCCIONES
                End If

            End If


            ' Both branches meet here, and the capped value replaces the Total set a few lines
            ' earlier. The GoTo exits skip this line.
            CONCEPTOS.Item("42").Total = ImporteTotal


        Catch ex As Exception
            ' A failure part-way leaves earlier writes to "42" in place.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
Salir_:
    End Function


    ''' <summary>
    ''' Sets concept "44" from the first non-zero capture when it is captured; otherwise it copies
    ''' the balance of saved-balance entry "54". The total is then marked neither exempt nor
    ''' taxable.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mANUALES

            ' The concept comes from the current-period collection; the annual collection is not
            ' read by this method.
            mCONCEPTO = mCONCEPTOS.Item("44")


            ' Priority order is Cap1, then Cap2, then Cap3. If all three are zero the total
            ' becomes 0.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                ' If the balance collection yields Nothing for "54", the total keeps whatever
                ' value it already had.
                If mSALDOS.Item("54") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS.Item("54").Saldo
                End If

            End If

            ' Zeroing both parts means none of this amount enters the taxable base through these
            ' fields.
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works exactly like p_44_DevolucionFondoAhorroTrabajador, but for concept "44A" and balance
    ''' "54A". It must also run before p_44Z_LIQFAEMPTRAB_, which consumes its total.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim mCONCEPTO As CLS_CONCEPTO

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mANUALES


            mCONCEPTO = mCONCEPTOS.Item("44A")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                ' With no "54A" balance the total is left untouched rather than zeroed.
                If mSALDOS.Item("54A") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                End If

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Folds concepts "44", "44A" and "28" into the single concept "44Z" and then clears the three
    ''' sources, so each amount is carried only once. It reads totals written by p_44 and p_44A, so
    ''' it depends on running after them.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ' Unlike p_44 and p_44A, a captured concept whose three captures are all zero keeps
            ' its existing total here.
            If CONCEPTOS.Item("44Z").Capturado Then
                If CONCEPTOS.Item("44Z").Cap1 <> 0 Then
                    CONCEPTOS.Item("44Z").Total = CONCEPTOS.Item("44Z").Cap1
                Else
                    If CONCEPTOS.Item("44Z").Cap2 <> 0 Then
                        CONCEPTOS.Item("44Z").Total = CONCEPTOS.Item("44Z").Cap2
                    Else
                        If CONCEPTOS.Item("44Z").Cap3 <> 0 Then
                            CONCEPTOS.Item("44Z").Total = CONCEPTOS.Item("44Z").Cap3
                        End If
                    End If
                End If
            Else
                ' Example: 44 = 5000, 44A = 5000 and 28 = 300 give 44Z = 10300.
                CONCEPTOS.Item("44Z").Total = CONCEPTOS.Item("44").Total + CONCEPTOS.Item("44A").Total + CONCEPTOS.Item("28").Total
            End If

            ' The sources are cleared even on the captured path. Running this method a second time
            ' would therefore sum zeros.
            CONCEPTOS.Item("44").Total = 0
            CONCEPTOS.Item("44A").Total = 0
            CONCEPTOS.Item("28").Total = 0

            CONCEPTOS.Item("44Z").Exento = 0
            CONCEPTOS.Item("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "45" as daily wage × payable days × a voucher factor, for category "S" only. It
    ''' caps the amount at a daily reference wage × (15 + DPEND days), and a captured Cap1 is
    ''' subject to the same cap.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Try

            Dim Dias_PagarVales As Double
            Dim Dias_AcumuladoVales As Double
            Dim Dias_TotalVales As Double
            Dim Dias_Mes As Integer

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            ANUALES = mANUALES

            Dim ImporteTotal As Double

            Dim FACTOR As Double

            Dim MAXIMODEDUCCIONES As Double


            Dim mSalarMinimo As Double

            ' Payable days are DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO). The parentheses mean
            ' DIASO days restore absence days rather than remove more.
            Dias_PagarVales = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total
            Dias_PagarVales -= CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DIASO").Total

            ' A worker hired inside the period is paid from the hire date to the period end
            ' inclusive, replacing the count above. Example: hired on the 10th with the period
            ' ending on the 15th gives 6 days.
            If TRABAJADOR.FechaIngreso >= PERIODO.FechaInicial And TRABAJADOR.FechaIngreso <= PERIODO.FechaFinal Then
                Dias_PagarVales = DateDiff(DateInterval.Day, TRABAJADOR.FechaIngreso, PERIODO.FechaFinal) + 1
            End If

            Dias_AcumuladoVales = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
            Dias_AcumuladoVales -= ANUALES.Item("DAUS").AcumuladoMensual - ANUALES.Item("DIASO").AcumuladoMensual

            Dias_TotalVales = Dias_PagarVales + Dias_AcumuladoVales

            Dias_Mes = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' UMA_Diario applies only when Aplica_Uma is exactly "SI"; any other value uses
            ' SalarioMinimoDf. IIf evaluates both parameters either way.
            mSalarMinimo = IIf(TRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Example: reference 100 and DPEND 0 give a cap of 100 × 15 = 1500.
            MAXIMODEDUCCIONES = mSalarMinimo * (15 + CONCEPTOS.Item("DPEND").Total)

            ImporteTotal = 0

            ' A captured concept uses Cap1, or 0 when Cap1 is zero.
            If mConceptos.Item("45").Capturado Then
                If mConceptos.Item("45").Cap1 <> 0 Then
                    ImporteTotal = mConceptos.Item("45").Cap1
                Else
                    ImporteTotal = 0
                End If
            Else

                ' Categories other than "S" get no case, so ImporteTotal stays at 0 for them.
                Select Case TRABAJADOR.CategoriaFactor.Trim
                    Case "S"
                        FACTOR = gPARAMS02.ValesDespensaSp
                        ImporteTotal = TRABAJADOR.SueldoDiario * Dias_PagarVales * FACTOR
                End Select

            End If

            ' The cap applies to both captured and computed amounts.
            If ImporteTotal > MAXIMODEDUCCIONES Then
                ImporteTotal = MAXIMODEDUCCIONES
            End If
            CONCEPTOS.Item("45").Total = ImporteTotal


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "46" only when the Subsidio_Incap parameter is non-zero; that parameter
    ''' also decides whether the amount is taxable or exempt. The Capturado flag is not consulted:
    ''' whichever capture is non-zero first selects the formula.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then
                If CONCEPTOS.Item("46").Cap1 <> 0 Then
                    ' Cap1 is read as days paid at 40 % of the daily wage. Example: wage 300 and 3
                    ' days give 300 × 0.4 × 3 = 360. Cap2 is read as days at the full wage, and
                    ' Cap3 as a direct amount.
                    CONCEPTOS.Item("46").Total = TRABAJADOR.SueldoDiario * 0.4 * CONCEPTOS.Item("46").Cap1
                Else
                    If CONCEPTOS.Item("46").Cap2 <> 0 Then
                        CONCEPTOS.Item("46").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("46").Cap2
                    Else
                        If CONCEPTOS.Item("46").Cap3 <> 0 Then
                            CONCEPTOS.Item("46").Total = CONCEPTOS.Item("46").Cap3
                        End If
                    End If
                End If
                ' The parameter value 1 makes the whole total taxable. Any other non-zero value
                ' makes it wholly exempt.
                CONCEPTOS.Item("46").Exento = IIf(gPARAMS02.Subsidio_Incap = 1, 0, CONCEPTOS.Item("46").Total)
                CONCEPTOS.Item("46").Gravado = IIf(gPARAMS02.Subsidio_Incap = 1, CONCEPTOS.Item("46").Total, 0)
            End If


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept "50" from the first non-zero capture, adds it to the PGR1 total, and marks it
    ''' fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TE_DOBLES As Double
        Dim TE_TRIPLES As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            Dim PGR1 As Double
            Dim Dias_PagarJD As Integer
            Dim Sueldo_Mes_Por_Promedio As Double
            Dim Sueldo_Mes_Por_Promedio_real As Double

            CONCEPTOS = mCONCEPTOS

            ' If no capture is non-zero, the total keeps its previous value, and that value is
            ' still added to PGR1 below.
            If CONCEPTOS.Item("50").Cap1 <> 0 Then
                CONCEPTOS.Item("50").Total = CONCEPTOS.Item("50").Cap1
            Else
                If CONCEPTOS.Item("50").Cap2 <> 0 Then
                    CONCEPTOS.Item("50").Total = CONCEPTOS.Item("50").Cap2
                Else
                    If CONCEPTOS.Item("50").Cap3 <> 0 Then
                        CONCEPTOS.Item("50").Total = CONCEPTOS.Item("50").Cap3
                    End If
                End If
            End If

            ' PGR1 is accumulated, not assigned. This must run once per calculation, after PGR1
            ' holds its base and before the tax methods read it; a second call adds the amount
            ' again.
            With CONCEPTOS.Item("PGR1")
                .Total += CONCEPTOS.Item("50").Total
            End With

            CONCEPTOS.Item("50").Exento = 0
            ' With Exento forced to 0, Gravado equals the full total.
            CONCEPTOS.Item("50").Gravado = CONCEPTOS.Item("50").Total - CONCEPTOS.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Links concept "53" with concept "45": a captured Cap1 is written into both, otherwise "53"
    ''' mirrors the "45" total. The mirror case depends on p_45 having run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim PERIODO As CLS_PERIODO
                TRABAJADOR = mTRABAJADOR
                PERIODO = mPERIODO


                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1

                    ' EN CASO DE SER CAPTURADO MANDARLO AL ACUMULADO EN FALTANTES
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' Without a capture, "53" simply repeats the already capped voucher amount.
                    .Item("53").Total = .Item("45").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the period's tax for concept "IMP1" and employment credit for "CRED", then splits
    ''' their difference into "51" (net tax) or "51A" (net credit). Outside month end it projects
    ''' the taxable base to a DiasProyecta-day month, applies the tariff, and scales tax and credit
    ''' back to the days worked. At month end it uses the month's real base and subtracts what was
    ''' already withheld or credited this month.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim PGR1 As Double
        Dim ISPT As Double
        Dim SUBSIDIO As Double
        Dim CREDITO As Double
        Dim mTABLA_ISR As DataTable
        Dim DIAS_A_PAGAR_MES As Double
        Dim DIAS_VIGENTE As Double
        Dim DIAS_ACUMULADO_VIGENTE As Double
        Dim DIAS_INACTIVOS As Double
        Dim DIAS_INCAP_ALTA As Double
        Dim DIAS_ACUMULADO_INACTIVO As Double
        Dim DIAS_TOTAL_ACUMULADO As Double
        Dim DIAS_TOTALES As Double
        Dim TABLA_113 As CLS_TABLAS_IMPUESTOS
        Dim TABLA_114 As CLS_TABLAS_IMPUESTOS
        Dim TABLA_115 As CLS_TABLAS_IMPUESTOS

        Dim PORCENTAJE_EXCEDENTE As Double
        Dim CUOTA_FIJA_TARIFA As Double
        Dim SUBSIDIO_AL_EMPLEO As Double
        Dim CRED_AL_EMPLEO As Double
        Dim SALDO_PAGAR_ISPT As Double
        Dim LIMITE_INFERIOR As Double

        Dim DIAS_DEL_MES As Integer
        Dim ISPT_DIARIO As Double
        Dim SUBSIDIO_AL_EMPLEO_DIARIO As Double
        Dim CREDITO_AL_EMPLEO_DIARIO As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ANUALES = mANUALES
            Dim DIAS_DEL_MES_ As Double
            ' DiasProyecta is the length of the month the base is projected to. Both the base and
            ' the results are scaled by it.
            DIAS_DEL_MES_ = gPARAMS02.DiasProyecta
            With CONCEPTOS

                ' Dias vigentes actuales
                DIAS_VIGENTE = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                ' Days worked here include DVAC and DIASC and subtract all DAUS days, with no
                ' DIASO adjustment, unlike the fund and voucher methods.
                DIAS_VIGENTE = DIAS_VIGENTE - .Item("DAUS").Total

                DIAS_ACUMULADO_VIGENTE = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("DIASC").AcumuladoMensual
                DIAS_ACUMULADO_VIGENTE = DIAS_ACUMULADO_VIGENTE - ANUALES.Item("DAUS").AcumuladoMensual


                ' Conjunta
                DIAS_TOTAL_ACUMULADO = DIAS_VIGENTE + DIAS_ACUMULADO_VIGENTE

                ' With no positive base, tax and credit are all zeroed. The split below then
                ' writes nothing, because the difference is 0.
                If .Item("PGR1").Total > 0 Then '***Validar que PGR1 sea mayor a 0 para que se pueda calcular Isr,Subsidio y Credito
                    If PERIODO.IsMesFin Then
                        ' At month end the base is the month's accumulated PGR1 plus this period's
                        ' PGR1.
                        PGR1 = IIf(DIAS_VIGENTE > 0, ANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                    Else
                        ' Example: previous base 0, current 6000, 15 days and DiasProyecta 30.4
                        ' give 6000 / 15 × 30.4 = 12160. IIf evaluates both branches, but a Double
                        ' division by zero days yields infinity instead of throwing, so the 0
                        ' branch is still returned.
                        PGR1 = IIf(DIAS_VIGENTE > 0, (TRABAJADOR.PGR1_anterior + .Item("PGR1").Total) / DIAS_VIGENTE * DIAS_DEL_MES_, 0)
                    End If

                    ' A non-zero capture replaces both the stored PGR1 total and the base used for
                    ' the tables, skipping the projection.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGR1 = .Item("PGR1").Total
                    Else
                        If .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            PGR1 = .Item("PGR1").Total
                        Else
                            If .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                PGR1 = .Item("PGR1").Total
                            End If
                        End If
                    End If

                    ' OBTENER TABLAS

                    TABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1) ' TABLA DE ISR
                    TABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1) ' TABLA DE SUBSIDIO AL EMPLEO
                    TABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1) ' TABLA DE CREDITO AL EMPLEO

                    ' ISR
                    LIMITE_INFERIOR = TABLA_113.LimiteInferior
                    ' The tariff row is the one found for the base. Excedente is stored as a
                    ' percentage and converted to a fraction here.
                    CUOTA_FIJA_TARIFA = TABLA_113.CuotaFija
                    PORCENTAJE_EXCEDENTE = TABLA_113.Excedente / 100

                    ' Example: base 12160, lower limit 10000, fixed fee 1000 and 20 % give 2160 ×
                    ' 0.2 + 1000 = 1432.
                    SALDO_PAGAR_ISPT = (PGR1 - LIMITE_INFERIOR) * (PORCENTAJE_EXCEDENTE) + CUOTA_FIJA_TARIFA

                    ' Month end leaves the monthly tax minus IMP1 already withheld this month.
                    ' Otherwise the monthly figure is scaled to the days worked, e.g. 1432 / 30.4
                    ' × 15 ≈ 706.58.
                    If PERIODO.IsMesFin Then
                        SALDO_PAGAR_ISPT = SALDO_PAGAR_ISPT - ANUALES.Item("IMP1").AcumuladoMensual
                    Else
                        SALDO_PAGAR_ISPT = SALDO_PAGAR_ISPT / DIAS_DEL_MES_ * DIAS_VIGENTE
                    End If

                    .Item("IMP1").Total = SALDO_PAGAR_ISPT

                    ' A captured IMP1 takes Cap1 even when Cap1 is zero.
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1

                    End If

                    ' SUBSIDIO
                    .Item("SUBS").Total = 0


                    ' CREDITO
                    SUBSIDIO_AL_EMPLEO = TABLA_115.CuotaFija
                    ' Credit comes from the fixed fee of the 115 table. At month end it is reduced
                    ' by credit already given this month and prorated over PERIODO.Dias; otherwise
                    ' it is prorated over DiasProyecta.
                    If PERIODO.IsMesFin Then
                        SUBSIDIO_AL_EMPLEO = SUBSIDIO_AL_EMPLEO - ANUALES.Item("CRED").AcumuladoMensual
                        SUBSIDIO_AL_EMPLEO = SUBSIDIO_AL_EMPLEO / PERIODO.Dias * DIAS_VIGENTE
                    Else
                        SUBSIDIO_AL_EMPLEO = SUBSIDIO_AL_EMPLEO / DIAS_DEL_MES_ * DIAS_VIGENTE
                    End If

                    .Item("CRED").Total = SUBSIDIO_AL_EMPLEO

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If


                ' A positive difference becomes net tax in "51", a negative one stays negative in
                ' "51A". An exact zero leaves both concepts as they were. Example: IMP1 706.58 and
                ' CRED 200 give 51 = 506.58.
                CREDITO = .Item("IMP1").Total - .Item("CRED").Total
                If CREDITO > 0 Then
                    .Item("51").Total = CREDITO
                    .Item("51A").Total = 0
                ElseIf CREDITO < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = CREDITO
                End If

                ' A captured "51" takes Cap1 and clears "51A".
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0

                End If

                ' This check runs last, so when both are captured "51A" wins and "51" is zeroed.
                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alternative tax calculation that spreads the month's tax evenly over the pay sequences still
    ''' left in the month. It projects the monthly base as the current PGR1 × remaining sequences +
    ''' PGR1 already accumulated, takes tax and credit for the whole month from the tables,
    ''' subtracts what earlier sequences already took, and divides the rest by the remaining
    ''' sequences.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim PGR1 As Double
        Dim ISPT As Double
        Dim SUBSIDIO As Double
        Dim CREDITO As Double
        Dim mTABLA_ISR As DataTable
        Dim DIAS_A_PAGAR_MES As Double
        Dim DIAS_VIGENTE As Double
        Dim DIAS_ACUMULADO_VIGENTE As Double
        Dim DIAS_INACTIVOS As Double
        Dim DIAS_INCAP_ALTA As Double
        Dim DIAS_ACUMULADO_INACTIVO As Double
        Dim DIAS_TOTAL_ACUMULADO As Double
        Dim DIAS_TOTALES As Double
        Dim TABLA_113 As CLS_TABLAS_IMPUESTOS
        Dim TABLA_114 As CLS_TABLAS_IMPUESTOS
        Dim TABLA_115 As CLS_TABLAS_IMPUESTOS

        Dim PORCENTAJE_EXCEDENTE As Double
        Dim LIMITE_INFERIOR As Double
        Dim CUOTA_FIJA_TARIFA As Double
        Dim SUBSIDIO_AL_EMPLEO As Double
        Dim CRED_AL_EMPLEO As Double
        Dim SALDO_PAGAR_ISPT As Double

        Dim DIAS_DEL_MES As Integer
        Dim ISPT_DIARIO As Double
        Dim SUBSIDIO_AL_EMPLEO_DIARIO As Double
        Dim CREDITO_AL_EMPLEO_DIARIO As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ANUALES = mANUALES

            Dim SecuenciasFaltantes As Integer

            ' The count includes the current sequence. Example: two sequences per month give 2 in
            ' sequence 1 and 1 in sequence 2. The floor of 1 prevents a division by zero or a
            ' negative count below.
            SecuenciasFaltantes = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
            If SecuenciasFaltantes <= 0 Then SecuenciasFaltantes = 1

            ' A captured PGR1 is taken as the full monthly base directly, without projection.
            If CONCEPTOS.Item("PGR1").Capturado Then
                CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                PGR1 = CONCEPTOS.Item("PGR1").Total
            Else
                ' Example: current 6000 in sequence 1 of 2 gives 6000 × 2 + 0 = 12000. In sequence
                ' 2 it gives 6000 × 1 + 6000 = 12000, so both sequences use the same monthly base.
                PGR1 = CONCEPTOS.Item("PGR1").Total * SecuenciasFaltantes + ANUALES.Item("PGR1").AcumuladoMensual
            End If


            ' The check is on the stored PGR1 total, which a capture may already have replaced,
            ' not on the projected base.
            If CONCEPTOS.Item("PGR1").Total > 0 Then
                ' OBTENER TABLAS

                TABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1) ' TABLA DE ISR
                TABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1) ' TABLA DE SUBSIDIO AL EMPLEO
                TABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1) ' TABLA DE CREDITO AL EMPLEO


                ' ISR
                If CONCEPTOS.Item("IMP1").Capturado Then
                    CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                Else
                    LIMITE_INFERIOR = TABLA_113.LimiteInferior
                    CUOTA_FIJA_TARIFA = TABLA_113.CuotaFija
                    PORCENTAJE_EXCEDENTE = TABLA_113.Excedente / 100

                    SALDO_PAGAR_ISPT = (PGR1 - LIMITE_INFERIOR) * (PORCENTAJE_EXCEDENTE) + CUOTA_FIJA_TARIFA
                    ' Subtracting IMP1 already withheld this month leaves the month's remaining
                    ' tax.
                    CONCEPTOS.Item("IMP1").Total = SALDO_PAGAR_ISPT - ANUALES.Item("IMP1").AcumuladoMensual
                End If

                ' CREDITO
                If CONCEPTOS.Item("CRED").Capturado Then
                    CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                Else
                    SUBSIDIO_AL_EMPLEO = TABLA_115.CuotaFija
                    CONCEPTOS.Item("CRED").Total = SUBSIDIO_AL_EMPLEO - ANUALES.Item("CRED").AcumuladoMensual
                End If

                ' Captured values are divided too. Example: a monthly tax of 1400 gives 1400 / 2 =
                ' 700 in sequence 1 and (1400 − 700) / 1 = 700 in sequence 2.
                CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Total / SecuenciasFaltantes
                CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Total / SecuenciasFaltantes
            Else
                CONCEPTOS.Item("IMP1").Total = 0
                CONCEPTOS.Item("CRED").Total = 0
                CONCEPTOS.Item("SUBS").Total = 0
            End If

            ' Same split as in d_51_ISPT_: a positive difference goes to "51", a negative one to
            ' "51A" as a negative value, and zero leaves both unchanged.
            CREDITO = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
            If CREDITO > 0 Then
                CONCEPTOS.Item("51").Total = CREDITO
                CONCEPTOS.Item("51A").Total = 0
            ElseIf CREDITO < 0 Then
                CONCEPTOS.Item("51").Total = 0
                CONCEPTOS.Item("51A").Total = CREDITO
            End If

            ' Captured "51" uses its first non-zero capture. If all three are zero it keeps the
            ' computed value, and "51A" is cleared either way.
            If CONCEPTOS.Item("51").Capturado Then
                If CONCEPTOS.Item("51").Cap1 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1

                ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2

                ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                    CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3

                End If
                CONCEPTOS.Item("51A").Total = 0
            End If

            ' Evaluated after "51", so a captured "51A" overrides a captured "51" and zeroes it.
            If CONCEPTOS.Item("51A").Capturado Then
                If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1

                ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2

                ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                    CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3

                End If
                CONCEPTOS.Item("51").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
End Namespace
