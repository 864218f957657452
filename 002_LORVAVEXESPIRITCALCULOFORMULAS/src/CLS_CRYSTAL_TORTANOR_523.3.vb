' Computes payroll concept amounts for one worker and one period: profit sharing, punctuality and
' attendance bonuses, savings fund contributions and refunds, grocery vouchers, disability subsidy
' and adjustment concepts. Each method reads and writes CLS_CONCEPTO entries in the shared
' concepts collection, keyed by code strings, and sets Total and usually Exento and Gravado;
' several also add their taxable remainder into the running concepts PGR2 or PSGR. Caps come from
' the global gPARAMS02 (UMA or the daily minimum wage), and monthly caps are reduced by what
' mANUALES has already accumulated this month. Call order matters: p_44Z consumes and zeroes 44,
' 44A and 28, and d_53 copies 45, so each must run after the methods it reads. No method returns a
' value, and each one catches its own exceptions and shows them in a message box, so a failure can
' leave concepts partly updated.
#Region "   IMPORTS"

Imports ESPIRIT.CONS.CORE
Imports System.Math
Imports ESPIRIT.CONS.CSEng

#End Region

''' <summary>
''' Rutinas para calcular la nomina
''' </summary>
''' <remarks></remarks>
Partial Public Class CLS_CRYSTAL_TORTANOR_523
    Implements I_FORMULARIO

#Region "************************  PARTE 2: COMPENSACIONES, V	ACACIONES, 	AGUINALDOS Y PTU; FONDOS DE AHORRO Y VALES DE DESPENSA"

#Region "PRESTACIONES BÁSICAS LEGALES: DIAS FESTIVOS LABORADOS, PRIMA DOMINICAL, HORAS  EXTRAS DOBLES AL 100%, HORAS EXTRAS TRIPLES (AL 200%) Y AGUINALDO"

    ''' <summary>
    ''' OBTIENE EL PTU PAGADO
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Results are written into concept 31 and the aggregate PGR2 rather than returned; errors
        ' are shown, not rethrown.
        Try
            Dim DTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim DPERIODO As CLS_PERIODO = mPERIODO
            Dim DCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' A captured value wins in the order Cap1, Cap2, Cap3, taking the first non-zero; if
            ' all three are zero the total becomes 0. When not captured, Total keeps whatever
            ' earlier steps put there.
            If DCONCEPTO("31").Capturado Then
                If DCONCEPTO("31").Cap1 <> 0 Then
                    DCONCEPTO("31").Total = DCONCEPTO("31").Cap1
                ElseIf DCONCEPTO("31").Cap2 <> 0 Then
                    DCONCEPTO("31").Total = DCONCEPTO("31").Cap2
                ElseIf DCONCEPTO("31").Cap3 <> 0 Then
                    DCONCEPTO("31").Total = DCONCEPTO("31").Cap3
                Else
                    DCONCEPTO("31").Total = 0
                End If
            End If
            ' The exempt limit is 15 days of either the UMA or the minimum wage, chosen by the
            ' concept's Exento_UMA flag; e.g. a daily UMA of 100 gives 1500.
            Dim vExentoLey As Double = IIf(DCONCEPTO("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15,
                                               gPARAMS02.SalarioMinimoDf * 15)

            ' Example: Total 2000 against a limit of 1500 gives EX31 = 1500, adds 500 to PGR2, and
            ' sets Gravado to 500. PGR2 is accumulated with +=, so each call adds again.
            If DCONCEPTO("31").Total > (vExentoLey) Then
                DCONCEPTO("EX31").Total = vExentoLey
                DCONCEPTO("PGR2").Total += DCONCEPTO("31").Total - DCONCEPTO("EX31").Total
                DCONCEPTO("31").Exento = vExentoLey
                DCONCEPTO("31").Gravado = DCONCEPTO("31").Total - DCONCEPTO("31").Exento
            Else
                ' Under the limit everything is exempt, so the PGR2 addition below is zero and
                ' Gravado is 0.
                DCONCEPTO("EX31").Total = DCONCEPTO("31").Total
                DCONCEPTO("PGR2").Total += DCONCEPTO("31").Total - DCONCEPTO("EX31").Total
                DCONCEPTO("31").Exento = DCONCEPTO("31").Total
                DCONCEPTO("31").Gravado = DCONCEPTO("31").Total - DCONCEPTO("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    '''Premio de Puntualidad
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Writes concept 40 in place; the cap uses days paid (DNOM), while the computed bonus uses
        ' days worked.
        Try
            Dim DTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim nSueldoMensual As Double
            Dim nSueldoDiario As Double
            Dim nTopeDiasSemPunt As Double
            Dim nBaseIMSS As Double
            Dim nSueldoTopado As Double
            Dim nDiasLaborados As Double
            Dim _CONCEPTO As CLS_CONCEPTO


            ' Both values pick the UMA when the concept's AplicaUma is "SI", otherwise the daily
            ' minimum wage.
            Dim vTopeSegunSueldo As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim VSalarioTopado As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nDiasPeriodo As Double = mCONCEPTOS("DNOM").Total
            ' Despite the name, this is the period cap: daily rate times days paid, e.g. 200 × 15
            ' = 3000.
            nSueldoDiario = vTopeSegunSueldo * nDiasPeriodo


            _CONCEPTO = mCONCEPTOS("40")
            ' A captured bonus uses Cap1 only and skips the cap below.
            If _CONCEPTO.Capturado Then
                _CONCEPTO.Total = _CONCEPTO.Cap1
            Else
                ' The key is wrapped in commas so only whole keys in the comma-separated list
                ' match, which means the list itself needs leading and trailing commas for its
                ' first and last keys. Exiting here leaves Total, Exento and Gravado as they were.
                If InStr(gPARAMS02.Trab_p_punt, "," & DTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function

                ' With PagoVigencia "NO", absence days (DAUS) are subtracted; otherwise days in
                ' force, seventh days and pending days are counted in full.
                If gPARAMS02.PagoVigencia = "NO" Then
                    nDiasLaborados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                Else
                    nDiasLaborados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                End If

                ' Only worker types in this list get 10% of the daily minimum wage per
                ' day worked, e.g. 200 × 0.1 × 12 days = 240. For other types the Total keeps
                ' its earlier value, still subject to the cap below.
                If InStr(",CAR,CES,CJM,", "," & DTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then _CONCEPTO.Total = gPARAMS02.SalarioMinimoDf * 0.1 * nDiasLaborados
                ' Example: with a cap of 3000, a computed 3200 is cut to 3000.
                If _CONCEPTO.Total >= nSueldoDiario Then _CONCEPTO.Total = nSueldoDiario
            End If
            ' The bonus is treated as fully taxable.
            _CONCEPTO.Exento = 0
            _CONCEPTO.Gravado = _CONCEPTO.Total - _CONCEPTO.Exento


        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Premio de Asistencia
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        ' Same flow as the punctuality bonus, but for concept 41 and the exclusion list
        ' Trab_p_asis.
        Try
            Dim DTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim nSueldoMensual As Double
            Dim nSueldoDiario As Double
            Dim nTopeDiasSemPunt As Double
            Dim nBaseIMSS As Double
            Dim nSueldoTopado As Double
            Dim nDiasLaborados As Double
            Dim _CONCEPTO As CLS_CONCEPTO

            Dim vTopeSegunSueldo As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim VSalarioTopado As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nDiasPeriodo As Double = mCONCEPTOS("DNOM").Total
            nSueldoDiario = vTopeSegunSueldo * nDiasPeriodo


            _CONCEPTO = mCONCEPTOS("41")
            If _CONCEPTO.Capturado Then
                _CONCEPTO.Total = _CONCEPTO.Cap1
            Else
                ' Workers whose key appears in the comma-delimited attendance list are skipped
                ' entirely, with no change to concept 41.
                If InStr(gPARAMS02.Trab_p_asis, "," & DTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                Dim nDiasSemana As Double
                ' Days worked follow the same PagoVigencia rule as the punctuality bonus.
                If gPARAMS02.PagoVigencia = "NO" Then
                    nDiasLaborados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                Else
                    nDiasLaborados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                End If
                If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                    nDiasSemana = 15
                ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                    nDiasSemana = 7
                End If

                ' Example: minimum wage 200, 14 days worked gives 200 × 0.1 × 14 = 280, before the
                ' cap on the next line.
                If InStr(",CAR,CES,CJM,", "," & DTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then _CONCEPTO.Total = gPARAMS02.SalarioMinimoDf * 0.1 * nDiasLaborados
                If _CONCEPTO.Total >= nSueldoDiario Then _CONCEPTO.Total = nSueldoDiario
            End If
            ' Fully taxable, like the punctuality bonus.
            _CONCEPTO.Exento = 0
            _CONCEPTO.Gravado = _CONCEPTO.Total - _CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try


    End Function

#End Region

#Region "FONDO DE AHORRO"

    ''' <summary>
    ''' La empresa registrará el ingreso a su constitución a nombre del Fondo de Ahorro de los Trabajadores de nómina de la “Empresa”.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     MOD_CALCULO As String)


        ' Computes the savings fund contribution (42) and its exempt part (EX42). The final Total
        ' is capped per period, while the exempt part is also capped by the month's remaining
        ' allowance.
        Try
            Dim DPERIODO As CLS_PERIODO = mPERIODO
            Dim DTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim DCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DSALDOS As CLS_SALDOS_COLLECTION = mSALDOS
            Dim DTIEMPOEXTRA As CLS_TIEMPoEXTRA_COLLECTION = mTIEMPoEXTRA

            ' The rate from AplicaUma drives the per-period cap, while the rate from Exento_UMA
            ' drives the monthly exempt cap; the two can differ.
            Dim nUmaDiaria As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nUmaDiariaExento As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim nDiasVaca As Double = DCONCEPTOS("DVAC").Total

            ' In settlement mode "F", vacation days count neither toward the per-period cap nor
            ' toward the contribution days.
            If MOD_CALCULO = "F" Then
                nDiasVaca = 0
            End If

            Dim nDiasMes As Integer
            ' The monthly cap is 13% of ten months' worth of 30-day wages at the chosen rate; e.g.
            ' a rate of 100 gives 100 × 30 × 10 × 0.13 = 3900.
            Dim nExentoFonAhTope As Double = nUmaDiaria * 30 * 10 * 0.13

            ' The cap is prorated to the days paid in this run; e.g. 3900 / 30 × 15 days = 1950.
            nExentoFonAhTope = (nExentoFonAhTope / 30) * (DCONCEPTOS("DNOM").Total + nDiasVaca + DCONCEPTOS("SEPD").Total + DCONCEPTOS("DPEND").Total + DCONCEPTOS("DIASO").Total)

            ' The monthly exempt allowance minus what EX42 has already accumulated this month,
            ' floored at zero; e.g. 3900 − 2500 = 1400.
            Dim nExentoFonAhMens As Double = nUmaDiariaExento * 30 * 10 * 0.13
            nExentoFonAhMens = nExentoFonAhMens - DANUALES("EX42").AcumuladoMensual
            nExentoFonAhMens = IIf(nExentoFonAhMens <= 0, 0, nExentoFonAhMens)
            nDiasMes = DPERIODO.Dias

            Dim nDiasLaborados As Double = 0
            Dim nTotal As Double = 0
            Dim nDiasDescontados As Double = 0
            Dim nDiasAusencias As Double = 0
            Dim nDiasSeptimo As Double = 0
            Dim nPorcentOtorgamiento As Double
            Dim nIntegradorDsy As Double

            ' A captured amount comes from Cap1 only, with no cap, and becomes entirely exempt.
            If mCONCEPTOS("42").Capturado = True Then
                If mCONCEPTOS("42").Cap1 <> 0 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                    nTotal = mCONCEPTOS("42").Total
                Else
                    nTotal = 0
                    mCONCEPTOS("42").Total = nTotal
                End If
                ' In settlement mode, a concept not flagged IsFiniquito is wiped, including its
                ' captures, and marked not captured, so the fund pays nothing.
                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                    nTotal = 0
                    mCONCEPTOS("42").Cap1 = nTotal
                    mCONCEPTOS("42").Cap2 = nTotal
                    mCONCEPTOS("42").Cap3 = nTotal
                    mCONCEPTOS("42").Total = nTotal
                    mCONCEPTOS("42").Capturado = False
                End If

                DCONCEPTOS("42").Exento = nTotal
            Else
                ' Workers in excluded departments or positions (comma-delimited lists) get no
                ' contribution, and the concept is left untouched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & DTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & DTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                nIntegradorDsy = DCONCEPTOS("DVIG").Total + nDiasVaca + DCONCEPTOS("SEPD").Total + DCONCEPTOS("DPEND").Total
                nDiasDescontados = (nDiasVaca + DCONCEPTOS("DIASC").Total + DCONCEPTOS("DPEND").Total) + (DCONCEPTOS("SEPD").Total)
                nDiasAusencias = DCONCEPTOS("DAUS").Total - DCONCEPTOS("DIASO").Total
                ' Contribution days = DVIG + vacation + DIASC + DPEND + SEPD − (DAUS − DIASO);
                ' e.g. 15 + 0 + 0 + 0 + 2 − (3 − 1) = 15. A negative result is floored to 0.
                nIntegradorDsy = (DCONCEPTOS("DVIG").Total + nDiasDescontados) - nDiasAusencias
                If nIntegradorDsy <= 0 Then nIntegradorDsy = 0

                ' Worker types starting with "S" use the FondoAhorroSp percentage; all others use
                ' FondoAhorroCp.
                If Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    nPorcentOtorgamiento = gPARAMS02.FondoAhorroSp
                Else
                    nPorcentOtorgamiento = gPARAMS02.FondoAhorroCp
                End If

                ' Example: daily wage 500 × 15 days × 0.13 = 975.
                nTotal = mTRABAJADOR.SueldoDiario * nIntegradorDsy * nPorcentOtorgamiento

                ' Cap1 stores the day count used, not an amount.
                mCONCEPTOS("42").Cap1 = nIntegradorDsy
                mCONCEPTOS("42").Total = nTotal

                If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
                    nTotal = 0
                    mCONCEPTOS("42").Cap1 = nTotal
                    mCONCEPTOS("42").Cap2 = nTotal
                    mCONCEPTOS("42").Cap3 = nTotal
                    mCONCEPTOS("42").Total = nTotal
                    mCONCEPTOS("42").Capturado = False
                End If

                ' Two limits apply in turn: Total is cut to the prorated cap, then the exempt part
                ' is limited to the month's remaining allowance. E.g. 975 under a cap of 1950
                ' stays 975, and with 800 left this month Exento = 800.
                If nTotal > nExentoFonAhTope Then nTotal = nExentoFonAhTope ' OJO POR DOS LIMITES
                If nTotal > nExentoFonAhMens Then
                    DCONCEPTOS("42").Exento = nExentoFonAhMens
                Else
                    DCONCEPTOS("42").Exento = nTotal
                End If
            End If

            ' This overwrites the uncapped Total set above with the capped amount.
            DCONCEPTOS("42").Total = nTotal
            DCONCEPTOS("EX42").Total = DCONCEPTOS("42").Exento
            ' Payroll type 6 clears the contribution and its exempt part altogether.
            If DPERIODO.TipoNomina = 6 Then
                DCONCEPTOS("42").Total = 0
                DCONCEPTOS("EX42").Total = 0
                DCONCEPTOS("42").Exento = 0
                DCONCEPTOS("42").Gravado = 0
            Else
                ' Only the taxable remainder (Total − EX42) is added to PSGR, e.g. 975 − 800 =
                ' 175.
                DCONCEPTOS("PSGR").Total += DCONCEPTOS("42").Total - DCONCEPTOS("EX42").Total
            End If
            ' For company "001", a worker flagged COMP_EJECUTIVA in gdtDATOsEXTRAS has the fund
            ' amount subtracted from a positive concept 13, which is then made fully taxable.
            If DTRABAJADOR.ClaveCompania.Trim = "001" Then
                Dim rows() As DataRow
                ' Single quotes are doubled so the key is valid inside the DataTable.Select filter
                ' literal.
                rows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(DTRABAJADOR.Clave.Trim, "'", "''") & "'")
                Dim vCompEjecutiva As Boolean = False
                ' A missing or DBNull flag counts as False, and only the first matching row is
                ' read.
                If rows.Length > 0 Then vCompEjecutiva = IIf(Not IsDBNull(rows(0).Item("COMP_EJECUTIVA")), rows(0).Item("COMP_EJECUTIVA"), False)
                If vCompEjecutiva Then
                    If DCONCEPTOS("13").Total > 0 Then
                        DCONCEPTOS("13").Total -= DCONCEPTOS("42").Total
                        DCONCEPTOS("13").Exento = 0
                        DCONCEPTOS("13").Gravado = DCONCEPTOS("13").Total - DCONCEPTOS("13").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Devolución Fondo de Ahorro Trabajador
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' A captured value wins in the order Cap1, Cap2, Cap3; otherwise the refund is the balance
        ' held under saldo 54.
        Try
            Dim tANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim _CONCEPTO As CLS_CONCEPTO
            _CONCEPTO = mCONCEPTOS("44")
            If _CONCEPTO.Capturado Then
                If _CONCEPTO.Cap1 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap1
                ElseIf _CONCEPTO.Cap2 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap2
                ElseIf _CONCEPTO.Cap3 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap3
                Else
                    _CONCEPTO.Total = 0
                End If
            Else
                ' If there is no saldo 54, Total keeps its earlier value.
                If mSALDOS("54") IsNot Nothing Then _CONCEPTO.Total = mSALDOS("54").Saldo
            End If
            ' The refund is recorded as neither exempt nor taxable.
            _CONCEPTO.Exento = 0
            _CONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Devolución de Fondo de Ahorro por la empresa
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Mirrors the worker refund, but reads concept 44A and the balance under saldo 54A.
        Try
            Dim tANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim _CONCEPTO As CLS_CONCEPTO
            _CONCEPTO = mCONCEPTOS("44A")
            If _CONCEPTO.Capturado Then
                If _CONCEPTO.Cap1 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap1
                ElseIf _CONCEPTO.Cap2 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap2
                ElseIf _CONCEPTO.Cap3 <> 0 Then
                    _CONCEPTO.Total = _CONCEPTO.Cap3
                Else
                    _CONCEPTO.Total = 0
                End If
            Else
                If mSALDOS("54A") IsNot Nothing Then _CONCEPTO.Total = mSALDOS("54A").Saldo
            End If
            _CONCEPTO.Exento = 0
            _CONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Liquidación Fondo de Ahorro de trabajador y empresa
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Merges the worker refund (44), company refund (44A) and concept 28 into the single
        ' payment 44Z.
        Try
            With mCONCEPTOS
                ' When captured with all three captures zero, Total is left as it was, because
                ' there is no fallback to 0 here.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 = 3000, 44A = 3000, 28 = 120 gives 44Z = 6120. This needs p_44
                    ' and p_44A to have run first.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The components are zeroed so the amount is paid once, under 44Z; running this
                ' before the refunds would lose them.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' Only the combined total is kept; its exempt and taxable parts are both 0.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    '''N02: Vales de despensa
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside Try so the Catch can include the worker key in its message.
        Dim DTRABAJADOR As CLS_TRABAJADORc
        Try
            Dim DPERIODO As CLS_PERIODO = mPERIODO
            DTRABAJADOR = mTRABAJADOR
            Dim DCONCEPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim nIntegrador As Double
            Dim nAcumulHabMens As Double

            ' Voucher days = DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO).
            nIntegrador = DCONCEPTO("DVIG").Total + DCONCEPTO("DVAC").Total + DCONCEPTO("SEPD").Total + DCONCEPTO("DPEND").Total
            nIntegrador -= (DCONCEPTO("DAUS").Total - DCONCEPTO("DIASO").Total)


            ' A worker hired inside the period is counted from the hire date to the period end,
            ' inclusive; e.g. hired on the 10th, period ending the 15th gives 6 days.
            If DTRABAJADOR.FechaIngreso >= DPERIODO.FechaInicial And DTRABAJADOR.FechaIngreso <= DPERIODO.FechaFinal Then
                nIntegrador = DateDiff(DateInterval.Day, DTRABAJADOR.FechaIngreso, DPERIODO.FechaFinal) + 1
            End If

            nAcumulHabMens = DANUALES("DVIG").AcumuladoMensual + DANUALES("DVAC").AcumuladoMensual + DANUALES("SEPD").AcumuladoMensual + DANUALES("DPEND").AcumuladoMensual
            nAcumulHabMens -= (DANUALES("DAUS").AcumuladoMensual - DANUALES("DIASO").AcumuladoMensual)

            Dim nPrimaEnDiasDom As Double = nIntegrador + nAcumulHabMens
            Dim nTopeExentoDespensaDiario As Double
            Dim nTopeExentoDespensaMens As Double
            Dim nTopeExentoDespensaMensAjust As Double
            Dim nDiasMes As Integer = Date.DaysInMonth(CInt(Microsoft.VisualBasic.Year(DPERIODO.FechaInicial)), CInt(Microsoft.VisualBasic.Month(DPERIODO.FechaInicial)))
            Dim nUmaDiaria As Double = IIf(DCONCEPTO("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim nUmaDiariaExento As Double = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' The per-period ceiling is the AplicaUma rate × 30.4, e.g. 100 → 3040; the monthly
            ' exempt ceiling is the Exento_UMA rate × 30.
            nTopeExentoDespensaDiario = nUmaDiaria * 30.4
            nTopeExentoDespensaMens = nUmaDiariaExento * 30

            ' The monthly exempt ceiling is reduced by the EX49 already accumulated this month and
            ' floored at zero, e.g. 3000 − 2200 = 800.
            nTopeExentoDespensaMensAjust = nTopeExentoDespensaMens - DANUALES("EX49").AcumuladoMensual
            nTopeExentoDespensaMensAjust = IIf(nTopeExentoDespensaMensAjust <= 0, 0, nTopeExentoDespensaMensAjust)

            Dim nVales As Double = 0
            Dim nPorcentVales As Double
            Dim nValesExento As Double
            ' A captured amount (Cap1) skips the per-period ceiling but still has its exempt part
            ' limited by the monthly remainder.
            If DCONCEPTO("45").Capturado = True Then
                nVales = DCONCEPTO("45").Cap1
                If nVales > nTopeExentoDespensaMensAjust Then
                    nValesExento = nTopeExentoDespensaMensAjust
                Else
                    nValesExento = nVales
                End If
            Else
                ' CategoriaFactor "C" uses ValesDespensaCp; any other value uses ValesDespensaSp.
                nPorcentVales = IIf(DTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCp, gPARAMS02.ValesDespensaSp)

                ' Example: daily wage 400 × 15 days × 0.10 = 600, then limited to 3040 and, for
                ' the exempt part, to 800, so 600 is fully exempt.
                nVales = DTRABAJADOR.SueldoDiario * nIntegrador * nPorcentVales
                If nVales > nTopeExentoDespensaDiario Then
                    nVales = nTopeExentoDespensaDiario
                End If
                If nVales > nTopeExentoDespensaMensAjust Then
                    nValesExento = nTopeExentoDespensaMensAjust
                Else
                    nValesExento = nVales
                End If
            End If

            ' Concepts are written only for a positive amount, so a zero result leaves 45, 49 and
            ' EX49 unchanged. The exempt part goes into both 49 and EX49, and EX49 is the code
            ' whose monthly accumulation reduces the ceiling above.
            If nVales > 0 Then
                DCONCEPTO("45").Total = nVales
                DCONCEPTO("45").Exento = nValesExento
                DCONCEPTO("49").Total = nValesExento
                DCONCEPTO("EX49").Total = nValesExento
                DCONCEPTO("PSGR").Total += DCONCEPTO("45").Total - DCONCEPTO("45").Exento
            End If


        Catch ex As Exception
            ' If the failure happens before DTRABAJADOR is assigned, reading its key here throws
            ' again.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & DTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

#Region "PSF - INCAPACIDADES"

    ''' <summary>
    ''' Cuando hay incapacidades por parte del IMSS, la empresa te paga un subsidio del 60% del sueldo,
    '''  o bien puede pagar un porcentaje mayor
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The subsidy only takes a captured value; otherwise it keeps whatever Total it already
        ' has.
        Try
            With mCONCEPTOS
                Dim DTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("46").Capturado Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                ' The subsidy is fully taxable.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "PSF - AJUSTE IMSS"

    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Only a captured Cap1 sets the adjustment; Exento and Gravado are not touched.
        Try
            Dim DTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim DCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If DCONCEPTOS("890Z").Capturado Then
                DCONCEPTOS("890Z").Total = DCONCEPTOS("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same as the perception adjustment, but for the deduction concept 590Z.
        Try
            Dim DTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim DCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '590Z	AJUSTE IMSS
            If DCONCEPTOS("590Z").Capturado Then
                DCONCEPTOS("590Z").Total = DCONCEPTOS("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "PSF - AJUSTE SUELDOS NETOS"

    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' A captured Cap1 replaces Total; in every case the amount is fully taxable.
                If .Item("50").Capturado Then .Item("50").Total = .Item("50").Cap1
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Keeps the voucher deduction 53 equal to the voucher perception 45, so it must run after
        ' p_45_ValesDespensa.
        Try
            With mCONCEPTOS
                ' A captured Cap1 overrides both 53 and 45. The exempt and taxable values already
                ' set on 45 are not recalculated.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

#End Region
#End Region

End Class
