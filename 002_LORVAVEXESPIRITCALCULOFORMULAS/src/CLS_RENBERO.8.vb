' Calculates one group of payroll concepts for a worker and period, where each method reads and
' writes entries of the concepts collection keyed by short codes such as "51J", "52" or "53". In
' most methods, a concept flagged Capturado takes its Cap1 value as its Total; otherwise the
' method derives the Total from other concepts, the worker, the period, global parameters in
' gPARAMS02, or the dbPORCIMSS rate table. Several results depend on totals that other methods
' must have filled first: 51F reads 51J, 53D reads 53, and 55 reads 52. Every method catches any
' exception and shows its message in a MessageBox, so a failure can leave the collection partly
' updated.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When 51I is Capturado, its Total becomes Cap1; otherwise the Total keeps whatever value it
    ''' already had. In both cases Exento and Gravado are reset to 0.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            If CON("51I").Capturado Then
                CON("51I").Total = CON("51I").Cap1
            Else

            End If
            CON("51I").Exento = 0
            CON("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            If CON("51J").Capturado Then
                CON("51J").Total = CON("51J").Cap1
            Else
                ' Without a captured value, the Total is 01A's Total times 0.16, negated. For
                ' example, 01A = 10000 gives -1600.
                CON("51J").Total = CON("01A").Total * 0.16 * -1
            End If
            CON("51J").Exento = 0
            CON("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            If CON("51F").Capturado Then
                CON("51F").Total = CON("51F").Cap1
            Else
                ' Two thirds of 51J's Total, negated, so it depends on d_51J having run first. 51J
                ' = -1600 gives (-1600 / 3) * 2 * -1 = 1066.67, a positive amount.
                CON("51F").Total = (CON("51J").Total / 3) * 2 * -1
            End If
            CON("51F").Exento = 0
            CON("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dbDIAAUS, DIAS, dbAUSENTISMOS As Integer
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try
            Dim dbDATOS As Double
            Dim dbMENSUALIDAD As Double

            Dim dbDIASDEVENGAR, dbDIASDESCONTAR As Integer
            Dim PPv, PPrima, PPrimaV, dbV As Double
            Dim dbCP, dbCPT, dbCV, dbCVT As Double
            Dim ROW2 As DataRow()
            Dim ROW As DataRow
            Dim SA As Double
            Dim dbFACTOREXENTO As Double
            Dim dbDIASMES As Integer
            Dim strFACTORIMSS As String
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PLAZO_VACACIONES, PLAZOAGUINALDO As Integer
            Dim lngPRIMA_RIESEGO_2 As Integer
            Dim lngCUOTAPATRONAL2 As Integer
            CON = mCONCEPTOS

            Dim dbCONCEPTO19 As Integer
            Dim dbCONCEPTO18 As Double

            Dim lngRECARGO_SALARIAL As Double

            TRABAJADOR = mTRABAJADOR

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim dbSUELDO_DIARIO_CALCULO_IMSS As Double
            ANUALES = mANUALES
            dbMENSUALIDAD = gPARAMS02.UMA_Diario
            lngRECARGO_SALARIAL = gPARAMS02.UMA_Diario

            dbDIASMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Monthly accumulated absence days (DAUS) less the accumulated incapacity-type days
            ' DINCAP, DIASM and DIAST. The same subtraction is applied to the current-period
            ' totals a few lines below.
            dbAUSENTISMOS = ANUALES("DAUS").AcumuladoMensual
            dbAUSENTISMOS = dbAUSENTISMOS - (ANUALES("DINCAP").AcumuladoMensual + ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual)

            If DIAS >= 7 Then
                dbAUSENTISMOS = dbAUSENTISMOS - 7
            Else
                dbAUSENTISMOS = 0
            End If


            dbDIAAUS = CON("DAUS").Total
            dbDIAAUS = dbDIAAUS - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)

            dbDIASDEVENGAR = dbAUSENTISMOS + dbDIAAUS
            dbDIASDEVENGAR = IIf(dbDIASDEVENGAR < 0, 0, dbDIASDEVENGAR)

            ' The base day count is the period's DVIG plus DPEND days. Because the target is an
            ' Integer, fractional totals are rounded when stored under Option Strict Off.
            dbCONCEPTO19 = CON("DVIG").Total + CON("DPEND").Total
            Dim dias_adicionales = 0
            ' Adds one day only when all of these hold: the period's month has 31 days, the
            ' category starts with "Q" or "M", the period closes the month, the worker's
            ' CategoriaFactor is "C", and the PagoConfianza parameter is on.
            If dbDIASMES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then dias_adicionales = 1
            ' CFAM_CTO is concept "52" itself, the concept whose Total this method writes.
            Dim CFAM_CTO = mCONCEPTOS("52")
            dbCONCEPTO19 += dias_adicionales
            Dim dbDAYS31COSEC_3, dbAUSENTISMO10_2, dbAUSENTISMO10_3, dbAUSENTISMO3 As Integer
            ' The day counts used for each contribution part are the base days less DINCAP, DIASM
            ' and DIAST. For example, DVIG 15, DPEND 0 and DINCAP 1 give 14.
            dbDIASDESCONTAR = dbCONCEPTO19 - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            dbAUSENTISMO10_2 = dbCONCEPTO19 - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            dbAUSENTISMO10_3 = dbCONCEPTO19 - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            ' These two counts also subtract the period's net absence days (dbDIAAUS). With DAUS 2
            ' and DINCAP 1, dbDIAAUS is 1, so 15 base days give 15 - 1 - 1 = 13.
            dbDAYS31COSEC_3 = dbCONCEPTO19 - dbDIAAUS - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            dbAUSENTISMO3 = dbCONCEPTO19 - dbDIAAUS - (CON("DINCAP").Total + CON("DIASM").Total + CON("DIAST").Total)
            ' Each day count is floored at 0 so that large deductions cannot turn a contribution
            ' negative.
            dbDIASDESCONTAR = IIf((dbDIASDESCONTAR) < 0, 0, dbDIASDESCONTAR)
            dbAUSENTISMO10_2 = IIf((dbAUSENTISMO10_2) < 0, 0, dbAUSENTISMO10_2)
            dbAUSENTISMO10_3 = IIf((dbAUSENTISMO10_3) < 0, 0, dbAUSENTISMO10_3)
            dbDAYS31COSEC_3 = IIf((dbDAYS31COSEC_3) < 0, 0, dbDAYS31COSEC_3)
            dbAUSENTISMO3 = IIf((dbAUSENTISMO3) < 0, 0, dbAUSENTISMO3)
            ' A captured 52 takes the first non-zero value among Cap1, Cap2 and Cap3, or 0 if all
            ' are zero. Only the Cap1 path also adds the amount to DNOM's Total.
            If CFAM_CTO.Capturado Then
                If CFAM_CTO.Cap1 <> 0 Then
                    CFAM_CTO.Total = CFAM_CTO.Cap1
                    Dim DNOMA = mCONCEPTOS("DNOM")
                    DNOMA.Total = DNOMA.Total + CFAM_CTO.Cap1
                ElseIf CFAM_CTO.Cap2 <> 0 Then
                    CFAM_CTO.Total = CFAM_CTO.Cap2
                ElseIf CFAM_CTO.Cap3 <> 0 Then
                    CFAM_CTO.Total = CFAM_CTO.Cap3
                Else
                    CFAM_CTO.Total = 0
                End If
            ElseIf TRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                CON("52").Total = 0
            Else

                dbDATOS = (CON("DVAC").Total * CON("21").Total + CON("30").Total) / 365
                dbCONCEPTO18 = (CON("10").Total + CON("19").Total + CON("18").Total + CON("17").Total + CON("45").Total) / dbCONCEPTO19
                ' The integrated daily wage (SueldoIntegrado) is the base for every contribution
                ' part below.
                dbSUELDO_DIARIO_CALCULO_IMSS = TRABAJADOR.SueldoIntegrado
                ' Takes the newest rate row whose FECHA is not after the period start. If no row
                ' matches, every rate and limit stays 0, and each part of the total below works
                ' out to 0.
                ROW2 = dbPORCIMSS.Select("FECHA<=#" & PERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                If ROW2.Length > 0 Then


                    ROW = ROW2(0)
                    ' Each rate or limit comes from a column of the selected row, and a DBNull
                    ' column becomes 0. PLAZO_VACACIONES and PLAZOAGUINALDO are Integers used as
                    ' multiples of UMA_Diario.
                    dbCP = IIf(Not IsDBNull(ROW("cpt")), ROW("cpt"), 0)
                    dbCPT = IIf(Not IsDBNull(ROW("pdt")), ROW("pdt"), 0)
                    dbCV = IIf(Not IsDBNull(ROW("crpt")), ROW("crpt"), 0)
                    dbCVT = IIf(Not IsDBNull(ROW("ivt")), ROW("ivt"), 0)
                    dbV = IIf(Not IsDBNull(ROW("cvt")), ROW("cvt"), 0)
                    PLAZO_VACACIONES = IIf(Not IsDBNull(ROW("cvst")), ROW("cvst"), 0)
                    PLAZOAGUINALDO = IIf(Not IsDBNull(ROW("ivst")), ROW("ivst"), 0)
                End If

                ' Only the part of the wage above three daily UMA is charged. With SDI 500 and UMA
                ' 100, (500 - 300) * cp% * days; a wage under 300 gives a negative value that the
                ' next line clamps to 0.
                PPv = (dbSUELDO_DIARIO_CALCULO_IMSS - (gPARAMS02.UMA_Diario * 3)) * (dbCP / 100) * dbDIASDESCONTAR

                If PPv < 0 Then PPv = 0
                ' These two parts apply their rates to the full integrated wage with no cap. Each
                ' uses the day count adjusted only for incapacity-type days.
                PPrima = dbSUELDO_DIARIO_CALCULO_IMSS * (dbCPT / 100) * dbAUSENTISMO10_2
                PPrimaV = dbSUELDO_DIARIO_CALCULO_IMSS * (dbCV / 100) * dbAUSENTISMO10_3


                ' The wage used is capped at PLAZOAGUINALDO times UMA_Diario. With a limit of 25
                ' and UMA 100, any SDI of 2500 or more is charged as 2500 * ivt% *
                ' dbDAYS31COSEC_3.
                If TRABAJADOR.SueldoIntegrado >= (PLAZOAGUINALDO * gPARAMS02.UMA_Diario) Then
                    dbFACTOREXENTO = gPARAMS02.UMA_Diario * PLAZOAGUINALDO * (dbCVT / 100) * dbDAYS31COSEC_3
                Else

                    dbFACTOREXENTO = TRABAJADOR.SueldoIntegrado * (dbCVT / 100) * dbDAYS31COSEC_3
                End If
                ' The same cap applies here using the PLAZO_VACACIONES multiple and the cvt rate,
                ' over the dbAUSENTISMO3 day count.
                If TRABAJADOR.SueldoIntegrado >= (PLAZO_VACACIONES * gPARAMS02.UMA_Diario) Then
                    SA = gPARAMS02.UMA_Diario * PLAZO_VACACIONES * (dbV / 100) * dbAUSENTISMO3
                Else
                    SA = TRABAJADOR.SueldoIntegrado * (dbV / 100) * dbAUSENTISMO3
                End If
                If PPv < 0 Then PPv = 0
                ' 52 is the sum of all five parts. 52A receives only the two capped parts, so
                ' d_52A later overrides it only when 52A is Capturado.
                CON("52").Total = PPv + PPrima + PPrimaV + dbFACTOREXENTO + SA
                CON("52A").Total = dbFACTOREXENTO + SA


            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 to the Total only when Capturado, so a 52A computed by d_52 survives otherwise.
    ''' Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            If CON("52A").Capturado Then
                CON("52A").Total = CON("52A").Cap1
            Else

            End If
            CON("52A").Exento = 0
            CON("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-only concept: without a capture its Total is left unchanged, and Exento and Gravado
    ''' are cleared either way.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            If CON("52D").Capturado Then
                CON("52D").Total = CON("52D").Cap1
            Else

            End If
            CON("52D").Exento = 0
            CON("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO

            ' A captured 53 overwrites both 53 and 45 with Cap1, keeping the two in step.
            ' Otherwise 53 simply mirrors 45's Total.
            If CON("53").Capturado Then
                CON("53").Total = CON("53").Cap1
                CON("45").Total = CON("53").Cap1
            Else
                CON("53").Total = CON("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The captured Cap1 becomes the Total; with no capture the Total is untouched. Exento and
    ''' Gravado are reset to 0 regardless.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            If CON("53A").Capturado Then
                CON("53A").Total = CON("53A").Cap1
            Else

            End If
            CON("53A").Exento = 0
            CON("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured value is applied. Unlike 53A, this method leaves Exento and Gravado as they
    ''' were.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO

            If CON("53B").Capturado Then
                CON("53B").Total = CON("53B").Cap1
            Else

            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured value is applied, and Exento and Gravado are not touched.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO

            If CON("53C").Capturado Then
                CON("53C").Total = CON("53C").Cap1
            Else

            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO

            If CON("53D").Capturado Then
                CON("53D").Total = CON("53D").Cap1
            Else
                ' Applies only to company "002" at month end for TipoFactor SPA, SNA or SMB; each
                ' field is trimmed before comparing. In any other case the Total keeps its prior
                ' value.
                If TRABAJADOR.ClaveCompania.Trim = "002" And PERIODO.IsMesFin And (TRABAJADOR.TipoFactor.Trim = "SPA" Or TRABAJADOR.TipoFactor.Trim = "SNA" Or TRABAJADOR.TipoFactor.Trim = "SMB") Then
                    ' One thousandth of 53's Total, so d_53 must run first. A 53 of 2000 gives 2.
                    CON("53D").Total = CON("53").Total * 0.001
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CON As CLS_COLLECTION_CONCEPTOS


        Try

            CON = mCONCEPTOS

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO

            ' A capture with Cap1 = 0 changes nothing, so 54 and 54A keep their previous totals.
            If CON("54").Capturado Then

                If CON("54").Cap1 <> 0 Then
                    CON("54").Total = CON("54").Cap1
                    CON("54A").Total = CON("54").Cap1
                Else

                End If
            Else
                ' Without a capture, both 54 and 54A copy 42's Total. Periods with TipoNomina 6
                ' then force both to 0.
                CON("54").Total = CON("42").Total
                CON("54A").Total = CON("42").Total
                If PERIODO.TipoNomina = 6 Then
                    CON("54").Total = 0
                    CON("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CON As CLS_COLLECTION_CONCEPTOS
        Try

            CON = mCONCEPTOS

            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO

            ' Only a captured value is applied; otherwise the Total is left as it was.
            If CON("54D").Capturado Then
                CON("54D").Total = CON("54D").Cap1
            Else

            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim mcoleccion As CLS_COLLECTION_CONCEPTOS
                mcoleccion = mCONCEPTOS

                Dim mPER As CLS_PERIODO
                mPER = mPERIODO
                If mcoleccion("55").Capturado Then
                    mcoleccion("55").Total = mcoleccion("55").Cap1
                Else
                    Dim NETO As Double
                    Dim DEDUCCIONES As Double
                    ' The deduction sum passed on is 51 + 51B + 51C. 51A and 52 are passed as
                    ' separate arguments.
                    DEDUCCIONES = mcoleccion("51").Total _
                                  + mcoleccion("51B").Total _
                                  + mcoleccion("51C").Total

                    ' The worker's kardex data is loaded before the calculation call, which
                    ' receives the company, worker key, payroll type, period key, PERC total, the
                    ' deduction sum, 51A, 52 and five zero arguments.
                    .LoadKardexBasico()
                    mcoleccion("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(.ClaveCompania, _
                                                                       .Clave, _
                                                                       mPER.TipoNomina, _
                                                                       mPER.Clave, _
                                                                       mcoleccion("PERC").Total, _
                                                                       DEDUCCIONES, _
                                                                       mcoleccion("51A").Total, _
                                                                       mcoleccion("52").Total, _
                                                                       0, _
                                                                       0, _
                                                                       0, _
                                                                       0, _
                                                                       0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
