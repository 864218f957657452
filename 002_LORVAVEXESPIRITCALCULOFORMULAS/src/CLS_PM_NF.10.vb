' Payroll formula methods that compute one worker's employer provisions for one period, along with
' the pension fund split, the perception, deduction and payroll-tax bases, and the net payment.
' Each method takes the worker, the period and the concept collection, reads other concepts' Total
' values by key and writes its results back into that collection, so the collection is the only
' state they share. Call order matters: the net payment reads PERC and DEDU, so those two must be
' computed first. COSO is only ever added to here, so running a provision twice in one pass adds
' its amount twice. Each method catches its own exceptions and shows them in a message box, so any
' concepts written before the failure keep their new values.
Imports System.Data.OleDb
Imports Espirit
Imports MinetraLogic.mHERRAMIENTAS
Imports System.Data.SqlClient

Partial Public Class CLS_PM_NF
   Implements I_FORMULARIO

   ''' <summary>
   ''' IMSS employer provision. It picks a daily base, takes the newest rate row in force at the
   ''' period's end and the worker's work-risk rate, and computes eight components. Each component
   ''' is a daily amount times a day count times a percent divided by 100. Their sum goes to PIMSP
   ''' and is added to COSO, and the Infonavit and variable components are also published on their
   ''' own as PROIV and PROCV.
   ''' </summary>
   Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         Dim xPERIODO As CLS_PERIODO = mPERIODO
         Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

         'Salarios minimo para aportaciones
         Dim xAPORTACIONES As Double
         ' IIf evaluates both arguments, but only the value matters here: exactly "SI" selects
         ' UMA_Diario, and any other text selects SalarioMinimoDf.
         xAPORTACIONES = CDbl(IIf(xCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

         'Sueldo minimo para proporcionar vivienda
         Dim xSUELDO_MINIMO_VIVIENDA As Double
         ' With a base of 100 this threshold is 2500. An integrated wage at or above it switches
         ' the Infonavit and variable components from the actual wage to a capped daily wage.
         xSUELDO_MINIMO_VIVIENDA = xAPORTACIONES * 25

         Dim xLIMITE_TOPADO_GUARDERIAS As Double
         ' With a base of 100 this limit is 300. Only the part of the integrated wage above it is
         ' charged the excess quota.
         xLIMITE_TOPADO_GUARDERIAS = xAPORTACIONES * 3

         'Parametros
         Dim xINCLUIR_SEPTIMO_DIA As Integer
         Dim xINCLUIR_12_DICIEMBRE As Integer
         Dim xDIAS_ANIO As Integer

         ' A category starting with "S" adds one day to every day count below, and any other
         ' category adds none.
         xINCLUIR_SEPTIMO_DIA = CInt(IIf(Mid(xPERIODO.Categoria, 1, 1) = "S", 1, 0))
         xDIAS_ANIO = Date.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
         ' This stays 0 in this method, so every term that adds it contributes no day.
         xINCLUIR_12_DICIEMBRE = 0

         Dim xPorcentajeCuotaFija As Double
         Dim xPorcentajeCuotaExt As Double
         Dim xPorcentajeDineroPrest As Double
         Dim xPorcentajeCuotaRetPen As Double
         Dim xPorcentajeRiesTrab As Double
         Dim xPorcentajeInfonavit As Double
         Dim xPorcentajeGuarderias As Double
         Dim xPorcentajeInfonavitSTPS As Double

         Dim xRetiro As Double = 0

         Dim xCoutaVariableExed As Double = 0

         Dim xAPdonDeNomina As Double = 0

         Dim dr_PORSIMSS As DataRow
         Dim drs_PORSIMSS() As DataRow

         'IMS PA
         drs_PORSIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & xPERIODO.FechaFinal & "'", "FECHA DESC")

         ' When no row qualifies, all of these percentages stay 0, and every component except work
         ' risk comes out 0.
         If drs_PORSIMSS.Length > 0 Then

            dr_PORSIMSS = drs_PORSIMSS(0)

            xPorcentajeCuotaFija = CDbl(dr_PORSIMSS("cfp"))
            xPorcentajeCuotaExt = CDbl(dr_PORSIMSS("cpp"))
            xPorcentajeDineroPrest = CDbl(dr_PORSIMSS("pdp"))
            xPorcentajeCuotaRetPen = CDbl(dr_PORSIMSS("crpp"))
            xPorcentajeInfonavit = CDbl(dr_PORSIMSS("ivp"))
            xPorcentajeGuarderias = CDbl(dr_PORSIMSS("guard"))
            xPorcentajeInfonavitSTPS = CDbl(dr_PORSIMSS("ivst"))
            ' retiro, cvp and APINF fall back to 0 when null. The other columns are converted
            ' directly, so a null in one of them throws, and no concept is written.
            xRetiro = CDbl(IIf(Not IsDBNull(dr_PORSIMSS("retiro")), dr_PORSIMSS("retiro"), 0))
            xCoutaVariableExed = CDbl(IIf(Not IsDBNull(dr_PORSIMSS("cvp")), dr_PORSIMSS("cvp"), 0))
            xAPdonDeNomina = CDbl(IIf(Not IsDBNull(dr_PORSIMSS("APINF")), dr_PORSIMSS("APINF"), 0))

         End If

         ' Absences not caused by incapacity: with DAUS 3 and DINCAP 1, xAUSIMSS is 2 and
         ' xINCAPIMSS is 1.
         Dim xAUSIMSS As Integer = CInt(xCONCEPTOS.Item("DAUS").Total - xCONCEPTOS.Item("DINCAP").Total)
         Dim xINCAPIMSS As Integer = CInt(xCONCEPTOS.Item("DINCAP").Total)

         'REGISTROS PATRONALES
         drs_PORSIMSS = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

         ' Only the first employer-registration row for the worker's key is used. A worker with no
         ' row pays no work-risk component.
         If drs_PORSIMSS.Length > 0 Then
            dr_PORSIMSS = drs_PORSIMSS(0)
            xPorcentajeRiesTrab = CDbl(dr_PORSIMSS("RIESGO_TRABAJO"))
         Else
            xPorcentajeRiesTrab = 0
         End If

         'Cuota Fija
         Dim xCUOTAFIJA As Double
         ' The fixed quota applies to the base, not the wage, and only incapacity days reduce the
         ' count. For example, base 100, Dias 7, seventh day 1, incapacity 1 and rate 20 give 100
         ' × 7 × 0.20 = 140.
         xCUOTAFIJA = xAPORTACIONES * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - xINCAPIMSS) * (xPorcentajeCuotaFija / 100)

         'Cuota Excedente
         Dim xCUOTA_EXCEDIENTE As Double
         ' With a wage of 400 and a limit of 300, only 100 per day is charged. A wage at or below
         ' the limit yields 0.
         If mTRABAJADOR.SueldoIntegrado > xLIMITE_TOPADO_GUARDERIAS Then ' 3SMDF
            xCUOTA_EXCEDIENTE = (mTRABAJADOR.SueldoIntegrado - xLIMITE_TOPADO_GUARDERIAS) * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - xINCAPIMSS) * (xPorcentajeCuotaExt / 100)
         Else
            xCUOTA_EXCEDIENTE = 0
         End If

         'Diner Prest
         Dim xDINER_PREST As Double
         xDINER_PREST = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - xINCAPIMSS) * (xPorcentajeDineroPrest / 100)

         'Cuota RETYC
         Dim xCUOTA_RETYC As Double
         xCUOTA_RETYC = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - xINCAPIMSS) * (xPorcentajeCuotaRetPen / 100)

         'Riesgos de trabajo
         Dim xRIESGO_TRABAJO As Double
         ' Work risk, Infonavit and day care subtract both incapacity and other absences. For
         ' example, Dias 15, one incapacity day and two absences give 12 days.
         xRIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - (xINCAPIMSS + xAUSIMSS)) * (xPorcentajeRiesTrab / 100)

         'Aportaciones Patronales Infonavit
         Dim xAPorPatInfonavit As Double
         ' At or above the threshold, the daily wage becomes the base times the ivst column
         ' instead of the worker's own integrated wage.
         If mTRABAJADOR.SueldoIntegrado >= xSUELDO_MINIMO_VIVIENDA Then
            xAPorPatInfonavit = xAPORTACIONES * xPorcentajeInfonavitSTPS * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA - (xINCAPIMSS + xAUSIMSS)) * (xPorcentajeInfonavit / 100)
         Else
            xAPorPatInfonavit = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - (xINCAPIMSS + xAUSIMSS)) * (xPorcentajeInfonavit / 100)
         End If

         'Guarderias
         Dim xGUARDERIAS As Double
         xGUARDERIAS = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - (xINCAPIMSS + xAUSIMSS)) * (xPorcentajeGuarderias / 100)

         'Cuotas
         Dim xCUOTA_VARIABLE_EXCEDENTE As Double
         Dim xCuotaVariable As Double
         ' The same threshold as the Infonavit component chooses between the capped daily wage and
         ' the actual integrated wage.
         If mTRABAJADOR.SueldoIntegrado >= xSUELDO_MINIMO_VIVIENDA Then
            xCUOTA_VARIABLE_EXCEDENTE = xAPORTACIONES * xPorcentajeInfonavitSTPS * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - (xINCAPIMSS + xAUSIMSS)) * (xCoutaVariableExed / 100)
            xCuotaVariable = xAPORTACIONES * xPorcentajeInfonavitSTPS * (xCONCEPTOS.Item("DNOM").Total + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DPEND").Total + xINCLUIR_12_DICIEMBRE) * (xAPdonDeNomina / 100)
         Else
            xCUOTA_VARIABLE_EXCEDENTE = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_12_DICIEMBRE - (xINCAPIMSS + xAUSIMSS)) * (xCoutaVariableExed / 100)
            xCuotaVariable = mTRABAJADOR.SueldoIntegrado * (xCONCEPTOS.Item("DNOM").Total + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DPEND").Total + xINCLUIR_12_DICIEMBRE) * (xAPdonDeNomina / 100)
         End If

         ' PROIV and PROCV repeat two of the components, which are also included in the PIMSP sum
         ' below.
         xCONCEPTOS.Item("PROIV").Total = xAPorPatInfonavit
         xCONCEPTOS.Item("PROCV").Total = xCUOTA_VARIABLE_EXCEDENTE

         xCONCEPTOS.Item("PIMSP").Total = xCUOTAFIJA + xCUOTA_EXCEDIENTE + xDINER_PREST + xCUOTA_RETYC + xRIESGO_TRABAJO + xAPorPatInfonavit + xGUARDERIAS + xCUOTA_VARIABLE_EXCEDENTE

         ' Added to COSO rather than assigned, so COSO keeps whatever the other provisions have
         ' already put there.
         xCONCEPTOS.Item("COSO").Total += xCONCEPTOS.Item("PIMSP").Total

         'CENTROS DE COSTOS
         xCONCEPTOS.Item("COS1").Total = xCONCEPTOS.Item("PIMSP").Total

      Catch ex As Exception
         MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Infonavit provision: 5% of the integrated wage times the day count. For example, wage 500,
   ''' Dias 15, no seventh day, one extra day and no absences give 500 × 16 × 0.05 = 400. The result
   ''' goes to PINFP, is added to COSO and is copied to COS2.
   ''' </summary>
   Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim xPERIODO As CLS_PERIODO = mPERIODO

         'Parametros
         Dim xINCLUIR_SEPTIMO_DIA As Integer
         Dim xINCLUIR_DIAS_MESES_31 As Integer
         Dim xDIAS_ANIO As Integer

         xINCLUIR_SEPTIMO_DIA = CInt(IIf(Mid(xPERIODO.Categoria, 1, 1) = "S", 1, 0))
         ' The number of days in the month of FechaInicial, for example 31 for January. It is
         ' checked by the extra-day rule below.
         xDIAS_ANIO = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
         '[PAGO_CONFIANZA(1_DIA_QUINCENA)]
         xINCLUIR_DIAS_MESES_31 = 0
         ' The extra day applies only when all five conditions hold: a 31-day month, a category
         ' starting with "Q", a month-end period, a worker type starting with "C", and
         ' PagoConfianza on. And evaluates every operand, so a missing TipoTrabajador throws even
         ' when an earlier condition is false.
         If xDIAS_ANIO = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin = True And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
            xINCLUIR_DIAS_MESES_31 = 1
         End If

         Dim xDIAS_AUSENCIAS As Integer
         ' Here every absence day in DAUS is subtracted, incapacity included, unlike the IMSS
         ' method, which separates the two.
         xDIAS_AUSENCIAS = CInt(xCONCEPTOS.Item("DAUS").Total)

         'Excedente (Exento y Gravado)
         xCONCEPTOS.Item("PINFP").Total = xTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xINCLUIR_SEPTIMO_DIA + xINCLUIR_DIAS_MESES_31 - xDIAS_AUSENCIAS) * 0.05

         xCONCEPTOS.Item("COSO").Total += xCONCEPTOS.Item("PINFP").Total

         'CENTROS DE COSTOS
         xCONCEPTOS.Item("COS2").Total = xCONCEPTOS.Item("PINFP").Total

      Catch ex As Exception
         MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Aguinaldo provision: it looks up the yearly aguinaldo days for the worker's type and
   ''' seniority, then prorates them over 365 days by the days paid this period at the daily salary.
   ''' The result goes to AGUI, is added to COSO and is copied to COS3.
   ''' </summary>
   Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim xPERIODO As CLS_PERIODO = mPERIODO

         '--------------
         'PARAMETROS
         '--------------
         Dim xINCLUIR_SEPTIMO_DIA As Integer
         Dim xINCLUIR_DIAS_MESES_31 As Integer
         Dim xDIAS_ANIO As Integer

         xINCLUIR_SEPTIMO_DIA = CInt(IIf(Mid(xPERIODO.Categoria, 1, 1) = "S", 1, 0))
         xDIAS_ANIO = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
         '[PAGO_CONFIANZA(1_DIA_QUINCENA)]
         xINCLUIR_DIAS_MESES_31 = 0
         If xDIAS_ANIO = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin = True And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
            xINCLUIR_DIAS_MESES_31 = 1
         End If
         '[PAGO_CONFIANZA(1_DIA_QUINCENA)]

         Dim drs_PRIMA As DataRow()

         Dim xDIAS_AGUINALDO As Integer
         Dim xPRIMA As Double
         Dim xANTIGUEDAD_TRABAJADOR As Integer

         ' Seniority is completed years of service plus one. Someone hired in December with a
         ' period ending the next January gets 0 + 1 = 1 here.
         xANTIGUEDAD_TRABAJADOR = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

         ' Seniority is matched as text against antiguedad. When no row matches, xPRIMA stays 0,
         ' and AGUI is set to 0.
         drs_PRIMA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xANTIGUEDAD_TRABAJADOR & "'")

         If drs_PRIMA.Length > 0 Then
            xDIAS_AGUINALDO = drs_PRIMA(0)("dias_aguinaldo")
            ' For example, 15 aguinaldo days, 15 paid days (DNOM 14 + SEPD 1 + DPEND 0) and a
            ' daily salary of 300 give 15 / 365 × 15 × 300 ≈ 184.93.
            xPRIMA = (xDIAS_AGUINALDO / 365) * (xCONCEPTOS.Item("DNOM").Total + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DPEND").Total + xINCLUIR_DIAS_MESES_31) * mTRABAJADOR.SueldoDiario
         End If

         xCONCEPTOS.Item("AGUI").Total = xPRIMA

         xCONCEPTOS.Item("COSO").Total += xCONCEPTOS.Item("AGUI").Total

         'CENTROS DE COSTOS
         xCONCEPTOS.Item("COS3").Total = xCONCEPTOS.Item("AGUI").Total

      Catch ex As Exception
         MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Vacation provision, computed like the aguinaldo provision but from the dias_vacaciones
   ''' column. It writes only PVAC and touches neither COSO nor any cost-center concept.
   ''' </summary>
   Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim xPERIODO As CLS_PERIODO = mPERIODO

         '--------------
         'PARAMETROS
         '--------------
         Dim xINCLUIR_SEPTIMO_DIA As Integer
         Dim xINCLUIR_DIAS_MESES_31 As Integer
         Dim xDIAS_ANIO As Integer

         xINCLUIR_SEPTIMO_DIA = CInt(IIf(Mid(xPERIODO.Categoria, 1, 1) = "S", 1, 0))
         xDIAS_ANIO = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
         '[PAGO_CONFIANZA(1_DIA_QUINCENA)]
         xINCLUIR_DIAS_MESES_31 = 0
         If xDIAS_ANIO = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin = True And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
            xINCLUIR_DIAS_MESES_31 = 1
         End If
         '[PAGO_CONFIANZA(1_DIA_QUINCENA)]

         Dim drs_PRIMA As DataRow()

         Dim xDIAS_AGUINALDO As Integer
         Dim xPRIMA As Double
         Dim xANTIGUEDAD_TRABAJADOR As Integer

         xANTIGUEDAD_TRABAJADOR = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

         drs_PRIMA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xANTIGUEDAD_TRABAJADOR & "'")

         If drs_PRIMA.Length > 0 Then
            ' Despite its name, xDIAS_AGUINALDO holds vacation days in this method.
            xDIAS_AGUINALDO = drs_PRIMA(0)("dias_vacaciones")
            xPRIMA = (xDIAS_AGUINALDO / 365) * (xCONCEPTOS.Item("DNOM").Total + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DPEND").Total + xINCLUIR_DIAS_MESES_31) * mTRABAJADOR.SueldoDiario
         End If

         xCONCEPTOS.Item("PVAC").Total = xPRIMA

      Catch ex As Exception
         MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' SAR provision: 2% of the integrated wage times the period days plus the extra day, minus all
   ''' absences, with no seventh-day term. For example, wage 500, Dias 15 and no absences give 150.
   ''' The result goes to SAR, is added to COSO and is copied to COS4.
   ''' </summary>
   Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         'CÁLCULO DEL SAR

         Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim xPERIODO As CLS_PERIODO = mPERIODO

         Dim xINCLUIR_DIAS_MESES_31 As Integer
         Dim xDIAS_ANIO As Integer

         xDIAS_ANIO = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
         '[PAGO_CONFIANZA(1_DIA_QUINCENA)]
         xINCLUIR_DIAS_MESES_31 = 0
         If xDIAS_ANIO = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin = True And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
            xINCLUIR_DIAS_MESES_31 = 1
         End If
         '[PAGO_CONFIANZA(1_DIA_QUINCENA)]

         Dim xDIAS_SAR As Integer
         Dim xSAR As Double

         xDIAS_SAR = CInt(xCONCEPTOS.Item("DAUS").Total)

         'SAR
         xSAR = mTRABAJADOR.SueldoIntegrado * ((xPERIODO.Dias) + xINCLUIR_DIAS_MESES_31 - xDIAS_SAR) * 0.02

         xCONCEPTOS.Item("SAR").Total = xSAR

         xCONCEPTOS.Item("COSO").Total += xCONCEPTOS.Item("SAR").Total

         'CENTROS DE COSTOS
         xCONCEPTOS.Item("COS4").Total = xCONCEPTOS.Item("SAR").Total

      Catch ex As Exception
         MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

      End Try
   End Function

   ''' <summary>
   ''' Pension fund for workers flagged EsPagadora; nothing changes for anyone else. Each sequence's
   ''' share of the monthly salary, less concepts 01 and 02, is paid as exempt pension up to a
   ''' limit, and any excess goes to ASIM.
   ''' </summary>
   Public Function c_FPEN_FONDO_PENSION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         'FONDO DE PENSIONES

         Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim xPERIODO As CLS_PERIODO = mPERIODO

         If xTRABAJADOR.EsPagadora Then

            'LIMITE DE 15 VECES LA UNIDAD DE MEDIDA
            Dim xEXENTO As Double
            ' With a UMA of 100 this gives 100 × 30.4 × 15 = 45600 per month.
            xEXENTO = ((gPARAMS02.UMA_Diario * 30.4) * 15)

            ' Split across the month's sequences: 45600 / 4 = 11400. This is Double division, so a
            ' zero SecuenciasMes gives infinity instead of throwing.
            xEXENTO = xEXENTO / xPERIODO.SecuenciasMes

            Dim xSUELDO_SEMANAL As Double
            xSUELDO_SEMANAL = xTRABAJADOR.SueldoMensual / xPERIODO.SecuenciasMes

            Dim xPENSIONES As Double
            xPENSIONES = xCONCEPTOS.Item("01").Total + xCONCEPTOS.Item("02").Total

            'Pensiones en efectivo o cheque
            If xCONCEPTOS.Item("FPEN").Capturado Then
               xCONCEPTOS.Item("FPEN").Total = xCONCEPTOS.Item("FPEN").Cap1
            Else
               ' For example, a monthly salary of 20000 over 4 sequences gives 5000. With 1000 in
               ' pensions, the remaining 4000 is within 11400, so FPEN is 4000. Above the limit,
               ' FPEN is capped and the excess goes to ASIM.
               If xSUELDO_SEMANAL - xPENSIONES <= xEXENTO Then
                  xCONCEPTOS.Item("FPEN").Total = xSUELDO_SEMANAL - xPENSIONES
               Else
                  xCONCEPTOS.Item("FPEN").Total = xEXENTO
                  xCONCEPTOS.Item("ASIM").Total = (xSUELDO_SEMANAL - xPENSIONES - xEXENTO)
               End If
            End If

            ' Only a positive FPEN is marked exempt and copied to EXFP. A zero or negative FPEN
            ' leaves Exento and EXFP unchanged.
            If xCONCEPTOS.Item("FPEN").Total > 0 Then
               xCONCEPTOS.Item("FPEN").Exento = xCONCEPTOS.Item("FPEN").Total
               xCONCEPTOS.Item("EXFP").Total = xCONCEPTOS.Item("FPEN").Total
            End If
         End If

      Catch ex As Exception
         MessageBox.Show("c_FPEN_FONDO_PENSION_ : " & ex.Message)

      End Try
   End Function

   ''' <summary>
   ''' Vacation premium provision: vacation days over 365, times the days paid this period, times
   ''' the daily salary, times porcentaje_prima / 100. For example, 12 days, 15 paid days, a salary
   ''' of 300 and 25% give about 36.99. There is no extra 31st-day term here.
   ''' </summary>
   Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

         Dim xINCLUIR_DIAS_ACUMULADOS As Integer

         xINCLUIR_DIAS_ACUMULADOS = CInt(IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0))

         Dim drs_PRIMA As DataRow()

         Dim xDIAS_VACACIONES As Integer
         Dim xPORCENTAJE_PRIMA As Double
         Dim xPRIMA As Double
         Dim xANTIGUEDAD_TRABAJADOR As Integer

         xANTIGUEDAD_TRABAJADOR = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

         drs_PRIMA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xANTIGUEDAD_TRABAJADOR & "'")

         If drs_PRIMA.Length > 0 Then

            xDIAS_VACACIONES = drs_PRIMA(0)("dias_vacaciones")
            xPORCENTAJE_PRIMA = drs_PRIMA(0)("porcentaje_prima")
            xPRIMA = (xDIAS_VACACIONES / 365) * (xCONCEPTOS.Item("DNOM").Total + xCONCEPTOS.Item("SEPD").Total + xCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (xPORCENTAJE_PRIMA / 100)

         End If

         xCONCEPTOS.Item("PROPV").Total = xPRIMA

      Catch ex As Exception
         MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

      End Try
   End Function

   ''' <summary>
   ''' Resets the 2% payroll-tax total, its base and the BIETU base, then walks every concept once
   ''' to rebuild all three.
   ''' </summary>
   Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         Dim xCONCEPTO As CLS_CONCEPTO
         Dim xCLAVECONCEPTO As String

         'Inicializa variables

         mCONCEPTOS.Item("2%SN").Total = 0
         mCONCEPTOS.Item("B2%N").Total = 0
         mCONCEPTOS.Item("BIETU").Total = 0

         For Each xCONCEPTO In mCONCEPTOS

            ' Commas are put around the key and the list (spaces removed) so the key matches only
            ' a whole list entry, for example ",AB," in ",X,AB,".
            xCLAVECONCEPTO = "," & xCONCEPTO.Clave.Trim & ","

            ' The concept must be in the list, be a perception, have a nonzero total and have
            ' Totaliza set. The rate is applied as a plain multiplier, without dividing by 100.
            If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", xCLAVECONCEPTO) > 0 And xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.Total <> 0 And xCONCEPTO.Totaliza = True Then
               mCONCEPTOS.Item("2%SN").Total += xCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
               mCONCEPTOS.Item("B2%N").Total += xCONCEPTO.Total
            End If

            ' The key counts toward BIETU only when it matches a whole entry of ConceptosIETU.
            If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", xCLAVECONCEPTO) > 0 Then
               ' No type, Totaliza or nonzero check applies here, so any listed concept adds its
               ' total, deductions included.
               mCONCEPTOS.Item("BIETU").Total += xCONCEPTO.Total
            End If

         Next

      Catch ex As Exception
         MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)

      End Try
   End Function

   ''' <summary>
   ''' PERC sums perceptions that have Totaliza set. NOGR sums perceptions of class AJUSTE whether
   ''' or not Totaliza is set, so one concept can count in both.
   ''' </summary>
   Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         Dim xCONCEPTO As CLS_CONCEPTO

         'Inicializa variables

         mCONCEPTOS.Item("PERC").Total = 0
         mCONCEPTOS.Item("NOGR").Total = 0

         For Each xCONCEPTO In mCONCEPTOS
            If xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.Totaliza Then
               mCONCEPTOS.Item("PERC").Total += xCONCEPTO.Total
            End If

            If xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
               mCONCEPTOS.Item("NOGR").Total += xCONCEPTO.Total
            End If
         Next

      Catch ex As Exception
         MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)

      End Try
   End Function

   ''' <summary>
   ''' DEDU sums deductions that have Totaliza set, after being reset to 0 so repeated runs do not
   ''' accumulate.
   ''' </summary>
   Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try
         Dim xCONCEPTO As CLS_CONCEPTO
         mCONCEPTOS.Item("DEDU").Total = 0

         For Each xCONCEPTO In mCONCEPTOS
            If xCONCEPTO.TipoConcepto.Trim = "D" And xCONCEPTO.Totaliza Then
               mCONCEPTOS.Item("DEDU").Total += xCONCEPTO.Total
            End If
         Next
      Catch ex As Exception
         MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)

      End Try
   End Function

   ''' <summary>
   ''' Net pay is PERC minus DEDU, so both must be computed first. When there are deductions, an
   ''' overdraft record is created, and a negative net sets SGIRO to its absolute value. The net is
   ''' then routed to the concept that matches the worker's payment type.
   ''' </summary>
   Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
         Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
         Dim xPERIODO As CLS_PERIODO = mPERIODO

         Dim xTOTAL As Double
         Dim xRESULTADO As Integer
         Dim xCantidadSobreGiro As Double

         xTOTAL = xCONCEPTOS.Item("PERC").Total - xCONCEPTOS.Item("DEDU").Total


         'CREA SOBREGIRO
         If xCONCEPTOS.Item("DEDU").Total <> 0 Then
            ' The overdraft is created only when DEDU is nonzero. It receives the worker key, the
            ' current sequence, the net and the period key, and its integer result is held in
            ' xRESULTADO.
            xRESULTADO = Espirit.CLS_CONCEPTO.CreaSobreGiro(xTRABAJADOR.Clave.Trim, xPERIODO.SecuenciaActual, xTOTAL, xPERIODO.Clave.Trim)

            If xTOTAL < 0 Then
               ' For example, PERC 1000 and DEDU 1200 give a net of -200, so SGIRO becomes 200.
               xCantidadSobreGiro = xTOTAL * -1
               xCONCEPTOS.Item("SGIRO").Total = xCantidadSobreGiro
            Else
               xCONCEPTOS.Item("SGIRO").Total = 0
            End If

         End If

         ' A captured SGIRO replaces the calculated value, even when DEDU is 0.
         If xCONCEPTOS.Item("SGIRO").Capturado Then
            xCONCEPTOS.Item("SGIRO").Total = xCONCEPTOS.Item("SGIRO").Cap1
         End If

         xCONCEPTOS.Item("CHEQ").Total = 0
         xCONCEPTOS.Item("TOTA").Total = 0
         xCONCEPTOS.Item("TARJ").Total = 0

         ' The comparison ignores case. The net, negative or not, goes to exactly one of the three
         ' concepts, and any other payment type leaves all three at 0.
         If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
            xCONCEPTOS.Item("TARJ").Total = xTOTAL
         ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
            xCONCEPTOS.Item("CHEQ").Total = xTOTAL
         ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
            xCONCEPTOS.Item("TOTA").Total = xTOTAL
         End If

      Catch ex As Exception
         MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

      End Try
   End Function

   ''' <summary>
   ''' Zeroes the three payment concepts for a worker left uncalculated. All other concepts keep
   ''' their values.
   ''' </summary>
   Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
      Try

         mCONCEPTOS.Item("CHEQ").Total = 0
         mCONCEPTOS.Item("TOTA").Total = 0
         mCONCEPTOS.Item("TARJ").Total = 0

      Catch ex As Exception
         MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)

      End Try
   End Function

End Class
