' Payroll deduction formulas, one function per deduction concept, all working on a shared
' collection of concepts looked up by code. Each function first checks whether the concept was
' captured by hand (Capturado) and, if so, usually copies Cap1 into Total; otherwise it derives
' Total from other concepts, worker data, global parameters and lookup tables. The functions end
' without a Return, so results travel only through the collection's fields. Several read totals
' that other formulas write, such as 52 read by 55, 56 read by 66 and 42 read by 54, so they see
' whatever value those concepts hold when called. Exceptions are caught and shown in a message box
' rather than rethrown.
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESO
Imports LORVAVEX.ESPIRIT.CALCULO.ResultadoConceptos
Imports LORVAVEX.ESPIRIT.CALCULO.GENERALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_PARAMS
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the worker's IMSS contribution into concept 52, using the integrated daily wage,
    ''' contribution rates from the newest dbPORCIMSS row and day counts net of incapacity and
    ''' absences. A hand-captured value bypasses the whole calculation.
    ''' </summary>
    Function d_52_Imss( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_52_Imss
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim mt As CLS_TRABAJADORc = mTRABAJADOR
            Dim manual As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The base unit is the daily UMA when concept 52 has AplicaUma set to "SI", and the
            ' minimum wage otherwise; it sets the 3-unit threshold and the caps below.
            Dim uma As Double = IIf(mc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim valorUMA As Double = IIf(mc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Number of days in the month the period starts in; it is only compared with 31 in the
            ' extra-day check.
            Dim diasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim mEspecial As Integer
            Dim mDiasAus As Integer

            mEspecial = manual("DAUS").AcumuladoMensual
            mEspecial = mEspecial - (manual("DINCAP").AcumuladoMensual + manual("DIASM").AcumuladoMensual + manual("DIAST").AcumuladoMensual)
            If mDiasAus >= 7 Then mEspecial = mEspecial - 7 Else mEspecial = 0


            ' Absences for this period, less incapacity days and days counted under DIASM and
            ' DIAST, because those are subtracted separately from every day count below.
            Dim DiasAus As Integer = mc("DAUS").Total
            DiasAus = DiasAus - (mc("DINCAP").Total + mc("DIASM").Total + mc("DIAST").Total)

            Dim TotDiasAus As Integer = mEspecial + DiasAus
            TotDiasAus = IIf(TotDiasAus < 0, 0, TotDiasAus)

            '*********************************************************
            Dim diasT52 As Integer = mc("DVIG").Total +
                                     mc("DPEND").Total +
                                     mc("DVAC").Total +
                                     mc("SEPD").Total +
                                     mc("DVAA").Total +
                                     mc("SEPVA").Total

            ' Adds one day only when the month has 31 days, the period category starts with "Q" or
            ' "M", the period closes the month, the worker's CategoriaFactor is "C" and the
            ' PagoConfianza parameter is on.
            Dim iRet As Integer = 0
            If diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mt.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                iRet = 1
            End If

            Dim c As CLS_CONCEPTO = mCONCEPTOS("52")

            ' Example: 15 days from the listed day concepts plus iRet 1 gives diasT52 = 16.
            diasT52 = diasT52 + iRet
            ' The first three counts are the same base less incapacity days; the _SIND counts also
            ' subtract DiasAus. With diasT52 16, DINCAP 2, DIASM and DIAST 0 and DiasAus 1,
            ' dia_IMSS is 14 and dia_IMSS_SIND is 13.
            Dim dia_IMSS As Integer = diasT52 -
                                      (mc("DINCAP").Total +
                                      mc("DIASM").Total +
                                      mc("DIAST").Total)
            Dim dia_INFO As Integer = diasT52 -
                                      (mc("DINCAP").Total +
                                      mc("DIASM").Total +
                                      mc("DIAST").Total)
            Dim dia_ISPT As Integer = diasT52 -
                                      (mc("DINCAP").Total +
                                      mc("DIASM").Total +
                                      mc("DIAST").Total)
            Dim dia_IMSS_SIND As Integer = diasT52 -
                                           DiasAus -
                                           (mc("DINCAP").Total +
                                           mc("DIASM").Total +
                                           mc("DIAST").Total)
            Dim dia_INFO_SIND As Integer = diasT52 -
                                           DiasAus -
                                           (mc("DINCAP").Total +
                                           mc("DIASM").Total +
                                           mc("DIAST").Total)

            ' Clamps every day count at zero so a large number of incapacity days can never
            ' produce a negative contribution.
            dia_IMSS = IIf(dia_IMSS < 0, 0, dia_IMSS)
            dia_INFO = IIf(dia_INFO < 0, 0, dia_INFO)
            dia_ISPT = IIf(dia_ISPT < 0, 0, dia_ISPT)
            dia_IMSS_SIND = IIf(dia_IMSS_SIND < 0, 0, dia_IMSS_SIND)
            dia_INFO_SIND = IIf(dia_INFO_SIND < 0, 0, dia_INFO_SIND)


            ' A captured amount replaces the calculated contribution.
            If c.Capturado Then
                mc("52").Total = c.Cap1
            Else
                'Parte II
                ' PRIMA DOMINICAL
                'fraccion diaria
                Dim primaDom As Double
                primaDom = (((mc("DVAC").Total + mc("DVAA").Total + mc("SEPVA").Total) * mc("21").Total) + mc("30").Total) / 365


                'Calculo del salario diario integrado

                'Parte I
                'salarios diarios propiamente dichos
                Dim sdp As Double

                sdp = (mc("10").Total + mc("19").Total + mc("18").Total + mc("17").Total + mc("45").Total) / diasT52


                'calculo del SDI
                Dim sdi As Double
                ' The contribution uses the SDI stored on the worker record.
                sdi = mt.SueldoIntegrado

                'calculo de las cuotas del seguro social
                'cuota obrera
                Dim dtCuota As DataTable
                Dim dr As DataRow()
                Dim dw As DataRow

                Dim cgmp As Double, cgep As Double, ivp As Double
                Dim cgmsp As Double, ivsp As Double
                Dim tvs As Integer, tvsS As Integer


                ' Takes the rates row with the latest FECHA that is not after the current moment,
                ' by sorting descending and keeping the first match.
                dr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                ' With no matching row every rate and cap stays 0, so all the contribution parts
                ' below come out as 0.
                If dr.Length > 0 Then
                    dw = dr(0)
                    cgmp = IIf(IsDBNull(dw("cpt")) = False, dw("cpt"), 0)
                    cgep = IIf(IsDBNull(dw("pdt")) = False, dw("pdt"), 0)
                    ivp = IIf(IsDBNull(dw("crpt")) = False, dw("crpt"), 0)
                    cgmsp = IIf(IsDBNull(dw("ivt")) = False, dw("ivt"), 0)
                    ivsp = IIf(IsDBNull(dw("cvt")) = False, dw("cvt"), 0)

                    tvs = IIf(IsDBNull(dw("cvst")) = False, dw("cvst"), 0)
                    tvsS = IIf(IsDBNull(dw("ivst")) = False, dw("ivst"), 0)
                End If

                'cuotas gmp gmsp esp ivsp ivp 
                Dim cgm As Double, cge As Double, iv As Double, cgms As Double, ivs As Double


                ' Only the part of the SDI above three base units pays this rate. Example: SDI
                ' 500, base 100, rate 1.1 and 14 days gives (500 - 300) * 0.011 * 14 = 30.8; an
                ' SDI below 300 gives a negative value, which is set to 0.
                cgm = (sdi - (uma * 3)) * (cgmp / 100) * dia_IMSS
                If cgm < 0 Then cgm = 0

                ' These two parts apply their rates to the full SDI over their own day counts.
                cge = (sdi) * (cgep / 100) * dia_INFO

                iv = (sdi) * (ivp / 100) * dia_ISPT

                ' The wage base is capped at tvsS base units. Example: tvsS 25 and base 100 cap it
                ' at 2500, so an SDI of 3000 is charged on 2500 while an SDI of 2000 is charged on
                ' 2000.
                If mt.SueldoIntegrado >= tvsS * uma Then
                    ivs = (uma * tvsS) * (cgmsp / 100) * dia_IMSS_SIND
                Else
                    ivs = (mt.SueldoIntegrado) * (cgmsp / 100) * dia_IMSS_SIND
                End If

                ' Same capping rule using tvs base units, applied over the union-adjusted INFO day
                ' count.
                If mt.SueldoIntegrado >= tvs * uma Then
                    cgms = (uma * tvs) * (ivsp / 100) * dia_INFO_SIND
                Else
                    cgms = (mt.SueldoIntegrado) * (ivsp / 100) * dia_INFO_SIND
                End If

                If cgm < 0 Then cgm = 0
                ' Concept 52 holds the sum of all five parts.
                mc("52").Total = cgm + cge + iv + ivs + cgms

                ' When the daily wage is below the minimum wage times 1.0452 (for example below
                ' 209.04 when the minimum is 200), the amount is moved to CUOO and both 52 and 52A
                ' are set to 0.
                If mt.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    mc("52").Total = 0
                    mc("52A").Total = 0
                    mc("CUOO").Total = cgm + cge + iv + ivs + cgms
                End If

            End If
        Catch ex As Exception
            ' Errors are only reported on screen; concept totals keep whatever values were set
            ' before the failure.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the extraordinary union fee, concept 53A, from the captured Cap1; when nothing is
    ''' captured, Total keeps its prior value.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_53A_CUOTA_SIND_EXTRAORD_

        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mc("53A").Capturado Then
                mc("53A").Total = mc("53A").Cap1
            Else
            End If

            ' Exento and Gravado are set to 0 in every case, captured or not.
            mc("53A").Exento = 0
            mc("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the savings fund concepts 54 and 54A with the same amount: the captured Cap1 when
    ''' present, otherwise the current total of concept 42.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_54_FONDO_AHORRO_
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            If mc("54").Capturado Then
                mc("54").Total = mc("54").Cap1
                mc("54A").Total = mc("54").Cap1
            Else
                If mc("54").Capturado Then
                    mc("54").Total = mc("54").Cap1
                    mc("54A").Total = mc("54").Cap1
                Else
                    ' Both 54 and 54A mirror concept 42, so 42 must already hold its value for the
                    ' period when this runs.
                    mc("54").Total = mc("42").Total
                    mc("54A").Total = mc("42").Total
                    ' Balances are copied from the balance collection only for codes it contains,
                    ' leaving any other Saldo unchanged.
                    If mSALDOS.Item("54") IsNot Nothing Then mc("54").Saldo = mSALDOS.Item("54").Saldo
                    If mSALDOS.Item("54A") IsNot Nothing Then mc("54A").Saldo = mSALDOS.Item("54A").Saldo
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the alimony deduction, concept 55, from a captured amount or from the shared
    ''' CalculaPensionAlimenticia routine.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            ) As Object 'Implements I_FORMULARIO.d_55_PENSION_ALIMENTICIA_
        Try
            Dim mt As CLS_TRABAJADORc = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            If mc("55").Capturado Then
                mc("55").Total = mc("55").Cap1
            Else
                ' Profit-sharing amount, summed from concepts 51, 51B and 51C.
                Dim ptu As Double = mc("51").Total + mc("51B").Total + mc("51C").Total
                ' The worker's basic record is loaded before the calculation call, which also
                ' receives the worker's company and key.
                mt.LoadKardexBasico()
                ' Passes perceptions, profit sharing, 51A, the IMSS total in 52 and NOGR, with
                ' zeros in the six remaining amount slots; the result depends on 52 already being
                ' computed.
                mc("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mt.ClaveCompania, mt.Clave, p.TipoNomina, p.Clave, mc("PERC").Total, ptu, mc("51A").Total, mc("52").Total, 0, 0, 0, 0, 0, 0, mc("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT credit deduction, concept 56, according to the worker's credit type:
    ''' a percentage of the SDI, a fixed amount prorated over days, or a multiple of the base unit.
    ''' </summary>
    Function d_56_CreditoInfonavit(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.d_56_CreditoInfonavit
        Try
            Dim c As CLS_CONCEPTO
            Dim p As CLS_PERIODO = mPERIODO
            Dim manual As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mt As CLS_TRABAJADORc = mTRABAJADOR
            Dim abc As Double
            Dim d As Double
            Dim diasBim As Double = DateTime.DaysInMonth(p.FechaInicial.Year, p.FechaInicial.Month)

            Dim iRet As Integer = 0
            ' Same extra-day rule as in the IMSS formula; here the days-in-month value is named
            ' diasBim.
            If diasBim = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mt.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                iRet = 1
            End If

            c = mCONCEPTOS("56")
            If c.Capturado Then
                c.Total = c.Cap1
            Else
                ' A movement type of 1 sets the deduction to 0; credit types other than 1 to 4
                ' leave Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then '11/08/2010
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional credits start from the worker's configured day count
                            ' and subtract absences and incapacities recorded since the credit
                            ' start date.
                            abc = mTRABAJADOR.DiasCalculoInfonavit
                            ' Single quotes in the worker key are doubled so the key stays one
                            ' literal inside the DataTable filter; dates are formatted dd/MM/yyyy
                            ' to compare with the stored columns.
                            Dim faltas As String = "(cve146='" & mt.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mt.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(p.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim registros As DataRow() = gdtFALTAS.Select(faltas)
                            Dim total As Integer = registros.Length
                            faltas = "(CLAVE_TRABAJADOR='" & mt.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mt.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(p.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            registros = gdtINCAPACIDADES.Select(faltas)
                            total = total + registros.Length
                            ' Each matching absence row and incapacity row removes one day; the
                            ' result is clamped at 0.
                            abc = abc - total
                            If abc <= 0 Then abc = 0
                        Else
                            ' Non-proportional credits count the period's payroll, vacation,
                            ' pending and separation days, plus the extra day.
                            abc = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total
                            abc = abc + iRet
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            Dim _porcentaje As Double = 0
                            ' Credits granted on or before the cutoff date take their percentage
                            ' from the discount table by wage band; later credits use ValorCredito
                            ' directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                Dim uma As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim cociente As Double = mTRABAJADOR.SueldoIntegrado / uma
                                ' Bands are matched with the lower bound excluded and the upper
                                ' bound included; an SDI of 3.5 times the base unit falls in a
                                ' band whose range runs above 3 up to 4.
                                Dim dr As DataRow() = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & cociente & " AND Rango_superior >= " & cociente)

                                If dr.Length > 0 Then
                                    ' ValorCredito 20, 25 or 30 selects the matching table column;
                                    ' any other value is used as the percentage itself. With no
                                    ' matching band the percentage stays 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        _porcentaje = dr(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        _porcentaje = dr(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        _porcentaje = dr(0)("30%")
                                    Else
                                        _porcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                _porcentaje = mTRABAJADOR.ValorCredito
                            End If

                            ' Example: 20 percent, SDI 300 and 15 days gives 20 * (300 * 15) / 100
                            ' = 900.
                            c.Total = (_porcentaje * (mTRABAJADOR.SueldoIntegrado * abc)) / 100

                            d = (mTRABAJADOR.SueldoIntegrado * diasBim) * (_porcentaje / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 spreads ValorCredito over the days of the month. Example:
                            ' 3100 / 31 * 15 days = 1500.
                            c.Total = mTRABAJADOR.ValorCredito / diasBim * abc
                            d = mTRABAJADOR.ValorCredito

                            d = d / 30 * diasBim
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim uma As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Type 3 charges ValorCredito base units, doubled and spread over
                            ' Dias_Bim. Example: base 100, ValorCredito 30, Dias_Bim 60 and 15
                            ' days gives 100 * 30 * 2 / 60 * 15 = 1500.
                            c.Total = (uma * mTRABAJADOR.ValorCredito * 2 / p.Dias_Bim) * abc
                            d = uma * mTRABAJADOR.ValorCredito
                            d = d / 30 * diasBim
                        End If

                    End If
                Else
                    c.Total = 0
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the INFONAVIT adjustment, concept 56A, from the captured Cap1 only; otherwise Total is
    ''' left as it was.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,                                 ByVal mPERIODO As CLS_PERIODO,                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_56A_AJUSTE_INFONAVIT_
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS
            mc = mCONCEPTOS
            If mc("56A").Capturado Then
                mc("56A").Total = mc("56A").Cap1
            Else
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee, concept 58, as a fixed amount or a percentage of the days' pay,
    ''' unless a value is captured.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(
             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
             ) As Object 'Implements I_FORMULARIO.d_58_CUOTA_SINDICAL_
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim mt As CLS_TRABAJADORc = mTRABAJADOR
            Dim manual As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mc("58").Capturado Then
                mc("58").Total = mc("58").Cap1
            Else
                If gPARAMS02.CuotaSindicalMonto > 0 Then
                    mc("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                ' When both parameters are positive the percentage result overwrites the fixed
                ' amount. Example: 15 days plus 0 separation days minus 2 absences gives 13, times
                ' daily wage 200 times 0.01 = 26. With neither parameter positive, Total is not
                ' changed.
                If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                    Dim diasMensuales As Double = mc("DVIG").Total + mc("SEPD").Total - mc("DAUS").Total
                    mc("58").Total = diasMensuales * mt.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the cafeteria deduction, concept 59, from captured data only.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            ) As Object 'Implements I_FORMULARIO.d_59_COMEDOREMPLEADOS_
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim mt As CLS_TRABAJADORc = mTRABAJADOR

            ' Reset first, so a worker without captured data always ends with 0.
            mc("59").Total = 0
            ' Comedor
            If mc("59").Capturado Then
                If mc("59").Cap1 <> 0 Then
                    mc("59").Total = mc("59").Cap1
                ElseIf mc("59").Cap2 <> 0 Then
                    mc("59").Total = mc("59").Cap2 * gPARAMS02.Alimentos
                Else
                    mc("59").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the life insurance deduction, concept 60A: the captured amount, or the union or the
    ''' non-union parameter chosen by CategoriaFactor.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            ) As Object 'Implements I_FORMULARIO.d_60A_SEGURO_VIDA_
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mt As CLS_TRABAJADORc = mTRABAJADOR

            mc("60A").Total = 0
            ' seguro de vida
            If mc("60A").Capturado Then
                mc("60A").Total = mc("60A").Cap1
            Else
                If mt.CategoriaFactor = "S" Then 'Sindicalizado
                    mc("60A").Total = gPARAMS02.SeguroVidaSindicato
                Else 'Confianza
                    mc("60A").Total = gPARAMS02.SeguroVidaConfianza
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the salary advance, concept 61: Cap1 counts days charged at the daily wage, Cap2 is
    ''' a direct amount, and Cap1 wins when both are set. Without captured data Total is left
    ''' unchanged.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        ) As Object 'Implements I_FORMULARIO.d_61_ANTICIPO_SUELDO_
        Try
            Dim mt As CLS_TRABAJADORc = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mc("61").Capturado Then
                If mc("61").Cap1 <> 0 Then
                    mc("61").Total = mt.SueldoDiario * mc("61").Cap1
                ElseIf mc("61").Cap2 <> 0 Then
                    mc("61").Total = mc("61").Cap2
                Else
                    mc("61").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-fund loan deduction, concept 63, from the captured Cap1 only.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        ) As Object 'Implements I_FORMULARIO.d_63_PRES_CAJA_AHORRO_
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mc("63").Capturado Then
                mc("63").Total = mc("63").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets other deductions, concept 65, by turning the captured Cap1 into days of the daily wage
    ''' and back into an amount, giving Cap1 again up to floating-point rounding.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
        ) As Object 'Implements I_FORMULARIO.d_65_OTRAS_DEDUCCIONES_
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mc("65").Capturado Then
                Dim diasReales As Double = mc("65").Cap1 / mTRABAJADOR.SueldoDiario
                mc("65").Total = diasReales * mTRABAJADOR.SueldoDiario
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the housing insurance premium, concept 66, only while an INFONAVIT credit deduction
    ''' exists in concept 56, so 56 must be calculated first.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object 'Implements I_FORMULARIO.d_66_SEGURO_VIVIENDA_
        Try
            Dim mt As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim manual As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mc("56").Total <> 0 Then
                If mc("66").Capturado Then
                    mc("66").Total = mc("66").Cap1
                Else
                    ' Spreads the policy over the bimester and charges the remainder at bimester
                    ' end. Example: policy 30 over 4 periods charges 7.5 each; at the close, with
                    ' 22.5 already accumulated, it charges 30 - 22.5 = 7.5. Once the accumulated
                    ' amount reaches the policy, it charges 0.
                    If manual("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If p.IsBimestreFin Then
                            mc("66").Total = gPARAMS02.PolizaSeguroInfonavit - manual("66").AcumuladoBimestral
                        Else
                            mc("66").Total = gPARAMS02.PolizaSeguroInfonavit / p.PeriodosBimestre
                        End If
                    Else
                        mc("66").Total = 0
                    End If
                End If
            Else
                mc("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the responsibilities deduction, concept 68, from the captured Cap1 only; otherwise
    ''' Total is left as it was.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
            ) As Object 'Implements I_FORMULARIO.d_68_RESPONSABILIDADES_
        Try
            Dim mc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mc("68").Capturado Then
                mc("68").Total = mc("68").Cap1
            Else
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

End Class
