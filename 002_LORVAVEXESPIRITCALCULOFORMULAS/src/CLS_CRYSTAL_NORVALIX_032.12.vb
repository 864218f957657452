' Payroll formula routines that each take a worker, a period and a collection of concepts keyed by
' short codes, and write results into the concepts' Total (and sometimes Cap1) in place; none of
' them returns a value. Inputs besides the arguments come from the global parameters gPARAMS02 and
' the lookup tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. The day-count routines
' (SEPD, DAUS, DINCAP) fill concepts that the provision routines then read, so they must run
' first. Both c_SEPD_SeptimoDia and c_DAUS_DiasAusentismos write DAUS.Total, so whichever runs
' later decides its value. PERC and DEDU sum over every concept and belong at the end; every
' routine catches its own exception and shows it in a message box instead of rethrowing.
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports MinetraApp
Imports Microsoft.VisualBasic.Compatibility
Imports MinetraHerramientas.Utilerias

Imports LORVAVEX.ESPIRIT.MOD_CONEXIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills SEPD with one sixth of the day counts: Cap1 from DNOM and Total from DVIG, e.g. DVIG
    ''' 12 gives Total 2. Both are forced to 0 when the period is exactly 7 days long. It also sets
    ''' DAUS, overwriting anything stored there before.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim loTRABAJADOR As CLS_TRABAJADORc
        Dim loPERIODO As CLS_PERIODO
        Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim lnAguinaldo As Object = Nothing

        Dim lnIndice As Integer = 0
        Try
            loTRABAJADOR = mTRABAJADOR
            loPERIODO = mPERIODO
            loCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                lnAguinaldo = loCONCEPTOS("DNOM").Total / 6
            Else
                lnAguinaldo = loCONCEPTOS("DVIG").Total / 6
            End If

            loCONCEPTOS("SEPD").Cap1 = loCONCEPTOS("DNOM").Total / 6
            loCONCEPTOS("SEPD").Total = loCONCEPTOS("DVIG").Total / 6
            If loPERIODO.Dias = 7 Then
                loCONCEPTOS("SEPD").Cap1 = 0
                loCONCEPTOS("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS is the sum of eight day-type concepts, so all eight
            ' must already hold their Totals; any other value of PagoVigencia fixes DAUS at 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                loCONCEPTOS("DAUS").Total = loCONCEPTOS("DIASF").Total + _
                                            loCONCEPTOS("DINCAP").Total + _
                                            loCONCEPTOS("DIASM").Total + _
                                            loCONCEPTOS("DIAST").Total + _
                                            loCONCEPTOS("DIASO").Total + _
                                            loCONCEPTOS("DIASP").Total + _
                                            loCONCEPTOS("DIASR").Total + _
                                            loCONCEPTOS("DIASS").Total
            Else
                loCONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            ' The worker's key is put in the message so that a failure can be traced to one
            ' employee.
            MessageBox.Show("c_SEPD_SeptimoDia (" & loTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between a captured DAUS value and the worker's own DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '''''''''''''''''''''definicion de variables''''''''''''''''''

        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' A captured value wins when Cap1 is non-zero or the Capturado flag is set, so an
            ' explicitly captured zero is kept rather than replaced by the worker's figure.
            If loCONCEPTOS("DAUS").Cap1 <> 0 Or loCONCEPTOS("DAUS").Capturado Then
                loCONCEPTOS("DAUS").Total = loCONCEPTOS("DAUS").Cap1
            Else
                loCONCEPTOS("DAUS").Total = loTRABAJADOR.DiasAusentismo
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's special-permission absences that fall inside the period and stores that
    ''' count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '''''''''''''''''''''definicion de variables''''''''''''''''''

        Dim loTRABAJADOR As CLS_TRABAJADORc
        Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim loPERIODO As CLS_PERIODO

        Dim aus_tabla As DataTable
        Dim resultados() As DataRow
        Dim filtro As String

        Dim lnDPE As Integer

        Try
            loTRABAJADOR = mTRABAJADOR
            loCONCEPTOS = mCONCEPTOS
            loPERIODO = mPERIODO
            ' When the worker has no absence table, lnDPE keeps its default of 0, so DPE still
            ' gets written as 0.
            aus_tabla = loTRABAJADOR.GetAusentismos

            If Not aus_tabla Is Nothing Then
                ' DataTable.Select expression: dates go in #MM/dd/yyyy# literals, both ends of the
                ' period are inclusive, and only rows of type 'PE' match.
                filtro = "(fecha_ausentismo>=#" & _
                        Format(loPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & _
                        Format(loPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                resultados = aus_tabla.Select(filtro)

                ' Each matching row counts as one day, so two rows with the same date count as
                ' two.
                lnDPE = resultados.Length

            End If

            loCONCEPTOS("DPE").Total = lnDPE


        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC, with no captured override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            loCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same override rule as DAUS: a non-zero Cap1 or the Capturado flag makes the captured value
    ''' win, and otherwise the worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '''''''''''''''''''''definicion de variables''''''''''''''''''

        Try
            Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If loCONCEPTOS("DINCAP").Cap1 <> 0 Or loCONCEPTOS("DINCAP").Capturado Then
                loCONCEPTOS("DINCAP").Total = loCONCEPTOS("DINCAP").Cap1
            Else
                loCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer social-security provision PIMSP as the sum of eight parts, and also
    ''' stores two of those parts on their own in PROIV and PROCV. It reads DAUS, DINCAP, DNOM and
    ''' DPEND, so those must be computed first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim loPERIODO As CLS_PERIODO
        Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim loTRABAJADOR As CLS_TRABAJADORc
        Dim resultados() As DataRow
        Dim resultado As DataRow

        Dim lnSalarioDiario As Double  ''numeric 11,2
        Dim lnTopeAsegurable As Double ''numeric 11,2
        Dim lnTopeGuarderia As Double '' numeric 11,2
        Dim lnFondoRetiro As Double ''numeric 11,2
        Dim lnCesantiaVejez As Double '' RegPatronales  numeric 11,2

        '''''''''numeric 11,2''''''''''''''
        Dim lnCuotaFija As Double        '''Porcimss
        Dim lnCesantiaVejezRetiro As Double  '''porcimss
        Dim lnExcedenteTopeAsegurable As Double '''porcimss
        Dim lnPrestacionesDinero As Double '''porcimss
        Dim lnGastosMedicasPensionados As Double '''porcimss
        Dim lnInvalidezYVida As Double  '''porcimss
        Dim lnGuarderia As Double  '''porcimss
        Dim lnRiesgoTrabajo As Double

        Dim lnProsisionIMSS As Double
        Dim lnExcedenteTopeAsegurable_ As Double
        Dim lnPrestacionesEnDinero_ As Double
        Dim lnGastosMedicosPensionados_ As Double
        Dim lnRiesgoDeTrabajo_ As Double
        Dim lnInvalidezYvida_ As Double
        Dim lnGuarderia_ As Double
        Dim lnCesantiaVejez_ As Double
        Dim lnCuotaFija_ As Double


        Dim lnIMSS_ As Object
        Dim lnRetiro As Double
        Dim lnCesantiaVejezRetiros As Double
        Dim lnAportInfonavit As Double
        Dim lnCesantiaVejezTotal As Double
        Dim lnIMSSTotal As Double
        Dim lnIVProv As Double
        Dim lnCVProv As Double


        Dim lnIVST As Double
        Dim lnRetiroP As Double
        Dim lnCVP As Double
        Dim lnAPINF As Double
        Try
            loPERIODO = mPERIODO
            loCONCEPTOS = mCONCEPTOS

            '''''''''''''''''SalarioDiario
            ''''''''''''''''TopeAsegurable
            ''''''''''''''''Fondo de Retiro   
            ''''''''''''''''Cesantia y Vejez
            loTRABAJADOR = mTRABAJADOR

            ' The concept's AplicaUma flag picks the base daily amount: the UMA when it is "SI",
            ' the minimum wage for any other value.
            lnSalarioDiario = IIf(loCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The cap is 25 base amounts and the excess threshold is 3, e.g. a base of 100 gives a
            ' cap of 2500 and a threshold of 300.
            lnTopeAsegurable = lnSalarioDiario * 25
            lnFondoRetiro = lnSalarioDiario * 3

            '''''Dias de ausentismo
            ''''''''''''
            Dim lnNumDias As Integer
            Dim lnDaysMonth As Integer
            Dim lnIncremento As Integer
            Dim lnDiasVigencia As Integer

            lnDaysMonth = Date.DaysInMonth(VB.DateAndTime.Year(loPERIODO.FechaInicial), VB.DateAndTime.Month(loPERIODO.FechaInicial))
            ' lnIncremento stays 0 in this routine, so it never changes any of the day factors
            ' below.
            lnIncremento = 0

            ' Rows dated up to now are sorted newest first, so row 0 holds the latest rates in
            ' effect. With no rows every rate stays 0, and every part of the provision comes out
            ' as 0.
            resultados = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            If resultados.Length > 0 Then
                resultado = resultados(0)

                lnCuotaFija = resultado("cfp")
                lnExcedenteTopeAsegurable = resultado("cpp")
                lnPrestacionesDinero = resultado("pdp")
                lnGastosMedicasPensionados = resultado("crpp")
                lnInvalidezYVida = resultado("ivp")
                lnGuarderia = resultado("guard")
                lnIVST = resultado("ivst")
                ' Only retiro, cvp and APINF are guarded against database nulls; a null in any of
                ' them becomes 0.
                lnRetiroP = IIf(Not IsDBNull(resultado("retiro")), resultado("retiro"), 0)
                lnCVP = IIf(Not IsDBNull(resultado("cvp")), resultado("cvp"), 0)
                lnAPINF = IIf(Not IsDBNull(resultado("APINF")), resultado("APINF"), 0)
                ''''''''''''''''''''''''''''''customFecha de ausentismo''''''''''''''''''
            End If
            ' lnNumDias is absences other than incapacity, and lnDiasVigencia is incapacity days.
            ' Adding the two gives back DAUS in full.
            lnNumDias = loCONCEPTOS("DAUS").Total - loCONCEPTOS("DINCAP").Total
            lnDiasVigencia = loCONCEPTOS("DINCAP").Total
            ' The work-risk rate comes from the worker's employer-registration row; when the
            ' worker has no row the rate is 0 and that part is 0.
            resultados = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If resultados.Length > 0 Then
                resultado = resultados(0)
                lnRiesgoTrabajo = resultado("RIESGO_TRABAJO")
            Else
                lnRiesgoTrabajo = 0
            End If

            ' The fixed-fee, excess, cash-benefit and pensioner-medical parts discount only
            ' incapacity days. E.g. with Dias 15 and DINCAP 1 they cover 14 days.
            lnProsisionIMSS = (lnSalarioDiario * (loPERIODO.Dias + lnIncremento - lnDiasVigencia) * (lnCuotaFija / 100))
            ' The excess part charges only the integrated salary above 3 base amounts. E.g. SI 500
            ' with base 100 gives (500-300)*14*rate/100, and nothing when SI is at or below 300.
            If mTRABAJADOR.SueldoIntegrado > lnFondoRetiro Then
                lnExcedenteTopeAsegurable_ = ((mTRABAJADOR.SueldoIntegrado - lnFondoRetiro) * (loPERIODO.Dias + lnIncremento - lnDiasVigencia) * (lnExcedenteTopeAsegurable / 100))
            Else
                lnExcedenteTopeAsegurable_ = 0
            End If

            lnPrestacionesEnDinero_ = (mTRABAJADOR.SueldoIntegrado * (loPERIODO.Dias + lnIncremento - lnDiasVigencia) * (lnPrestacionesDinero / 100))
            lnGastosMedicosPensionados_ = (mTRABAJADOR.SueldoIntegrado * (loPERIODO.Dias + lnIncremento - lnDiasVigencia) * (lnGastosMedicasPensionados / 100))

            ' Work risk, disability and life, daycare, and old-age all discount the whole DAUS
            ' (incapacity plus other absences). E.g. Dias 15 and DAUS 3 gives 12 days.
            lnRiesgoDeTrabajo_ = (mTRABAJADOR.SueldoIntegrado * (loPERIODO.Dias + lnIncremento - (lnDiasVigencia + lnNumDias)) * (lnRiesgoTrabajo / 100))

            ' At or above the 25-base cap, the salary used is the base amount times the ivst
            ' factor from the rate row, not the integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= lnTopeAsegurable Then
                lnInvalidezYvida_ = (lnSalarioDiario * lnIVST) * (loPERIODO.Dias - (lnDiasVigencia + lnNumDias)) * (lnInvalidezYVida / 100)
            Else
                lnInvalidezYvida_ = (mTRABAJADOR.SueldoIntegrado * (loPERIODO.Dias + lnIncremento - (lnDiasVigencia + lnNumDias)) * (lnInvalidezYVida / 100))
            End If
            lnGuarderia_ = mTRABAJADOR.SueldoIntegrado * (loPERIODO.Dias + lnIncremento - (lnDiasVigencia + lnNumDias)) * (lnGuarderia / 100)

            If mTRABAJADOR.SueldoIntegrado >= lnTopeAsegurable Then
                lnCesantiaVejez_ = (lnSalarioDiario * lnIVST) * (loPERIODO.Dias + lnIncremento - (lnDiasVigencia + lnNumDias)) * (lnCVP / 100)
                ' The APINF amount counts DNOM plus DPEND days instead of the period's days.
                lnCuotaFija_ = ((lnSalarioDiario * lnIVST) * ((loCONCEPTOS("DNOM").Total + loCONCEPTOS("DPEND").Total) + lnIncremento)) * (lnAPINF / 100)
            Else
                lnCesantiaVejez_ = (mTRABAJADOR.SueldoIntegrado * (loPERIODO.Dias + lnIncremento - (lnDiasVigencia + lnNumDias)) * (lnCVP / 100))
                lnCuotaFija_ = (mTRABAJADOR.SueldoIntegrado * ((loCONCEPTOS("DNOM").Total + loCONCEPTOS("DPEND").Total) + lnIncremento) * (lnAPINF / 100))
            End If

            loCONCEPTOS("PROIV").Total = lnInvalidezYvida_
            loCONCEPTOS("PROCV").Total = lnCesantiaVejez_

            ' PROIV and PROCV are also included in this total, so they count both on their own and
            ' inside PIMSP.
            loCONCEPTOS("PIMSP").Total = lnProsisionIMSS + lnExcedenteTopeAsegurable_ + _
                                         lnPrestacionesEnDinero_ + lnGastosMedicosPensionados_ + _
                                         lnRiesgoDeTrabajo_ + lnInvalidezYvida_ + _
                                         lnGuarderia_ + lnCesantiaVejez_

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing-fund provision: 5% of the integrated salary for each day worked, i.e. period days
    ''' plus any extra day minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim loPERIODO As CLS_PERIODO = mPERIODO

            Dim lnDias As Integer
            Dim lnDaysMonth, lnIncremento As Integer
            lnDaysMonth = Date.DaysInMonth(VB.DateAndTime.Year(loPERIODO.FechaInicial), VB.DateAndTime.Month(loPERIODO.FechaInicial))
            lnIncremento = 0
            ' One extra day is added only when all five tests hold: the month of FechaInicial has
            ' 31 days, the period category starts with "Q", the period closes the month, the
            ' worker type starts with "C", and PagoConfianza is set. VB's And evaluates every
            ' operand.
            If lnDaysMonth = 31 And Mid(loPERIODO.Categoria, 1, 1) = "Q" And loPERIODO.IsMesFin And Mid(loTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lnIncremento = 1
            End If


            lnDias = loCONCEPTOS("DAUS").Total
            ' E.g. SI 400, Dias 15, extra day 1 and DAUS 2 gives 400*14*0.05 = 280.
            loCONCEPTOS("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (loPERIODO.Dias + lnIncremento - lnDias) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Christmas-bonus provision, without the extra end-of-month day that
    ''' c_AGUI_PROVISION_AGUINALDO_ adds.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim resultados() As DataRow
        Try


            loCONCEPTOS = mCONCEPTOS

            Dim lnAntiguedad As Integer
            Dim lnDiasAguinaldo As Integer
            Dim lnPROAG As Double

            ' Seniority counts calendar-year boundaries crossed, plus 1, not full anniversaries. A
            ' worker who joined in December of one year and is in a period ending the next January
            ' gets DateDiff 1, so seniority 2.
            lnAntiguedad = VB.DateAndTime.DateDiff(VB.DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, VB.FirstDayOfWeek.Sunday, VB.FirstWeekOfYear.Jan1) + 1

            ' The entitlement row is looked up by the trimmed worker type and the seniority, with
            ' the seniority compared as quoted text; when no row matches, PROAG is written as 0.
            resultados = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lnAntiguedad & "'")

            If resultados.Length > 0 Then
                lnDiasAguinaldo = resultados(0)("dias_aguinaldo")
                ' The annual bonus days are spread over paid days: e.g. 15 bonus days, 15 paid
                ' days (DNOM+DPEND) and a daily wage of 365 gives 15/365*15*365 = 225.
                lnPROAG = ((lnDiasAguinaldo / 365) * (loCONCEPTOS("DNOM").Total + loCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If

            loCONCEPTOS("PROAG").Total = lnPROAG

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same bonus calculation as c_PROAG_PROVISION_AGUINALDO_, except that the extra end-of-month
    ''' day is added to the paid days and the result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim loTRABAJADOR As CLS_TRABAJADORc
        Dim loPERIODO As CLS_PERIODO
        Dim resultados() As DataRow


        Try

            loCONCEPTOS = mCONCEPTOS

            loTRABAJADOR = mTRABAJADOR
            loPERIODO = mPERIODO
            Dim lnAntiguedad As Integer
            Dim lnDiasAguinaldo As Integer
            Dim lnAGUIGos As Double

            Dim lnDias As Integer
            Dim lnDaysMonth, lnIncremento As Integer
            lnDaysMonth = Date.DaysInMonth(VB.DateAndTime.Year(loPERIODO.FechaInicial), VB.DateAndTime.Month(loPERIODO.FechaInicial))
            lnIncremento = 0
            ' Same five-condition test for one extra day as in c_PINFP_PROVISION_INFONAVIT_.
            If lnDaysMonth = 31 And Mid(loPERIODO.Categoria, 1, 1) = "Q" And loPERIODO.IsMesFin And Mid(loTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lnIncremento = 1
            End If


            lnAntiguedad = VB.DateAndTime.DateDiff(VB.DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, VB.FirstDayOfWeek.Sunday, VB.FirstWeekOfYear.Jan1) + 1

            resultados = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lnAntiguedad & "'")

            If resultados.Length > 0 Then
                lnDiasAguinaldo = resultados(0)("dias_aguinaldo")
                ' E.g. 15 bonus days, paid days 15 plus an extra day 1, and a daily wage of 365
                ' gives 15/365*16*365 = 240.
                lnAGUIGos = ((lnDiasAguinaldo / 365) * (loCONCEPTOS("DNOM").Total + loCONCEPTOS("DPEND").Total + lnIncremento)) * mTRABAJADOR.SueldoDiario
            End If

            loCONCEPTOS("AGUI").Total = lnAGUIGos

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: the same seniority lookup and extra-day rule as AGUI, but it uses
    ''' dias_vacaciones and writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim loTRABAJADOR As CLS_TRABAJADORc
        Dim loPERIODO As CLS_PERIODO
        Dim resultados() As DataRow

        Try

            loCONCEPTOS = mCONCEPTOS
            loTRABAJADOR = mTRABAJADOR
            loPERIODO = mPERIODO

            Dim lnAntiguedad As Integer
            Dim lnDiasVacaciones As Integer
            Dim lnPrimaVacacional As Double
            Dim lnPVAC As Double

            Dim lnDias As Integer
            Dim lnDaysMonth, lnIncremento As Integer
            lnDaysMonth = Date.DaysInMonth(VB.DateAndTime.Year(loPERIODO.FechaInicial), VB.DateAndTime.Month(loPERIODO.FechaInicial))
            lnIncremento = 0
            If lnDaysMonth = 31 And Mid(loPERIODO.Categoria, 1, 1) = "Q" And loPERIODO.IsMesFin And Mid(loTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lnIncremento = 1
            End If


            lnAntiguedad = VB.DateAndTime.DateDiff(VB.DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, VB.FirstDayOfWeek.Sunday, VB.FirstWeekOfYear.Jan1) + 1
            resultados = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lnAntiguedad & "'")

            If resultados.Length > 0 Then
                lnDiasVacaciones = resultados(0)("dias_vacaciones")
                ' E.g. 12 vacation days, 15 paid days with no extra day, and a daily wage of 365
                ' gives 12/365*15*365 = 180. When no row matches, the result is 0.
                lnPVAC = ((lnDiasVacaciones / 365) * (loCONCEPTOS("DNOM").Total + loCONCEPTOS("DPEND").Total + lnIncremento)) * mTRABAJADOR.SueldoDiario
            End If

            loCONCEPTOS("PVAC").Total = lnPVAC

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: the vacation provision over DNOM+DPEND, without the extra day,
    ''' scaled by the row's porcentaje_prima.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim resultados() As DataRow


        Try

            loCONCEPTOS = mCONCEPTOS

            Dim lnAntiguedad As Integer
            Dim lnDiasVacaciones As Integer
            Dim lnPrimaVacacional As Double
            Dim lnPROPV As Double

            lnAntiguedad = VB.DateAndTime.DateDiff(VB.DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, VB.FirstDayOfWeek.Sunday, VB.FirstWeekOfYear.Jan1) + 1
            resultados = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & lnAntiguedad & "'")

            If resultados.Length > 0 Then
                lnDiasVacaciones = resultados(0)("dias_vacaciones")
                lnPrimaVacacional = resultados(0)("porcentaje_prima")
                ' E.g. 12 vacation days, 15 paid days, a daily wage of 365 and a premium of 25
                ' gives 180 * 0.25 = 45.
                lnPROPV = ((lnDiasVacaciones / 365) * (loCONCEPTOS("DNOM").Total + loCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (lnPrimaVacacional / 100)
            End If

            loCONCEPTOS("PROPV").Total = lnPROPV

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement-savings provision: 2% of the integrated salary over the same days as the housing
    ''' provision.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim loTRABAJADOR As CLS_TRABAJADORc
            Dim loPERIODO As CLS_PERIODO
            Dim resultados() As DataRow

            loCONCEPTOS = mCONCEPTOS
            loTRABAJADOR = mTRABAJADOR
            loPERIODO = mPERIODO

            Dim lnDias As Integer
            Dim lnSAR As Double
            Dim lnDaysMonth, lnIncremento As Integer
            lnDaysMonth = Date.DaysInMonth(VB.DateAndTime.Year(loPERIODO.FechaInicial), VB.DateAndTime.Month(loPERIODO.FechaInicial))
            lnIncremento = 0
            If lnDaysMonth = 31 And Mid(loPERIODO.Categoria, 1, 1) = "Q" And loPERIODO.IsMesFin And Mid(loTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lnIncremento = 1
            End If

            lnDias = loCONCEPTOS("DAUS").Total
            ' E.g. SI 400, Dias 15, no extra day and DAUS 3 gives 400*12*0.02 = 96.
            lnSAR = mTRABAJADOR.SueldoIntegrado * (loPERIODO.Dias + lnIncremento - lnDias) * 0.02
            loCONCEPTOS("SAR").Total = lnSAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a fixed sports allowance of 210 for one narrow case.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim loCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim loTRABAJADOR As CLS_TRABAJADORc
            Dim resultados() As DataRow
            Dim lnAYDE As Double

            loCONCEPTOS = mCONCEPTOS
            loTRABAJADOR = mTRABAJADOR

            ' Only an active worker of type "SAB" in company "003" and branch "043" gets the
            ' allowance. For anyone else AYDE is not touched, so it keeps whatever Total it
            ' already had rather than being reset to 0.
            If loTRABAJADOR.Activo = True Then
                If loTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If loTRABAJADOR.ClaveCompania.Trim = "003" And loTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        loCONCEPTOS("AYDE").Total = 210
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the perception concepts into PERC and the adjustment perceptions into NOGR, so it
    ''' must run after every perception has its Total.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '''''''''''''''''''''definicion de variables''''''''''''''''''
        Dim loCONCEPTO As CLS_CONCEPTO

        Try
            ' Both accumulators are zeroed first, so running the routine again does not add onto
            ' an earlier total.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each loCONCEPTO In mCONCEPTOS
                ' Type "P" concepts are counted in PERC only when marked Totaliza.
                ' Adjustment-class concepts go to NOGR whatever their Totaliza flag, so one
                ' concept can be counted in both.
                If loCONCEPTO.TipoConcepto.Trim = "P" And loCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += loCONCEPTO.Total
                End If
                If loCONCEPTO.TipoConcepto.Trim = "P" And loCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += loCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the deductions into DEDU, using the same reset-then-sum pattern as PERC: type "D"
    ''' concepts marked Totaliza are added after DEDU is zeroed.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '''''''''''''''''''''definicion de variables''''''''''''''''''
        Dim loCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTOS("DEDU").Total = 0
            For Each loCONCEPTO In mCONCEPTOS
                If loCONCEPTO.TipoConcepto.Trim = "D" And loCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += loCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
