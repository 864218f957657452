' Fills payroll concepts for one worker and one period: day counts (effective, seventh-day,
' absence, special-leave, rest and disability days), the employer provisions for IMSS, INFONAVIT,
' SAR, year-end bonus, vacations and vacation premium, a fixed sports aid and the perceptions
' total. Every function reads and writes the Total or Cap1 of entries in the shared concept
' collection, looked up by code. None of them assigns a return value, so the order in which the
' caller runs them matters. The IMSS, INFONAVIT and SAR provisions read DAUS and DINCAP, the bonus
' and vacation provisions read DNOM and DPEND, and the perceptions total sums whatever the other
' concepts hold when it runs. Rates and entitlements come from the global tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION and from the gPARAMS02 settings. Any exception is caught
' and shown in a message box, and the concept being computed keeps whatever value it had reached.
Imports LORVAVEX.ESPIRIT.MOD_ENUMS
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

#Region "Funciones Crystal"

    ''' <summary>
    ''' Writes DVIG from the worker's worked days minus the vacation, training and paternity
    ''' concepts, unless a hand-captured value takes precedence. Example: 15 worked days with DVAC
    ''' 3, DIASC 1 and DPXP 0 give 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Para el cálculo de los días vigentes hay que restar los días de vacaciones, capacitación y permiso por 
        'paternidad
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Double
        Dim DAUSENTISMOS As Double

        DVAC = 0#
        DAUSENTISMOS = 0#
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            ' A captured DVIG wins. Exit Try jumps past End Try, so the clamp to zero below is
            ' also skipped for the captured Cap1.
            If oCONCEPTOS("DVIG").Capturado Then
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DVIG").Cap1
                Exit Try
            End If
            'Días de vacaciones, capacitación y permiso por paternidad
            DVAC = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total + oCONCEPTOS("DPXP").Total

            'Determinar los días de ausentismo
            DAUSENTISMOS = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
            'Calculo los días vigentes
            oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados - DVAC
            ' The absence sum is never subtracted and only matters here. With PagoVigencia "NO"
            ' and a category starting with "Q", absences greater than the worked days reset DVIG
            ' to the full worked days. For example, 16 absence days against 15 worked days give
            ' DVIG 15 instead of 15 minus the vacation-type days.
            If gPARAMS02.PagoVigencia = "NO" Then
                If Mid(oPERIODO.Categoria, 1, 1) = "Q" And DAUSENTISMOS > oTRABAJADOR.DiasTrabajados Then
                    oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados
                End If
            End If

            'Evitar días vigentes negativos
            If oCONCEPTOS("DVIG").Total < 0 Then oCONCEPTOS("DVIG").Total = 0

        Catch err As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills SEPD as a sixth of two day counts: Cap1 from DNOM and Total from DVIG. For example,
    ''' DNOM 15 and DVIG 12 give Cap1 2.5 and Total 2. DVIG is read as it stands, so its value
    ''' depends on c_DVIG_DiasTrabajados having run before.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Septimo día
        'Proporcional de 6 días
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim iFailedDays As Integer = 0

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            Dim DiasVig As Object

            If gPARAMS02.PagoVigencia = "NO" Then
                DiasVig = oCONCEPTOS("DNOM").Total / 6
            Else
                DiasVig = oCONCEPTOS("DVIG").Total / 6
            End If
            oCONCEPTOS("SEPD").Cap1 = oCONCEPTOS("DNOM").Total / 6
            oCONCEPTOS("SEPD").Total = oCONCEPTOS("DVIG").Total / 6

            ' Seven-day periods get no seventh-day amount, so both fields set above are zeroed.
            If oPERIODO.Dias = 7 Then
                oCONCEPTOS("SEPD").Cap1 = 0
                oCONCEPTOS("SEPD").Total = 0
            End If

            ' This also overwrites DAUS. With PagoVigencia "NO" it becomes the sum of eight
            ' absence concepts, DINCAP included; otherwise it takes the fixed value 7.
            ' c_DAUS_DiasAusentismos writes DAUS too, so whichever of the two runs later decides
            ' the value the provisions read.
            If gPARAMS02.PagoVigencia = "NO" Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
            Else
                oCONCEPTOS("DAUS").Total = 7
            End If

        Catch err As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS, the absence days that the IMSS, INFONAVIT and SAR provisions subtract from the
    ''' period days. It takes the worker's DiasAusentismo unless a value was captured.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Determina los dias de ausentismos
        'sumatoria de incapacidades, permisos sin goce de sueldo, etc
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 counts as captured even when the Capturado flag is off, so an entered
            ' 0 only sticks if Capturado is set.
            If oCONCEPTOS("DAUS").Cap1 <> 0# Or oCONCEPTOS("DAUS").Capturado Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
                Exit Try
            End If

            oCONCEPTOS("DAUS").Total = oTRABAJADOR.DiasAusentismo
        Catch err As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts special-leave (PE) absence records dated within the period, both ends inclusive, and
    ''' stores the count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Determina los dias de permisos especiales
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oAUSENTISMOS As DataTable
        Dim oRow As DataRow()
        Dim sFILTRO As String
        Dim DPE As Integer

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            With mPERIODO

                'Obtengo los ausentsmos
                oAUSENTISMOS = oTRABAJADOR.GetAusentismos
                'filtro los permisos especiales 
                If oAUSENTISMOS Is Nothing = False Then
                    ' Dates go in as #MM/dd/yyyy# literals of the DataTable filter syntax. Each
                    ' matching row adds one, so two PE rows on the same date count as two days.
                    sFILTRO = "(fecha_ausentismo>=#" & Format$(.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    oRow = oAUSENTISMOS.Select(sFILTRO)
                    DPE = oRow.Length()

                End If
                ' When the worker has no absence table, DPE stays 0 and the concept is written as
                ' zero rather than left with an earlier value.
                oCONCEPTOS("DPE").Total = DPE
            End With
        Catch err As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC; no captured value is checked here.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'determina los días de descanso faltantes por domingo y los otorgados
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            oCONCEPTOS("DDESC").Total = oTRABAJADOR.DiasDescanso

        Catch err As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DINCAP, the disability days. A nonzero Cap1 or the Capturado flag makes the captured
    ''' Cap1 win over the worker's DiasIncapacidad, as in c_DAUS_DiasAusentismos. The IMSS provision
    ''' subtracts this value from its day base.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Determinar los días de incapacidad
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("DINCAP").Cap1 <> 0# Or oCONCEPTOS("DINCAP").Capturado Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
                Exit Try
            End If
            oCONCEPTOS("DINCAP").Total = oTRABAJADOR.DiasIncapacidad

        Catch err As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the employer IMSS provision as a sum of eight components, each a base salary times
    ''' a day count times a percentage. The percentages come from the newest dbPORCIMSS row dated on
    ''' or before the period start, and the work-risk rate from the worker's employer registration
    ''' row. The day counts are the period days less the disability and other absence days already
    ''' in DINCAP and DAUS.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Provisión del IMSS

        'declaraciones
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oROWS() As DataRow
        Dim oRow As DataRow
        Dim SALARIO_MINIMO As Double
        Dim TOPE1 As Double
        Dim TOPE2 As Double
        Dim PORCENTAJE_CFP As Double
        Dim PORCENTAJE_CPP As Double
        Dim PORCENTAJE_PDP As Double
        Dim PORCENTAJE_CRPP As Double
        Dim PORCENTAJE_GUARDERIAS As Double
        Dim PORCENTAJE_INVALIDEZ_VIDA As Double
        Dim PORCENTAJE_INVALIDEZ_VIDA_SALARIO_TOPE As Double
        Dim PORCENTAJE_RETIRO As Double

        Dim IMSS_FIJA As Double
        Dim IMSS_EXCEDENTE As Double
        Dim IMSS_PRESTACIONES_DINERO As Double
        Dim IMSS_GASTOS_MEDICOS_PENSION As Double
        Dim PRIMA_RIESGO_TRABAJO As Double
        Dim PRO_INVALIDEZ As Double
        Dim PRO_GUARDERIAS_P_S As Double
        Dim NETO_DETER_IV As Integer
        Dim INCAPACIDAD As Integer
        Dim PORCENTAJE_CESANTIA_VEJEZ As Double
        Dim PORCENTAJE_CESANTIA_VEJEZ_TOPE As Double
        Dim PROV_CESANTIA_VEJEZ As Double
        Dim PROV_CESANTIA_VEJEZ_TOPE As Double
        Dim DiasJustificados As Integer
        Dim iDiasMes As Integer

        Try

            'Objetos
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            ' AplicaUma "SI" on PIMSP switches the base daily amount from the minimum wage to
            ' UMA_Diario. Both caps scale with it, so a base of 100 gives TOPE1 2500 and TOPE2
            ' 300.
            SALARIO_MINIMO = IIf(oCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            TOPE1 = SALARIO_MINIMO * 25
            TOPE2 = SALARIO_MINIMO * 3

            'Obtenems los días del mes
            iDiasMes = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            DiasJustificados = 0

            'Tasas imss
            oROWS = dbPORCIMSS.Select("FECHA<=#" & oPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If oROWS.Length > 0 Then
                oRow = oROWS(0)
                PORCENTAJE_CFP = oRow("cfp")
                PORCENTAJE_CPP = oRow("cpp")
                PORCENTAJE_PDP = oRow("pdp")
                PORCENTAJE_CRPP = oRow("crpp")
                PORCENTAJE_INVALIDEZ_VIDA = oRow("ivp")
                PORCENTAJE_GUARDERIAS = oRow("guard")
                PORCENTAJE_INVALIDEZ_VIDA_SALARIO_TOPE = oRow("ivst")
                ' Only these three columns are checked for DBNull; a null in any of the others
                ' raises an exception that lands in the Catch.
                PORCENTAJE_RETIRO = IIf(Not IsDBNull(oRow("retiro")), oRow("retiro"), 0)
                PORCENTAJE_CESANTIA_VEJEZ = IIf(Not IsDBNull(oRow("cvp")), oRow("cvp"), 0)
                PORCENTAJE_CESANTIA_VEJEZ_TOPE = IIf(Not IsDBNull(oRow("APINF")), oRow("APINF"), 0)
            End If

            With oPERIODO
                ' Subtracting DINCAP from DAUS leaves the non-disability absences. For example,
                ' DAUS 5 and DINCAP 2 give INCAPACIDAD 3 and NETO_DETER_IV 2.
                INCAPACIDAD = oCONCEPTOS("DAUS").Total - oCONCEPTOS("DINCAP").Total
                NETO_DETER_IV = oCONCEPTOS("DINCAP").Total
                'Patrón
                oROWS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If oROWS.Length > 0 Then
                    oRow = oROWS(0)
                    PRIMA_RIESGO_TRABAJO = oRow("RIESGO_TRABAJO")
                Else
                    PRIMA_RIESGO_TRABAJO = 0.0#
                End If
                'Fija
                IMSS_FIJA = SALARIO_MINIMO * (.Dias + DiasJustificados - NETO_DETER_IV) * (PORCENTAJE_CFP / 100)
                'Excedente
                If mTRABAJADOR.SueldoIntegrado > TOPE2 Then
                    IMSS_EXCEDENTE = (mTRABAJADOR.SueldoIntegrado - TOPE2) * (.Dias + DiasJustificados - NETO_DETER_IV) * (PORCENTAJE_CPP / 100)
                Else
                    IMSS_EXCEDENTE = 0
                End If
                'prestaciones dinero
                IMSS_PRESTACIONES_DINERO = mTRABAJADOR.SueldoIntegrado * (.Dias + DiasJustificados - NETO_DETER_IV) * (PORCENTAJE_PDP / 100)
                'gastos médicos y pensionados
                IMSS_GASTOS_MEDICOS_PENSION = mTRABAJADOR.SueldoIntegrado * (.Dias + DiasJustificados - NETO_DETER_IV) * (PORCENTAJE_CRPP / 100)
                'riesgo de trabajo
                PRIMA_RIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (.Dias + DiasJustificados - (NETO_DETER_IV + INCAPACIDAD)) * (PRIMA_RIESGO_TRABAJO / 100)
                'invalidez
                If mTRABAJADOR.SueldoIntegrado >= TOPE1 Then
                    PRO_INVALIDEZ = SALARIO_MINIMO * PORCENTAJE_INVALIDEZ_VIDA_SALARIO_TOPE * (.Dias - (NETO_DETER_IV + INCAPACIDAD)) * (PORCENTAJE_INVALIDEZ_VIDA / 100)
                Else
                    PRO_INVALIDEZ = mTRABAJADOR.SueldoIntegrado * (.Dias + DiasJustificados - (NETO_DETER_IV + INCAPACIDAD)) * (PORCENTAJE_INVALIDEZ_VIDA / 100)
                End If
                'guarderias
                PRO_GUARDERIAS_P_S = mTRABAJADOR.SueldoIntegrado * (.Dias + DiasJustificados - (NETO_DETER_IV + INCAPACIDAD)) * (PORCENTAJE_GUARDERIAS / 100)

                'Cesantia
                If mTRABAJADOR.SueldoIntegrado >= TOPE1 Then
                    PROV_CESANTIA_VEJEZ = (SALARIO_MINIMO * PORCENTAJE_INVALIDEZ_VIDA_SALARIO_TOPE * (.Dias + DiasJustificados - (NETO_DETER_IV + INCAPACIDAD)) * (PORCENTAJE_CESANTIA_VEJEZ / 100))
                    PROV_CESANTIA_VEJEZ_TOPE = (SALARIO_MINIMO * PORCENTAJE_INVALIDEZ_VIDA_SALARIO_TOPE * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + DiasJustificados) * (PORCENTAJE_CESANTIA_VEJEZ_TOPE / 100))
                Else
                    PROV_CESANTIA_VEJEZ = (mTRABAJADOR.SueldoIntegrado * (.Dias + DiasJustificados - (NETO_DETER_IV + INCAPACIDAD)) * (PORCENTAJE_CESANTIA_VEJEZ / 100))
                    PROV_CESANTIA_VEJEZ_TOPE = mTRABAJADOR.SueldoIntegrado * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + DiasJustificados) * (PORCENTAJE_CESANTIA_VEJEZ_TOPE / 100)
                End If

                'Provisiones guardadas
                oCONCEPTOS("PROIV").Total = PRO_INVALIDEZ
                oCONCEPTOS("PROCV").Total = PROV_CESANTIA_VEJEZ

                'Realizamos la sumatoria
                oCONCEPTOS("PIMSP").Total = IMSS_FIJA + IMSS_EXCEDENTE + IMSS_PRESTACIONES_DINERO + IMSS_GASTOS_MEDICOS_PENSION + PRIMA_RIESGO_TRABAJO + PRO_INVALIDEZ + PRO_GUARDERIAS_P_S + PROV_CESANTIA_VEJEZ


            End With
        Catch err As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT provision as 5% of the integrated salary per period day, plus a
    ''' possible extra day, less DAUS. For example, salary 400, 15 days, one extra day and DAUS 2
    ''' give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Declaraciones
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim iDiasMes As Integer
        Dim iDiasJust As Integer

        Dim iDAUS As Integer

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            'Obtenems los días del mes
            iDiasMes = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            iDiasJust = 0
            ' The extra day applies only when all five conditions hold: the starting month has 31
            ' days, the category starts with "Q", the period closes the month, the worker type
            ' starts with "C" and PagoConfianza is on. The same test appears in the bonus,
            ' vacation and SAR provisions.
            If (iDiasMes = 31) And (Mid(oPERIODO.Categoria, 1, 1) = "Q") And (oPERIODO.IsMesFin = True) And (Mid(oTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C") And (gPARAMS02.PagoConfianza = True) Then iDiasJust = 1

            iDAUS = oCONCEPTOS("DAUS").Total
            oCONCEPTOS("PINFP").Total = oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + iDiasJust - iDAUS) * 0.05

        Catch err As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Provisions the year-end bonus: entitled days from dbTIPOSINTEGRACION for the worker type and
    ''' seniority, prorated over 365 and applied to DNOM plus DPEND days at the daily salary. For
    ''' example, 15 entitled days, 15 days and a daily salary of 300 give 15/365 × 15 × 300 ≈
    ''' 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim filadq As DataRow()
        Dim antiguedad As Integer
        Dim diasagu As Integer
        Dim Sagui As Double

        Try
            oCONCEPTOS = mCONCEPTOS
            ' Completed years between hire date and period end, plus 1, so the first year is 1.
            ' A worker hired in December has 0 + 1 = 1 in a period ending the next January.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Seniority is matched as a quoted string in the filter. With no matching row, Sagui
            ' stays 0 and PROAG is written as 0.
            filadq = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If filadq.Length > 0 Then
                diasagu = filadq(0).Item("dias_aguinaldo")
                Sagui = ((diasagu / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If

            oCONCEPTOS("PROAG").Total = Sagui

        Catch err As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same bonus proration as c_PROAG_PROVISION_AGUINALDO_ but writes AGUI and adds the
    ''' month-end extra day to the day count. For example, 16 days instead of 15 give 15/365 × 16 ×
    ''' 300 ≈ 197.26.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Provision de aguinaldo
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim filadq As DataRow()
        Dim antiguedad As Integer
        Dim diasagu As Integer
        Dim Sagui As Double

        Dim iDiasMes As Integer
        Dim iDiasJust As Integer

        Try

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            'Obtenems los días del mes
            iDiasMes = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            iDiasJust = 0
            If (iDiasMes = 31) And (Mid(oPERIODO.Categoria, 1, 1) = "Q") And (oPERIODO.IsMesFin = True) And (Mid(oTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C") And (gPARAMS02.PagoConfianza = True) Then iDiasJust = 1

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            filadq = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If filadq.Length > 0 Then
                diasagu = filadq(0).Item("dias_aguinaldo")
                Sagui = ((diasagu / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + iDiasJust)) * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS("AGUI").Total = Sagui

        Catch err As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the dias_vacaciones entitlement the same way into PVAC, extra day included. For
    ''' example, 12 entitled days over 15 days at 300 give 12/365 × 15 × 300 ≈ 147.95.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'provision de vacaiciones
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim SVACAC As Double

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim filadq As DataRow()
        Dim antiguedad As Integer
        Dim diasvac As Integer


        Dim iDiasMes As Integer
        Dim iDiasJust As Integer

        Try

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            'Obtenems los días del mes
            iDiasMes = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            iDiasJust = 0
            If (iDiasMes = 31) And (Mid(oPERIODO.Categoria, 1, 1) = "Q") And (oPERIODO.IsMesFin = True) And (Mid(oTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C") And (gPARAMS02.PagoConfianza = True) Then iDiasJust = 1

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            filadq = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If filadq.Length > 0 Then
                diasvac = filadq(0).Item("dias_vacaciones")
                SVACAC = ((diasvac / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + iDiasJust)) * mTRABAJADOR.SueldoDiario
            End If

            oCONCEPTOS("PVAC").Total = SVACAC

        Catch err As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies porcentaje_prima to the vacation proration, without the extra day. For example,
    ''' 147.95 at 25% gives about 36.99 in PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'prima vacacional
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Saguinalvaca As Double
        Dim filadq As DataRow()
        Dim antiguedad As Integer
        Dim diasvac As Integer
        Dim porcentaje As Double
        Try
            oCONCEPTOS = mCONCEPTOS
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            filadq = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If filadq.Length > 0 Then
                diasvac = filadq(0).Item("dias_vacaciones")
                porcentaje = filadq(0).Item("porcentaje_prima")
                Saguinalvaca = ((diasvac / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (porcentaje / 100)
            End If
            oCONCEPTOS("PROPV").Total = Saguinalvaca
        Catch err As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the SAR provision as 2% of the integrated salary over the same day base as the
    ''' INFONAVIT provision. For example, salary 400 over 14 days gives 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Declaraciones
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim Amortizacion_P_S As Double
        Dim filadq As DataRow()
        Dim minDiasOTorgados As Double
        Dim antiguedad As Integer
        Dim diasvac As Integer
        Dim iDiasMes As Integer
        Dim iDiasJust As Integer
        Dim iNetoDetYa As Integer

        Try

            'Objetos
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            'Obtenems los días del mes
            iDiasMes = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            iDiasJust = 0
            If (iDiasMes = 31) And (Mid(oPERIODO.Categoria, 1, 1) = "Q") And (oPERIODO.IsMesFin = True) And (Mid(oTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C") And (gPARAMS02.PagoConfianza = True) Then iDiasJust = 1

            ' DAUS is read as it stands, so the result depends on which DAUS-writing function ran
            ' last.
            iNetoDetYa = oCONCEPTOS("DAUS").Total
            Amortizacion_P_S = oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + iDiasJust - iNetoDetYa) * 0.02

            oCONCEPTOS("SAR").Total = Amortizacion_P_S


        Catch err As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to 210 only for an active worker of type "SAB" in company "003" and branch "043".
    ''' For anyone else AYDE keeps its previous value and is not reset to zero.
    ''' </summary>
    Public Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try
            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            If oTRABAJADOR.Activo = True Then
                If oTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If oTRABAJADOR.ClaveCompania.Trim = "003" And oTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        oCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC and NOGR from every concept in the collection, so it has to run after the
    ''' concepts it sums have their totals.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Determinamos los diferentes tipos de percepciones
        Dim oCONCEPTO As CLS_CONCEPTO

        Try
            ' Both are zeroed first so that a repeated call does not add onto the previous sum.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' A perception concept adds to PERC when Totaliza is set and to NOGR when its
                ' class is "AJUSTE". A concept that meets both conditions counts in both.
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza = True Then mCONCEPTOS("PERC").Total += oCONCEPTO.Total
                If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += oCONCEPTO.Total
            Next
        Catch err As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & err.Message)
        End Try

    End Function
#End Region
End Class
