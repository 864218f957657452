' Computes a run of payroll deduction concepts (social security, vouchers, union dues, savings
' fund, alimony and housing credit) inside the shared concept collection, where each concept is
' looked up by its code string. Every method follows the same pattern: if the concept was entered
' by hand (Capturado), the entered amount wins; otherwise the method derives Total from the
' worker, the period, other concepts' totals and global parameter tables. Some methods read totals
' that other concepts must already hold, for example "45" for vouchers, "53" for the 0.1% voucher
' deduction, "42" for the savings fund, and "52" and "51*" for alimony. The caller therefore has
' to run the producing concepts first. Any exception is caught per method and shown in a message
' box, leaving Total at whatever value it had reached.
Option Explicit On

Imports LORVAVEX.ESPIRIT.ESPGlobal

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 52 and, as a side result, concept 52A (retirement plus old-age portions).
    ''' It first derives several day counts from the period's concepts, then multiplies the
    ''' integrated salary by the percentage rates in the most recent row of dbPORCIMSS.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Dim mC As CLS_CONCEPTO
        Dim valorUMA As Double
        Try

            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS, mPER As CLS_PERIODO, mTRAB As CLS_TRABAJADORc, mANUALE As CLS_COLLECTION_CONCEPTOS
            Dim dtPorcIMSS As DataRow()
            Dim rwPorcIMSS As DataRow
            Dim v_cpt As Double, v_pdt As Double, v_crpt As Double, v_ivt As Double, v_cvt As Double, v_cvst As Integer, v_ivst As Integer

            mCONCEPTO = mCONCEPTOS
            mPER = mPERIODO
            mTRAB = mTRABAJADOR
            mANUALE = mANUALES
            ' The daily base is the UMA when concept 52 is flagged AplicaUma = "SI"; any other
            ' value falls back to the minimum wage. The same choice is repeated for
            ' ValorUMA_OBRERO.
            valorUMA = IIf(mCONCEPTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim ValorUMA_OBRERO As Double
            ValorUMA_OBRERO = IIf(mCONCEPTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim diasMesPeriodoVcto, ActualDiasMes, dias_en_Actual, EmbargoNominas As Integer
            ' Number of days in the month where the period starts. It is used below only to detect
            ' 31-day months.
            diasMesPeriodoVcto = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ActualDiasMes = mANUALE("DAUS").AcumuladoMensual 'Dias Acumulados Del Mes
            ActualDiasMes -= mANUALE("DINCAP").AcumuladoMensual + mANUALE("DIASM").AcumuladoMensual + mANUALE("DIAST").AcumuladoMensual
            If EmbargoNominas >= 7 Then
                ActualDiasMes -= 7
            Else
                ActualDiasMes = 0
            End If
            ' Days in this run, taken from DAUS minus incapacity (DINCAP), DIASM and DIAST. For
            ' example, DAUS 15 with 2 + 0 + 1 gives 12.
            dias_en_Actual = mCONCEPTO("DAUS").Total
            dias_en_Actual -= mCONCEPTO("DINCAP").Total + mCONCEPTO("DIASM").Total + mCONCEPTO("DIAST").Total
            Dim DiasMes As Integer
            DiasMes = ActualDiasMes + dias_en_Actual
            DiasMes = IIf(DiasMes < 0, 0, DiasMes)
            Dim diasImss As Integer
            Dim dias_Trabajados_Imss As Integer, Dias_Faltas As Integer, dias_Incapacidades_Imss As Integer

            ' The base days are the current (DVIG) plus pending (DPEND) days. The three
            ' absence-type concepts are subtracted later, not here.
            dias_Trabajados_Imss = mCONCEPTO("DVIG").Total + mCONCEPTO("DPEND").Total
            Dim diasOficiales As Integer
            diasOficiales = 0
            ' Adds one extra day for category "C" workers on a Q- or M-category month-end period
            ' in a 31-day month, but only when PagoConfianza is on and the operation is "N". In
            ' every other case diasOficiales stays 0.
            If diasMesPeriodoVcto = 31 And ((Mid(mPERIODO.Categoria, 1, 1) = "Q") Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And mTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                diasOficiales = 1
            End If
            mC = mCONCEPTOS("52")
            dias_Trabajados_Imss = dias_Trabajados_Imss + diasOficiales
            Dim dias_imss_Més_Actual_PAGAR As Integer, dias_imss_Més_Actual_RESERVAR As Integer, dias_imss_Més_Actual_CUOTA_FIJA As Integer
            Dim dias_imss_Més_Anterior_RESERVAR As Integer, dias_imss_Més_Anterior_PAGAR As Integer

            ' The three "current month" counts are identical: base days minus DINCAP, DIASM and
            ' DIAST. For example, DVIG 15, DPEND 0 and absences 2 + 0 + 1 give 12 days each.
            dias_imss_Més_Actual_PAGAR = dias_Trabajados_Imss - (mCONCEPTO("DINCAP").Total + mCONCEPTO("DIASM").Total + mCONCEPTO("DIAST").Total)
            dias_imss_Més_Actual_RESERVAR = dias_Trabajados_Imss - (mCONCEPTO("DINCAP").Total + mCONCEPTO("DIASM").Total + mCONCEPTO("DIAST").Total)
            dias_imss_Més_Actual_CUOTA_FIJA = dias_Trabajados_Imss - (mCONCEPTO("DINCAP").Total + mCONCEPTO("DIASM").Total + mCONCEPTO("DIAST").Total)
            ' The "previous month" counts also subtract dias_en_Actual. With DVIG 15, DAUS 15 and
            ' absences totalling 3, that gives 15 − 12 − 3 = 0. Every count is floored at zero
            ' just below, so absences can never make a contribution negative.
            dias_imss_Més_Anterior_RESERVAR = dias_Trabajados_Imss - dias_en_Actual - (mCONCEPTO("DINCAP").Total + mCONCEPTO("DIASM").Total + mCONCEPTO("DIAST").Total)
            dias_imss_Més_Anterior_PAGAR = dias_Trabajados_Imss - dias_en_Actual - (mCONCEPTO("DINCAP").Total + mCONCEPTO("DIASM").Total + mCONCEPTO("DIAST").Total)
            dias_imss_Més_Actual_PAGAR = IIf(dias_imss_Més_Actual_PAGAR < 0, 0, dias_imss_Més_Actual_PAGAR)
            dias_imss_Més_Actual_RESERVAR = IIf(dias_imss_Més_Actual_RESERVAR < 0, 0, dias_imss_Més_Actual_RESERVAR)
            dias_imss_Més_Actual_CUOTA_FIJA = IIf(dias_imss_Més_Actual_CUOTA_FIJA < 0, 0, dias_imss_Més_Actual_CUOTA_FIJA)
            dias_imss_Més_Anterior_RESERVAR = IIf(dias_imss_Més_Anterior_RESERVAR < 0, 0, dias_imss_Més_Anterior_RESERVAR)
            dias_imss_Més_Anterior_PAGAR = IIf(dias_imss_Més_Anterior_PAGAR < 0, 0, dias_imss_Més_Anterior_PAGAR)
            ' A hand-entered amount takes precedence, with Cap1 checked first, then Cap2, then
            ' Cap3.
            If mC.Capturado Then
                ' The first non-zero captured field wins. If all three are zero, the concept is
                ' forced to 0 rather than computed.
                If mC.Cap1 <> 0 Then
                    mC.Total = mC.Cap1
                ElseIf mC.Cap2 <> 0 Then
                    mC.Total = mC.Cap2
                ElseIf mC.Cap3 <> 0 Then
                    mC.Total = mC.Cap3
                Else
                    mC.Total = 0
                End If
            Else
                '--------Validacion por Salario minimo------------------
                If mTRAB.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    'No se paga Imss
                    mCONCEPTO("52").Total = 0
                Else
                    ' This branch is reached only when the daily wage is at least SalarioMinimoDf
                    ' × 1.0452. For example, with a minimum of 200 the threshold is 209.04;
                    ' anything lower sets concept 52 to 0 and leaves 52A untouched.
                    Dim vacPagadas As Double, aguinaldoPagado As Double

                    vacPagadas = (mCONCEPTO("DVAC").Total * mCONCEPTO("21").Total + mCONCEPTO("30").Total) / 365 'Vacaciones Mensuales Pagadas
                    aguinaldoPagado = (mCONCEPTO("10").Total + mCONCEPTO("19").Total + mCONCEPTO("18").Total + mCONCEPTO("17").Total + mCONCEPTO("45").Total) / dias_Trabajados_Imss
                    Dim mSueldoIntegrado As Double
                    Dim mvales As String
                    mSueldoIntegrado = mTRAB.SueldoIntegrado
                    ' Picks the newest rate row whose FECHA is not after the current moment, since
                    ' rows are sorted descending. If no row qualifies, every rate stays at its
                    ' default of 0, so all five components, and therefore 52 and 52A, come out as
                    ' 0.
                    dtPorcIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If dtPorcIMSS.Length > 0 Then
                        rwPorcIMSS = dtPorcIMSS(0)
                        v_cpt = IIf(Not IsDBNull(rwPorcIMSS.Item("cpt")), rwPorcIMSS.Item("cpt"), 0)
                        v_pdt = IIf(Not IsDBNull(rwPorcIMSS.Item("pdt")), rwPorcIMSS.Item("pdt"), 0)
                        v_crpt = IIf(Not IsDBNull(rwPorcIMSS.Item("crpt")), rwPorcIMSS.Item("crpt"), 0)
                        v_ivt = IIf(Not IsDBNull(rwPorcIMSS.Item("ivt")), rwPorcIMSS.Item("ivt"), 0)
                        v_cvt = IIf(Not IsDBNull(rwPorcIMSS.Item("cvt")), rwPorcIMSS.Item("cvt"), 0)
                        ' The two salary-cap multipliers are held as Integer, so a fractional
                        ' value in the table is rounded by the implicit conversion.
                        v_cvst = IIf(Not IsDBNull(rwPorcIMSS.Item("cvst")), rwPorcIMSS.Item("cvst"), 0)
                        v_ivst = IIf(Not IsDBNull(rwPorcIMSS.Item("ivst")), rwPorcIMSS.Item("ivst"), 0)
                    End If
                    Dim cuota_imss_patronal As Double, enfermedades_imss As Double, rt As Double, retiro As Double, cv As Double

                    ' Applies only to the part of the integrated salary above three times the
                    ' daily base. For example, salary 500, base 100, rate 1.1 and 12 days give
                    ' (500 − 300) × 0.011 × 12 = 26.4. A salary at or under the cap gives a
                    ' negative product, which is clamped to 0.
                    cuota_imss_patronal = (mSueldoIntegrado - (valorUMA * 3)) * (v_cpt / 100) * dias_imss_Més_Actual_PAGAR 'Max 3 UMA
                    If cuota_imss_patronal < 0 Then cuota_imss_patronal = 0

                    ' The illness and risk components apply their rates to the whole integrated
                    ' salary with no cap, each multiplied by its own (currently equal)
                    ' current-month day count.
                    enfermedades_imss = (mSueldoIntegrado) * (v_pdt / 100) * dias_imss_Més_Actual_RESERVAR
                    rt = mSueldoIntegrado * (v_crpt / 100) * dias_imss_Més_Actual_CUOTA_FIJA
                    ' The retirement base is capped at v_ivst times the daily base. For example,
                    ' with v_ivst 25 and base 100, a salary of 3000 is charged on 2500 and a
                    ' salary of 2000 on 2000. Both cases use the previous-month day count.
                    If mTRAB.SueldoIntegrado >= (v_ivst * valorUMA) Then
                        retiro = valorUMA * v_ivst * (v_ivt / 100) * dias_imss_Més_Anterior_RESERVAR
                    Else
                        retiro = mTRAB.SueldoIntegrado * (v_ivt / 100) * dias_imss_Més_Anterior_RESERVAR
                    End If

                    ' The old-age (cv) component uses the same cap rule with its own multiplier
                    ' v_cvst and rate v_cvt.
                    If mTRAB.SueldoIntegrado >= (v_cvst * valorUMA) Then
                        cv = valorUMA * v_cvst * (v_cvt / 100) * dias_imss_Més_Anterior_PAGAR
                    Else
                        cv = mTRAB.SueldoIntegrado * (v_cvt / 100) * dias_imss_Més_Anterior_PAGAR
                    End If

                    If cuota_imss_patronal < 0 Then
                        cuota_imss_patronal = 0
                    End If
                    ' Concept 52 is the sum of all five components. 52A receives only retiro + cv,
                    ' and d_52A later keeps that value unless it was captured by hand.
                    mCONCEPTO("52").Total = cuota_imss_patronal + enfermedades_imss + rt + retiro + cv
                    mCONCEPTO("52A").Total = retiro + cv
                End If
            End If
        Catch ex As Exception
            ' On failure the message names the method, and any totals assigned before the error
            ' remain in the collection.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 52A keeps the amount written by d_52 unless it was captured, in which case Cap1
    ''' replaces it. Both exempt and taxed parts are always reset to zero.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Refund concept 52D only ever receives a captured Cap1; otherwise its Total is left as found.
    ''' Its exempt and taxed parts are zeroed either way.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 in step. A captured Cap1 is written to both, otherwise 53 copies
    ''' the total already held by 45, so 45 must be computed before this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc
                Dim mPER As CLS_PERIODO
                mTRAB = mTRABAJADOR
                mPER = mPERIODO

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

    ''' <summary>
    ''' Concept 53A takes Cap1 only when captured, and its exempt and taxed parts are always
    ''' cleared.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53B has no formula: it changes only when captured, taking Cap1.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                Dim mTRAB As CLS_TRABAJADORc
                mPER = mPERIODO
                mTRAB = mTRABAJADOR

                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Like 53B, concept 53C is set only from a captured Cap1.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                Dim mTRAB As CLS_TRABAJADORc
                mPER = mPERIODO
                mTRAB = mTRABAJADOR

                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured input wins; otherwise the amount is computed only for company "002" on a month-end
    ''' period and worker factor type SPA, SNA or SMB. Any other worker keeps the existing Total.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc
                Dim mPER As CLS_PERIODO
                mTRAB = mTRABAJADOR
                mPER = mPERIODO
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1

                ElseIf mTRAB.ClaveCompania.Trim = "002" And mPER.IsMesFin And (mTRAB.TipoFactor.Trim = "SPA" Or mTRAB.TipoFactor.Trim = "SNA" Or mTRAB.TipoFactor.Trim = "SMB") Then
                    ' The deduction is 0.1% of concept 53. For example, 1000 in vouchers gives 1,
                    ' so d_53 must have run first.
                    .Item("53D").Total = (.Item("53").Total * (0.001))
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A always receive the same value. A captured Cap1 of zero changes neither,
    ''' while the uncaptured path copies concept 42's total.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                If .Item("54").Capturado Then

                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If

                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Payroll type 6 overrides the copy and zeroes both savings-fund concepts.
                    If mPER.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Advance concept 54D is set only from a captured Cap1; otherwise it is left as found.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                Dim mTRAB As CLS_TRABAJADORc
                mPER = mPERIODO
                mTRAB = mTRABAJADOR
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 55 with a captured Cap1 or with the shared CalculaPensionAlimenticia result.
    ''' That result is built from totals of perceptions (PERC), concept 51A, social security (52)
    ''' and NOGR, so those must be computed beforehand.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Dim mCO As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO

        Try
            mTRAB = mTRABAJADOR
            mCO = mCONCEPTOS
            mPER = mPERIODO
            '-------------------------
            If mCO("55").Capturado Then
                mCO("55").Total = mCO("55").Cap1
            Else
                Dim mPension As Double
                ' Concepts 51, 51B and 51C are summed and passed as one argument.
                mPension = (mCO("51").Total) + (mCO("51B").Total) + (mCO("51C").Total)

                ' The worker's basic record is loaded right before the calculation call, which
                ' takes the company, worker, payroll type and period keys.
                mTRAB.LoadKardexBasico()
                mCO("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRAB.ClaveCompania, mTRAB.Clave, mPER.TipoNomina, mPER.Clave,
                                                                    mCO("PERC").Total, mPension,
                                                                    mCO("51A").Total, mCO("52").Total,
                                                                    0, 0, 0, 0, 0, 0, mCO("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the housing-credit deduction, concept 56. Captured amounts win with Cap1, Cap2,
    ''' Cap3 precedence; otherwise the method derives a day count, then applies one of three
    ''' formulas selected by TipoCredito.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mC As CLS_CONCEPTO
        Dim mPER As CLS_PERIODO
        Dim mCO As CLS_COLLECTION_CONCEPTOS
        Dim mTR As CLS_TRABAJADORc
        Dim valorSubsidio, v_diasDescuentoInfonavit, diasImss, salarioMinimo, salarioMinimoZ, UMAPeriod, salarioMinimoMesAnt As Double
        Dim row_IMSS() As DataRow
        Dim credit As Double = 0
        Dim diasEntre As Integer
        Dim diasEntreCadena As String
        Dim dataRrow() As DataRow
        Dim factorSubsidio As Object
        Try
            mPER = mPERIODO
            mCO = mANUALES

            mTR = mTRABAJADOR
            ' Monthly divisor: a flat 30 for category "C" workers, otherwise the real length of
            ' the starting month, so a February period gives 28 or 29.
            UMAPeriod = IIf(mTR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month))
            Dim DiasDobleQuincena As Integer = 0
            ' Same extra-day rule as in d_52, except that the operation code is not checked here.
            If Date.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month) = 31 And ((Mid(mPERIODO.Categoria, 1, 1) = "Q") Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And mTR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                DiasDobleQuincena = 1
            End If
            mC = mCONCEPTOS("56")
            If mC.Capturado Then

                If mC.Cap1 <> 0 Then
                    mC.Total = mC.Cap1
                ElseIf mC.Cap2 <> 0 Then
                    mC.Total = mC.Cap2
                ElseIf mC.Cap3 <> 0 Then
                    mC.Total = mC.Cap3
                Else
                    mC.Total = 0
                End If

            Else

                ' Workers marked with movement type 1 pay nothing this period.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then 'Si la persona está Reingreso o Nuevas 
                    mC.Total = 0
                Else
                    ' Credit types outside 1–4 skip every formula, so Total keeps its prior value.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        '----------------------Calcula los días de Descuento -----------------------
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional mode starts from the worker's stored day count and
                            ' subtracts one day per absence row (types F, O, P, R, S) and per
                            ' incapacity row (types I, M, T) dated from the credit start to the
                            ' period end. The result is floored at 0.
                            diasImss = mTRABAJADOR.DiasCalculoInfonavit
                            '------------------Dias Faltas---------
                            diasEntreCadena = "(cve146='" & mTR.Clave.Trim & "') and (fha194>='" & Format(mTR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            dataRrow = gdtFALTAS.Select(diasEntreCadena)
                            diasEntre = dataRrow.Length
                            '----------------
                            diasEntreCadena = "(CLAVE_TRABAJADOR='" & mTR.Clave.Trim & "') and (FECHA>='" & Format(mTR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            dataRrow = gdtINCAPACIDADES.Select(diasEntreCadena)
                            diasEntre += dataRrow.Length
                            diasImss -= diasEntre
                            If diasImss <= 0 Then diasImss = 0

                        Else 'es Integrado
                            ' Integrated mode adds payroll, vacation, DIASC, pending and SEPD
                            ' days, plus the 31-day extra day when it applies.
                            diasImss = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            diasImss += DiasDobleQuincena

                        End If
                        '-------------------------------------
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' For credits granted on or before the literal cutoff date, the
                            ' percentage comes from the gdtDESCUENTOsINFONAVIT table. Later
                            ' credits use ValorCredito directly as the percentage.
                            If Date.Compare(mTR.FechaOtorgamiento, "30/1/1998") <= 0 Then
                                salarioMinimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                salarioMinimoZ = mTR.SueldoIntegrado / salarioMinimo
                                ' The salary is expressed as a multiple of the daily base, and the
                                ' row whose range satisfies lower < multiple ≤ upper is used. For
                                ' example, salary 500 over base 100 is 5, matching a (4, 5] row.
                                ' If no row matches, credit stays 0.
                                row_IMSS = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & salarioMinimoZ & " AND Rango_superior >= " & salarioMinimoZ)
                                If row_IMSS.Length > 0 Then
                                    If mTR.ValorCredito = 20 Then
                                        credit = row_IMSS(0).Item("20%")
                                    ElseIf mTR.ValorCredito = 25 Then
                                        credit = row_IMSS(0).Item("25%")
                                    ElseIf mTR.ValorCredito = 30 Then
                                        credit = row_IMSS(0).Item("30%")
                                    Else
                                        ' Percentages other than 20, 25 or 30 fall back to the
                                        ' worker's own ValorCredito.
                                        credit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                credit = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage of integrated salary times days. For example, 20% of 400
                            ' × 15 days gives 1200.
                            mC.Total = credit * (mTRABAJADOR.SueldoIntegrado * diasImss) / 100
                            '_________________VALOR DE REDUCCION DE CREDITO_____________________
                            valorSubsidio = mTRABAJADOR.SueldoIntegrado * UMAPeriod * (credit / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Fixed monthly amount prorated by days. For example, 3000 / 30 × 15
                            ' gives 1500.
                            mC.Total = (mTRABAJADOR.ValorCredito / UMAPeriod) * diasImss
                            '_________________VALOR DE REDUCCION DE CREDITO_____________________
                            valorSubsidio = mTRABAJADOR.ValorCredito
                            valorSubsidio = (valorSubsidio / 30) * UMAPeriod

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            If gPARAMS02.FactorSubcidio > 0 Then
                                factorSubsidio = gPARAMS02.FactorSubcidio
                                ' Multiplier of the subsidy factor, doubled and spread over the
                                ' bimester's days. For example, factor 100, credit 20, Dias_Bim 61
                                ' and 15 days give 2000 × 2 / 61 × 15 ≈ 983.61.
                                mC.Total = ((factorSubsidio * mTRABAJADOR.ValorCredito) * 2 / mPER.Dias_Bim) * diasImss
                                '_________________VALOR DE REDUCCION DE CREDITO_____________________
                                valorSubsidio = (factorSubsidio * mTRABAJADOR.ValorCredito)
                                valorSubsidio = (valorSubsidio / 30) * UMAPeriod
                            Else
                                ' Without a positive factor, the same formula uses the UMA or the
                                ' minimum wage, according to concept 56's AplicaUma flag.
                                salarioMinimoMesAnt = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mC.Total = (salarioMinimoMesAnt * mTRABAJADOR.ValorCredito) * 2 / mPER.Dias_Bim * diasImss
                                '_________________VALOR DE REDUCCION DE CREDITO_____________________
                                valorSubsidio = (salarioMinimoMesAnt * mTRABAJADOR.ValorCredito)
                                valorSubsidio = (valorSubsidio / 30) * UMAPeriod
                            End If

                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reimbursement concept 56B is set only from a captured Cap1; otherwise it is left unchanged.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPER As CLS_PERIODO
                Dim mTRAB As CLS_TRABAJADORc
                mPER = mPERIODO
                mTRAB = mTRABAJADOR

                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

End Class
