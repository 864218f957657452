' Computes deduction concepts keyed 52 through 56A for one worker in one pay period, including a
' five-part wage contribution in 52 and a credit deduction in 56 whose rule depends on the credit
' type. Each public method reads and writes entries of the concept collection passed in by key and
' returns no value, so the caller sees results only through those entries. Most methods let a
' captured value (Cap1, sometimes Cap2 or Cap3) replace the computed one. Several read totals set
' elsewhere (53D reads 53, 52A starts from what 52 wrote, 55 reads 51 to 52), so call order
' matters. Rates and parameters come from the shared globals gPARAMS02, dbPORCIMSS,
' gdtDESCUENTOsINFONAVIT, gdtFALTAS and gdtINCAPACIDADES, and every method catches its own
' exceptions and shows them in a message box instead of passing them on.
Imports LORVAVEX.logic.Logic

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes concept 52. A captured value wins in the order Cap1, Cap2, Cap3. Otherwise, for a
    ''' daily wage at or above 1.0452 times the minimum wage, five parts are summed, each a base
    ''' times a rate percent times a day count, and the last two parts are also stored in 52A. Any
    ''' exception is shown and swallowed, which can leave some totals already written and others
    ''' not.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal operacion As String)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XPERIODO As CLS_PERIODO
            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim YCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim YCONCEPTO As CLS_CONCEPTO
            Dim drw As DataRow
            Dim drwPORCIMSS As DataRow()
            Dim pat As Double
            Dim pdt As Double
            Dim crpt As Double
            Dim ivt As Double
            Dim cvt As Double
            Dim cvst As Integer
            Dim ivst As Integer
            Dim SBC As Double
            Dim VSUMDAT As Double
            Dim DAT As Double
            Dim UMAorSM As Double
            Dim EMAT As Double
            Dim CVT_ As Double
            Dim IVT_ As Double
            Dim EMPAT As Double
            Dim VSUMDTE As Double
            Dim DTE As Double
            Dim EMAT_ As Double
            Dim bimestre As Integer
            Dim DiasMes As Integer
            Dim DAUS1 As Integer
            Dim DAUS2 As Integer
            Dim diaIMSS As Integer
            Dim diaAT As Integer
            Dim diaINV As Integer
            Dim diaRT As Integer
            Dim diaSM As Integer

            Dim df_Dias As Integer
            XCONCEPTOS = mCONCEPTOS
            XPERIODO = mPERIODO
            XTRABAJADOR = mTRABAJADOR
            YCONCEPTOS = mANUALES
            ' UMAorSM is the unit for the threshold of three times the unit and for both caps
            ' below: AplicaUma "SI" on concept 52 picks the daily UMA, and any other value picks
            ' the minimum wage.
            UMAorSM = IIf(XCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            DAT = IIf(XCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Days in the calendar month of the period's start date; only the 31-day case matters,
            ' for the extra day added below.
            DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            DAUS1 = YCONCEPTOS("DAUS").AcumuladoMensual
            DAUS1 = DAUS1 - (YCONCEPTOS("DINCAP").AcumuladoMensual + YCONCEPTOS("DIASM").AcumuladoMensual + YCONCEPTOS("DIAST").AcumuladoMensual)
            If df_Dias >= 7 Then DAUS1 -= 7 Else DAUS1 = 0
            ' DAUS2 is this period's DAUS days less the DINCAP, DIASM and DIAST days; it is
            ' subtracted again for diaSM and diaIMSS.
            DAUS2 = XCONCEPTOS("DAUS").Total
            DAUS2 = DAUS2 - (XCONCEPTOS("DINCAP").Total + XCONCEPTOS("DIASM").Total + XCONCEPTOS("DIAST").Total)
            diaIMSS = DAUS1 + DAUS2
            diaIMSS = IIf(diaIMSS < 0, 0, diaIMSS)
            ' bimestre starts as this period's DVIG plus DPEND days and is the base that every day
            ' count below is taken from.
            bimestre = XCONCEPTOS("DVIG").Total + XCONCEPTOS("DPEND").Total
            df_Dias = 0
            ' si es tiempo completo  y el ciclo es quincenal o mensual y es el mes final
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                df_Dias = 1
            End If
            YCONCEPTO = mCONCEPTOS("52")
            bimestre = bimestre + df_Dias
            ' Example: bimestre 16 (15 plus the extra day) with DINCAP 2, DIASM 0 and DIAST 1
            ' gives diaAT, diaINV and diaRT of 13; with DAUS2 at 3, diaSM and diaIMSS are 10. The
            ' clamps that follow keep each count at 0 or more, so no part can turn negative
            ' through its days.
            diaAT = bimestre - (XCONCEPTOS("DINCAP").Total + XCONCEPTOS("DIASM").Total + XCONCEPTOS("DIAST").Total)
            diaINV = bimestre - (XCONCEPTOS("DINCAP").Total + XCONCEPTOS("DIASM").Total + XCONCEPTOS("DIAST").Total)
            diaRT = bimestre - (XCONCEPTOS("DINCAP").Total + XCONCEPTOS("DIASM").Total + XCONCEPTOS("DIAST").Total)
            diaSM = bimestre - DAUS2 - (XCONCEPTOS("DINCAP").Total + XCONCEPTOS("DIASM").Total + XCONCEPTOS("DIAST").Total)
            diaIMSS = bimestre - DAUS2 - (XCONCEPTOS("DINCAP").Total + XCONCEPTOS("DIASM").Total + XCONCEPTOS("DIAST").Total)
            diaAT = IIf(diaAT < 0, 0, diaAT)
            diaINV = IIf(diaINV < 0, 0, diaINV)
            diaRT = IIf(diaRT < 0, 0, diaRT)
            diaSM = IIf(diaSM < 0, 0, diaSM)
            diaIMSS = IIf(diaIMSS < 0, 0, diaIMSS)
            ' The first non-zero of Cap1, Cap2 and Cap3 becomes the total, and all zero gives 0.
            ' Only a Cap1 capture is also added onto the DNOM total, and each call with such a
            ' capture adds it again.
            If YCONCEPTO.Capturado Then
                If YCONCEPTO.Cap1 <> 0 Then
                    YCONCEPTO.Total = YCONCEPTO.Cap1
                    mCONCEPTOS("DNOM").Total += YCONCEPTO.Cap1
                ElseIf YCONCEPTO.Cap2 <> 0 Then
                    YCONCEPTO.Total = YCONCEPTO.Cap2
                ElseIf YCONCEPTO.Cap3 <> 0 Then
                    YCONCEPTO.Total = YCONCEPTO.Cap3
                Else
                    YCONCEPTO.Total = 0
                End If
            Else
                ' When the daily wage is below the minimum wage times 1.0452, concept 52 is set to
                ' 0 and 52A is left as it was.
                If XTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    XCONCEPTOS("52").Total = 0
                Else
                    VSUMDAT = (XCONCEPTOS("DVAC").Total * XCONCEPTOS("21").Total + XCONCEPTOS("30").Total) / 365

                    VSUMDTE = XCONCEPTOS("10").Total + XCONCEPTOS("19").Total + XCONCEPTOS("18").Total + XCONCEPTOS("17").Total + XCONCEPTOS("45").Total
                    DTE = VSUMDTE / bimestre
                    ' SBC, the integrated daily wage, is the uncapped base for the first three
                    ' parts; the last two parts use SueldoIntegrado subject to caps.
                    SBC = XTRABAJADOR.SueldoIntegrado


                    ' Rows are sorted newest first, so row 0 is the latest rate set dated no later
                    ' than the period's start. If no row matches, every rate and cap stays 0 and
                    ' each part of the contribution below comes out 0.
                    drwPORCIMSS = dbPORCIMSS.Select("FECHA<=#" & XPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' Null columns read as 0. cvst and ivst are Integer, so a fractional cap in
                    ' the table becomes a whole number when it is assigned.
                    If drwPORCIMSS.Length > 0 Then
                        drw = drwPORCIMSS(0)
                        pat = IIf(Not IsDBNull(drw!cpt), drw!cpt, 0) ' Cuota Patronal
                        pdt = IIf(Not IsDBNull(drw!pdt), drw!pdt, 0) 'Prestaciones en dinero
                        crpt = IIf(Not IsDBNull(drw!crpt), drw!crpt, 0)  ' Riesgos de Trabajo
                        ivt = IIf(Not IsDBNull(drw!ivt), drw!ivt, 0) ' Invalidez y Vida
                        cvt = IIf(Not IsDBNull(drw!cvt), drw!cvt, 0)  ' Cesantia y Vejes
                        cvst = IIf(Not IsDBNull(drw!cvst), drw!cvst, 0) ' TOPE CESANTIA Y VEJEZ
                        ivst = IIf(Not IsDBNull(drw!ivst), drw!ivst, 0) ' TOPE ivst

                    End If


                    ' Only the part of SBC above three times UMAorSM pays rate pat. Example: SBC
                    ' 500, UMAorSM 100, pat 1.1 and diaAT 13 give (500 - 300) × 0.011 × 13 = 28.6.
                    ' An SBC of 250 gives a negative value, which is set to 0.
                    EMAT = (SBC - (UMAorSM * 3)) * (pat / 100) * diaAT
                    If EMAT < 0 Then
                        EMAT = 0
                    End If
                    ' IVT_ applies rate pdt over diaINV, and EMPAT applies rate crpt over diaRT,
                    ' both to the whole SBC with no cap.
                    IVT_ = SBC * (pdt / 100) * diaINV
                    EMPAT = SBC * (crpt / 100) * diaRT
                    ' ivst is a multiple of UMAorSM that caps the base of CVT_, which uses rate
                    ' ivt over diaSM. Example: ivst 25 and UMAorSM 100 cap the base at 2500, so a
                    ' SueldoIntegrado of 3000 is charged as 2500 and one of 2000 is charged as
                    ' 2000.
                    If XTRABAJADOR.SueldoIntegrado >= ivst * UMAorSM Then
                        CVT_ = (UMAorSM * ivst) * (ivt / 100) * diaSM
                    Else
                        CVT_ = XTRABAJADOR.SueldoIntegrado * (ivt / 100) * diaSM
                    End If
                    ' The same cap scheme, with multiple cvst and rate cvt over diaIMSS, gives
                    ' EMAT_.
                    If XTRABAJADOR.SueldoIntegrado >= cvst * UMAorSM Then
                        EMAT_ = (UMAorSM * cvst) * (cvt / 100) * diaIMSS
                    Else
                        EMAT_ = XTRABAJADOR.SueldoIntegrado * (cvt / 100) * diaIMSS
                    End If
                    If EMAT < 0 Then
                        EMAT = 0
                    End If
                    ' Concept 52 holds all five parts. 52A holds only CVT_ + EMAT_, which
                    ' d_52A_IMSS_CESENTIA_VEJEZ_ replaces with Cap1 when 52A is captured and it
                    ' runs afterwards.
                    XCONCEPTOS("52").Total = EMAT + IVT_ + EMPAT + CVT_ + EMAT_
                    XCONCEPTOS("52A").Total = CVT_ + EMAT_
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Keeps the 52A total as found unless 52A is captured, in which case Cap1 replaces it, zero
    ''' included. Exento and Gravado are zeroed on every call, so 52A is never split into exempt and
    ''' taxable amounts.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            XCONCEPTOS = mCONCEPTOS


            If XCONCEPTOS("52A").Capturado Then
                XCONCEPTOS("52A").Total = XCONCEPTOS("52A").Cap1
            End If
            XCONCEPTOS("52A").Exento = 0
            XCONCEPTOS("52A").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern for 52D: a capture sets the total to Cap1, otherwise the total stays as it was,
    ''' and Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            XCONCEPTOS = mCONCEPTOS

            If XCONCEPTOS("52D").Capturado Then
                XCONCEPTOS("52D").Total = XCONCEPTOS("52D").Cap1
            End If
            XCONCEPTOS("52D").Exento = 0
            XCONCEPTOS("52D").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Ties concept 53 to concept 45. A capture writes Cap1 into both; otherwise 53 copies the
    ''' current 45 total, so 45 must already be computed when this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim XPERIODO As CLS_PERIODO
            XCONCEPTOS = mCONCEPTOS
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO

            If XCONCEPTOS("53").Capturado Then
                XCONCEPTOS("53").Total = XCONCEPTOS("53").Cap1
                XCONCEPTOS("45").Total = XCONCEPTOS("53").Cap1
            Else
                XCONCEPTOS("53").Total = XCONCEPTOS("45").Total
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' 53A changes only when captured, taking Cap1; its exempt and taxable parts are reset to 0
    ''' either way.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            XCONCEPTOS = mCONCEPTOS

            If XCONCEPTOS("53A").Capturado Then
                XCONCEPTOS("53A").Total = XCONCEPTOS("53A").Cap1
            End If
            XCONCEPTOS("53A").Exento = 0
            XCONCEPTOS("53A").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 53B changes only when captured, taking Cap1; without a capture, whatever total it already
    ''' holds stays.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim XPERIODO As CLS_PERIODO
            XCONCEPTOS = mCONCEPTOS
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO

            If XCONCEPTOS("53B").Capturado Then
                XCONCEPTOS("53B").Total = XCONCEPTOS("53B").Cap1
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 53C follows the same capture-only rule as 53B, with no reset of exempt or taxable parts.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim XPERIODO As CLS_PERIODO
            XCONCEPTOS = mCONCEPTOS
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO

            If XCONCEPTOS("53C").Capturado Then
                XCONCEPTOS("53C").Total = XCONCEPTOS("53C").Cap1
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured 53D takes Cap1. Otherwise 53D is set only for company "002" in a month-end period
    ''' with TipoFactor SPA, SNA or SMB, and in every other case keeps its prior total.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim XPERIODO As CLS_PERIODO
            XCONCEPTOS = mCONCEPTOS
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO

            If XCONCEPTOS("53D").Capturado Then
                XCONCEPTOS("53D").Total = XCONCEPTOS("53D").Cap1
            Else
                ' Trim on both fields lets padded values such as "002 " still match.
                If XTRABAJADOR.ClaveCompania.Trim = "002" And XPERIODO.IsMesFin And (XTRABAJADOR.TipoFactor.Trim = "SPA" Or XTRABAJADOR.TipoFactor.Trim = "SNA" Or XTRABAJADOR.TipoFactor.Trim = "SMB") Then

                    ' Reads the 53 total as it stands, so d_53_VALES_DESPENSA_ must run first to
                    ' use this period's value. Example: a 53 total of 1000 gives a 53D of 1.
                    XCONCEPTOS("53D").Total = XCONCEPTOS("53").Total * 0.001

                End If

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept 54 and its companion 54A always receive the same value here.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XPERIODO As CLS_PERIODO
            XCONCEPTOS = mCONCEPTOS
            XPERIODO = mPERIODO

            ' A capture with a Cap1 of 0 changes neither 54 nor 54A, so both keep whatever they
            ' held.
            If XCONCEPTOS("54").Capturado Then
                If XCONCEPTOS("54").Cap1 <> 0 Then
                    XCONCEPTOS("54").Total = XCONCEPTOS("54").Cap1
                    XCONCEPTOS("54A").Total = XCONCEPTOS("54").Cap1
                End If
            Else
                ' Without a capture, both copy concept 42's total, but for TipoNomina 6 both are
                ' then forced to 0.
                XCONCEPTOS("54").Total = XCONCEPTOS("42").Total
                XCONCEPTOS("54A").Total = XCONCEPTOS("42").Total
                If XPERIODO.TipoNomina = 6 Then
                    XCONCEPTOS("54").Total = 0
                    XCONCEPTOS("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 54D changes only from a captured Cap1; otherwise its total is untouched.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim XPERIODO As CLS_PERIODO
            XCONCEPTOS = mCONCEPTOS
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO

            If XCONCEPTOS("54D").Capturado Then
                XCONCEPTOS("54D").Total = XCONCEPTOS("54D").Cap1
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 55 takes Cap1 when captured; otherwise its amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, fed with this period's totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XPERIODO As CLS_PERIODO
            XTRABAJADOR = mTRABAJADOR
            XCONCEPTOS = mCONCEPTOS
            XPERIODO = mPERIODO
            If XCONCEPTOS("55").Capturado Then
                XCONCEPTOS("55").Total = XCONCEPTOS("55").Cap1

            Else
                Dim ISR As Double
                ' The ISR passed on is the sum of concepts 51, 51B and 51C. 51A, 52, PERC and NOGR
                ' are passed separately, so all of them must be computed before this call.
                ISR = XCONCEPTOS("51").Total + XCONCEPTOS("51B").Total + XCONCEPTOS("51C").Total

                ' The worker's basic kardex is loaded before the pension calculation is called.
                XTRABAJADOR.LoadKardexBasico()
                XCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(XTRABAJADOR.ClaveCompania, XTRABAJADOR.Clave, XPERIODO.TipoNomina, XPERIODO.Clave,
                                                                            XCONCEPTOS("PERC").Total, ISR, XCONCEPTOS("51A").Total, XCONCEPTOS("52").Total,
                                                                            0, 0, 0, 0, 0, 0, XCONCEPTOS("NOGR").Total)
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes deduction 56 from a day count FD and one of three rules chosen by TipoCredito. A
    ''' capture overrides it, and Tipo_mov_infonavit 1 forces it to 0.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim XCONCEPTO As CLS_CONCEPTO
            Dim YCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XPERIODO As CLS_PERIODO
            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim SalarioAp As Double
            Dim drs As DataRow()
            Dim TipoDescInfonavit As Double = 0
            Dim Salario_Minimo As Double
            Dim SalarioAc As Double
            Dim VEZ As Double

            XPERIODO = mPERIODO
            YCONCEPTOS = mANUALES
            XTRABAJADOR = mTRABAJADOR

            ' DiasMes is 30 for CategoriaFactor "C" and the real month length otherwise; it
            ' prorates type 2 credits.
            Dim DiasMes As Double = IIf(XTRABAJADOR.CategoriaFactor.Trim = "C", 30, System.DateTime.DaysInMonth(XPERIODO.FechaInicial.Year, XPERIODO.FechaInicial.Month))

            Dim df_Dias As Integer = 0
            ' si es tiempo completo  y el ciclo es quincenal o mensual y es el mes final
            If System.DateTime.DaysInMonth(XPERIODO.FechaInicial.Year, XPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And XTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                df_Dias = 1
            End If
            XCONCEPTO = mCONCEPTOS("56")

            Dim FactorSubsidio As Double


            ' The first non-zero of Cap1, Cap2 and Cap3 becomes the total, and 0 is used if all
            ' are 0.
            If XCONCEPTO.Capturado Then
                If XCONCEPTO.Cap1 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap1
                ElseIf XCONCEPTO.Cap2 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap2
                ElseIf XCONCEPTO.Cap3 <> 0 Then
                    XCONCEPTO.Total = XCONCEPTO.Cap3
                Else
                    XCONCEPTO.Total = 0
                End If
            Else
                Dim FD As Double
                ' Tipo_mov_infonavit 1 gives 0. A TipoCredito outside 1 to 4 leaves the total
                ' unchanged.
                If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then

                            ' Proportional credits start from DiasCalculoInfonavit and lose one
                            ' day per absence row of type F, O, P, R or S and per incapacity row
                            ' of type I, M or T. Only rows dated from the credit's start to the
                            ' period's end count, and the result is floored at 0.
                            Dim df As Double = mTRABAJADOR.DiasCalculoInfonavit
                            Dim select_ As String = "(cve146='" & XTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(XTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(XPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            'Faltas
                            Dim drwFaltas() As DataRow = gdtFALTAS.Select(select_)
                            Dim df1 As Integer = drwFaltas.Length
                            select_ = "(CLAVE_TRABAJADOR='" & XTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(XTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(XPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            'Faltas Incapacidad
                            drwFaltas = gdtINCAPACIDADES.Select(select_)
                            df1 = df1 + drwFaltas.Length
                            df = df - df1
                            If df <= 0 Then df = 0
                            FD = df
                        Else
                            ' Non-proportional credits use this period's paid days: DNOM, DVAC,
                            ' DIASC, DPEND and SEPD, plus the extra day.
                            FD = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + df_Dias
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the fixed cutoff date take their
                            ' percentage from the discount table, looked up by VEZ, the integrated
                            ' wage as a multiple of the UMA or the minimum wage. Later credits use
                            ' ValorCredito as the percentage.
                            If XTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                SalarioAp = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                VEZ = XTRABAJADOR.SueldoIntegrado / SalarioAp
                                ' The lower bound is exclusive and the upper bound inclusive, so a
                                ' VEZ exactly on a boundary falls in the lower range. If no row
                                ' matches, TipoDescInfonavit stays 0 and the total comes out 0.
                                drs = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VEZ & " AND Rango_superior >= " & VEZ)
                                If drs.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 picks that column; any other
                                    ' value is used as the percentage itself.
                                    If XTRABAJADOR.ValorCredito = 20 Then
                                        TipoDescInfonavit = drs(0)("20%")
                                    ElseIf XTRABAJADOR.ValorCredito = 25 Then
                                        TipoDescInfonavit = drs(0)("25%")
                                    ElseIf XTRABAJADOR.ValorCredito = 30 Then
                                        TipoDescInfonavit = drs(0)("30%")
                                    Else
                                        TipoDescInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                TipoDescInfonavit = mTRABAJADOR.ValorCredito
                            End If
                            ' Example: 20 percent, SueldoIntegrado 400 and FD 15 give 20 × 400 ×
                            ' 15 / 100 = 1200.
                            XCONCEPTO.Total = TipoDescInfonavit * (mTRABAJADOR.SueldoIntegrado * FD) / 100
                            SalarioAc = (mTRABAJADOR.SueldoIntegrado * DiasMes) * (TipoDescInfonavit / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed monthly amount by days. Example:
                            ' ValorCredito 3000, DiasMes 30 and FD 15 give 1500.
                            XCONCEPTO.Total = mTRABAJADOR.ValorCredito / DiasMes * FD
                            SalarioAc = mTRABAJADOR.ValorCredito
                            SalarioAc = (SalarioAc / 30) * DiasMes

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 multiplies ValorCredito by FactorSubcidio when that parameter
                            ' is positive, and by the UMA or minimum wage otherwise, then spreads
                            ' two months' worth over Dias_Bim. Example: unit 100, ValorCredito 30,
                            ' Dias_Bim 61 and FD 15 give 100 × 30 × 2 / 61 × 15 ≈ 1475.41.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                FactorSubsidio = gPARAMS02.FactorSubcidio
                                XCONCEPTO.Total = FactorSubsidio * mTRABAJADOR.ValorCredito * 2 / CDbl(XPERIODO.Dias_Bim) * FD
                                SalarioAc = FactorSubsidio * mTRABAJADOR.ValorCredito
                                SalarioAc = (SalarioAc / 30) * DiasMes
                            Else
                                Salario_Minimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                XCONCEPTO.Total = Salario_Minimo * mTRABAJADOR.ValorCredito * 2 / CDbl(XPERIODO.Dias_Bim) * FD
                                SalarioAc = Salario_Minimo * mTRABAJADOR.ValorCredito
                                SalarioAc = (SalarioAc / 30) * DiasMes
                            End If
                        End If
                    End If
                Else
                    XCONCEPTO.Total = 0
                End If

            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 56B changes only when captured, taking Cap1; otherwise its total is untouched.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim XTRABAJADOR As CLS_TRABAJADORc
            Dim XPERIODO As CLS_PERIODO
            XCONCEPTOS = mCONCEPTOS
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO

            If XCONCEPTOS("56B").Capturado Then
                XCONCEPTOS("56B").Total = XCONCEPTOS("56B").Cap1

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' 56A does not check Capturado: the first non-zero of Cap1, Cap2 and Cap3 wins, and if all are
    ''' zero the total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            XCONCEPTOS = mCONCEPTOS

            If XCONCEPTOS("56A").Cap1 <> 0 Then
                XCONCEPTOS("56A").Total = XCONCEPTOS("56A").Cap1
            ElseIf XCONCEPTOS("56A").Cap2 <> 0 Then
                XCONCEPTOS("56A").Total = XCONCEPTOS("56A").Cap2
            ElseIf XCONCEPTOS("56A").Cap3 <> 0 Then
                XCONCEPTOS("56A").Total = XCONCEPTOS("56A").Cap3
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

End Class
