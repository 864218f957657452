' These methods compute payroll deduction concepts for one worker and one period by reading and
' writing entries of the shared CLS_COLLECTION_CONCEPTOS, keyed by concept code. Most follow one
' pattern: when a concept is marked Capturado, a captured amount (Cap1, or the first nonzero of
' Cap1 to Cap3) becomes its Total; otherwise a formula derives it from other concepts' totals,
' worker fields, gPARAMS02 and global DataTables. Several methods read totals written by others,
' so call order matters: d_55 reads "52", d_53 reads "45", d_53D reads "53" and d_54 reads "42".
' Each method catches its own exceptions and shows them in a message box, leaving already-written
' totals in place. None assigns a return value, so callers only see the changes made to the
' collection.
Imports ESPIRIT.FORMULARIO
Imports ESPIRIT.TABLAS
Imports ESPIRIT
Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 52 as the sum of five rate components over several day counts, and copies
    ''' the two salary-capped components into "52A". Rates come from the newest row of dbPORCIMSS
    ''' dated up to now.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try

            Dim mc_52 As CLS_CONCEPTO
            Dim Result As String
            Dim loRow As DataRow
            Dim llfila As Integer
            Dim pcpt, pdt, pcrpt, pivt, pcvt As Double
            Dim cvst, ivst As Integer
            Dim SdBcIMSS As Double
            Dim vSDI As Integer
            Dim c52, c52b, c52c, c52d, c52e, c52f, c52g As Double
            Dim aplicauma, aplicaumaAux As Double
            Dim diaPend As Integer

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim diaPF As Integer

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            ' MANUALES is not a local of this method, so this assignment replaces class-level
            ' state rather than a variable scoped to this call.
            MANUALES = mANUALES


            ' Concept 52's AplicaUma flag picks the daily reference amount. "SI" selects
            ' UMA_Diario and any other value selects SalarioMinimoDf. aplicaumaAux receives the
            ' same value.
            aplicauma = IIf(CONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            aplicaumaAux = IIf(CONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '----para corregir problema de calculo 2.2.4.18-----
            Dim diasMes As Integer
            ' Days in the calendar month of the period start. For example, a period starting in
            ' January gives 31, which the extra-day rule below checks.
            diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim diasVigentes As Integer
            ' Monthly accumulated DAUS days minus the monthly accumulations of DINCAP, DIASM and
            ' DIAST, all taken from the annual collection.
            diasVigentes = MANUALES.Item("DAUS").AcumuladoMensual
            diasVigentes = diasVigentes - (MANUALES.Item("DINCAP").AcumuladoMensual + MANUALES.Item("DIASM").AcumuladoMensual + MANUALES.Item("DIAST").AcumuladoMensual)
            'nuevo calculo
            If (diaPend >= 7) Then
                diasVigentes = diasVigentes - 7
            Else
                diasVigentes = 0
            End If

            Dim diasVigentesActual As Integer
            ' Current-period count built the same way from this period's totals. It is subtracted
            ' again at the day counts used for the two capped components.
            diasVigentesActual = CONCEPTOS.Item("DAUS").Total
            diasVigentesActual = diasVigentesActual - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)

            Dim diasVigentesTotales As Integer
            diasVigentesTotales = diasVigentes + diasVigentesActual
            diasVigentesTotales = IIf(diasVigentesTotales < 0, 0, diasVigentesTotales)
            '----para corregir problema de calculo 2.2.4.18------

            vSDI = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DPEND").Total
            ' diaPF adds at most one day to vSDI, and only when every condition below holds.
            diaPF = 0
            ''--para quin y primera con extemporaneo-----------
            If (diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N") Then
                diaPF = 1
            End If
            mc_52 = mCONCEPTOS.Item("52")
            vSDI = vSDI + diaPF
            Dim diasAus As Integer
            ' diasAus, dia and MDyMTdias all equal vSDI minus the DINCAP, DIASM and DIAST totals.
            ' MDyMTdetermDias and diasCesantia also subtract diasVigentesActual. Example: vSDI 15,
            ' DINCAP 2, DIASM 0, DIAST 1 gives 12; with diasVigentesActual 10 the last two become
            ' 2.
            diasAus = vSDI - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
            Dim dia As Integer
            dia = vSDI - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
            Dim MDyMTdias As Integer
            MDyMTdias = vSDI - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
            Dim MDyMTdetermDias As Integer
            MDyMTdetermDias = vSDI - diasVigentesActual - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)
            Dim diasCesantia As Integer
            diasCesantia = vSDI - diasVigentesActual - (CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total)

            ' Negative day counts are clamped to zero so that no component can turn into a credit.
            diasAus = IIf(diasAus < 0, 0, diasAus)
            dia = IIf(dia < 0, 0, dia)
            MDyMTdias = IIf(MDyMTdias < 0, 0, MDyMTdias)
            MDyMTdetermDias = IIf(MDyMTdetermDias < 0, 0, MDyMTdetermDias)
            diasCesantia = IIf(diasCesantia < 0, 0, diasCesantia)

            ' Capture precedence is Cap1, then Cap2, then Cap3, else 0. Only the Cap1 path also
            ' adds the amount to the DNOM total. No captured path writes 52A.
            If mc_52.Capturado Then
                If mc_52.Cap1 <> 0 Then
                    mc_52.Total = mc_52.Cap1
                    mCONCEPTOS.Item("DNOM").Total += mc_52.Cap1
                Else
                    If mc_52.Cap2 <> 0 Then
                        mc_52.Total = mc_52.Cap2
                    Else
                        If mc_52.Cap3 <> 0 Then
                            mc_52.Total = mc_52.Cap3
                        Else
                            mc_52.Total = 0
                        End If
                    End If
                End If

            Else


                ' Workers earning at or below SalarioMinimoDf get a zero concept 52. This branch
                ' leaves 52A untouched.
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS.Item("52").Total = 0
                Else

                    c52 = ((CONCEPTOS.Item("DVAC").Total * CONCEPTOS.Item("21").Total) + CONCEPTOS.Item("30").Total) / 365
                    c52b = (CONCEPTOS.Item("10").Total + CONCEPTOS.Item("19").Total + CONCEPTOS.Item("18").Total + CONCEPTOS.Item("17").Total + CONCEPTOS.Item("45").Total) / vSDI
                    SdBcIMSS = TRABAJADOR.SueldoIntegrado

                    ' Now is embedded as text in the filter, and rows are sorted newest first, so
                    ' loRows(0) is the latest rate set not after the current moment. If no row
                    ' matches, every rate stays 0 and all five components come out as 0.
                    Dim cel As String = "FECHA<='" & Now & "'"
                    Dim loRows() As DataRow = dbPORCIMSS.Select(cel, "FECHA DESC")
                    If loRows.Length > 0 Then
                        loRow = loRows(0)
                        ' DBNull columns become 0. cvst and ivst are integer multipliers of
                        ' aplicauma that act as salary caps below.
                        pcpt = IIf(IsDBNull(loRow.Item("cpt")), 0, loRow.Item("cpt"))
                        pdt = IIf(IsDBNull(loRow.Item("pdt")), 0, loRow.Item("pdt"))
                        pcrpt = IIf(IsDBNull(loRow.Item("crpt")), 0, loRow.Item("crpt"))
                        pivt = IIf(IsDBNull(loRow.Item("ivt")), 0, loRow.Item("ivt"))
                        pcvt = IIf(IsDBNull(loRow.Item("cvt")), 0, loRow.Item("cvt"))
                        cvst = IIf(IsDBNull(loRow.Item("cvst")), 0, loRow.Item("cvst"))
                        ivst = IIf(IsDBNull(loRow.Item("ivst")), 0, loRow.Item("ivst"))
                    End If
                    ' Applies pcpt only to the part of the integrated salary above three times
                    ' aplicauma. Example: salary 500, aplicauma 100, pcpt 0.4, 15 days gives
                    ' (500-300)*0.004*15 = 12. Below the threshold the result is negative and is
                    ' clamped to 0.
                    c52c = ((SdBcIMSS - (aplicauma * 3)) * (pcpt / 100)) * diasAus
                    If c52c < 0 Then c52c = 0
                    ' c52d and c52e apply pdt and pcrpt to the full integrated salary for each
                    ' counted day, with no cap.
                    c52d = (SdBcIMSS * (pdt / 100)) * dia
                    c52e = (SdBcIMSS * (pcrpt / 100)) * MDyMTdias
                    ' The base is capped at ivst times aplicauma. Example: ivst 25, aplicauma 100,
                    ' salary 3000 gives a base of 2500. Salaries below the cap use the salary
                    ' itself.
                    If TRABAJADOR.SueldoIntegrado >= (ivst * aplicauma) Then
                        c52f = ((aplicauma * ivst) * (pivt / 100)) * MDyMTdetermDias
                    Else
                        c52f = (TRABAJADOR.SueldoIntegrado * (pivt / 100)) * MDyMTdetermDias
                    End If

                    ' Same cap logic with cvst and pcvt, charged over diasCesantia.
                    If TRABAJADOR.SueldoIntegrado >= (cvst * aplicauma) Then
                        c52g = ((aplicauma * cvst) * (pcvt / 100)) * diasCesantia
                    Else
                        c52g = (TRABAJADOR.SueldoIntegrado * (pcvt / 100)) * diasCesantia
                    End If
                    If c52c < 0 Then c52c = 0
                    ' Concept 52 holds all five parts. 52A holds only the two capped parts, so it
                    ' is always a subset of 52.
                    CONCEPTOS.Item("52").Total = c52c + c52d + c52e + c52f + c52g
                    CONCEPTOS.Item("52A").Total = c52f + c52g
                End If
            End If
        Catch ex As Exception
            ' The message names the method. Any totals written before the failure are kept.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 overrides the 52A value written by d_52_Imss, but only if this runs
    ''' afterwards. Exento and Gravado are reset to 0 whether or not the concept is captured.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONPceptos As CLS_COLLECTION_CONCEPTOS
            CONPceptos = mCONCEPTOS
            With CONPceptos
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
    ''' There is no formula here: an uncaptured 52D keeps whatever Total it already had. Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONPceptos As CLS_COLLECTION_CONCEPTOS
            CONPceptos = mCONCEPTOS
            With CONPceptos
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
    ''' A captured Cap1 is written to both 53 and 45. Otherwise 53 mirrors 45, so after this call
    ''' the two totals are equal.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO, t As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.Item("53").Capturado Then
                CONCEPTOS.Item("53").Total = CONCEPTOS.Item("53").Cap1
                CONCEPTOS.Item("45").Total = CONCEPTOS.Item("53").Cap1
            Else
                CONCEPTOS.Item("53").Total = CONCEPTOS.Item("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 52A. A captured Cap1 becomes the Total, and the taxable and exempt parts are
    ''' always zeroed.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONPceptos As CLS_COLLECTION_CONCEPTOS
            CONPceptos = mCONCEPTOS
            With CONPceptos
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
    ''' Capture-only concept. Without a capture, 53B's Total is left as found.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.Item("53B").Capturado Then
                CONCEPTOS.Item("53B").Total = CONCEPTOS.Item("53B").Cap1
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept. Without a capture, 53C's Total is left as found.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.Item("53C").Capturado Then
                CONCEPTOS.Item("53C").Total = CONCEPTOS.Item("53C").Cap1
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads concept 53, so it must run after d_53_VALES_DESPENSA_ for the derived value to be
    ''' current.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.Item("53D").Capturado Then
                CONCEPTOS.Item("53D").Total = CONCEPTOS.Item("53D").Cap1
            Else
                ' Derivation applies only for ClaveCompania "002" at month-end with TipoFactor
                ' SPA, SNA or SMB. Example: a 53 total of 1500 gives 1.5. In every other case 53D
                ' is left unchanged.
                If TRABAJADOR.ClaveCompania.Trim = "002" And PERIODO.IsMesFin And
                   (TRABAJADOR.TipoFactor.Trim = "SPA" Or TRABAJADOR.TipoFactor.Trim = "SNA" Or TRABAJADOR.TipoFactor.Trim = "SMB") Then
                    CONCEPTOS.Item("53D").Total = CONCEPTOS.Item("53").Total * 0.001
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 54 and its companion 54A together, either from the capture or from concept 42.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONPceptos As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            CONPceptos = mCONCEPTOS
            PERIODO = mPERIODO
            With CONPceptos
                If .Item("54").Capturado Then
                    ' A captured but zero Cap1 leaves both 54 and 54A as they were, rather than
                    ' zeroing them.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' TipoNomina 6 overrides the copy from 42 with zero.
                    If PERIODO.TipoNomina = 6 Then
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
    ''' Capture-only concept. Without a capture, 54D's Total is left as found.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.Item("54D").Capturado Then
                CONCEPTOS.Item("54D").Total = CONCEPTOS.Item("54D").Cap1
            Else

            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim PctPA, BaseGrava, BaseNoGrava As Double

            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS.Item("55").Capturado Then
                CONCEPTOS.Item("55").Total = CONCEPTOS.Item("55").Cap1
            Else
                ' The base passed on is the sum of concepts 51, 51B and 51C.
                BaseGrava = CONCEPTOS.Item("51").Total + CONCEPTOS.Item("51B").Total + CONCEPTOS.Item("51C").Total
                ' Loads the worker's kardex before the calculation call that uses the worker and
                ' company keys.
                TRABAJADOR.LoadKardexBasico()

                ' Passes PERC, the base, 51A, 52 and NOGR, plus six literal zeros. Because it
                ' reads 52, this method must run after d_52_Imss.
                CONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TRABAJADOR.ClaveCompania, TRABAJADOR.Clave, PERIODO.TipoNomina, PERIODO.Clave, CONCEPTOS.Item("PERC").Total,
                                                                                    BaseGrava, CONCEPTOS.Item("51A").Total, CONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, CONCEPTOS.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes credit concept 56 from one of three credit types, using a day count that is either
    ''' proportional since the credit start or built from this period's day concepts.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOsMan As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim c56 As CLS_CONCEPTO
            Dim SalNeto As Double
            Dim vDias, DiasBim As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim ss As String
            Dim tt As DataRow()
            Dim cFaltas As Integer
            Dim PorcentajeInfonavit As Double = 0
            Dim DescVsInfonavit() As DataRow

            Dim aplicauma As Double


            PERIODO = mPERIODO
            CONCEPTOsMan = mANUALES


            TRABAJADOR = mTRABAJADOR

            ' Category "C" workers use a fixed 30-day month. Everyone else uses the real length of
            ' the period's starting month.
            DiasBim = IIf(TRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month))
            Dim PagoConfianza As Integer = 0

            'para quin y primera con extemporaneo
            If DiasBim = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or (Mid(mPERIODO.Categoria, 1, 1) = "M")) And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                PagoConfianza = 1
            End If


            c56 = mCONCEPTOS.Item("56")
            ' The first nonzero of Cap1, Cap2 and Cap3 wins and exits immediately. If all are
            ' zero, the Total is set to 0.
            If c56.Capturado Then

                If c56.Cap1 <> 0 Then
                    c56.Total = c56.Cap1
                    Exit Function
                End If
                If c56.Cap2 <> 0 Then
                    c56.Total = c56.Cap2
                    Exit Function
                End If
                If c56.Cap3 <> 0 Then
                    c56.Total = c56.Cap3
                    Exit Function
                End If
                c56.Total = 0
            Else

                ' Tipo_mov_infonavit equal to 1 forces a zero total. Credit types outside 1 to 4
                ' leave the Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If TRABAJADOR.TipoCredito = 1 Or TRABAJADOR.TipoCredito = 2 Or TRABAJADOR.TipoCredito = 3 Or TRABAJADOR.TipoCredito = 4 Then

                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' per absence row (types F, O, P, R, S) and per incapacity row (I, M, T)
                        ' dated from the credit start to the period end. Example: 30 days, 2
                        ' absences and 1 incapacity gives 27. The result is floored at 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            vDias = mTRABAJADOR.DiasCalculoInfonavit
                            ss = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & _
                                "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            tt = gdtFALTAS.Select(ss)
                            cFaltas = tt.Length

                            ss = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & _
                                "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            tt = gdtINCAPACIDADES.Select(ss)

                            cFaltas += tt.Length
                            vDias -= cFaltas
                            If vDias <= 0 Then
                                vDias = 0
                            End If

                        Else
                            ' The non-proportional count sums DNOM, DVAC, DIASC, DPEND and SEPD,
                            ' then adds the possible extra day.
                            vDias = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            vDias += PagoConfianza
                        End If

                        ' Types 1 and 4 charge a percentage of the integrated salary.
                        If TRABAJADOR.TipoCredito = 1 Or TRABAJADOR.TipoCredito = 4 Then
                            ' For credits granted on or before the cutoff date, the percentage
                            ' comes from a table row chosen by salary multiples. The lower bound
                            ' is exclusive and the upper bound inclusive. ValorCredito 20, 25 or
                            ' 30 selects a column; any other value is used directly. If no row
                            ' matches, the percentage stays 0.
                            If CDate(TRABAJADOR.FechaOtorgamiento) <= CDate("30/1/1998") Then
                                aplicauma = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim NumeroVsa As Double
                                NumeroVsa = TRABAJADOR.SueldoIntegrado / aplicauma
                                DescVsInfonavit = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & NumeroVsa & " AND Rango_superior >= " & NumeroVsa)
                                If DescVsInfonavit.Length > 0 Then
                                    If TRABAJADOR.ValorCredito = 20 Then
                                        PorcentajeInfonavit = DescVsInfonavit(0).Item("20%")
                                    ElseIf TRABAJADOR.ValorCredito = 25 Then
                                        PorcentajeInfonavit = DescVsInfonavit(0)("25%")
                                    ElseIf TRABAJADOR.ValorCredito = 30 Then
                                        PorcentajeInfonavit = DescVsInfonavit(0)("30%")
                                    Else
                                        PorcentajeInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PorcentajeInfonavit = mTRABAJADOR.ValorCredito
                            End If

                            ' Example: 20 percent, integrated salary 400, 15 days gives
                            ' 20*400*15/100 = 1200.
                            c56.Total = PorcentajeInfonavit * (mTRABAJADOR.SueldoIntegrado * vDias) / 100
                            SalNeto = mTRABAJADOR.SueldoIntegrado * DiasBim * (PorcentajeInfonavit / 100)

                        ElseIf TRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates the fixed ValorCredito over DiasBim. Example: 900
                            ' over 30 days, for 15 days, gives 450.
                            c56.Total = (mTRABAJADOR.ValorCredito / DiasBim) * vDias
                            SalNeto = mTRABAJADOR.ValorCredito
                            SalNeto = (SalNeto / 30) * DiasBim

                        ElseIf TRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 uses aplicauma as the factor unless FactorSubcidio is
                            ' positive, in which case that replaces it. Example: factor 100,
                            ' ValorCredito 30, Dias_Bim 60, 15 days gives 100*30*2/60*15 = 1500.
                            If gPARAMS02.FactorSubcidio <= 0 Then
                                aplicauma = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                c56.Total = (aplicauma * mTRABAJADOR.ValorCredito * 2 / PERIODO.Dias_Bim) * vDias
                                SalNeto = aplicauma * mTRABAJADOR.ValorCredito
                                SalNeto = (SalNeto / 30) * DiasBim
                            Else
                                Dim Fsub As Double = gPARAMS02.FactorSubcidio
                                c56.Total = (Fsub * mTRABAJADOR.ValorCredito * 2 / PERIODO.Dias_Bim) * vDias
                                SalNeto = Fsub * mTRABAJADOR.ValorCredito
                                SalNeto = (SalNeto / 30) * DiasBim
                            End If
                        End If
                    End If

                Else
                    c56.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only concept. Without a capture, 56B's Total is left as found.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS.Item("56B").Capturado Then
                CONCEPTOS.Item("56B").Total = CONCEPTOS.Item("56B").Cap1
            Else

            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Does not check Capturado. The first nonzero of Cap1 to Cap3 wins, and if all are zero the
    ''' existing Total is kept rather than set to 0.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            CONCEPTOS = mCONCEPTOS


            If CONCEPTOS.Item("56A").Cap1 <> 0 Then
                CONCEPTOS.Item("56A").Total = CONCEPTOS.Item("56A").Cap1
            Else
                If CONCEPTOS.Item("56A").Cap2 <> 0 Then
                    CONCEPTOS.Item("56A").Total = CONCEPTOS.Item("56A").Cap2
                Else
                    If CONCEPTOS.Item("56A").Cap3 <> 0 Then
                        CONCEPTOS.Item("56A").Total = CONCEPTOS.Item("56A").Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function


End Class
