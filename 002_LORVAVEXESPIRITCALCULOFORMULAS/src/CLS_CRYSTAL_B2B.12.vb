' Computes one concept per method for a worker and a period, writing each result into the Total
' (and sometimes Cap1) of an entry in the shared concept collection, keyed by short codes, instead
' of returning a value. Inputs come from the worker and period objects, the global parameters in
' gPARAMS02 and global DataTables such as dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION.
' Several methods read totals written by other calls, chiefly DAUS, DINCAP, DVIG, DNOM and DPEND,
' so the caller's order of calls decides what each one sees. Both c_SEPD_SeptimoDia and
' c_DAUS_DiasAusentismos write DAUS, and the later call wins. Each method catches its own
' exceptions and shows them in a message box, so a failure leaves a concept with whatever was
' written before the error.
Option Strict Off
Option Explicit On
Imports System.Math
Imports Microsoft.VisualBasic.DateInterval 'INTERVALO PARA OPERACION CON FECHAS
Imports LORVAVEX.ESPIRIT.MOD_APERTURA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_UTILERIAS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.SEGURIDAD.FUNCIONES
Imports LORVAVEX.DATOS.FUNCIONES
Imports LORVAVEX.DATOS
Imports LORVAVEX.DATOS.SENTENCIAS
Imports LORVAVEX.DATOS.CONECCION
Imports LORVAVEX.VB6.UTILERIAS
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO

    ''' <summary>
    ''' Writes DVIG.Total. A captured DVIG keeps its Cap1 as is. Otherwise the result is the
    ''' worker's DiasTrabajados minus DVAC, DIASC and DPXP. For example, 15 worked days with 3 DVAC,
    ''' 0 DIASC and 1 DPXP gives 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xDIAST, xDIASAUS As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        xDIAST = 0 : xDIASAUS = 0
        Try
            TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                xDIAST = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                ' This absence sum is used only for the 15-day rule below and is never subtracted.
                ' It reads five DIAS* totals, so those must be computed before this call.
                xDIASAUS = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - xDIAST
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With PagoVigencia set to "NO", a period whose category starts with "Q" and
                    ' that has 15 or more absence days is forced to exactly 15, whatever the
                    ' subtraction above produced.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And xDIASAUS >= 15 Then CONCEPTOS("DVIG").Total = 15
                End If
                ' Clamps the non-captured result at zero. For example, 10 worked days with 12 DVAC
                ' days gives -2 and is stored as 0.
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
            End If
        Catch Ex As Exception
            ' The message includes the trimmed worker key so the failing worker can be identified
            ' in a batch run.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD.Cap1 to DNOM/6 and SEPD.Total to DVIG/6. For example, a DVIG of 12 gives a Total
    ''' of 2. It also writes DAUS, so DVIG and DNOM must already hold their totals when this runs.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim SEPD, DVIG As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                DVIG = CONCEPTOS("DNOM").Total / 6
            Else
                DVIG = CONCEPTOS("DVIG").Total / 6
            End If
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6
            ' Periods of exactly 7 days get no SEPD at all; Cap1 and Total are both zeroed.
            If PERIODO.Dias = 7 Then
                CONCEPTOS("SEPD").Cap1 = 0
                CONCEPTOS("SEPD").Total = 0
            End If
            ' With PagoVigencia "NO", DAUS becomes the sum of eight day concepts, including
            ' DINCAP. Any other setting stores a fixed 7. A later call to c_DAUS_DiasAusentismos
            ' overwrites this value.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                CONCEPTOS("DAUS").Total = 7
            End If


        Catch Ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes DAUS.Total from a manual capture when Cap1 is non-zero or the concept is flagged
    ''' captured. Otherwise it uses the worker's DiasAusentismo, replacing any value
    ''' c_SEPD_SeptimoDia stored earlier.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TRABAJADOR = mTRABAJADOR : CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special-permission days as the number of rows in the worker's absence table whose
    ''' type is 'PE' and whose date falls inside the period, both ends included. Each matching row
    ''' counts as one day, so two rows on the same date count as two.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim ausentismos As DataTable
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim RN As DataRow
        Dim rns() As DataRow
        Dim Filtro As String
        Dim DIAS As Integer
        Try
            TRABAJADOR = mTRABAJADOR : CONCEPTOS = mCONCEPTOS : PERIODO = mPERIODO
            ausentismos = TRABAJADOR.GetAusentismos
            DIAS = 0
            ' With no absence table, DPE is still written as 0 rather than left untouched.
            If Not ausentismos Is Nothing Then
                'BUSCAR EN LA TABLA DE INCIDENCIAS
                Filtro = "(fecha_ausentismo>=#" & Strings.Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Strings.Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                ' DataTable filter expressions take date literals between # signs in
                ' month/day/year order, which is why the dates are formatted as MM/dd/yyyy.
                rns = ausentismos.Select(Filtro)
                DIAS = rns.Length
            End If
            CONCEPTOS("DPE").Total = DIAS
        Catch Ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC.Total with no capture override, unlike DAUS and
    ''' DINCAP.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ausentismos As DataTable
        Dim RN As DataRow
        Dim rns() As DataRow
        Dim F As String
        Try
            CONCEPTOS = mCONCEPTOS
            CONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch Ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-first rule as DAUS: a non-zero Cap1 or the captured flag wins,
    ''' otherwise the worker's DiasIncapacidad is used. c_PIMSP_PROVISION_IMSS_ reads this total, so
    ''' it must run first.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds PIMSP.Total from eight rate-times-base-times-days terms, using the latest rate row
    ''' and the worker's DAUS and DINCAP totals. It also writes PROIV and PROCV. DIAS_HAB stays 0
    ''' here, so every day count reduces to PERIODO.Dias minus the relevant absences.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim IMSS, RETROACTIVO, AP_INF As Double
        Dim PROIV, GUARDERIA, RIESGO_TRAB, CONS_MEDICO, RETIRO, CE, CV, PRIMA_RT, PATR_SB, IVP As Double
        Dim DIAS_HAB As Integer
        Dim TR As DataRow
        Dim rns() As DataRow
        Dim IP As DataRow
        Dim TM_IMSS As Double
        Dim PATR_AG As Double
        Dim F_ING_EFECTIVO As Date
        Dim IVST As Double
        Dim xDAUS, xDINCAP As Integer
        Dim PROCV As Double
        Dim FECHA_IMSS As Date
        Dim DiasDelMes, DiasHabtoDelMes As Integer
        Dim UMA_SALARIO_MINIMO As Double
        Dim UMA_1SM, UMA_3SM As Double
        Try
            PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS : TRABAJADOR = mTRABAJADOR

            UMA_SALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            ' Both thresholds scale the SalarioMinimoDf parameter. With a parameter of 100,
            ' UMA_1SM is 2500 and UMA_3SM is 300.
            UMA_1SM = UMA_SALARIO_MINIMO * 25
            UMA_3SM = UMA_SALARIO_MINIMO * 3
            DiasDelMes = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), DateAndTime.Month(PERIODO.FechaInicial))
            DIAS_HAB = 0
            ' Takes the newest rate row dated no later than now, by sorting on FECHA descending
            ' and reading the first row. When no row matches, every rate stays 0 and all terms,
            ' including the PIMSP total, come out 0.
            rns = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If rns.Length > 0 Then
                IP = rns(0)
                ' Column-to-variable mapping as used below: cfp to PATR_SB, cpp to PATR_AG, pdp to
                ' CE, crpp to CV, ivp to IVP, guard to RETIRO. Only retiro, cvp and APINF are
                ' checked for DBNull and default to 0.
                PATR_SB = IP.Item("cfp") : PATR_AG = IP.Item("cpp") : CE = IP.Item("pdp") : CV = IP.Item("crpp") : IVP = IP.Item("ivp") : RETIRO = IP.Item("guard")
                IVST = IP.Item("ivst")
                PRIMA_RT = IIf(Not IsDBNull(IP.Item("retiro")), IP.Item("retiro"), 0)
                CONS_MEDICO = IIf(Not IsDBNull(IP.Item("cvp")), IP.Item("cvp"), 0)
                AP_INF = IIf(Not IsDBNull(IP.Item("APINF")), IP.Item("APINF"), 0)
            End If

            'QUITAR DIAS DE AUSENTISMO A LOS DIAS COTIZADOS POR EL IMSS
            xDAUS = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            xDINCAP = CONCEPTOS("DINCAP").Total


            'PRIMA DE RIESGO DE TRABAJO (DEPENDE DEL REGISTRO DEL PATRON)============================
            rns = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rns.Length > 0 Then
                TR = rns(0)
                PRIMA_RT = TR.Item("RIESGO_TRABAJO")
            Else
                PRIMA_RT = 0
            End If

            'DEPENDE DE LA VIGENCIA 25 UMAS, EL PORCENTAJE   20111223  INFORMALES queda con el importe del imss provisionado
            IMSS = UMA_SALARIO_MINIMO * (PERIODO.Dias + DIAS_HAB - xDINCAP) * (PATR_SB / 100)
            ' Only the part of the integrated salary above three times the parameter is charged.
            ' For example, a salary of 500 with a parameter of 100 gives a base of 200 per day.
            If mTRABAJADOR.SueldoIntegrado > UMA_3SM Then
                RETROACTIVO = (mTRABAJADOR.SueldoIntegrado - UMA_3SM) * (PERIODO.Dias + DIAS_HAB - xDINCAP) * (PATR_AG / 100)
            Else
                RETROACTIVO = 0
            End If
            ' CE and CV are reused: they enter as percentages and leave as amounts. Both use days
            ' net of incapacity only.
            CE = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_HAB - xDINCAP) * (CE / 100)
            CV = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_HAB - xDINCAP) * (CV / 100)
            ' PRIMA_RT, PROIV, RETIRO and CONS_MEDICO subtract the full DAUS, because xDINCAP +
            ' xDAUS equals DAUS. For example, 15 days with 3 DAUS leaves 12.
            PRIMA_RT = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_HAB - (xDINCAP + xDAUS)) * (PRIMA_RT / 100)
            ' At or above 25 times the parameter, the salary base becomes the parameter times IVST
            ' instead of the worker's integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= UMA_1SM Then
                PROIV = UMA_SALARIO_MINIMO * IVST * (PERIODO.Dias - (xDINCAP + xDAUS)) * (IVP / 100)
            Else
                PROIV = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_HAB - (xDINCAP + xDAUS)) * (IVP / 100) '20110829
            End If
            RETIRO = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_HAB - (xDINCAP + xDAUS)) * (RETIRO / 100)
            If mTRABAJADOR.SueldoIntegrado >= UMA_1SM Then
                CONS_MEDICO = UMA_SALARIO_MINIMO * IVST * (PERIODO.Dias + DIAS_HAB - (xDINCAP + xDAUS)) * (CONS_MEDICO / 100) '20110829
                ' AP_INF is based on DNOM plus DPEND days rather than period days.
                AP_INF = UMA_SALARIO_MINIMO * IVST * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + DIAS_HAB) * (AP_INF / 100)
            Else
                CONS_MEDICO = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_HAB - (xDINCAP + xDAUS)) * (CONS_MEDICO / 100)
                AP_INF = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + DIAS_HAB) * (AP_INF / 100)

            End If
            'CATEGORIA TRABAJADOR _ CUOTA____________________________________________________________________________________
            CONCEPTOS("PROIV").Total = PROIV
            CONCEPTOS("PROCV").Total = CONS_MEDICO
            CONCEPTOS("PIMSP").Total = IMSS + RETROACTIVO + CE + CV + PRIMA_RT + PROIV + RETIRO + CONS_MEDICO
        Catch Ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes PINFP as 5% of integrated salary times the period days net of DAUS, plus one extra
    ''' day in a specific case. For example, a salary of 400, 15 days, the extra day and 2 DAUS give
    ''' 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim DIAS_HAB, DiasTotalMes, DAUS As Integer
        Dim PINFONAVIT As Double
        Try
            PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS : TRABAJADOR = mTRABAJADOR
            DiasTotalMes = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), DateAndTime.Month(PERIODO.FechaInicial))
            DIAS_HAB = 0
            ' The extra day applies only when the month of the period start has 31 days, the
            ' category starts with "Q", the period is flagged IsMesFin, the worker type starts
            ' with "C" and PagoConfianza is set. The same test recurs in AGUI, PVAC and SAR.
            If DiasTotalMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DIAS_HAB = 1

            DAUS = CONCEPTOS("DAUS").Total
            CONCEPTOS("PINFP").Total = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_HAB - DAUS) * 0.05

        Catch Ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes PROAG as the yearly bonus days prorated over DNOM plus DPEND days at the daily
    ''' salary. For example, 15 days, 15 DNOM and a daily salary of 300 give 15/365 × 15 × 300 ≈
    ''' 184.93. When no table row matches, PROAG is stored as 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS, ANTIGUEDAD As Integer
        Dim PROAG As Double
        Dim rns() As DataRow
        Try
            CONCEPTOS = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, not anniversaries. A
            ' worker hired in December whose period ends the next January gets 1 + 1 = 2.
            ANTIGUEDAD = DateDiff(YEAR, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The lookup key is the trimmed worker type plus the seniority value compared as
            ' quoted text. Only the first matching row is used.
            rns = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If rns.Length > 0 Then
                DIAS = rns(0).Item("dias_aguinaldo")
                PROAG = ((DIAS / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PROAG").Total = PROAG
        Catch Ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as c_PROAG_PROVISION_AGUINALDO_, but it adds the 31-day-month extra day and
    ''' writes AGUI instead of PROAG.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim DIAS, ANTIGUEDAD As Integer
        Dim DiasTotalMes, DiasHabtoDelMes As Integer
        Dim PROAG As Double
        Dim rns() As DataRow
        Try
            CONCEPTOS = mCONCEPTOS : TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO
            DiasTotalMes = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), DateAndTime.Month(PERIODO.FechaInicial))
            DiasHabtoDelMes = 0
            If DiasTotalMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DiasHabtoDelMes = 1
            ANTIGUEDAD = DateDiff(YEAR, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rns = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If rns.Length > 0 Then
                DIAS = rns(0).Item("dias_aguinaldo")
                PROAG = ((DIAS / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + DiasHabtoDelMes)) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("AGUI").Total = PROAG
        Catch Ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates dias_vacaciones over DNOM plus DPEND plus the extra day. For example, 12 days, 15
    ''' DNOM, the extra day and a daily salary of 300 give 12/365 × 16 × 300 ≈ 157.81.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS, ANTIGUEDAD As Integer
        Dim PERIODO As CLS_PERIODO
        Dim DiasTotalMes, DiasHabtoDelMes As Integer
        Dim PROV As Double
        Dim TMP As DataTable
        Dim rns() As DataRow
        Dim RN As DataRow
        Dim LogInsert As DataInsert
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS : TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO
            DiasTotalMes = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), DateAndTime.Month(PERIODO.FechaInicial))
            DiasHabtoDelMes = 0
            If DiasTotalMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DiasHabtoDelMes = 1
            ANTIGUEDAD = DateDiff(YEAR, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rns = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If rns.Length > 0 Then
                DIAS = rns(0).Item("dias_vacaciones")
                PROV = ((DIAS / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + DiasHabtoDelMes)) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PVAC").Total = PROV
        Catch Ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies porcentaje_prima to the prorated vacation amount, without the extra day. For
    ''' example, 12 days, 15 DNOM, a daily salary of 300 and 25% give about 147.95 × 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DIAS, ANTIGUEDAD As Integer
        Dim PROAG, PORCENTAJE As Double
        Dim rns() As DataRow
        Try
            CONCEPTOS = mCONCEPTOS
            ANTIGUEDAD = DateDiff(YEAR, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rns = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If rns.Length > 0 Then
                DIAS = rns(0).Item("dias_vacaciones")
                PORCENTAJE = rns(0).Item("porcentaje_prima")
                PROAG = ((DIAS / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (PORCENTAJE / 100)
            End If
            CONCEPTOS("PROPV").Total = PROAG
        Catch Ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes SAR as 2% of integrated salary times the period days plus the extra day, minus DAUS.
    ''' For example, a salary of 400 with 15 + 1 − 2 days gives 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasHabtoDelMes, DiasTotalMes, DAUS As Integer
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim SAR As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR : PERIODO = mPERIODO
            DiasTotalMes = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), DateAndTime.Month(PERIODO.FechaInicial))
            DiasHabtoDelMes = 0
            If DiasTotalMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then DiasHabtoDelMes = 1
            DAUS = CONCEPTOS("DAUS").Total
            SAR = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DiasHabtoDelMes - DAUS) * 0.02
            CONCEPTOS("SAR").Total = SAR
        Catch Ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a fixed AYDE of 210 only for an active worker of type "SAB" in company "003" and branch
    ''' "043", with codes compared after trimming. In every other case AYDE is not written, so it
    ''' keeps whatever Total it already held.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PRUEBA As Double
        Try
            CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                            CONCEPTOS("AYDE").Total = 210
                        End If
                    End If
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & Ex.Message)
        End Try
    End Function
End Class
