' Works out one worker's payroll deductions for one period. Each method reads and writes entries
' of the shared concept collection, keyed by concept code, and returns no value, so results come
' back only through that collection. Most methods take a captured value (Capturado with Cap1, Cap2
' or Cap3) first and otherwise derive the total from other concepts, worker fields, the global
' parameters and global data tables. Several read totals that other concepts must already hold: 53
' reads 45, 54 reads 42, and 55 reads PERC, 51, 51A and the 52 total set here. Each method catches
' its own errors and shows them in a message box, so a failure can leave totals partly updated.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CATALOGOS
Imports System.Math

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO

#Region " DEDUCCIONES "

#Region " DEDUCCIONES SOCIALES "

#Region "  CONCEPTO: 52 -- IMSS "

    ''' <summary>
    ''' Sets concept 52. A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if
    ''' all are zero. Otherwise the total is 0 below a salary floor, or else the sum of five
    ''' rate-based parts built from the newest dated row in dbPORCIMSS.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DiasBases As Integer
            Dim DiasIncapacidad As Integer
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim DiasLaborados As Integer
            Dim DiasBasesAnterior As Integer
            Dim DiasBasesAcumulados As Integer
            Dim DAUS As Integer
            Dim Total_DiasTrabajados As Integer

            Dim CPres As String
            Dim Gastos_MedicosSM As Integer, Gastos_Medicos As Integer, SERVICIOS_MEDICOS As Integer, DiasCotizados As Integer
            Dim Quota7 As Double
            Dim Passx As Double, PWSx As Double, PISaxL As Double, PIS As Double, PaxA As Double, PaxAS As Double
            Dim aSueldoMinimo As Double
            Dim salario_int_ As Double
            Dim salario_minimo_sucursal As Double
            Dim DiasIncapacidadEspejo As Integer

            aSueldoMinimo = gPARAMS02.SalarioMinimoDf
            salario_minimo_sucursal = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            ' Number of days in the month of the period start, for example 31 for a period
            ' starting in March. The FLAG_DIA test below uses it.
            DiasIncapacidadEspejo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            DiasBasesAnterior = mANUALES("DAUS").AcumuladoMensual

            DiasBasesAnterior = DiasBasesAnterior - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)

            If DiasIncapacidad >= 7 Then
                DiasBasesAnterior = DiasBasesAnterior - 7
            Else

                DiasBasesAnterior = 0
            End If

            ' The current period's DAUS count minus its DINCAP, DIASM and DIAST days. The day
            ' counts below use the same subtraction.
            DAUS = mCONCEPTOS("DAUS").Total
            DAUS = DAUS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            DiasBasesAcumulados = DiasBasesAnterior + DAUS
            DiasBasesAcumulados = IIf(DiasBasesAcumulados < 0, 0, DiasBasesAcumulados)

            ' Base day count from the six day concepts. It does not include FLAG_DIA, which only
            ' enters TotalDias_conFLAG_DIA.
            Total_DiasTrabajados = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPXP").Total

            Dim FLAG_DIA As Integer

            FLAG_DIA = 0

            ' Adds one extra day only when all of these hold: the month has 31 days, the period
            ' category starts with "Q", the period ends the month, the trimmed worker type starts
            ' with "C", and PagoConfianza is set.
            If DiasIncapacidadEspejo = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                FLAG_DIA = 1
            End If

            mCONCEPTO = mCONCEPTOS("52")

            ' The first three counts include DAUS and the last two do not. Example: 15 worked
            ' days, DAUS 2, DINCAP 1 gives 16 for DiasLaborados, Gastos_MedicosSM and
            ' Gastos_Medicos, and 14 for SERVICIOS_MEDICOS and DiasCotizados.
            DiasLaborados = Total_DiasTrabajados + DAUS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Gastos_MedicosSM = Total_DiasTrabajados + DAUS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            Gastos_Medicos = Total_DiasTrabajados + DAUS - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            SERVICIOS_MEDICOS = Total_DiasTrabajados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
            DiasCotizados = Total_DiasTrabajados - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0D Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    ' Only a captured Cap1 is also added to DNOM. A total taken from Cap2 or Cap3
                    ' leaves DNOM unchanged.
                    mCONCEPTOS("DNOM").Total = mCONCEPTOS("DNOM").Total + mCONCEPTO.Cap1

                ElseIf mCONCEPTO.Cap2 <> 0D Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0D Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Workers whose integrated salary is below the Df minimum wage times this factor
                ' get a zero deduction, and none of the parts below is computed.
                If mTRABAJADOR.SueldoIntegrado < (aSueldoMinimo * 1.0452) Then
                    mCONCEPTOS("52").Total = 0
                Else

                    Quota7 = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365
                    PaxA = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / Total_DiasTrabajados

                    salario_int_ = mTRABAJADOR.SueldoIntegrado

                    ' Takes the rate rows dated on or before the period start, newest first, and
                    ' uses only the first one. If no row matches, every rate stays 0 and the
                    ' calculated deduction is 0.
                    Dim SELECT_PORCIMSS() As System.Data.DataRow = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    Dim R As System.Data.DataRow
                    Dim Porc_Enf_Mat_P As Double
                    Dim Porc_Enf_Mat_E As Double
                    Dim Porc_Gastos_M_P As Double
                    Dim Porc_Gastos_M_P_GM As Double
                    ' These two are Integer, so the row values are rounded to whole numbers on
                    ' assignment. They are used as multiples of the minimum wage that cap the
                    ' salary base, not as percentages.
                    Dim Porc_Gastos_M_E_ As Integer
                    Dim Porc_Gastos_M_E_GM As Integer
                    Dim Porc_SS_Seguro_Viudez As Double

                    If SELECT_PORCIMSS.Length > 0 Then
                        R = SELECT_PORCIMSS(0)

                        Porc_Enf_Mat_P = IIf(Not IsDBNull(R("cpt")), R("cpt"), 0)
                        Porc_Gastos_M_P = IIf(Not IsDBNull(R("pdt")), R("pdt"), 0)
                        Porc_Gastos_M_P_GM = IIf(Not IsDBNull(R("crpt")), R("crpt"), 0)
                        Porc_SS_Seguro_Viudez = IIf(Not IsDBNull(R("ivt")), R("ivt"), 0)
                        Porc_Enf_Mat_E = IIf(Not IsDBNull(R("cvt")), R("cvt"), 0)
                        Porc_Gastos_M_E_ = IIf(Not IsDBNull(R("cvst")), R("cvst"), 0)
                        Porc_Gastos_M_E_GM = IIf(Not IsDBNull(R("ivst")), R("ivst"), 0)

                    End If


                    Dim TotalDias_conFLAG_DIA As Integer
                    Dim DiasIncapacidad_otros As Integer

                    TotalDias_conFLAG_DIA = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("SEPD").Total + FLAG_DIA + mCONCEPTOS("DPXP").Total

                    DiasIncapacidad_otros = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total


                    ' For a QUINCENAL period with 15 or more incapacity-type days, the extra
                    ' FLAG_DIA day is taken back out.
                    If mPERIODO.Categoria = "QUINCENAL" And DiasIncapacidad_otros >= 15 Then
                        TotalDias_conFLAG_DIA = TotalDias_conFLAG_DIA - FLAG_DIA
                    End If

                    DiasBases = mCONCEPTOS("DAUS").Total - DiasIncapacidad_otros

                    TotalDias_conFLAG_DIA = IIf(TotalDias_conFLAG_DIA <= 0, 0, TotalDias_conFLAG_DIA)
                    DiasIncapacidad_otros = IIf(DiasIncapacidad_otros <= 0, 0, DiasIncapacidad_otros)
                    DiasBases = IIf(DiasBases <= 0, 0, DiasBases)

                    ' Once negative counts are floored to 0, the incapacity days are cleared when
                    ' they plus DiasBases exceed the days available.
                    If TotalDias_conFLAG_DIA < (DiasIncapacidad_otros + DiasBases) Then DiasIncapacidad_otros = 0

                    ' Only the part of the integrated salary above three times the minimum wage is
                    ' charged. Example: minimum 200, salary 800, rate 1, 16 days gives
                    ' (800-600)*0.01*16 = 32. A salary at or below 600 gives a negative result,
                    ' which is floored to 0.
                    Passx = (salario_int_ - (aSueldoMinimo * 3)) * (Porc_Enf_Mat_P / 100) * DiasLaborados

                    If Passx < 0 Then
                        Passx = 0
                    End If

                    ' PIS and PWSx apply their rates to the full integrated salary, with no cap,
                    ' times the day counts that include DAUS.
                    PIS = (salario_int_ * (Porc_Gastos_M_P / 100)) * Gastos_MedicosSM

                    PWSx = (salario_int_ * (Porc_Gastos_M_P_GM / 100)) * Gastos_Medicos

                    ' The salary base is capped at Porc_Gastos_M_E_GM minimum wages. Example:
                    ' minimum 200, multiplier 25, salary 6000 is at least 5000, so the base is
                    ' 5000, multiplied by the rate and by SERVICIOS_MEDICOS.
                    If mTRABAJADOR.SueldoIntegrado >= Porc_Gastos_M_E_GM * aSueldoMinimo Then
                        PaxAS = aSueldoMinimo * Porc_Gastos_M_E_GM * (Porc_SS_Seguro_Viudez / 100) * SERVICIOS_MEDICOS
                    Else
                        PaxAS = mTRABAJADOR.SueldoIntegrado * (Porc_SS_Seguro_Viudez / 100) * SERVICIOS_MEDICOS
                    End If

                    ' Same cap as above, using Porc_Gastos_M_E_ as the multiplier and
                    ' Porc_Enf_Mat_E as the rate, over DiasCotizados.
                    If mTRABAJADOR.SueldoIntegrado >= Porc_Gastos_M_E_ * aSueldoMinimo Then
                        PISaxL = aSueldoMinimo * Porc_Gastos_M_E_ * (Porc_Enf_Mat_E / 100) * DiasCotizados
                    Else
                        PISaxL = mTRABAJADOR.SueldoIntegrado * (Porc_Enf_Mat_E / 100) * DiasCotizados
                    End If

                    If Passx < 0 Then Passx = 0

                    ' The deduction is the sum of the five parts, and 52A is reset to 0 on every
                    ' calculated run.
                    mCONCEPTOS("52").Total = Passx + PIS + PWSx + PaxAS + PISaxL
                    mCONCEPTOS("52A").Total = 0

                End If

            End If

            Exit Function

        Catch ex As Exception
            ' On an error the message is shown and 52 keeps whatever Total it already had.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region " DEDUCCIONES NO SOCIALES "

#Region "  CONCEPTO: 53 -- VALES_DESPENSA "

    ''' <summary>
    ''' A captured Cap1 becomes the 53 total and also overwrites concept 45. Otherwise 53 copies 45
    ''' plus 45A, so those must be computed first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS("53")
            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
                mCONCEPTOS("45").Total = mCONCEPTO.Cap1
            Else
                mCONCEPTO.Total = mCONCEPTOS("45").Total + mCONCEPTOS("45A").Total
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CONCEPTO: 53B -- CUOTA_SINDICAL_B "

    ''' <summary>
    ''' Only a captured concept is set, from Cap1. An uncaptured 53B keeps whatever Total it already
    ''' has.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_B_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS("53B")

            If mCONCEPTO.Capturado Then mCONCEPTO.Total = mCONCEPTO.Cap1

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_B_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CONCEPTO: 53C -- CUOTA_SINDICAL_C "

    ''' <summary>
    ''' Same rule as 53B: a captured Cap1 is copied and nothing else changes.
    ''' </summary>
    Public Function d_53C_CUOTA_SINDICAL_C_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS("53C")

            If mCONCEPTO.Capturado Then mCONCEPTO.Total = mCONCEPTO.Cap1

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_SINDICAL_C_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CONCEPTO: 54 -- FONDO_AHORRO  "

    ''' <summary>
    ''' A captured non-zero Cap1 is written to both 54 and 54A. A captured zero Cap1 leaves both
    ''' untouched. An uncaptured concept copies concept 42 into both, so 42 must already be
    ''' computed.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS("54")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0D Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    mCONCEPTOS("54A").Total = mCONCEPTO.Cap1
                End If
            Else
                mCONCEPTO.Total = mCONCEPTOS("42").Total
                mCONCEPTOS("54A").Total = mCONCEPTOS("42").Total

            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CONCEPTO: 55 -- PENSION_ALIMENTICIA "

    ''' <summary>
    ''' A captured Cap1 is used as is. Otherwise the total comes from CalculaPensionAlimenticia,
    ''' passing the company, the worker, the payroll type, the period key and the totals of PERC,
    ''' 51, 51A and 52, plus five zeros. Those concepts must be computed before this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim ImssIntegrado As Double

            oTRABAJADOR = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS
            PERIODO = mPERIODO

            If mCONCEPTO("55").Capturado Then
                mCONCEPTO("55").Total = mCONCEPTO("55").Cap1
            Else
                ' The kardex is loaded on the same worker object that was passed in, because
                ' oTRABAJADOR is the same reference, before the shared calculation is called.
                oTRABAJADOR.LoadKardexBasico()
                mCONCEPTO("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTRABAJADOR.ClaveCompania, oTRABAJADOR.Clave, PERIODO.TipoNomina, PERIODO.Clave,
                 mCONCEPTO("PERC").Total,
                 mCONCEPTO("51").Total,
                 mCONCEPTO("51A").Total,
                 mCONCEPTO("52").Total,
                    0, 0, 0, 0, 0
                    )
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CONCEPTO: 56 -- CREDITO_INFONAVIT "

    ''' <summary>
    ''' Sets concept 56. A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or 0.
    ''' Otherwise Tipo_mov_infonavit 1 gives 0, credit types 1 to 4 compute an amount prorated by
    ''' days, and any other credit type leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim DiasTrabajados As Double
            Dim SELECT_DESC() As System.Data.DataRow, TotDays As Integer
            Dim DiasMensualesFactor As Double
            Dim DiasMesTope As Double
            Dim ValorPorcentual As Double = 0.0#
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTOTAL_INFONAVIT As Double
            Dim mALTAS As CLS_COLLECTION_CONCEPTOS
            Dim SELECT_TABLA_INFONAVIT() As System.Data.DataRow
            Dim Cadena As String
            Dim IbL As Double
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim s_sm As Double
            Dim vsi As Double

            oTRABAJADOR = mTRABAJADOR
            mCONCEPTO = mCONCEPTOS("56")
            mALTAS = mANUALES
            DiasMensualesFactor = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then

                            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one
                            ' day for each matching row: each gdtFALTAS row of type F, O, P, R or
                            ' S and each gdtINCAPACIDADES row of type I, M or T, dated from the
                            ' credit start to the period end. The result is floored at 0.
                            DiasTrabajados = mTRABAJADOR.DiasCalculoInfonavit

                            Cadena = "(cve146='" & oTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                            SELECT_DESC = gdtFALTAS.Select(Cadena)
                            TotDays = SELECT_DESC.Length
                            Cadena = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(oTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            SELECT_DESC = gdtINCAPACIDADES.Select(Cadena)
                            TotDays = TotDays + SELECT_DESC.Length
                            DiasTrabajados = DiasTrabajados - TotDays
                            If DiasTrabajados <= 0 Then DiasTrabajados = 0
                        Else
                            ' Non-proportional mode uses the five day concepts minus DAUS. Unlike
                            ' the proportional branch, it is not floored at 0.
                            DiasTrabajados = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total)
                            DiasTrabajados = DiasTrabajados - mCONCEPTOS("DAUS").Total
                        End If

                        DiasMesTope = mTRABAJADOR.DiasTopeInfonavit

                        ' Types 1 and 4 are percentage credits. For credits granted on or before
                        ' the fixed date, the rate comes from the gdtDESCUENTOsINFONAVIT row whose
                        ' range holds integrated salary / branch minimum wage, in the 20%, 25% or
                        ' 30% column. Any other ValorCredito is used as the rate itself. If no row
                        ' matches, the rate stays 0.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If (oTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998")) Then
                                s_sm = GetSalarioMinimo_(oTRABAJADOR, mPERIODO)
                                vsi = (oTRABAJADOR.SueldoIntegrado) / s_sm
                                SELECT_TABLA_INFONAVIT = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vsi & " AND Rango_superior >= " & vsi)
                                If SELECT_TABLA_INFONAVIT.Length > 0 Then
                                    If oTRABAJADOR.ValorCredito = 20 Then
                                        ValorPorcentual = CDbl(SELECT_TABLA_INFONAVIT(0).Item("20%"))
                                    ElseIf oTRABAJADOR.ValorCredito = 25 Then
                                        ValorPorcentual = CDbl(SELECT_TABLA_INFONAVIT(0).Item("25%"))
                                    ElseIf oTRABAJADOR.ValorCredito = 30 Then
                                        ValorPorcentual = CDbl(SELECT_TABLA_INFONAVIT(0).Item("30%"))
                                    Else
                                        ValorPorcentual = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ValorPorcentual = mTRABAJADOR.ValorCredito
                            End If

                            ' Example: rate 20, integrated salary 300, 15 days gives
                            ' 20*(300*15)/100 = 900.
                            mCONCEPTO.Total = (ValorPorcentual * (mTRABAJADOR.SueldoIntegrado * DiasTrabajados)) / 100
                            mTOTAL_INFONAVIT = mTRABAJADOR.SueldoIntegrado * DiasMesTope * (ValorPorcentual / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as a 30-day amount. Example: 1500/30*15
                            ' days = 750.
                            mCONCEPTO.Total = mTRABAJADOR.ValorCredito / 30 * DiasTrabajados
                            mTOTAL_INFONAVIT = mTRABAJADOR.ValorCredito
                            mTOTAL_INFONAVIT = mTOTAL_INFONAVIT / 30 * DiasMesTope
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 expresses ValorCredito in Df minimum wages. Example: minimum
                            ' 200, ValorCredito 10, 15 days gives 200*10/30*15 = 1000.
                            IbL = gPARAMS02.SalarioMinimoDf
                            mCONCEPTO.Total = IbL * mTRABAJADOR.ValorCredito / 30 * DiasTrabajados
                            mTOTAL_INFONAVIT = IbL * mTRABAJADOR.ValorCredito
                            mTOTAL_INFONAVIT = mTOTAL_INFONAVIT / 30 * DiasMesTope
                        End If
                    End If
                Else
                    mCONCEPTO.Total = 0
                End If
            End If
            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

#End Region


    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3. When all three are
    ''' zero, Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS("56A")

            If mCONCEPTO.Cap1 <> 0D Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
            ElseIf mCONCEPTO.Cap2 <> 0D Then
                mCONCEPTO.Total = mCONCEPTO.Cap2
            ElseIf mCONCEPTO.Cap3 <> 0D Then
                mCONCEPTO.Total = mCONCEPTO.Cap3
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function


#Region "  CONCEPTO: 56C -- Complemento_Infonavit "

    ''' <summary>
    ''' Same capture order as 56A, with no calculated fallback. The error text uses the name
    ''' p_56C_ComplementoInfonavit.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS("56C")
            If mCONCEPTO.Cap1 <> 0D Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
            ElseIf mCONCEPTO.Cap2 <> 0D Then
                mCONCEPTO.Total = mCONCEPTO.Cap2
            ElseIf mCONCEPTO.Cap3 <> 0D Then
                mCONCEPTO.Total = mCONCEPTO.Cap3
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CONCEPTO: 58 -- CUOTA_SINDICAL "

    ''' <summary>
    ''' A captured concept uses Cap1, or 0. Uncaptured workers whose trimmed CategoriaFactor is "S"
    ''' get the fixed CuotaSindicalMonto when it is non-zero. Anyone else keeps the existing Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim PERIODO As CLS_PERIODO

            mCONCEPTO = mCONCEPTOS("58")
            PERIODO = mPERIODO

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0D Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0D Then
                    mCONCEPTO.Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CONCEPTO: 58A -- CUOTA_INSCRIP "

    ''' <summary>
    ''' The InscripcionSindical amount is charged only to "S" category workers with no yearly
    ''' accumulated PERC, that is, an annual PERC accumulation of exactly 0.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS("58A")
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0D Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    mCONCEPTO.Total = gPARAMS02.InscripcionSindical
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "  CONCEPTO: 58B -- CUOTA_EXTRAORDINARIA "

    ''' <summary>
    ''' Total is reset to 0 before the capture check, so an uncaptured 58B always ends at 0, unlike
    ''' 53B and 53C, which keep their old value.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim PERIODO As CLS_PERIODO

            mCONCEPTO = mCONCEPTOS("58B")
            PERIODO = mPERIODO

            mCONCEPTO.Total = 0

            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
            End If



        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#End Region

End Class
