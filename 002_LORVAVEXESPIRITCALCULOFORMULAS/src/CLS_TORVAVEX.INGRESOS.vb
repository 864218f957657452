' Computes payroll deduction concepts for one worker and period: social security fees, pantry
' vouchers, union dues, savings fund, alimony, housing credit (Infonavit), FONACOT and union
' registration. Each function gets its result by reading and overwriting entries in the shared
' concept collection, keyed by code such as "52" or "PGR1", instead of through a return value. A
' concept marked Capturado takes its value from Cap1, or from the first non-zero capture field,
' ahead of any formula. Several functions read totals that others write, so the calling order
' matters; for example, d_55 needs "51", "51A" and "52" already computed. Any exception is caught
' and shown in a message box, leaving the collection partly updated.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports LORVAVEX.Data
Imports LORVAVEX.Data.Comunes
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_COMUN
Imports LORVAVEX.ESPIRIT.ModBase1
Imports LORVAVEX.ESPIRIT.N3


Partial Public Class CLS_TORVAVEX : Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Writes the social security fee into concept "52" and resets "52A" to zero. The amount sums
    ''' five parts: excess-over-three-UMA fee, cash benefits, medical and pension, invalidity
    ''' (capped), and employer fee (capped). Rates come from the newest dbPORCIMSS row dated on or
    ''' before the period start.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lPERIODO As CLS_PERIODO
            Dim llTrabajador As CLS_TRABAJADORc
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS
            Dim ldVSMG_Actualizado As Double

            Dim ldVSMG_Imss As Double
            Dim lADEUDOS As CLS_COLLECTION_CONCEPTOS


            ' Both values hold the daily UMA, so every cap and threshold below scales with that
            ' single parameter.
            ldVSMG_Actualizado = gPARAMS02.UMA_Diario
            ldVSMG_Imss = gPARAMS02.UMA_Diario


            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO
            llTrabajador = mTRABAJADOR

            lANUALES = mANUALES

            Dim ldDiasMes As Double
            Dim ldDiasCotizar As Double
            Dim ldDiasLab As Double
            Dim ldDiasIncap As Double
            Dim ldPermisosPgs As Double
            Dim ldPrestacionesDia As Double
            Dim ldIncapSinGoce As Double
            Dim ldDia31 As Double
            Dim lcnIncapSinGoce As CLS_CONCEPTO
            Dim ldFechaIniBim As Double
            Dim ldFechaFinBim As Double

            ' Days in the calendar month of the period start. A value of 31 is one of the
            ' conditions for the extra day in ldDia31.
            ldDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Monthly accumulated absence days minus DIASP, then minus the incapacity-type days
            ' DINCAP, DIASM and DIAST.
            ldDiasLab = lANUALES("DAUS").AcumuladoMensual - lANUALES("DIASP").AcumuladoMensual
            ldDiasLab = ldDiasLab - (lANUALES("DINCAP").AcumuladoMensual + lANUALES("DIASM").AcumuladoMensual + lANUALES("DIAST").AcumuladoMensual)

            ' ldDiasCotizar is not assigned before this test, so it holds its default of zero when
            ' compared.
            If ldDiasCotizar >= 7 Then
                ldDiasLab = ldDiasLab - 7
            Else
                ldDiasLab = 0
            End If

            Dim ldDiasEnPeriodo As Double
            ldDiasEnPeriodo = lCONCEPTOS("DAUS").Total

            Dim ldDiasAguinaldo As Double
            ' Adds this period's DAUS days to the monthly figure and floors the sum at zero.
            ldDiasAguinaldo = ldDiasLab + ldDiasEnPeriodo
            ldDiasAguinaldo = IIf(ldDiasAguinaldo < 0, 0, ldDiasAguinaldo)

            Dim iDiasConSSinfoTRAB As Double
            ' Base count of days for the fee, built from the paid-day concepts of the period. The
            ' day counts below are all derived from this sum.
            iDiasConSSinfoTRAB = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total + _
                       lCONCEPTOS("DIASC").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DFXV").Total + lCONCEPTOS("DPXP").Total

            'DIA 31 PARA TRABAJADORES DE CONFIANZA EN LA QUINCENA DE FIN DE MES
            ldDia31 = 0
            ' Adds one day only when all five hold: 31-day month, period category starting with
            ' "Q", month-end period, worker type starting with "C", and the PagoConfianza flag on.
            If ldDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(llTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then ldDia31 = 1

            Dim lCONCEPTO52 As CLS_CONCEPTO
            Dim iDiasCotizar_Pgr1_5 As Double
            Dim iDiasCotizar_Ptres_4 As Double
            Dim iDiasCotizar_Pgr3 As Double
            Dim iDiasCotizar_Pgr2 As Double
            Dim iDiasCotizar_Patron As Double
            Dim iRow() As DataRow
            Dim iRow2() As DataRow

            Dim iDiasBim As Double
            Dim iDiasTrab As Double
            Dim iDiasIncap1 As Double
            Dim iDiasIncap2 As Double
            Dim iDiasIncap3 As Double
            Dim iDiasIncapPgs As Double
            Dim EXISTE_BIM As Boolean

            ' Fetched by key from the same collection as lCONCEPTOS, so writes through lCONCEPTO52
            ' and through lCONCEPTOS("52") reach the same concept.
            lCONCEPTO52 = mCONCEPTOS("52")

            ' The first three day counts subtract only incapacity days. The invalidity and
            ' employer counts also subtract DAUS. Example: base 15, DINCAP 2, DAUS 1 gives 13 for
            ' the first three and 12 for the last two.
            iDiasCotizar_Pgr1_5 = iDiasConSSinfoTRAB - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            iDiasCotizar_Ptres_4 = iDiasConSSinfoTRAB - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            iDiasCotizar_Pgr3 = iDiasConSSinfoTRAB - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            iDiasCotizar_Pgr2 = iDiasConSSinfoTRAB - ldDiasEnPeriodo - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            iDiasCotizar_Patron = iDiasConSSinfoTRAB - ldDiasEnPeriodo - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)


            'cp.Cap1 lo utilizaremos para saber si se pago el monto aun cuando el trabajador no cotice
            If lCONCEPTO52.Capturado Then
                ' A captured value replaces the whole formula, including the minimum-wage test
                ' below.
                lCONCEPTO52.Total = lCONCEPTO52.Cap1
            Else
                ' Daily wages at or below SalarioMinimoDf get no fee at all, whatever the
                ' integrated wage is.
                If llTrabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then 'si es menor al salario minimo no calcular la cuota imss
                    lCONCEPTOS("52").Total = 0
                Else
                    'determinar los dias de cotizacion con incapacidades y pago

                    'CALCULO EL IMPORTE DE LAS CONTINGENCIAS
                    Dim dContingencias As Double
                    Dim dPorcentaje_Uma As Double
                    Dim dIMSS_CuotaFija As Double
                    Dim dIMSS_PrestacionesEnDinero As Double
                    Dim dIMSS_GastosMedicosPension As Double
                    Dim dIMSS_Invalidez As Double
                    Dim dSueldoCotizar_cf As Double
                    Dim dCuota_cf As Double
                    Dim dCuota_Dinero As Double
                    Dim dCuota_Gm As Double
                    Dim dCuota_I As Double
                    Dim iCVE_CONCEPTO As Double
                    Dim iCargoPatron As Integer
                    Dim iCargoPatronE3M As Integer
                    Dim iCargoPatronGMP As Integer

                    '************************************************************************
                    '************************************************************************
                    'BUSCA PORCENTAJES
                    '************************************************************************
                    Dim a_porc() As Data.DataRow
                    Dim ldSueldoBase As Double
                    Dim lrPorcentaje As DataRow


                    ' Vacation days times concept "21" plus concept "30", spread over a 365-day
                    ' year.
                    ldPermisosPgs = (lCONCEPTOS("DVAC").Total * lCONCEPTOS("21").Total + lCONCEPTOS("30").Total) / 365
                    ' Daily average of concepts 10, 19, 18, 17 and 45 over the base days. Because
                    ' this is Double division, zero base days yields Infinity or NaN rather than
                    ' an exception.
                    ldPrestacionesDia = (lCONCEPTOS("10").Total + lCONCEPTOS("19").Total + lCONCEPTOS("18").Total + lCONCEPTOS("17").Total + lCONCEPTOS("45").Total) / iDiasConSSinfoTRAB

                    ldSueldoBase = llTrabajador.SueldoIntegrado

                    ' The rate row is chosen by the period's start date (FechaInicial), not by the run time.
                    ' The descending sort makes the first row the newest one in effect for the period.
                    a_porc = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    ' If no row qualifies, every rate and cap stays zero, so each part below
                    ' computes to zero and "52" ends as 0.
                    If a_porc.Length > 0 Then
                        lrPorcentaje = a_porc(0)
                        dPorcentaje_Uma = CDbl(IIf(Not IsDBNull(lrPorcentaje("cpt")), lrPorcentaje("cpt"), 0))
                        ' These variables first hold percentages and are later overwritten with
                        ' amounts computed from them.
                        dIMSS_PrestacionesEnDinero = CDbl(IIf(Not IsDBNull(lrPorcentaje("pdt")), lrPorcentaje("pdt"), 0))
                        dIMSS_GastosMedicosPension = CDbl(IIf(Not IsDBNull(lrPorcentaje("crpt")), lrPorcentaje("crpt"), 0))
                        dIMSS_Invalidez = CDbl(IIf(Not IsDBNull(lrPorcentaje("ivt")), lrPorcentaje("ivt"), 0))

                        'PORCENTAJE PARA CRIM, CESANTIA Y VEJEZ PERA PATRON
                        dCuota_cf = CDbl(IIf(Not IsDBNull(lrPorcentaje("cvt")), lrPorcentaje("cvt"), 0))
                        'SALARIO MINIMO PARA PATRON
                        iCargoPatron = CInt(IIf(Not IsDBNull(lrPorcentaje("cvst")), lrPorcentaje("cvst"), 0))
                        'MULTIPLICADOR PARA CESANTIA Y VEJEZ
                        iCargoPatronE3M = CInt(IIf(Not IsDBNull(lrPorcentaje("ivst")), lrPorcentaje("ivst"), 0))

                    End If

                    ' Paid days, including the optional day-31 day.
                    iDiasIncapPgs = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("DPEND").Total + _
                    lCONCEPTOS("DIASC").Total + lCONCEPTOS("SEPD").Total + ldDia31 + lCONCEPTOS("DFXV").Total + lCONCEPTOS("DPXP").Total

                    ldIncapSinGoce = lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total

                    'AJUSTE YA SUSPENDIDO NO SUMAR LOS DIAS PAGADOS
                    If lPERIODO.Categoria = "QUINCENAL" And ldIncapSinGoce >= 15 Then
                        iDiasIncapPgs = iDiasIncapPgs - ldDia31
                    End If

                    ' DAUS total minus unpaid incapacity days. This value and the two below are
                    ' floored at zero.
                    ldDiasIncap = lCONCEPTOS("DAUS").Total - ldIncapSinGoce
                    iDiasIncapPgs = IIf(iDiasIncapPgs <= 0, 0, iDiasIncapPgs)
                    ldIncapSinGoce = IIf(ldIncapSinGoce <= 0, 0, ldIncapSinGoce)

                    ldDiasIncap = IIf(ldDiasIncap <= 0, 0, ldDiasIncap)

                    If ldDiasAguinaldo > 7 Then
                    End If

                    ' Clears the unpaid-incapacity count when paid days fall short of unpaid plus
                    ' absence days.
                    If iDiasIncapPgs < ldIncapSinGoce + ldDiasIncap Then
                        ldIncapSinGoce = 0
                    End If

                    '*************IMPORTE DE LAS CONTINGENCIAS**************'
                    dContingencias = (ldSueldoBase - (ldVSMG_Imss * 3)) * (dPorcentaje_Uma / 100) * iDiasCotizar_Pgr1_5
                    If dContingencias < 0 Then dContingencias = 0
                    ' Cash benefits and medical/pension apply the rate to the full integrated
                    ' wage, with no cap.
                    dIMSS_PrestacionesEnDinero = ((ldSueldoBase * (dIMSS_PrestacionesEnDinero / 100))) * iDiasCotizar_Ptres_4
                    dIMSS_GastosMedicosPension = (((ldSueldoBase * (dIMSS_GastosMedicosPension / 100))) * iDiasCotizar_Pgr3)

                    ' Caps the invalidity base at ivst times UMA. Example: ivst 25, UMA 100 caps
                    ' at 2500, so a wage of 3000 is charged on 2500 and a wage of 2000 on 2000.
                    If llTrabajador.SueldoIntegrado >= iCargoPatronE3M * ldVSMG_Imss Then
                        dCuota_I = ((ldVSMG_Imss * iCargoPatronE3M) * (dIMSS_Invalidez / 100)) * iDiasCotizar_Pgr2
                    Else
                        dCuota_I = (llTrabajador.SueldoIntegrado * (dIMSS_Invalidez / 100)) * iDiasCotizar_Pgr2
                    End If

                    'PATRONAL
                    'SE CONSIDERA EN SALARIO MINIMO y en el sarlario minimo tope
                    If llTrabajador.SueldoIntegrado >= iCargoPatron * ldVSMG_Imss Then
                        dCuota_Dinero = ((ldVSMG_Imss * iCargoPatron) * (dCuota_cf / 100)) * iDiasCotizar_Patron
                    Else
                        dCuota_Dinero = (llTrabajador.SueldoIntegrado * (dCuota_cf / 100)) * iDiasCotizar_Patron
                    End If
                    '************************************************************************
                    If dContingencias < 0 Then
                        dContingencias = 0
                    End If

                    ' Overwrites any earlier total of "52" with the sum of the five parts.
                    lCONCEPTOS("52").Total = dContingencias + dIMSS_PrestacionesEnDinero + dIMSS_GastosMedicosPension + dCuota_I + dCuota_Dinero

                    lCONCEPTOS("52A").Total = 0

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the voucher deduction "53" and perception "45" equal. A captured amount is written to
    ''' both, otherwise "53" copies whatever "45" already holds, so "45" must be computed first.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("53").Capturado Then
                lCONCEPTOS("53").Total = lCONCEPTOS("53").Cap1
                lCONCEPTOS("45").Total = lCONCEPTOS("53").Cap1
            Else
                lCONCEPTOS("53").Total = lCONCEPTOS("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extraordinary union fee. A capture overrides the total, which is then added to the running
    ''' PGR1 total and marked fully taxable. Each call adds again, so it must run once per
    ''' calculation.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("53A").Capturado Then lCONCEPTOS("53A").Total = lCONCEPTOS("53A").Cap1
            ' Accumulates, not assigns; a second call in the same run would count the amount twice
            ' in PGR1.
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("53A").Total

            lCONCEPTOS("53A").Exento = 0
            ' With Exento forced to 0, Gravado always equals Total.
            lCONCEPTOS("53A").Gravado = lCONCEPTOS("53A").Total - lCONCEPTOS("53A").Exento

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 53A for the ordinary union fee: capture override, addition to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function d_53B_C_SINDICAL_ORDINARIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("53B").Capturado Then lCONCEPTOS("53B").Total = lCONCEPTOS("53B").Cap1
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("53B").Total
            lCONCEPTOS("53B").Exento = 0
            lCONCEPTOS("53B").Gravado = lCONCEPTOS("53B").Total - lCONCEPTOS("53B").Exento

        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only applies a captured amount. When not captured, the Total of "53C" is left as it already
    ''' was.
    ''' </summary>
    Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim llTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("53C").Capturado Then lCONCEPTOS("53C").Total = lCONCEPTOS("53C").Cap1

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund deduction "54" and its mirror "54A" take captured Cap1 or, when not captured,
    ''' the total of concept "42".
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("54").Capturado Then
                ' A captured concept with Cap1 of zero leaves both totals at their previous values
                ' instead of falling back to "42".
                If lCONCEPTOS("54").Cap1 <> 0 Then
                    lCONCEPTOS("54").Total = lCONCEPTOS("54").Cap1
                    lCONCEPTOS("54A").Total = lCONCEPTOS("54").Cap1
                End If
            Else
                lCONCEPTOS("54").Total = lCONCEPTOS("42").Total
                lCONCEPTOS("54A").Total = lCONCEPTOS("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alimony deduction. Uses Cap1 when captured, otherwise delegates to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia with the worker, payroll type, period and current
    ''' totals.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim llTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("55").Capturado Then
                lCONCEPTOS("55").Total = lCONCEPTOS("55").Cap1
            Else
                ' Loads the worker's basic record before the shared calculation runs on it.
                llTrabajador.LoadKardexBasico()
                ' Passes the totals of PERC, 51, 51A and 52, so those concepts must already be
                ' computed when this runs. The five trailing arguments are fixed at zero.
                lCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(llTrabajador.ClaveCompania, llTrabajador.Clave, lPERIODO.TipoNomina, lPERIODO.Clave,
                                                                                lCONCEPTOS("PERC").Total, lCONCEPTOS("51").Total, lCONCEPTOS("51A").Total,
                                                                                lCONCEPTOS("52").Total, 0, 0, 0, 0, 0)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Second alimony concept, handled like 53A: capture override, addition to PGR1 and fully
    ''' taxable. Repeated calls add to PGR1 again.
    ''' </summary>
    Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("55A").Capturado Then lCONCEPTOS("55A").Total = lCONCEPTOS("55A").Cap1
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("55A").Total
            lCONCEPTOS("55A").Exento = 0
            lCONCEPTOS("55A").Gravado = lCONCEPTOS("55A").Total - lCONCEPTOS("55A").Exento

        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing credit deduction "56". It takes the first non-zero capture field, or else computes
    ''' from the worker's credit type and a count of contribution days.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS
            Dim lCONCEPTO As CLS_CONCEPTO


            Dim lPERIODO As CLS_PERIODO
            Dim decinfonavit As Double


            lPERIODO = mPERIODO
            lANUALES = mANUALES
            Dim llTrabajador As CLS_TRABAJADORc

            llTrabajador = mTRABAJADOR

            Dim ldDiasMes As Double
            Dim ldDiasLab As Double
            Dim ldDiasCotizar As Double
            Dim decGratif As Double
            Dim decGratifEmp As Double
            Dim ActTrab As String
            Dim Dias_Mes As Double
            Dim decDiario As Double
            Dim dPorcentaje_Credito As Double
            Dim lcPorcentajeDescuento() As Data.DataRow
            Dim lcDicSueldo As Double

            Dim ldInfVSMGD As Double

            Dim lnRelacionDiasIncapFechas As Integer
            Dim lARechazos() As Data.DataRow
            Dim lARechazos2() As Data.DataRow
            Dim lFechaAux1 As Double
            Dim lFechaAux2 As Double
            Dim lDiasMes As Double
            Dim lcSql As String

            ldDiasMes = DateTime.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
            lCONCEPTO = mCONCEPTOS("56")

            ' Capture fields are tried in order Cap1, Cap2, Cap3, and all three zero sets Total to
            ' 0.
            If lCONCEPTO.Capturado Then

                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1

                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2

                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else

                ' Movement type 1 sets the deduction to 0. Credit types outside 1 to 4 leave the
                ' Total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                        ' Proportional mode starts from the worker's stored day count plus DFXV.
                        ' It then subtracts one day for each absence row (types F, O, P, R, S) and
                        ' each incapacity row (types I, M, T) dated from the credit start to the
                        ' period end, and floors the result at zero.
                        If mTRABAJADOR.InfonavitProporcional Then

                            ldDiasCotizar = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total

                            ' Dates are written as dd/MM/yyyy text inside quotes, so the
                            ' comparison depends on how the fha194 and FECHA columns are typed in
                            ' those tables.
                            lcSql = "(cve146='" & llTrabajador.Clave.Trim & "') and (fha194>='" & VB.Format(llTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & VB.Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            lARechazos = gdtFALTAS.Select(lcSql)
                            lnRelacionDiasIncapFechas = lARechazos.Length

                            lcSql = "(CLAVE_TRABAJADOR='" & llTrabajador.Clave.Trim & "') and (FECHA>='" & VB.Format(llTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & VB.Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            lARechazos = gdtINCAPACIDADES.Select(lcSql)
                            lnRelacionDiasIncapFechas += lARechazos.Length


                            ldDiasCotizar = ldDiasCotizar - lnRelacionDiasIncapFechas

                            If ldDiasCotizar <= 0 Then ldDiasCotizar = 0
                        Else
                            ' Non-proportional mode uses this period's paid days minus DAUS and
                            ' DINCAP. Unlike the proportional branch, this result is not floored,
                            ' so it can be negative.
                            ldDiasCotizar = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + _
                                           mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total
                            ldDiasCotizar = ldDiasCotizar - (mCONCEPTOS("DAUS").Total + mCONCEPTOS("DINCAP").Total)
                        End If


                        ' Monthly day cap from the worker record. It is the divisor for type 2
                        ' credits.
                        Dias_Mes = mTRABAJADOR.DiasTopeInfonavit
                        If (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 4) Then
                            '******************************
                            'aqui es donde cambia el sueldo base de infonavit 
                            If llTrabajador.FechaOtorgamiento <= "30/1/1998" Then
                                Dim CalVSMG As Double
                                ldInfVSMGD = gPARAMS02.UMA_Diario
                                CalVSMG = llTrabajador.SueldoIntegrado / ldInfVSMGD
                                Dim Arow4() As DataRow
                                ' A row matches when the ratio is above Rango_inferior and at most
                                ' Rango_superior. Example: wage 350, UMA 100 gives a ratio of 3.5,
                                ' which falls in the range (3, 4].
                                Arow4 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & CalVSMG & " AND Rango_superior >= " & CalVSMG)
                                ' With no matching row, dPorcentaje_Credito stays zero and the
                                ' deduction computes to 0.
                                If Arow4.Length > 0 Then
                                    ' ValorCredito of 20, 25 or 30 selects the matching percentage
                                    ' column. Any other value is used as the percentage itself.
                                    If llTrabajador.ValorCredito = 20 Then
                                        dPorcentaje_Credito = Arow4(0)("20%")
                                    ElseIf llTrabajador.ValorCredito = 25 Then
                                        dPorcentaje_Credito = Arow4(0)("25%")
                                    ElseIf llTrabajador.ValorCredito = 30 Then
                                        dPorcentaje_Credito = Arow4(0)("30%")
                                    Else
                                        dPorcentaje_Credito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                dPorcentaje_Credito = mTRABAJADOR.ValorCredito
                            End If
                            ' Percentage of the integrated wage over the contribution days.
                            ' Example: 20 percent, wage 500, 15 days gives 20*500*15/100 = 1500.
                            lCONCEPTO.Total = dPorcentaje_Credito * (mTRABAJADOR.SueldoIntegrado * ldDiasCotizar) / 100 ''(PORCENTAJE INFONAVIT * SUELDO INTEGRADO)/100
                            decinfonavit = (mTRABAJADOR.SueldoIntegrado * Dias_Mes * (dPorcentaje_Credito / 100)) ''(SUELDO INTEGRADO * DIAS TOPE) * PORCENTAJE INFONAVIT

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Fixed monthly amount prorated by day. Example: ValorCredito 1500,
                            ' Dias_Mes 30, 15 days gives 750.
                            lCONCEPTO.Total = (mTRABAJADOR.ValorCredito / Dias_Mes) * ldDiasCotizar
                            decinfonavit = mTRABAJADOR.ValorCredito
                            decinfonavit = (decinfonavit / 30) * Dias_Mes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'FIJO VSM
                            ' The multiple is applied to the UMA when Aplica_Uma is "SI",
                            ' otherwise to the minimum wage.
                            Dim UMA_INFONAVIT As Double = IIf(llTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Times two spread over the bimester's days, then times the
                            ' contribution days. Example: base 100, ValorCredito 20, Dias_Bim 61,
                            ' 15 days gives 4000/61*15 ≈ 983.61.
                            lCONCEPTO.Total = (UMA_INFONAVIT * mTRABAJADOR.ValorCredito * 2 / (lPERIODO.Dias_Bim)) * ldDiasCotizar
                            decinfonavit = UMA_INFONAVIT * mTRABAJADOR.ValorCredito
                            decinfonavit = (decinfonavit / 30) * Dias_Mes
                        End If

                    End If

                Else
                    lCONCEPTO.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adjustment "56A" takes the first non-zero of Cap1, Cap2, Cap3, without checking Capturado.
    ''' When all three are zero the Total keeps its previous value.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("56A").Cap1 <> 0 Then
                lCONCEPTOS("56A").Total = lCONCEPTOS("56A").Cap1

            ElseIf lCONCEPTOS("56A").Cap2 <> 0 Then
                lCONCEPTOS("56A").Total = lCONCEPTOS("56A").Cap2
            ElseIf lCONCEPTOS("56A").Cap3 <> 0 Then
                lCONCEPTOS("56A").Total = lCONCEPTOS("56A").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Complement "56C" follows the same first-non-zero rule as 56A, leaving the Total untouched
    ''' when all capture fields are zero.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("56C").Cap1 <> 0 Then
                lCONCEPTOS("56C").Total = lCONCEPTOS("56C").Cap1
            ElseIf lCONCEPTOS("56C").Cap2 <> 0 Then
                lCONCEPTOS("56C").Total = lCONCEPTOS("56C").Cap2
            ElseIf lCONCEPTOS("56C").Cap3 <> 0 Then
                lCONCEPTOS("56C").Total = lCONCEPTOS("56C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' FONACOT deduction "57A": a capture overrides the total, and the whole total is classed as
    ''' exempt with nothing taxable.
    ''' </summary>
    Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("57A").Capturado Then lCONCEPTOS("57A").Total = lCONCEPTOS("57A").Cap1
            lCONCEPTOS("57A").Exento = lCONCEPTOS("57A").Total
            lCONCEPTOS("57A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Union dues "58". The Total is reset to 0 first, so any path that assigns nothing ends at
    ''' zero rather than at a stale value.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim llTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            Dim SalBaseCot As Double

            lCONCEPTOS = mCONCEPTOS
            lCONCEPTOS("58").Total = 0

            If lCONCEPTOS("58").Capturado Then
                If lCONCEPTOS("58").Cap1 <> 0 Then
                    lCONCEPTOS("58").Total = lCONCEPTOS("58").Cap1
                Else
                    lCONCEPTOS("58").Total = 0
                End If
            Else
                ' Computed only for period categories starting with "S", for workers whose
                ' CategoriaFactor is "S", and when concepts 46A to 46D sum to exactly zero.
                If Mid(lPERIODO.Categoria, 1, 1) = "S" Then

                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If lCONCEPTOS("46A").Total + lCONCEPTOS("46B").Total + lCONCEPTOS("46C").Total + lCONCEPTOS("46D").Total = 0 Then
                            If mTRABAJADOR.CuotaSindPuesto <> 0 Then

                                ' Base is the sum of concepts 01, 02, 20 and 02A to 02K, times the
                                ' per-position rate. Example: base 2000 at rate 0.02 gives 40. A
                                ' rate of zero falls back to the fixed CuotaSindicalMonto.
                                SalBaseCot = lCONCEPTOS("01").Total + lCONCEPTOS("02").Total + lCONCEPTOS("20").Total
                                SalBaseCot += lCONCEPTOS("02A").Total + lCONCEPTOS("02B").Total + lCONCEPTOS("02C").Total
                                SalBaseCot += lCONCEPTOS("02D").Total + lCONCEPTOS("02E").Total + lCONCEPTOS("02F").Total
                                SalBaseCot += lCONCEPTOS("02G").Total + lCONCEPTOS("02H").Total + lCONCEPTOS("02I").Total
                                SalBaseCot += lCONCEPTOS("02J").Total + lCONCEPTOS("02K").Total
                                lCONCEPTOS("58").Total = SalBaseCot * mTRABAJADOR.CuotaSindPuesto
                            Else
                                lCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union registration fee "58A". A captured Cap1 wins, and a captured zero clears the Total.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("58A").Capturado Then
                If lCONCEPTOS("58A").Cap1 <> 0 Then
                    lCONCEPTOS("58A").Total = lCONCEPTOS("58A").Cap1
                Else
                    lCONCEPTOS("58A").Total = 0
                End If
            Else
                ' Charges InscripcionSindical to "S" category workers only while their annual PERC
                ' accumulation is still zero. Otherwise the Total is left as it was.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    lCONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

End Class
