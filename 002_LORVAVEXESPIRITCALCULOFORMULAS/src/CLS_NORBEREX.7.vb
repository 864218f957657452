' Computes one pay period's day counts and employer provisions for a worker. Each result goes into
' the Total of a keyed concept in the shared mCONCEPTOS collection rather than being returned. The
' day methods (DVIG, DAUS, DIPE, DICG, DDESC, DINCAP, DIASM, DIAST) count rows in global absence
' and incapacity tables or copy worker fields, and the provision methods (PIMSP, PINFP, PROAG,
' BAPS) then read those totals, so the day methods must run first. DVIG must also run before DICG,
' because DICG subtracts its count from DVIG's total. When a concept is marked Capturado, its
' typed-in values replace the calculation, and each method catches its own errors, shows them in a
' message box and leaves any totals already written in place.
Imports System.Windows.Forms

Partial Public Class CLS_NORBEREX : Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG to the worker's days worked plus absence and incapacity days, less vacation days
    ''' and the DPXP total, floored at 0. Example: 15 + 0 + 0 − 3 vacation − 1 DPXP gives 11, and a
    ''' result of −2 becomes 0. DPXP must already hold its value for the period when this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DVIG")
                ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all
                ' three are zero, and Exit Function skips the calculation below.
                If .Capturado Then
                    If .Cap1 <> 0D Then .Total = .Cap1 : Exit Function
                    If .Cap2 <> 0D Then .Total = .Cap2 : Exit Function
                    If .Cap3 <> 0D Then .Total = .Cap3 : Exit Function
                    .Total = 0D : Exit Function
                End If

                Dim valor0 As Integer = mTRABAJADOR.DiasTrabajados + mTRABAJADOR.DiasAusentismo + mTRABAJADOR.DiasIncapacidad
                Dim valor1 As Integer = mTRABAJADOR.DiasVacaciones
                Dim valor2 As Integer = mTRABAJADOR.DiasPermiso
                ' This writes through mCONCEPTOS("DVIG"), the same item the With block refers to,
                ' so the clamp on the next line reads the value just computed.
                mCONCEPTOS("DVIG").Total = valor0 - valor1 - mCONCEPTOS("DPXP").Total
                .Total = IIf(.Total > 0, .Total, 0)
            End With


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows for this worker whose date falls in the cut-off window and whose tipo
    ''' is F, S, O or R, and stores the count as a negative number. Each row counts as one day, so 2
    ''' matching rows give DAUS = −2, and later sums add this negative value to reduce their day
    ''' counts.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasAusentismo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabajadorA = mTRABAJADOR
            Dim mConceptosA = mCONCEPTOS
            Dim mPeriodoA = mPERIODO


            Dim diasAusentismo As Integer = 0

            Dim FI As Date

            ' The window starts at the worker's last movement date when that date lies inside
            ' FechaInicial..FechaFinal, so days before a mid-period movement are not counted.
            ' Otherwise it starts at FechaCorteInicial, and in both cases it ends at
            ' FechaCorteFinal.
            If mTrabajadorA.FechaUltimoMov >= mPERIODO.FechaInicial And mTrabajadorA.FechaUltimoMov <= mPERIODO.FechaFinal Then
                FI = mTrabajadorA.FechaUltimoMov
            Else
                FI = mPeriodoA.FechaCorteInicial
            End If

            ' Dates go into the filter as dd/MM/yyyy text and the worker key is trimmed before
            ' being quoted, using DataTable.Select filter syntax.
            Dim Filtro As String = "(cve146='" & mTrabajadorA.Clave.Trim & "') and " _
                                  & "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and " _
                                  & "fha194<='" & Format(mPeriodoA.FechaCorteFinal, "dd/MM/yyyy") & "') " _
                                  & "and (tipo in ('F','S','O','R'))"
            Dim ROWS As DataRow() = gdtFALTAS.Select(Filtro)
            ' The day count is the number of matching rows, so two entries for the same date count
            ' as two days, and no rows leave DAUS at 0.
            diasAusentismo = ROWS.Length
            mConceptosA.Item("DAUS").Total = (diasAusentismo * -1)

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismo: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same window and counting rule as c_DAUS_DiasAusentismo, restricted to gdtFALTAS
    ''' rows with tipo P, and stores the negative count in DIPE, so 3 rows give −3.
    ''' </summary>
    Public Overridable Function c_DIPE_DiasPermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTrabajadorA = mTRABAJADOR
            Dim mConceptosA = mCONCEPTOS
            Dim mPeriodoA = mPERIODO


            Dim diasAusentismo As Integer = 0

            Dim FI As Date


            If mTrabajadorA.FechaUltimoMov >= mPERIODO.FechaInicial And mTrabajadorA.FechaUltimoMov <= mPERIODO.FechaFinal Then
                FI = mTrabajadorA.FechaUltimoMov
            Else
                FI = mPeriodoA.FechaCorteInicial
            End If


            ' Only the tipo condition differs from the DAUS filter, so a change to the window rule
            ' has to be made in both methods to keep them consistent.
            Dim Filtro As String = "(cve146='" & mTrabajadorA.Clave.Trim & "') and " _
                                  & "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and " _
                                  & "fha194<='" & Format(mPeriodoA.FechaCorteFinal, "dd/MM/yyyy") & "') " _
                                  & "and (tipo ='P')"
            Dim ROWS As DataRow() = gdtFALTAS.Select(Filtro)
            diasAusentismo = ROWS.Length
            mConceptosA.Item("DIPE").Total = (diasAusentismo * -1)

        Catch ex As Exception
            MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts tipo C rows in gdtAUSENTISMOSc (not gdtFALTAS) over the same window, stores the count
    ''' as a positive DICG and moves those days out of DVIG.
    ''' </summary>
    Public Overridable Function c_DICG_DiasPermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTrabajadorA = mTRABAJADOR
            Dim mConceptosA = mCONCEPTOS
            Dim mPeriodoA = mPERIODO


            Dim diasAusentismo As Integer = 0

            Dim FI As Date


            If mTrabajadorA.FechaUltimoMov >= mPERIODO.FechaInicial And mTrabajadorA.FechaUltimoMov <= mPERIODO.FechaFinal Then
                FI = mTrabajadorA.FechaUltimoMov
            Else
                FI = mPeriodoA.FechaCorteInicial
            End If

            Dim Filtro As String = "(cve146='" & mTrabajadorA.Clave.Trim & "') and " _
                                  & "(fha194>='" & Format(FI, "dd/MM/yyyy") & "' and " _
                                  & "fha194<='" & Format(mPeriodoA.FechaCorteFinal, "dd/MM/yyyy") & "') " _
                                  & "and (tipo ='C')"
            Dim ROWS As DataRow() = gdtAUSENTISMOSc.Select(Filtro)
            diasAusentismo = ROWS.Length
            mConceptosA.Item("DICG").Total = diasAusentismo
            ' DVIG must already be computed here, or c_DVIG_DiasTrabajados would later overwrite
            ' this subtraction, and running this method twice subtracts twice. Example: DVIG 11
            ' and 2 rows give DICG 2 and DVIG 9, so the provisions' DVIG + DICG sum is back to 11.
            mConceptosA.Item("DVIG").Total -= diasAusentismo

        Catch ex As Exception
            MessageBox.Show("c_DICG_DiasPermisoConGoce: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the rest days. A captured concept takes the first nonzero Cap value, and otherwise the
    ''' worker's DiasDescanso is used; Exento and Gravado are cleared in both cases.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("DDESC")
                If .Capturado Then
                    If .Cap1 <> 0D Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0D Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0D Then
                        .Total = .Cap3
                    Else
                        .Total = 0D
                    End If
                Else
                    .Total = mTRABAJADOR.DiasDescanso
                End If
                .Exento = 0D
                .Gravado = 0D

            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DINCAP with the count of gdtINCAPACIDADES rows for this worker with clasificacion E,
    ''' stored as a negative, and fills DINCS with the same count capped at 3. Example: 5 rows give
    ''' DINCAP −5 and DINCS 3, while 2 rows give −2 and 2.
    ''' </summary>
    Public Function c_DINC_DiasIncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("DINCAP")
                If .Capturado Then
                    If .Cap1 <> 0D Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0D Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0D Then
                        .Total = .Cap3
                    Else
                        .Total = 0D
                    End If
                Else
                    ' Unlike the absence filters, the key is not trimmed and no date range is
                    ' applied, so every E row for the worker in the table is counted.
                    Dim FILTRO As String = "CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='E'"
                    Dim DIASTRABAJADOs As DataRow() = gdtINCAPACIDADES.Select(FILTRO)
                    If DIASTRABAJADOs IsNot Nothing Then
                        Dim diasTotales As Integer = DIASTRABAJADOs.Length
                        Dim diasIncapcidad As Integer = DIASTRABAJADOs.Length
                        If diasIncapcidad > 3 Then diasIncapcidad = 3
                        .Total = diasTotales * -1
                        ' DINCS is only written in this branch, so when DINCAP is captured DINCS
                        ' keeps whatever value it already had.
                        mCONCEPTOS("DINCS").Total = diasIncapcidad
                    End If
                End If
                .Exento = 0D
                .Gravado = 0D

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as the general incapacity method for clasificacion M, writing DIASM
    ''' as a negative count with no cap and no second concept.
    ''' </summary>
    Public Function c_DIMA_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim diasIncapcidad As Integer
            With mCONCEPTOS("DIASM")
                If .Capturado Then
                    If .Cap1 <> 0D Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0D Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0D Then
                        .Total = .Cap3
                    Else
                        .Total = 0D
                    End If
                Else
                    Dim FILTRO As String = "CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='M'"
                    Dim DIASTRABAJADOs As DataRow() = gdtINCAPACIDADES.Select(FILTRO)
                    ' diasIncapcidad is declared without an initializer, which in Visual Basic
                    ' means 0, so the total is 0 when no rows match.
                    If DIASTRABAJADOs IsNot Nothing Then
                        diasIncapcidad = DIASTRABAJADOs.Length()
                    End If
                    .Total = diasIncapcidad * -1
                End If
                .Exento = 0D
                .Gravado = 0D
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the maternity method, but for clasificacion T, and writes DIAST as a negative
    ''' count.
    ''' </summary>
    Public Function c_DIRT_DiasIncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim diasIncapcidad As Integer
            With mCONCEPTOS("DIAST")
                If .Capturado Then
                    If .Cap1 <> 0D Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0D Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0D Then
                        .Total = .Cap3
                    Else
                        .Total = 0D
                    End If
                Else
                    Dim FILTRO As String = "CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='T'"
                    Dim DIASTRABAJADOs As DataRow() = gdtINCAPACIDADES.Select(FILTRO)
                    If DIASTRABAJADOs IsNot Nothing Then
                        diasIncapcidad = DIASTRABAJADOs.Length()
                    End If
                    .Total = diasIncapcidad * -1
                End If
                .Exento = 0D
                .Gravado = 0D
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a provision into PIMSP, PIPRCV, PROIV and PROCV from the rate row in dbPORCIMSS,
    ''' the work-risk rate in gdtREgPATRONALES and the day totals left by the day methods. Each part
    ''' is a base wage times a day sum times a rate divided by 100. When the worker has a movement
    ''' in the period, the days are split between the previous and the current integrated wage, and
    ''' the two halves are added.
    ''' </summary>
    Public Function c_PIMSP_ProvisionImss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPeriodoA = mPERIODO
            Dim mConceptosA = mCONCEPTOS
            Dim mTrabajadorA = mTRABAJADOR

            Dim PORCENTAJE_CFP As Double
            Dim PORCENTAJE_CCP As Double
            Dim PORCENTAJE_PDP As Double
            Dim PORCENTAJE_CRCP As Double
            Dim PORCENTAJE_IV As Double
            Dim PORCENTAJE_GUARD As Double
            Dim PORCENTAJE_RETI As Double
            Dim PORCENTAJE_RETIRO As Double
            Dim PORCENTAJE_CVP As Double
            Dim PORCENTAJE_CVT As Double
            Dim PORCENTAJE_APINF As Double

            Dim SUELDO_INTEGRADOANT As Double
            Dim salario_minimot As Double
            Dim sueldo_integrado As Double

            Dim DIAS_BAJAS As Integer
            Dim DIAS_FALTAS As Integer

            Dim DIAS_FALTAS_INCAPACIDAD As Integer

            Dim DIAS_TRABAJADOSAnt As Double
            Dim DIAS_INCAPACIDADAnt As Integer
            Dim DIAS_FALTASAnt As Integer

            Dim DIAS_TRABAJADOSACT As Double
            Dim DIAS_VACACIONESACT As Integer
            Dim DIAS_PENDIENTESACT As Integer
            Dim DIAS_INCAPACIDADACT As Integer
            Dim DIAS_MATERNIDADACT As Integer
            Dim DIAS_RIESGOSTRAACT As Integer

            Dim cuota_fija, excedente_3sm, prestaciones_ep, gastos_medicos_pe, riesgos_tra, invalidez_vida As Double
            Dim guar_y_prest_sociales_ta As Double
            Dim pres_econ_inca_cust_emp, pres_econ_subsidio As Double
            Dim dias_60sm6 As Double
            Dim dias_60sm15 As Double

            ' dias_60sm6 is 25 times the minimum wage: at or above it, invalidez_vida and
            ' pres_econ_inca_cust_emp switch to a minimum-wage base. dias_60sm15 is 3 times the
            ' minimum wage and is the threshold for excedente_3sm. Example: a minimum wage of 100
            ' gives 2500 and 300.
            salario_minimot = gPARAMS02.SalarioMinimoDf
            dias_60sm6 = salario_minimot * 25
            dias_60sm15 = salario_minimot * 3

            'Buscamos el porcentaje de IMSS .
            Dim DATOW As DataRow() = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")


            ' The rate lookup above runs even when the concept is captured. A captured PIMSP only
            ' sets its own Total and exits, leaving PIPRCV, PROIV and PROCV untouched.
            With mCONCEPTOS.Item("PIMSP")
                If .Capturado Then
                    If .Cap1 <> 0D Then .Total = .Cap1 : Exit Function
                    If .Cap2 <> 0D Then .Total = .Cap2 : Exit Function
                    If .Cap3 <> 0D Then .Total = .Cap3 : Exit Function
                    .Total = 0D : Exit Function
                End If


                ' The rate row is the newest one dated up to the period start. If there is none,
                ' every IMSS rate stays 0. Only the work-risk part can still be nonzero, because its
                ' rate comes from gdtREgPATRONALES.
                If DATOW.Length > 0 Then
                    ' The seven columns read directly must not be DBNull, or the conversion to
                    ' Double throws and the catch shows the error before any output is written.
                    ' retiro, cvp and APINF fall back to 0 when null.
                    Dim R As DataRow = DATOW(0)
                    PORCENTAJE_CFP = R.Item("cfp")
                    PORCENTAJE_CCP = R.Item("cpp")
                    PORCENTAJE_PDP = R.Item("pdp")
                    PORCENTAJE_CRCP = R.Item("crpp")
                    PORCENTAJE_IV = R.Item("ivp")
                    PORCENTAJE_GUARD = R.Item("guard")
                    ' PORCENTAJE_CVT, read from column ivst, is used below as a multiplier of the
                    ' minimum wage and is not divided by 100.
                    PORCENTAJE_CVT = R.Item("ivst")
                    PORCENTAJE_RETIRO = IIf(Not IsDBNull(R.Item("retiro")), R.Item("retiro"), 0)
                    PORCENTAJE_CVP = IIf(Not IsDBNull(R.Item("cvp")), R.Item("cvp"), 0)
                    PORCENTAJE_APINF = IIf(Not IsDBNull(R.Item("APINF")), R.Item("APINF"), 0)

                End If

                'DIAS APLICABLES
                DIAS_BAJAS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
                ' These totals are added with their signs: DAUS, DIPE and the computed DINCAP,
                ' DIASM and DIAST are negative, so including them shrinks a day sum. Example: DVIG
                ' 9 + DICG 2 + DVAC 3 + DINCAP −2 gives 12.
                DIAS_VACACIONESACT = mCONCEPTOS.Item("DVAC").Total
                DIAS_PENDIENTESACT = mCONCEPTOS.Item("DPEND").Total
                DIAS_INCAPACIDADACT = mCONCEPTOS.Item("DINCAP").Total
                DIAS_MATERNIDADACT = mCONCEPTOS.Item("DIASM").Total
                DIAS_RIESGOSTRAACT = mCONCEPTOS.Item("DIAST").Total
                DIAS_FALTAS = mCONCEPTOS.Item("DAUS").Total
                DIAS_FALTAS_INCAPACIDAD = mCONCEPTOS.Item("DIPE").Total
                '----------------ANTERIORES------------------

                DIAS_FALTASAnt = mConceptosA.Item("DAUS").Total
                DIAS_INCAPACIDADAnt = mConceptosA.Item("DINCAP").Total

                ' Only the first row for the worker is used, and with no row PORCENTAJE_RETI is 0,
                ' so riesgos_tra is 0.
                Dim dias_pm As DataRow() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If dias_pm.Length > 0 Then
                    Dim rp As DataRow = dias_pm(0)
                    PORCENTAJE_RETI = CType(rp("RIESGO_TRABAJO"), Double)
                Else
                    PORCENTAJE_RETI = 0.0
                End If

                'CALCULO DE LOS DIAS APLICABLES AL PERIODO.
                If mConceptosA.Item("50").Capturado = True Then
                    ' When concept 50 is captured, worked days are the worker's DiasTrabajados
                    ' minus vacations. Otherwise they are DVIG + DICG.
                    DIAS_TRABAJADOSACT = ((mTrabajadorA.DiasTrabajados) - mConceptosA.Item("DVAC").Total)
                Else
                    DIAS_TRABAJADOSACT = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total)
                End If


                ' With a movement inside the period, DiasMovimiento days go to the current wage
                ' and the rest of the worked days go to SalarioIntegradoAnterior. Example: 15
                ' worked days and DiasMovimiento 5 give 10 days at the previous wage and 5 at the
                ' current one.
                If mTrabajadorA.MovimientoEnPeriodoActual(mTrabajadorA, mPeriodoA.FechaInicial, mPeriodoA.FechaFinal) Then
                    DIAS_TRABAJADOSAnt = DIAS_TRABAJADOSACT - mTrabajadorA.DiasMovimiento
                    DIAS_TRABAJADOSACT = mTrabajadorA.DiasMovimiento

                    SUELDO_INTEGRADOANT = mTrabajadorA.SalarioIntegradoAnterior

                    ' Vacation, pending, incapacity, maternity and risk days enter both this
                    ' previous-wage sum and the current-wage sum further down. cuota_fija and the
                    ' next three parts use a day sum without DAUS and DIPE, while riesgos_tra,
                    ' invalidez_vida and guar_y_prest_sociales_ta use a wider sum that includes
                    ' them.
                    cuota_fija = salario_minimot * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CFP / 100)
                    ' Only the part of the wage above 3 minimum wages pays excedente_3sm. Example:
                    ' a wage of 500, a minimum of 100, 15 days and CCP 1.1 give (500 − 300) × 15 ×
                    ' 0.011 = 33.
                    If SUELDO_INTEGRADOANT > dias_60sm15 Then
                        excedente_3sm = (SUELDO_INTEGRADOANT - dias_60sm15) * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CCP / 100)
                    Else
                        excedente_3sm = 0
                    End If
                    gastos_medicos_pe = SUELDO_INTEGRADOANT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_PDP / 100)
                    prestaciones_ep = SUELDO_INTEGRADOANT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CRCP / 100)

                    riesgos_tra = SUELDO_INTEGRADOANT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_RETI / 100)
                    ' At or above 25 minimum wages, the base becomes salario_minimot ×
                    ' PORCENTAJE_CVT instead of the worker's wage.
                    If SUELDO_INTEGRADOANT >= dias_60sm6 Then
                        invalidez_vida = salario_minimot * PORCENTAJE_CVT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_IV / 100)
                    Else
                        invalidez_vida = SUELDO_INTEGRADOANT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_IV / 100)
                    End If

                    guar_y_prest_sociales_ta = SUELDO_INTEGRADOANT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_GUARD / 100)
                    If SUELDO_INTEGRADOANT >= dias_60sm6 Then
                        ' In the capped branch, the day sum for pres_econ_inca_cust_emp drops the
                        ' incapacity, maternity and risk days, while the uncapped branch keeps
                        ' them.
                        pres_econ_inca_cust_emp = salario_minimot * PORCENTAJE_CVT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD) * (PORCENTAJE_CVP / 100)
                        pres_econ_subsidio = salario_minimot * PORCENTAJE_CVT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * (PORCENTAJE_APINF / 100)
                    Else
                        pres_econ_inca_cust_emp = SUELDO_INTEGRADOANT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CVP / 100)
                        pres_econ_subsidio = SUELDO_INTEGRADOANT * (DIAS_TRABAJADOSAnt + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * (PORCENTAJE_APINF / 100)
                    End If

                    ' The first half assigns with =, replacing earlier values, and the second half
                    ' adds with +=. invalidez_vida is part of PIMSP and is also stored alone in
                    ' PROIV, and PIPRCV and PROCV receive the same amount.
                    mCONCEPTOS("PIMSP").Total = cuota_fija + excedente_3sm + gastos_medicos_pe + prestaciones_ep + riesgos_tra + invalidez_vida + guar_y_prest_sociales_ta
                    mCONCEPTOS("PIPRCV").Total = pres_econ_inca_cust_emp
                    mCONCEPTOS("PROIV").Total = invalidez_vida
                    mCONCEPTOS("PROCV").Total = pres_econ_inca_cust_emp


                    ' SUELDO_INTEGRADO is the same local as sueldo_integrado, since Visual Basic
                    ' names are not case-sensitive. From here the formulas repeat with the current
                    ' wage and DIAS_TRABAJADOSACT.
                    SUELDO_INTEGRADO = mTrabajadorA.SueldoIntegrado
                    cuota_fija = salario_minimot * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CFP / 100)
                    If SUELDO_INTEGRADO > dias_60sm15 Then
                        excedente_3sm = (SUELDO_INTEGRADO - dias_60sm15) * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CCP / 100)
                    Else
                        excedente_3sm = 0
                    End If
                    gastos_medicos_pe = SUELDO_INTEGRADO * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_PDP / 100)
                    prestaciones_ep = SUELDO_INTEGRADO * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CRCP / 100)

                    riesgos_tra = SUELDO_INTEGRADO * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_RETI / 100)
                    If SUELDO_INTEGRADO >= dias_60sm6 Then
                        invalidez_vida = salario_minimot * PORCENTAJE_CVT * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_IV / 100)
                    Else
                        invalidez_vida = SUELDO_INTEGRADO * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_IV / 100)
                    End If

                    guar_y_prest_sociales_ta = SUELDO_INTEGRADO * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_GUARD / 100)
                    If SUELDO_INTEGRADO >= dias_60sm6 Then
                        pres_econ_inca_cust_emp = salario_minimot * PORCENTAJE_CVT * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD) * (PORCENTAJE_CVP / 100)
                        pres_econ_subsidio = salario_minimot * PORCENTAJE_CVT * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * (PORCENTAJE_APINF / 100)
                    Else
                        pres_econ_inca_cust_emp = SUELDO_INTEGRADO * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CVP / 100)
                        pres_econ_subsidio = SUELDO_INTEGRADO * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * (PORCENTAJE_APINF / 100)
                    End If


                    ' Adds the current-wage half to the totals set from the previous-wage half.
                    mCONCEPTOS("PIMSP").Total += cuota_fija + excedente_3sm + gastos_medicos_pe + prestaciones_ep + riesgos_tra + invalidez_vida + guar_y_prest_sociales_ta
                    mCONCEPTOS("PIPRCV").Total += pres_econ_inca_cust_emp
                    mCONCEPTOS("PROIV").Total += invalidez_vida
                    mCONCEPTOS("PROCV").Total += pres_econ_inca_cust_emp

                Else
                    ' Without a movement, a single segment at SueldoIntegrado uses DIAS_BAJAS
                    ' (DVIG + DICG) as its worked days, so the concept-50 value in
                    ' DIAS_TRABAJADOSACT does not reach this branch.
                    cuota_fija = salario_minimot * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CFP / 100)
                    If mTRABAJADOR.SueldoIntegrado > dias_60sm15 Then
                        excedente_3sm = (mTRABAJADOR.SueldoIntegrado - dias_60sm15) * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CCP / 100)
                    Else
                        excedente_3sm = 0
                    End If
                    gastos_medicos_pe = mTRABAJADOR.SueldoIntegrado * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_PDP / 100)
                    prestaciones_ep = mTRABAJADOR.SueldoIntegrado * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CRCP / 100)

                    riesgos_tra = mTRABAJADOR.SueldoIntegrado * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_RETI / 100)
                    If mTRABAJADOR.SueldoIntegrado >= dias_60sm6 Then
                        invalidez_vida = salario_minimot * PORCENTAJE_CVT * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_IV / 100)
                    Else
                        invalidez_vida = mTRABAJADOR.SueldoIntegrado * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_IV / 100)
                    End If

                    guar_y_prest_sociales_ta = mTRABAJADOR.SueldoIntegrado * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_GUARD / 100)

                    If mTRABAJADOR.SueldoIntegrado >= dias_60sm6 Then
                        pres_econ_inca_cust_emp = salario_minimot * PORCENTAJE_CVT * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD) * (PORCENTAJE_CVP / 100)
                        pres_econ_subsidio = salario_minimot * PORCENTAJE_CVT * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * (PORCENTAJE_APINF / 100)
                    Else
                        pres_econ_inca_cust_emp = mTRABAJADOR.SueldoIntegrado * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT + DIAS_FALTAS + DIAS_FALTAS_INCAPACIDAD + DIAS_INCAPACIDADACT + DIAS_MATERNIDADACT + DIAS_RIESGOSTRAACT) * (PORCENTAJE_CVP / 100)
                        pres_econ_subsidio = mTRABAJADOR.SueldoIntegrado * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * (PORCENTAJE_APINF / 100)
                    End If


                    ' The outputs are assigned the same way as in the first half of the movement
                    ' branch.
                    mCONCEPTOS("PIMSP").Total = cuota_fija + excedente_3sm + gastos_medicos_pe + prestaciones_ep + riesgos_tra + invalidez_vida + guar_y_prest_sociales_ta
                    mCONCEPTOS("PIPRCV").Total = pres_econ_inca_cust_emp
                    mCONCEPTOS("PROIV").Total = invalidez_vida
                    mCONCEPTOS("PROCV").Total = pres_econ_inca_cust_emp
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_ProvisionImss : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes PINFP as 5% of the integrated wage times the days. The days come from concept 50,
    ''' or from DVIG + DICG plus the signed absence totals, and are split across the previous and
    ''' current wage when the worker moved in the period.
    ''' </summary>
    Public Function c_PINFP_ProvisionInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DIAS_BAJAS As Integer
            Dim DIAS_FALTAS As Integer

            Dim DIAS_TRABAJADOSAnt As Double

            Dim DIAS_TRABAJADOSACT As Double
            Dim DIAS_VACACIONESACT As Integer
            Dim DIAS_PENDIENTESACT As Integer
            Dim DIAS_INCAPACIDADACT As Integer
            Dim DIAS_MATERNIDADACT As Integer
            Dim DIAS_RIESGOSTRAACT As Integer

            Dim sueldo_integrado As Double
            Dim SUELDO_INTEGRADOANT As Double

            Dim mConceptosA = mCONCEPTOS
            Dim mTrabajadorA = mTRABAJADOR
            Dim mPeriodoA = mPERIODO

            With mConceptosA.Item("PINFP")

                ' DIAS_FALTAS adds DAUS and DIPE, both stored as negatives, so its value is 0 or
                ' below.
                DIAS_BAJAS = mConceptosA("DVIG").Total + mCONCEPTOS.Item("DICG").Total
                DIAS_VACACIONESACT = mConceptosA("DVAC").Total
                DIAS_PENDIENTESACT = mConceptosA("DPEND").Total
                DIAS_INCAPACIDADACT = mConceptosA("DINCAP").Total
                DIAS_MATERNIDADACT = mConceptosA("DIASM").Total
                DIAS_RIESGOSTRAACT = mConceptosA("DIAST").Total
                DIAS_FALTAS = mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DIPE").Total
                If .Capturado Then
                    If .Cap1 <> 0D Then .Total = .Cap1 : Exit Function
                    If .Cap2 <> 0D Then .Total = .Cap2 : Exit Function
                    If .Cap3 <> 0D Then .Total = .Cap3 : Exit Function
                    .Total = 0D : Exit Function
                End If

                'PORCENTAJE AGRIGADO: 5%
                'Dias trabajados
                If mConceptosA.Item("50").Capturado = True Then
                    ' With concept 50 captured, absences are not subtracted. Otherwise DIAS_FALTAS
                    ' lowers the count, so DVIG 9 + DICG 2 + DAUS −1 + DIPE 0 gives 10.
                    DIAS_TRABAJADOSACT = mTrabajadorA.DiasTrabajados - mConceptosA("DVAC").Total
                Else
                    DIAS_TRABAJADOSACT = (mConceptosA("DVIG").Total + mConceptosA("DICG").Total) + DIAS_FALTAS
                End If
                ' In this split, pending days go with the previous wage and vacation days with the
                ' current wage, whereas PIMSP adds both to each half.
                If mTrabajadorA.MovimientoEnPeriodoActual(mTrabajadorA, mPeriodoA.FechaInicial, mPeriodoA.FechaFinal) Then
                    DIAS_TRABAJADOSAnt = DIAS_TRABAJADOSACT - mTrabajadorA.DiasMovimiento
                    DIAS_TRABAJADOSACT = mTrabajadorA.DiasMovimiento
                    SUELDO_INTEGRADOANT = mTrabajadorA.SalarioIntegradoAnterior
                    ' Example: a previous wage of 350 with 10 days and 0 pending gives 175, and a
                    ' current wage of 400 with 5 days and 1 vacation day adds 120, for 295 in
                    ' total.
                    .Total = SUELDO_INTEGRADOANT * (DIAS_TRABAJADOSAnt + DIAS_PENDIENTESACT) * 0.05
                    SUELDO_INTEGRADO = mTrabajadorA.SueldoIntegrado
                    .Total += SUELDO_INTEGRADO * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT) * 0.05
                Else
                    ' Example: a wage of 400 with 14 days, 1 vacation day and 0 pending gives 400
                    ' × 15 × 0.05 = 300.
                    .Total = mTRABAJADOR.SueldoIntegrado * (DIAS_TRABAJADOSACT + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * 0.05
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_ProvisionInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the year-end bonus share for the period: the bonus days for the worker's type and
    ''' seniority, divided by 365, times the period days and the daily wage. The period days are
    ''' DVIG + DICG plus vacation and pending days.
    ''' </summary>
    Public Function c_PROAG_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("PROAG")


                Dim DIAS_BAJAS As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
                Dim DIAS_VACACIONESACT As Integer = mCONCEPTOS.Item("DVAC").Total
                Dim DIAS_PENDIENTESACT As Integer = mCONCEPTOS.Item("DPEND").Total
                Dim DIAS_INCAPACIDADACT As Integer = mCONCEPTOS.Item("DINCAP").Total
                Dim DIAS_MATERNIDADACT As Integer = mCONCEPTOS.Item("DIASM").Total
                Dim DIAS_RIESGOSTRAACT As Integer = mCONCEPTOS.Item("DIAST").Total
                Dim DIAS_FALTAS As Integer = mCONCEPTOS.Item("DAUS").Total

                If .Capturado Then
                    If .Cap1 <> 0D Then .Total = .Cap1 : Exit Function
                    If .Cap2 <> 0D Then .Total = .Cap2 : Exit Function
                    If .Cap3 <> 0D Then .Total = .Cap3 : Exit Function
                    .Total = 0D : Exit Function
                End If

                ' Seniority is the number of full years of service plus 1. A December hire
                ' with a period ending the following January therefore gives 1.
                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' antiguedad is compared as quoted text and TipoTrabajador is trimmed. If no row
                ' matches, prestacion_aguinaldo stays 0, so the Total becomes 0.
                Dim ROWSDias As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                Dim dias_agui As Integer
                Dim prestacion_aguinaldo As Double
                If ROWSDias.Length > 0 Then
                    dias_agui = ROWSDias(0).Item("dias_aguinaldo")
                    ' Example: 15 bonus days, 14 period days and a daily wage of 200 give 15/365 ×
                    ' 14 × 200 ≈ 115.07. The / operator returns a Double, so dias_agui / 365 does
                    ' not truncate.
                    prestacion_aguinaldo = (dias_agui / 365) * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * mTRABAJADOR.SueldoDiario
                End If
                .Total = prestacion_aguinaldo

            End With

        Catch ex As Exception
            MessageBox.Show("c_PROAG_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions a fixed 15 days per year for workers with enough seniority, using DVIG + DICG
    ''' plus vacation and pending days and the daily wage.
    ''' </summary>
    Public Function c_BAPS_ProvisionBAPS(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim PBAPS As Double = 0.0
            With mCONCEPTOS.Item("BAPS")
                Dim DIAS_BAJAS As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DICG").Total
                Dim DIAS_VACACIONESACT As Integer = mCONCEPTOS.Item("DVAC").Total
                Dim DIAS_PENDIENTESACT As Integer = mCONCEPTOS.Item("DPEND").Total

                ' Unlike the other captured concepts, only Cap1 is used, so a zero Cap1 with a
                ' nonzero Cap2 still gives 0.
                If .Capturado Then
                    .Total = .Cap1
                    Exit Function
                End If

                Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Seniority is counted as in the year-end bonus, completed years plus 1,
                ' so 3 is reached after the second anniversary. Example: a daily wage of 300 and
                ' 15 days give 15/365 × 15 × 300 ≈ 184.93. Below 3 the total is 0.
                If Antiguedad >= 3 Then
                    PBAPS = (15.0 / 365.0) * (DIAS_BAJAS + DIAS_VACACIONESACT + DIAS_PENDIENTESACT) * mTRABAJADOR.SueldoDiario
                End If

                ' PBAPS starts at 0, so a worker below the seniority threshold gets a Total of 0
                ' rather than a leftover value.
                .Total = PBAPS

            End With

        Catch ex As Exception
            MessageBox.Show("c_BAPS_ProvisionBAPS : " & ex.Message)
        End Try

    End Function

End Class
