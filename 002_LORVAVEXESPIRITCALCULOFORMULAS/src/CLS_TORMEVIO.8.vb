' Computes payroll deduction concepts for social security (IMSS), meal vouchers, union dues, the
' savings fund, alimony and INFONAVIT housing credit for one worker and one period. Each method
' reads other concepts' totals from the shared concept collection by key and writes its own
' concept's Total back into that collection, so call order matters: "53" must be set before "53D",
' "42" before "54", and "51", "51A", "51B", "51C", "52" and "NOGR" before "55". Most methods let a
' manually captured value (Capturado with Cap1, Cap2 or Cap3) replace the computed one. Rates and
' limits come from gPARAMS02 and from the global tables dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES
' and gdtDESCUENTOsINFONAVIT. Every method catches its exceptions and shows them in a message box,
' so a failure leaves the totals that were already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports System.Windows.Forms

Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

#Region "SEGURO SOCIAL"

    ''' <summary>
    ''' Computes the worker's IMSS deduction into "52" and the invalidity plus old-age share into
    ''' "52A". Contribution days come from "DVIG" plus "DPEND", plus an optional extra day. The
    ''' method takes away incapacity days ("DINCAP", "DIASM", "DIAST") and, for two of the parts,
    ''' the period's absences. It then applies the percentages from the newest dbPORCIMSS row to the
    ''' integrated daily salary.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal operacion As String
                                             )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            Dim MPERIODOo = mPERIODO
            Dim MTRAB = mTRABAJADOR
            Dim manual = mANUALES
            ' AplicaUma on concept "52" picks the daily UMA or the minimum wage as the unit for
            ' the three-times excess and for the Ivst/Cvst ceilings below. SDB takes the same
            ' value.
            Dim SmD As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SDB As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Only whether the period's starting month has 31 days matters below.
            Dim Total_Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))


            'cpt primas patro
            'pdt primas deducibles
            'crpt cuota rifat pat
            'ivt infnv pat
            'cvt cuota vejes pat
            'cvst c.v. escala salar
            'ivst infnv trab
            'VARIABLES CUOTAS
            Dim Cpt, Pdt, Crpt, Ivt, Cvt As Double
            Dim Cvst, Ivst As Integer
            'VARIABLES COTIZACION
            Dim V1, V2, V3, V4, V5 As Integer
            Dim V6 As Double
            Dim dit As Integer
            Dim falaustot, faltasaus, FAustot, DiasExtra As Integer

            ' Year-to-date absences from the annual collection, net of year-to-date incapacity
            ' days. The branch below keeps the figure reduced by 7 only when DiasExtra is 7 or
            ' more, and sets it to 0 otherwise.
            faltasaus = manual("DAUS").AcumuladoMensual
            faltasaus = faltasaus - (manual("DINCAP").AcumuladoMensual + manual("DIASM").AcumuladoMensual + manual("DIAST").AcumuladoMensual)
            If DiasExtra >= 7 Then
                faltasaus = faltasaus - 7
            Else
                faltasaus = 0
            End If

            ' Absences in this period net of this period's incapacity days. This count lowers V4
            ' and V5. Example: DAUS 3 and DINCAP 1 gives 2.
            falaustot = MCONCEPTO("DAUS").Total
            falaustot = falaustot - (MCONCEPTO("DINCAP").Total + MCONCEPTO("DIASM").Total + MCONCEPTO("DIAST").Total)

            FAustot = faltasaus + falaustot
            FAustot = IIf(FAustot < 0, 0, FAustot)

            Dim DIA2 As Integer

            'dias imss
            dit = MCONCEPTO("DVIG").Total + MCONCEPTO("DPEND").Total
            DIA2 = 0
            ' Adds the 31st day only when all of these hold: the period starts in a 31-day month,
            ' its category starts with Q or M, it closes the month, the worker's factor category
            ' is "C", PagoConfianza is on and operacion is "N".
            If Total_Dias_Mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And MTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                DIA2 = 1
            End If

            Dim oC = mCONCEPTOS("52")

            dit = dit + DIA2
            ' V1 to V3 are contribution days less incapacity days, and V4 and V5 also take away
            ' the period's absences. Example: dit 15, incapacity 2, falaustot 1 gives V1 13 and V4
            ' 12. Negative results are clamped to 0 just below.
            V1 = dit - (MCONCEPTO("DINCAP").Total + MCONCEPTO("DIASM").Total + MCONCEPTO("DIAST").Total)
            V2 = dit - (MCONCEPTO("DINCAP").Total + MCONCEPTO("DIASM").Total + MCONCEPTO("DIAST").Total)
            V3 = dit - (MCONCEPTO("DINCAP").Total + MCONCEPTO("DIASM").Total + MCONCEPTO("DIAST").Total)
            V4 = dit - falaustot - (MCONCEPTO("DINCAP").Total + MCONCEPTO("DIASM").Total + MCONCEPTO("DIAST").Total)
            V5 = dit - falaustot - (MCONCEPTO("DINCAP").Total + MCONCEPTO("DIASM").Total + MCONCEPTO("DIAST").Total)
            V1 = IIf(V1 < 0, 0, V1)
            V2 = IIf(V2 < 0, 0, V2)
            V3 = IIf(V3 < 0, 0, V3)
            V4 = IIf(V4 < 0, 0, V4)
            V5 = IIf(V5 < 0, 0, V5)

            ' A captured concept uses the first nonzero of Cap1, Cap2 and Cap3, or 0 if none.
            ' "52A" is not touched on this path.
            If oC.Capturado Then
                If oC.Cap1 <> 0 Then
                    oC.Total = oC.Cap1
                Else
                    If oC.Cap2 <> 0 Then
                        oC.Total = oC.Cap2

                    ElseIf oC.Cap3 <> 0 Then
                        oC.Total = oC.Cap3
                    Else
                        oC.Total = 0
                    End If
                End If
            Else

                ' Workers whose daily salary is below 1.0452 times the minimum wage get 0 in "52".
                ' The early exit skips the "52A" assignment, so "52A" keeps whatever it held.
                If MTRAB.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    MCONCEPTO("52").Total = 0
                    Exit Function
                End If

                Dim PTPMCO, PTPMCE, PTICVO, PVECEX As Double
                ' Vacation days times concept "21", plus concept "30", spread over 365 days.
                V6 = (MCONCEPTO("DVAC").Total * MCONCEPTO("21").Total + MCONCEPTO("30").Total) / 365

                'Base marginal
                PTPMCO = (MCONCEPTO("10").Total + MCONCEPTO("19").Total + MCONCEPTO("18").Total + MCONCEPTO("17").Total + MCONCEPTO("45").Total) / dit
                ' Every cuota below is a percentage of this integrated daily salary.
                PTPMCE = MTRAB.SueldoIntegrado

                Dim dt() As DataRow
                Dim BASE As Double


                Dim row As DataRow
                ' The rate row is the latest one dated on or before the period's start date
                ' (FechaInicial). If no row matches, every rate stays 0 and the computed
                ' deduction comes out 0.
                dt = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")


                ' Columns that are DBNull become 0. Cvst and Ivst are Integer, so any fraction in
                ' those columns is rounded on assignment.
                If dt.Length > 0 Then
                    row = dt(0)
                    Cpt = IIf(Not IsDBNull(row("cpt")), row("cpt"), 0)
                    Pdt = IIf(Not IsDBNull(row("pdt")), row("pdt"), 0)
                    Crpt = IIf(Not IsDBNull(row("crpt")), row("crpt"), 0)
                    Ivt = IIf(Not IsDBNull(row("ivt")), row("ivt"), 0)
                    Cvt = IIf(Not IsDBNull(row("cvt")), row("cvt"), 0)
                    Cvst = IIf(Not IsDBNull(row("cvst")), row("cvst"), 0)
                    Ivst = IIf(Not IsDBNull(row("ivst")), row("ivst"), 0)
                End If


                'VALIDACION EXEDENTE 3 SMD O UMA CUANDO  APLIQUE UMA
                BASE = (PTPMCE - (SmD * 3)) * (Cpt / 100) * V1

                If BASE < 0 Then BASE = 0


                ' These parts apply with no ceiling: Pdt% over V2 days and Crpt% over V3 days.
                Dim Cceft As Double = (PTPMCE * (Pdt / 100)) * V2
                Dim CRCTA As Double = PTPMCE * (Crpt / 100) * V3

                ' The invalidity base is capped at Ivst units. Example: Ivst 25 and SmD 100 cap
                ' the salary at 2500, so a salary of 3000 is charged on 2500 for V4 days.
                If MTRAB.SueldoIntegrado >= (Ivst * SmD) Then
                    PTICVO = SmD * Ivst * (Ivt / 100) * V4
                Else
                    PTICVO = MTRAB.SueldoIntegrado * (Ivt / 100) * V4
                End If

                ' Same ceiling rule for the old-age part, using Cvst units and the Cvt rate over
                ' V5 days.
                If MTRAB.SueldoIntegrado >= (Cvst * SmD) Then
                    PVECEX = SmD * Cvst * (Cvt / 100) * V5
                Else
                    PVECEX = MTRAB.SueldoIntegrado * (Cvt / 100) * V5
                End If

                If BASE < 0 Then BASE = 0

                ' "52" holds all five parts. "52A" repeats only the invalidity and old-age parts,
                ' which d_52A_IMSS_CESENTIA_VEJEZ_ may later replace with a captured value.
                MCONCEPTO("52").Total = BASE + Cceft + CRCTA + PTICVO + PVECEX
                MCONCEPTO("52A").Total = PTICVO + PVECEX

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces "52A" with Cap1 only when it is captured. Otherwise it keeps the value from
    ''' d_52_Imss, so that method must run first. Exento and Gravado are then reset to 0 in both
    ''' cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                                 )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            If MCONCEPTO("52A").Capturado Then
                MCONCEPTO("52A").Total = MCONCEPTO("52A").Cap1
            End If
            MCONCEPTO("52A").Exento = 0
            MCONCEPTO("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for "52D": a captured Cap1 replaces the total, and Exento and Gravado are reset
    ''' to 0.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            If MCONCEPTO("52D").Capturado Then
                MCONCEPTO("52D").Total = MCONCEPTO("52D").Cap1
            End If
            MCONCEPTO("52D").Exento = 0
            MCONCEPTO("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured voucher amount is written to both "53" and "45", so later readers of "45" see the
    ''' captured value. Without a capture, "53" simply mirrors "45".
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                     )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            Dim MTRAB = mTRABAJADOR
            Dim MPERINO = mPERIODO


            If MCONCEPTO("53").Capturado Then
                MCONCEPTO("53").Total = MCONCEPTO("53").Cap1

                'carreta para fijar uso con total contado en la 19
                MCONCEPTO("45").Total = MCONCEPTO("53").Cap1
            Else

                'Vales en efectivo se dividieron en diferentes conceptos desde clase 0 y 44
                'Se utiliza la 45 para mostrar todos los vales en el efectivo que se pagaron.
                MCONCEPTO("53").Total = MCONCEPTO("45").Total

            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for "53A": a captured Cap1 replaces the total, then Exento and Gravado are
    ''' zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            If MCONCEPTO("53A").Capturado Then
                MCONCEPTO("53A").Total = MCONCEPTO("53A").Cap1
            End If
            MCONCEPTO("53A").Exento = 0
            MCONCEPTO("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "53B". Otherwise the total is left as found, and unlike "53A"
    ''' Exento and Gravado are not reset.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            Dim MPERINO = mPERIODO
            Dim MTRAB = mTRABAJADOR
            If MCONCEPTO("53B").Capturado Then
                MCONCEPTO("53B").Total = MCONCEPTO("53B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "53C". Otherwise the total is left unchanged.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                      )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            Dim MPERINO = mPERIODO
            Dim MTRAB = mTRABAJADOR
            If MCONCEPTO("53C").Capturado Then
                MCONCEPTO("53C").Total = MCONCEPTO("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise the concept is computed only for company "002" at month end
    ''' with TipoFactor SPA, SNA or SMB, as 0.1% of "53". Example: "53" of 1000 gives 1. Every other
    ''' case leaves "53D" unchanged. Because it reads "53", d_53_VALES_DESPENSA_ must run first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                            )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            Dim MTRAB = mTRABAJADOR
            Dim MPERINO = mPERIODO
            If MCONCEPTO("53D").Capturado Then
                MCONCEPTO("53D").Total = MCONCEPTO("53D").Cap1
            Else
                If (MTRAB.ClaveCompania.Trim = "002") And MPERINO.IsMesFin And ((MTRAB.TipoFactor.Trim = "SPA") Or (MTRAB.TipoFactor.Trim = "SNA") Or (MTRAB.TipoFactor.Trim = "SMB")) Then
                    MCONCEPTO("53D").Total = MCONCEPTO("53").Total * 0.001

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets both the savings-fund deduction "54" and its mirror "54A".
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                        )
        Try

            Dim MCONCEPTO = mCONCEPTOS
            Dim MPERINO = mPERIODO


            ' When captured, only a nonzero Cap1 is used. A captured Cap1 of 0 leaves both totals
            ' as they were.
            If MCONCEPTO("54").Capturado Then
                If MCONCEPTO("54").Cap1 <> 0 Then
                    MCONCEPTO("54").Total = MCONCEPTO("54").Cap1
                    MCONCEPTO("54A").Total = MCONCEPTO("54").Cap1
                End If

            Else
                ' Without a capture, both totals copy concept "42", which must already be
                ' computed.
                MCONCEPTO("54").Total = MCONCEPTO("42").Total
                MCONCEPTO("54A").Total = MCONCEPTO("42").Total

                ' TipoNomina 6 forces both totals to 0.
                If MPERINO.TipoNomina = 6 Then
                    MCONCEPTO("54").Total = 0
                    MCONCEPTO("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "54D". Otherwise the total is left unchanged.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                        )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            Dim MPERinO = mPERIODO
            Dim MTRAB = mTRABAJADOR
            If MCONCEPTO("54D").Capturado Then
                MCONCEPTO("54D").Total = MCONCEPTO("54D").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins. Otherwise the alimony amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, which is fed the "PERC" total, the grouped "51"
    ''' amounts, "51A", "52" and "NOGR". All of these must already hold this period's values.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                            )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            Dim MPERINO = mPERIODO
            Dim MTRAB = mTRABAJADOR


            If MCONCEPTO("55").Capturado Then
                MCONCEPTO("55").Total = MCONCEPTO("55").Cap1
            Else
                ' "51", "51B" and "51C" are passed as one combined argument.
                Dim ObjPAExe As Double = MCONCEPTO("51").Total + MCONCEPTO("51B").Total + MCONCEPTO("51C").Total
                MTRAB.LoadKardexBasico() 'Solo para obtener el porcentaje de pension y el depto. anterior   
                Dim CALCpENSION As Double = CLS_CONCEPTO.CalculaPensionAlimenticia(MTRAB.ClaveCompania,
                      MTRAB.Clave,
                      CStr(MPERINO.TipoNomina),
                      MPERINO.Clave,
                      MCONCEPTO("PERC").Total,
                      ObjPAExe,
                      MCONCEPTO("51A").Total,
                      MCONCEPTO("52").Total,
                      0, 0,
                      0, 0,
                      0, 0,
                      MCONCEPTO("NOGR").Total)
                MCONCEPTO("55").Total = CALCpENSION

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT credit deduction "56". Captured values win. Tipo_mov_infonavit 1
    ''' gives 0. Otherwise the credit type picks a percentage of salary (SOLO_UMA, UMA), a fixed
    ''' monthly amount (FIJO) or a multiple of a subsidy factor or UMA (SUBSIDIO), each prorated by
    ''' B days. Other credit types leave the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                       )
        ' Stays 0 when the discount table has no matching salary range, which makes the
        ' percentage-based total 0.
        Dim porcinfonavit As Double = 0
        Try
            Dim infonavit As Double
            Dim AO As Double
            Dim B As Double
            Dim MPERINO = mPERIODO
            Dim manual = mANUALES
            Dim MTRAB = mTRABAJADOR
            ' Factor category "C" always uses a 30-day month. Other categories use the calendar
            ' length of the starting month.
            Dim Total_Dias_Mes As Double = IIf(MTRAB.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(MPERINO.FechaInicial.Year, MPERINO.FechaInicial.Month))

            Dim DIA2 As Integer = 0
            ' Same extra-day rule as d_52_Imss but without the operacion check. It is added only
            ' on the non-proportional path.
            If Date.DaysInMonth(MPERINO.FechaInicial.Year, MPERINO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And MTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                DIA2 = 1
            End If

            Dim oC = mCONCEPTOS("56")
            If oC.Capturado Then
                If oC.Cap1 <> 0 Then
                    oC.Total = oC.Cap1
                Else
                    If oC.Cap2 <> 0 Then
                        oC.Total = oC.Cap2
                    ElseIf oC.Cap3 <> 0 Then
                        oC.Total = oC.Cap3
                    Else
                        oC.Total = 0
                    End If
                End If
            Else

                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If (mTRABAJADOR.TipoCredito = CLS_TRABAJADORc.eTIPO_CREDITO_INFONAVIT.SOLO_UMA) Or
                        (mTRABAJADOR.TipoCredito = CLS_TRABAJADORc.eTIPO_CREDITO_INFONAVIT.FIJO) Or
                        (mTRABAJADOR.TipoCredito = CLS_TRABAJADORc.eTIPO_CREDITO_INFONAVIT.SUBSIDIO) Or
                        (mTRABAJADOR.TipoCredito = CLS_TRABAJADORc.eTIPO_CREDITO_INFONAVIT.UMA) Then
                        'INFONAVIT
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional credits start from DiasCalculoInfonavit. One day is
                            ' taken off for each absence row of type F, O, P, R or S and each
                            ' incapacity row of type I, M or T, dated from the credit start to the
                            ' period end. Example: 15 days, 2 absences and 1 incapacity give B =
                            ' 12. The result is clamped at 0.
                            B = mTRABAJADOR.DiasCalculoInfonavit

                            'descontar los dias de ausentismo
                            Dim sFilter As String = "(cve146='" & MTRAB.Clave.Trim & "') and (fha194>='" & Format(MTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(MPERINO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                            Dim dtRows() As DataRow
                            dtRows = gdtFALTAS.Select(sFilter)

                            Dim TDINC As Integer
                            TDINC = dtRows.Length

                            'considerando incapacidades
                            sFilter = "(CLAVE_TRABAJADOR='" & MTRAB.Clave.Trim & "') and (FECHA>='" & Format(MTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(MPERINO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            dtRows = gdtINCAPACIDADES.Select(sFilter)

                            TDINC += dtRows.Length

                            B = B - TDINC

                            If B <= 0 Then
                                B = 0
                            End If
                        Else
                            ' ESTE CASO NO SE ESTÁ USANDO POR QUE SIEMPRE TIENEN MODALIDAD DE DIAS TRABAJADOS
                            B = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            B = B + DIA2
                        End If

                        If mTRABAJADOR.TipoCredito = CLS_TRABAJADORc.eTIPO_CREDITO_INFONAVIT.SOLO_UMA Or mTRABAJADOR.TipoCredito = CLS_TRABAJADORc.eTIPO_CREDITO_INFONAVIT.UMA Then
                            ' Credits granted on or before 30 Jan 1998 look up their percentage by
                            ' salary expressed in units: the integrated salary divided by UMA or
                            ' minimum wage. The matching row satisfies lower < units <= upper.
                            ' ValorCredito 20, 25 or 30 picks the column, and any other value is
                            ' used directly as the percentage. Later credits use ValorCredito
                            ' directly.
                            If MTRAB.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                Dim UMA As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim SMGD = MTRAB.SueldoIntegrado / UMA
                                Dim row01() As DataRow

                                'se busca en la tabla de descuentos infonavit
                                'que contiene el %  y determinar el porcentaje a aplicar 

                                row01 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SMGD & " AND Rango_superior >= " & SMGD)


                                If row01.Length > 0 Then
                                    If MTRAB.ValorCredito = 20 Then
                                        porcinfonavit = row01(0)("20%")
                                    ElseIf MTRAB.ValorCredito = 25 Then
                                        porcinfonavit = row01(0)("25%")
                                    ElseIf MTRAB.ValorCredito = 30 Then
                                        porcinfonavit = row01(0)("30%")
                                    Else
                                        porcinfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcinfonavit = mTRABAJADOR.ValorCredito
                            End If
                            ' Percentage of the integrated salary for B days. Example: 20%, salary
                            ' 400, B 15 gives 0.2 × 400 × 15 = 1200. infonavit is the month-long
                            ' equivalent.
                            oC.Total = porcinfonavit * (mTRABAJADOR.SueldoIntegrado * B) / 100
                            infonavit = mTRABAJADOR.SueldoIntegrado * Total_Dias_Mes * (porcinfonavit / 100)
                        ElseIf mTRABAJADOR.TipoCredito = CLS_TRABAJADORc.eTIPO_CREDITO_INFONAVIT.FIJO Then
                            ' ValorCredito is a monthly amount prorated per day. Example: 3000
                            ' over a 30-day month with B 15 gives 1500.
                            oC.Total = mTRABAJADOR.ValorCredito / Total_Dias_Mes * B
                            infonavit = mTRABAJADOR.ValorCredito
                            infonavit = infonavit / 30 * Total_Dias_Mes
                        ElseIf mTRABAJADOR.TipoCredito = CLS_TRABAJADORc.eTIPO_CREDITO_INFONAVIT.SUBSIDIO Then
                            'INFONAVIT CON SUBSIDIO    'cuota fija * UMA del BIM *B/ DIAS_BIM(63 dias)
                            If gPARAMS02.FactorSubcidio > 0 Then

                                Dim subsidio As Double = gPARAMS02.FactorSubcidio
                                ' Subsidy factor times ValorCredito times 2, over the bimonthly
                                ' days, times B. Example: factor 100, value 5, Dias_Bim 61 and B
                                ' 15 give about 245.9. Without a positive factor, the same formula
                                ' uses UMA or the minimum wage instead.
                                oC.Total = subsidio * mTRABAJADOR.ValorCredito * 2 / MPERINO.Dias_Bim * B

                                'infonavit viene  ser lo que va el el 56p
                                infonavit = subsidio * mTRABAJADOR.ValorCredito
                                infonavit = infonavit / 30 * Total_Dias_Mes
                            Else

                                Dim UMA As Double
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                '7 (13.02 uma )*5/63 dias
                                oC.Total = UMA * mTRABAJADOR.ValorCredito * 2 / MPERINO.Dias_Bim * B

                                'infonavit viene  ser lo que va el el 56p
                                infonavit = UMA * mTRABAJADOR.ValorCredito
                                infonavit = infonavit / 30 * Total_Dias_Mes
                            End If
                        End If
                    End If
                Else
                    oC.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "56B". Otherwise the total is left unchanged.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         )
        Try
            Dim MCONCEPTO = mCONCEPTOS
            Dim MPERINO = mPERIODO
            Dim MTRAB = mTRABAJADOR
            If MCONCEPTO("56B").Capturado Then
                MCONCEPTO("56B").Total = MCONCEPTO("56B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes the "56A" total,
    ''' and when all three are 0 the total is left as found.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                      )
        Try
            Dim MCONCEPTO = mCONCEPTOS

            If MCONCEPTO("56A").Cap1 <> 0 Then
                MCONCEPTO("56A").Total = MCONCEPTO("56A").Cap1
            Else
                If MCONCEPTO("56A").Cap2 <> 0 Then
                    MCONCEPTO("56A").Total = MCONCEPTO("56A").Cap2
                Else
                    If MCONCEPTO("56A").Cap3 <> 0 Then
                        MCONCEPTO("56A").Total = MCONCEPTO("56A").Cap3
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

#End Region
End Class
