' Mexican payroll deductions are calculated here, one concept code at a time, on the shared
' concept collection: IVA on fees (51J, 51F), IMSS quotas (52, 52A, 52D), union and food-voucher
' items (53 to 53D), savings fund (54, 54D), alimony (55) and the INFONAVIT credit (56). Each
' method reads totals already stored under other codes and writes its own, so the calling order
' matters: 01A before 51J, 51J before 51F, 45 before 52 and 53, 52 before 52A and 55, 53 before
' 53D, 42 before 54. When a concept is flagged Capturado, the captured amount replaces the
' formula. Any exception is shown in a message box and swallowed, so totals written before the
' failing step keep their values.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Calculates 51J as a negative 16% of the 01A total unless a captured amount exists; 51F reads
    ''' this result, so this must run first.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                           , ByVal mPERIODO As CLS_PERIODO _
                                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                          )
        With mCONCEPTOS
            Try
                ' A captured concept takes Cap1 as its total even when Cap1 is zero.
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' Example: 01A total 1000 gives 1000 × 0.16 × -1 = -160.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                ' Exento and Gravado are zeroed on both branches, so this concept never adds to
                ' the exempt or taxable parts.
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            Catch ex As Exception
                ' A missing concept code lands here; the user sees the message and the calculation
                ' goes on with whatever totals were already set.
                MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Derives 51F as two thirds of 51J with the sign flipped, so it depends on
    ''' d_51J_IVA_CAUSADO_HONORARIOS_ having already set 51J.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                           , ByVal mPERIODO As CLS_PERIODO _
                                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                          )
        With mCONCEPTOS
            Try
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Example: 51J at -160 gives (-160 / 3) × 2 × -1 ≈ 106.67, a positive amount
                    ' opposite in sign to 51J.
                    .Item("51F").Total = (.Item("51J").Total / 3) * 2 * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Builds the IMSS worker quota (52) from day counts, the integrated daily wage and the newest
    ''' rate row in dbPORCIMSS, and also stores two of its parts in 52A.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                          )
        ' The nested With blocks all point at mCONCEPTOS, so every leading dot in this method
        ' refers to the same collection.
        With mCONCEPTOS

            Try
                With mCONCEPTOS
                    Dim mDAUS As Integer
                    Dim mDINCAP As Integer
                    Dim CUOTA_EXEDENTE As Double
                    Dim CUOTA_DIRECTO As Double
                    Dim CUOTA_INVALIDEZ As Double
                    Dim PRESTACIONES_DINERO As Double
                    Dim GTOS_MEDICOS_PENSIONADO As Double
                    Dim Dias_Factor As Integer
                    Dim UMA_Diario As Double
                    Dim Sdi As Double
                    Dim PorcCuotaFija As Double
                    Dim PorcCuotaExcedente As Double
                    Dim PorcCuotaDirecto As Double
                    Dim PorcCuotaInvalidez As Double
                    Dim ValUMA_patron As Integer
                    Dim ValUMA_trabajador As Integer
                    Dim PRIMA_RIESGO As Double
                    Dim PorcPrimaRiesgo As Double
                    Dim PorcGastosMedicosPensionado As Double
                    Dim DiasIncapacidad As Integer
                    Dim DiasFaltasMedicas As Integer
                    Dim DiasIncapacidadCygnus As Integer
                    Dim DiasTrabajador As Integer
                    Dim DiasPatron As Integer
                    Dim DiasTrabajadorPatron As Integer
                    Dim DiasPeriodo As Integer
                    Dim DiasFaltas As Integer
                    Dim AjusteDiasBajaImss As Integer
                    Dim DIAS_SUA As Integer
                    Dim valor As Double

                    ' Every cap and threshold below is a multiple of this daily UMA value from the
                    ' global parameters.
                    UMA_Diario = gPARAMS02.UMA_Diario
                    valor = gPARAMS02.UMA_Diario


                    ' The number of days in the period's starting month is used only to detect
                    ' 31-day months for the trust-employee adjustment.
                    Dim DiasMesCompleto As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' The monthly accumulated DAUS days from the annual collection, less the
                    ' accumulated DINCAP, DIASM and DIAST days, give the worker-side day count.
                    DiasTrabajador = mANUALES.Item("DAUS").AcumuladoMensual
                    DiasTrabajador = DiasTrabajador - (mANUALES.Item("DINCAP").AcumuladoMensual + _
                                                      mANUALES.Item("DIASM").AcumuladoMensual + _
                                                      mANUALES.Item("DIAST").AcumuladoMensual)
                    Dim Condicion As Boolean = DiasFaltas >= 7
                    If Condicion Then
                        DiasTrabajador = DiasTrabajador - 7
                    Else
                        DiasTrabajador = 0
                    End If

                    ' Employer days are this period's DAUS total less the period's DINCAP, DIASM
                    ' and DIAST totals.
                    DiasPatron = .Item("DAUS").Total
                    DiasPatron = DiasPatron - (.Item("DINCAP").Total + _
                                                      .Item("DIASM").Total + _
                                                      .Item("DIAST").Total)

                    DiasTrabajadorPatron = DiasTrabajador + DiasPatron
                    ' A combined day count below zero is clamped to 0.
                    DiasTrabajadorPatron = IIf(DiasTrabajadorPatron < 0, 0, DiasTrabajadorPatron)
                    ' Period days are DVIG plus DPEND; the day counts below all start from this
                    ' sum.
                    DiasPeriodo = .Item("DVIG").Total + .Item("DPEND").Total

                    Dim AjustePagoConfianza As Integer = 0
                    ' One extra day is added only when all of these hold: the month has 31 days,
                    ' the period category starts with Q or M, the period ends the month, the
                    ' worker's CategoriaFactor is C, and the PagoConfianza parameter is on.
                    Dim Condicion_Ajuste_confianza As Boolean = DiasMesCompleto = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza
                    If Condicion_Ajuste_confianza Then
                        AjustePagoConfianza = 1
                    End If
                    With mCONCEPTOS
                        Dim IMSS As CLS_CONCEPTO
                        IMSS = mCONCEPTOS.Item("52")
                        ' The adjustment is added before the day counts are derived, so the extra
                        ' day flows into every quota base.
                        DiasPeriodo = DiasPeriodo + AjustePagoConfianza
                        ' DIAS_SUA, Dias_Factor and DiasIncapacidad all come out the same: period
                        ' days less incapacity and absence totals. Example: DVIG 15, adjustment 1,
                        ' DINCAP 2 gives 14.
                        DIAS_SUA = DiasPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        Dias_Factor = DiasPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                        DiasIncapacidad = DiasPeriodo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        ' AjusteDiasBajaImss and DiasFaltasMedicas also subtract the employer
                        ' days. Example: 16 period days, 14 employer days and 2 incapacity days
                        ' give 0.
                        AjusteDiasBajaImss = DiasPeriodo - DiasPatron - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                        DiasFaltasMedicas = DiasPeriodo - DiasPatron - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)


                        ' Each day count is floored at zero, so the quota parts below can never be
                        ' negative from their day factor alone.
                        DIAS_SUA = IIf(DIAS_SUA < 0, 0, DIAS_SUA)
                        Dias_Factor = IIf(Dias_Factor < 0, 0, Dias_Factor)
                        DiasIncapacidad = IIf(DiasIncapacidad < 0, 0, DiasIncapacidad)
                        AjusteDiasBajaImss = IIf(AjusteDiasBajaImss < 0, 0, AjusteDiasBajaImss)
                        DiasFaltasMedicas = IIf(DiasFaltasMedicas < 0, 0, DiasFaltasMedicas)

                        ' With a captured IMSS, the first non-zero of Cap1, Cap2 and Cap3 becomes
                        ' the total, else 0; 52A is left untouched on this path.
                        If IMSS.Capturado Then
                            If Not IMSS.Cap1 = 0 Then
                                IMSS.Total = IMSS.Cap1
                            ElseIf Not IMSS.Cap2 = 0 Then
                                IMSS.Total = IMSS.Cap2
                            ElseIf Not IMSS.Cap3 = 0 Then
                                IMSS.Total = IMSS.Cap3
                            Else
                                IMSS.Total = 0
                            End If

                        Else
                            ' Workers earning below 1.0452 times the minimum wage pay no IMSS.
                            ' Example: minimum 100 sets the threshold at 104.52. 52A is not
                            ' written in this case.
                            If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                                .Item("52").Total = 0
                            Else

                                PRESTACIONES_DINERO = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                                GTOS_MEDICOS_PENSIONADO = ((.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DiasPeriodo)

                                Sdi = mTRABAJADOR.SueldoIntegrado

                                Dim Rows() As DataRow
                                ' This picks the newest rate row dated on or before the period's
                                ' start date. If no row matches, every rate
                                ' and cap stays 0 and the computed quota comes out 0.
                                Rows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                                ' Only the first row is used; because of the FECHA DESC sort, that
                                ' is the most recent rate dated on or before the period start.
                                If Rows.Length > 0 Then
                                    With Rows(0)
                                        ' A null column falls back to 0, which zeroes the part of
                                        ' the quota that uses it.
                                        PorcCuotaFija = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                                        PorcCuotaExcedente = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                                        PorcCuotaDirecto = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                                        PorcCuotaInvalidez = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                                        PorcPrimaRiesgo = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                                        ' These two columns are stored in Integer variables, so a
                                        ' fractional table value is rounded to a whole multiple of
                                        ' UMA.
                                        ValUMA_patron = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                                        ValUMA_trabajador = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)

                                    End With

                                End If
                                ' This part applies the rate only to the wage above three UMAs.
                                ' Example: SDI 500, UMA 100 and rate 1.1 give (500 - 300) × 0.011
                                ' × 14 days = 30.8. Below three UMAs the result is clamped to 0.
                                CUOTA_DIRECTO = ((Sdi - (UMA_Diario * 3)) * (PorcCuotaFija / 100)) * DIAS_SUA
                                If CUOTA_DIRECTO < 0 Then CUOTA_DIRECTO = 0

                                ' The rate applies to the full integrated wage for each factor
                                ' day, with no floor or cap.
                                CUOTA_EXEDENTE = (Sdi * (PorcCuotaExcedente / 100)) * Dias_Factor



                                ' Same shape as the previous part, using the crpt rate and the
                                ' DiasIncapacidad count.
                                CUOTA_INVALIDEZ = (Sdi * (PorcCuotaDirecto / 100)) * DiasIncapacidad
                                ' The wage base is capped at ValUMA_trabajador UMAs. Example: 25 ×
                                ' 100 = 2500 caps a 3000 wage at 2500, while a 2000 wage is used
                                ' as is.
                                If mTRABAJADOR.SueldoIntegrado >= (ValUMA_trabajador * UMA_Diario) Then
                                    PRIMA_RIESGO = UMA_Diario * ValUMA_trabajador * (PorcCuotaInvalidez / 100) * AjusteDiasBajaImss

                                Else
                                    PRIMA_RIESGO = mTRABAJADOR.SueldoIntegrado * (PorcCuotaInvalidez / 100) * AjusteDiasBajaImss
                                End If
                                ' The same cap pattern applies here, with the cvst multiple and
                                ' the cvt rate.
                                If mTRABAJADOR.SueldoIntegrado >= (ValUMA_patron * UMA_Diario) Then
                                    PorcGastosMedicosPensionado = UMA_Diario * ValUMA_patron * (PorcPrimaRiesgo / 100) * DiasFaltasMedicas
                                Else
                                    PorcGastosMedicosPensionado = mTRABAJADOR.SueldoIntegrado * (PorcPrimaRiesgo / 100) * DiasFaltasMedicas
                                End If

                                If CUOTA_DIRECTO < 0 Then CUOTA_DIRECTO = 0
                                ' Total 52 is the sum of all five parts.
                                mCONCEPTOS.Item("52").Total = CUOTA_DIRECTO + CUOTA_EXEDENTE + CUOTA_INVALIDEZ + PRIMA_RIESGO + PorcGastosMedicosPensionado
                                ' 52A holds only the last two, capped parts.
                                ' d_52A_IMSS_CESENTIA_VEJEZ_ keeps this value unless 52A is
                                ' captured, so this method must run before it.
                                .Item("52A").Total = PRIMA_RIESGO + PorcGastosMedicosPensionado
                            End If

                        End If
                    End With
                End With

            Catch ex As Exception
                ' On failure, 52 and 52A keep whatever they held before, or the partial values
                ' written so far.
                MessageBox.Show("d_52_IMSS_ : " + ex.Message)
            End Try
        End With
    End Function


    ''' <summary>
    ''' Replaces the 52A amount computed by d_52_Imss only when it is captured. Either way it zeroes
    ''' the exempt and taxable parts.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                         )
        With mCONCEPTOS
            Try
                ' Without a capture, the total left in 52A by the IMSS calculation stands.
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' 52D has no formula; its total changes only when captured, and its exempt and taxable parts
    ''' are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Keeps food vouchers (53) and concept 45 equal in both directions.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    ' A captured amount is copied into 45 as well, so anything that later reads 45
                    ' sees the captured voucher value.
                    .Item("45").Total = .Item("53").Cap1
                Else
                    ' Without a capture, 53 mirrors whatever 45 already holds, so 45 has to be
                    ' calculated before this runs.
                    .Item("53").Total = .Item("45").Total
                End If
            Catch ex As Exception
                MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' 53A changes only when captured, and its exempt and taxable parts are always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            Catch ex As Exception
                MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' 53B is only ever set from a captured amount; otherwise its total is left as it was.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' 53C is only ever set from a captured amount; otherwise its total is left as it was.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Sets 53D to 0.1% of the 53 total for a narrow group of workers, so it must run after
    ''' d_53_VALES_DESPENSA_.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' The formula applies only to company 002, at month end, for TipoFactor SPA,
                    ' SNA or SMB; any other worker keeps the previous 53D total.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                        ' Example: a 53 total of 2000 gives 2000 × 0.001 = 2.
                        .Item("53D").Total = .Item("53").Total * 0.001
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("d_53D_VALES_DESPENSA_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Mirrors the 42 total into both 54 and 54A, unless a capture overrides it or the payroll type
    ''' zeroes it.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("54").Capturado Then
                    ' A captured concept with Cap1 equal to zero changes nothing, so 54 and 54A
                    ' keep their prior totals.
                    If Not .Item("54").Cap1 = 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Payroll type 6 forces both savings-fund totals to 0 after the copy from 42.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
            End Try
        End With
    End Function

    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            Catch ex As Exception
                MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes alimony (55) through CLS_CONCEPTO.CalculaPensionAlimenticia, using net pay, the
    ''' IMSS total and other deductions already in the collection.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                         )
        With mCONCEPTOS
            Try
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim Neto As Double
                    ' This net figure is the sum of the 51, 51B and 51C totals, so those must be
                    ' calculated before this runs.
                    Neto = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' The worker's basic kardex data is loaded just before the alimony calculation
                    ' is called.
                    mTRABAJADOR.LoadKardexBasico()

                    ' PERC, net, 51A and 52 are passed along with five trailing zeros, so
                    ' d_52_Imss must have run first.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(mPERIODO.TipoNomina), mPERIODO.Clave _
                                                                           , .Item("PERC").Total _
                                                                           , Neto _
                                                                           , .Item("51A").Total _
                                                                           , .Item("52").Total _
                                                                           , 0, 0, 0, 0, 0)

                End If
            Catch ex As Exception
                MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT credit deduction (56) by credit type: a percentage of the integrated
    ''' wage, a fixed monthly amount, or a multiple of UMA or the minimum wage, each prorated by
    ''' paid days.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                           , ByVal mPERIODO As CLS_PERIODO _
                                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                                          )
        With mCONCEPTOS
            Try
                Dim mDNOM As Double
                Dim DiasMesPagados As Double
                Dim DiasMesTotales As Double
                Dim Porc_Credito As Double
                Dim Rows As DataRow()
                Dim Aux As Double

                With mPERIODO
                    DiasMesTotales = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                End With

                Dim ExtraDia As Integer = 0
                ' This is the same one-day trust-employee condition used in d_52_Imss; here the
                ' extra day is added only on the non-proportional path.
                If DiasMesTotales = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then ExtraDia = 1
                With mCONCEPTOS.Item("56")
                    ' With a captured credit, the first non-zero of Cap1, Cap2 and Cap3 is used,
                    ' else 0.
                    If .Capturado Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        ElseIf Not .Cap2 = 0 Then
                            .Total = .Cap2
                        ElseIf Not .Cap3 = 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    Else
                        ' A worker whose Tipo_mov_infonavit is 1 gets a zero deduction.
                        If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            ' Credit types other than 1 to 4 leave the 56 total unchanged.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                If mTRABAJADOR.InfonavitProporcional Then
                                    ' In proportional mode the start is DiasCalculoInfonavit, less
                                    ' one day for each absence or incapacity record from the
                                    ' credit start date to the period end.
                                    DiasMesPagados = mTRABAJADOR.DiasCalculoInfonavit

                                    Dim SQL As String
                                    SQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" + _
                                          " and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "'" + _
                                          " and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "')" + _
                                          " and (tipo IN ('F','O','P','R','S'))"
                                    ' Each matching absence row of type F, O, P, R or S counts as
                                    ' one day, however long the absence is.
                                    Rows = gdtFALTAS.Select(SQL)

                                    Dim TotalFaltas As Integer

                                    TotalFaltas = Rows.Length

                                    SQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" + _
                                           " and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "'" + _
                                           " and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "')" + _
                                           " and (tipo in ('I','M','T'))"
                                    ' Incapacity rows of type I, M or T are counted the same way
                                    ' and added to the absence count.
                                    Rows = gdtINCAPACIDADES.Select(SQL)
                                    TotalFaltas = TotalFaltas + Rows.Length


                                    ' Example: 30 calculation days with 2 absence rows and 1
                                    ' incapacity row leave 27; a negative result is clamped to 0.
                                    DiasMesPagados = DiasMesPagados - TotalFaltas

                                    If DiasMesPagados <= 0 Then DiasMesPagados = 0

                                Else
                                    ' Otherwise the paid days are the sum of the DNOM, DVAC,
                                    ' DIASC, DPEND and SEPD totals, plus the extra trust day.
                                    DiasMesPagados = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                    DiasMesPagados = DiasMesPagados + ExtraDia
                                End If

                                ' Types 1 and 4 take a percentage of the integrated wage.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    ' Credits granted on or before this date take their percentage
                                    ' from the 1997 discount table, keyed by how many minimum
                                    ' wages the integrated wage equals.
                                    If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                        Dim Salario_Minimo_General As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        Dim Veces_Salario_Minimo As Double
                                        Veces_Salario_Minimo = mTRABAJADOR.SueldoIntegrado / Salario_Minimo_General
                                        'DESCUENTOS INFONAVIT 1997
                                        Rows = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Veces_Salario_Minimo & " AND Rango_superior >= " & Veces_Salario_Minimo)

                                        ' The row matched is the range where Rango_inferior <
                                        ' ratio ≤ Rango_superior. If no row matches, Porc_Credito
                                        ' stays 0 and the deduction comes out 0.
                                        If Rows.Length > 0 Then
                                            ' ValorCredito values of 20, 25 or 30 select the
                                            ' matching table column; any other value is used
                                            ' directly as the percentage.
                                            If (mTRABAJADOR.ValorCredito = 20) Then
                                                Porc_Credito = Rows(0)("20%")
                                            ElseIf (mTRABAJADOR.ValorCredito = 25) Then
                                                Porc_Credito = Rows(0)("25%")
                                            ElseIf (mTRABAJADOR.ValorCredito = 30) Then
                                                Porc_Credito = Rows(0)("30%")
                                            Else
                                                Porc_Credito = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        Porc_Credito = mTRABAJADOR.ValorCredito
                                    End If

                                    ' Example: Porc_Credito 20, wage 400 and 15 paid days give 20
                                    ' × 6000 / 100 = 1200.
                                    .Total = (Porc_Credito * (mTRABAJADOR.SueldoIntegrado * DiasMesPagados)) / 100

                                    Aux = (mTRABAJADOR.SueldoIntegrado * DiasMesTotales * (Porc_Credito / 100))
                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    ' Type 2 treats ValorCredito as a monthly amount prorated by
                                    ' paid days. Example: 3100 / 31 × 15 = 1500.
                                    .Total = (mTRABAJADOR.ValorCredito / DiasMesTotales * DiasMesPagados)
                                    Aux = mTRABAJADOR.ValorCredito

                                    Aux = Aux / 30 * DiasMesTotales
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then 'Es veces salario minimo

                                    ' The base is the daily UMA when Aplica_Uma is SI, and the
                                    ' minimum wage otherwise.
                                    Dim uma As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' The two-month amount is spread over Dias_Bim and multiplied
                                    ' by paid days. Example: base 100, ValorCredito 10, Dias_Bim
                                    ' 61 and 15 days give 2000 / 61 × 15 ≈ 491.80.
                                    .Total = uma * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasMesPagados

                                    Aux = uma * mTRABAJADOR.ValorCredito
                                    Aux = Aux / 30 * DiasMesTotales
                                End If
                            End If
                        Else
                            ' This zero comes from the Tipo_mov_infonavit check, not from the
                            ' credit type.
                            .Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
            End Try
        End With
    End Function





End Class
