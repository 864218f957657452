' Computes one worker's payroll provisions, group totals and net pay for a period, writing each
' result into the Total of an entry in the concept collection keyed by a short code. The provision
' formulas multiply a daily wage by the days taken from the same collection (DVIG plus DICG, DVAC,
' DPEND), so those day concepts must already hold their totals. PERC and DEDU must be summed
' before the pay functions read them to build CHEQ, TOTA or CHEQ1. When a concept is flagged as
' captured, its first nonzero Cap1, Cap2 or Cap3 replaces the formula. Every function catches its
' own exceptions and reports them in a message box instead of rethrowing.
Partial Public Class CLS_GARDAZO
    'Implements I_FORMULARIO

#Region " FORMULAS "
#Region " PERCEPCIONES "
    
    ''' <summary>
    ''' Computes the employer social security quotas for the period from the integrated daily wage,
    ''' the minimum wage and rates from dbPORCIMSS. Each quota is a base times the days DVIG + DVAC
    ''' + DPend times a rate percentage. It writes PROIV, PROCV and PIMSP.
    ''' </summary>
    Function c_PIMSP_ProvisionImss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO
            Dim mCOL As CLS_COLLECTION_CONCEPTOS
            mCOL = mCONCEPTOS


            Dim SalarioMinimo As Double

            Dim SimaxCincoSMG As Double
            Dim SimaxTresSMG As Double

            SalarioMinimo = gPARAMS02.SalarioMinimoDf

            ' The upper threshold is 25 times the minimum wage and the lower one is 3 times. With
            ' a minimum wage of 100 they are 2500 and 300.
            SimaxCincoSMG = SalarioMinimo * 25
            SimaxTresSMG = SalarioMinimo * 3

            Dim rOWs() As System.Data.DataRow
            ' Rates come from the newest row dated on or before the period's start date. With no
            ' such row every rate stays 0, so every quota below comes out
            ' 0.
            rOWs = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            Dim rOW As System.Data.DataRow
            Dim CFP As Double 'Cuota fija patronal
            Dim CPP As Double 'Cuota excedente por encima de 3 SMG
            Dim PDP As Double 'Prestaciones en dinero, pensiones, riesgo
            Dim CRPP As Double 'Cuota por vejez, cesantía y guarderías
            Dim IVP As Double 'Porcentaje del Infonavit aportado por patrón
            Dim IVST As Double '% / fijo - suma al sueldo topado a 25 SMG

            Dim GuarDeria As Double
            Dim RetiroCAR As Double
            Dim CVP As Double
            Dim RiesgoActual As Double
            Dim ApINF As Double

            If rOWs.Length > 0 Then
                rOW = rOWs(0)

                ' These seven columns are converted to Double directly. A DBNull in any of them
                ' throws, the exception is caught below, and no total is written.
                CFP = rOW("cfp")
                CPP = rOW("cpp")
                PDP = rOW("pdp")
                CRPP = rOW("crpp")
                IVP = rOW("ivp")
                GuarDeria = rOW("guard")
                IVST = rOW("ivst")

                ' For these three columns, DBNull falls back to 0. IIf evaluates both branches,
                ' but only the chosen value reaches the Double, so a null never gets converted.
                RetiroCAR = IIf(Not IsDBNull(rOW("retiro")), rOW("retiro"), 0)
                CVP = IIf(Not IsDBNull(rOW("cvp")), rOW("cvp"), 0)
                ApINF = IIf(Not IsDBNull(rOW("APINF")), rOW("APINF"), 0)
            End If

            Dim DVIG, DVAC, DPend, DINCAP, DiasM, DiasT, Dias As Integer
            ' Days from DICG are counted together with DVIG. The sum DVIG + DVAC + DPend is the
            ' day multiplier in every quota below.
            DVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            DVAC = mCONCEPTOS("DVAC").Total
            DPend = mCONCEPTOS("DPEND").Total
            DINCAP = mCONCEPTOS("DINCAP").Total
            DiasM = mCONCEPTOS("DIASM").Total
            DiasT = mCONCEPTOS("DIAST").Total
            Dias = mCONCEPTOS("DAUS").Total




            Dim DiasPeriodo As Integer
            Dim DiasPeriodoNOM As Integer

            DiasPeriodo = mCOL("DAUS").Total
            DiasPeriodoNOM = mCOL("DINCAP").Total

            ' The worker's risk rate comes from the first employer registry row matching the
            ' worker key. With no row, the risk quota is 0.
            rOWs = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            Dim RIESGO_TRABAJO As Double

            If rOWs.Length > 0 Then
                rOW = rOWs(0)
                RIESGO_TRABAJO = rOW("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO = 0
            End If

            Dim TotCFP As Double 'Cuota fija patronal

            ' The fixed quota uses the minimum wage, not the worker's wage. For example, minimum
            ' 100, 15 days and CFP 20 give 100 * 15 * 0.20 = 300.
            TotCFP = SalarioMinimo * (DVIG + DVAC + DPend) * (CFP / 100)

            Dim TotCPP As Double 'Cuota excedente por encima de 3 SMG

            ' Only the part of the wage above three minimum wages is charged. For example, wage
            ' 500, minimum 100, 15 days and CPP 1.1 give (500 - 300) * 15 * 0.011 = 33. At or
            ' below the threshold the quota is 0.
            If mTRABAJADOR.SueldoIntegrado > SimaxTresSMG Then
                TotCPP = (mTRABAJADOR.SueldoIntegrado - SimaxTresSMG) * (DVIG + DVAC + DPend) * (CPP / 100)
            Else
                TotCPP = 0
            End If

            Dim TotPDP As Double 'Prestaciones en dinero, pensiones 
            TotPDP = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * (PDP / 100)

            Dim TotCRPP As Double 'Cuota por retiro, vejes, cesantía y guarderías
            TotCRPP = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * (CRPP / 100)


            Dim TotCESGUAR As Double 'Seguro de riesgo
            TotCESGUAR = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * (RIESGO_TRABAJO / 100)


            Dim TotCVIP As Double 'Cuota infonavit patronal
            ' At or above the 25-times threshold, the base becomes SalarioMinimo * IVST instead of
            ' the wage. For example, minimum 100, IVST 25 and wage 3000 give a base of 2500.
            If mTRABAJADOR.SueldoIntegrado >= SimaxCincoSMG Then
                TotCVIP = SalarioMinimo * IVST * (DVIG + DVAC + DPend) * (IVP / 100)
            Else
                TotCVIP = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * (IVP / 100)
            End If

            Dim TotGuard As Double 'Guardaría imss
            TotGuard = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * (GuarDeria / 100)

            Dim TotCVP As Double
            Dim TotRetCAR As Double
            ' The same capped base applies to the CVP quota once the wage reaches the 25-times
            ' threshold.
            If mTRABAJADOR.SueldoIntegrado >= SimaxCincoSMG Then
                TotCVP = SalarioMinimo * IVST * (DVIG + DVAC + DPend) * (CVP / 100)
                TotRetCAR = SalarioMinimo * IVST * (DVIG + DVAC + DPend) * (ApINF / 100)
            Else
                TotCVP = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * (CVP / 100)
                TotRetCAR = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * (ApINF / 100)
            End If


            ' All writes happen here at the end, so an exception earlier leaves PROIV, PROCV and
            ' PIMSP as they were. PIMSP adds eight quotas, including the two also stored in PROIV
            ' and PROCV.
            mCOL("PROIV").Total = TotCVIP
            mCOL("PROCV").Total = TotCVP
            mCOL("PIMSP").Total = TotCFP + TotCPP + TotPDP + TotCRPP + TotCESGUAR + TotCVIP + TotGuard + TotCVP


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_ProvisionImss : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets PINFP either from a captured value or as 5% of the integrated wage times the period
    ''' days. For example, wage 400 and 15 days give 400 * 15 * 0.05 = 300.
    ''' </summary>
    Function c_PINFP_ProvisionInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_CONCEPTO
            mCon = mCONCEPTOS("PINFP")

            'calcular la provision de infonavit.

            Dim DVIG, DVAC, DPend, DINCAP, DiasM, DiasT, Dias As Integer
            DVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            DVAC = mCONCEPTOS("DVAC").Total
            DPend = mCONCEPTOS("DPEND").Total
            DINCAP = mCONCEPTOS("DINCAP").Total
            DiasM = mCONCEPTOS("DIASM").Total
            DiasT = mCONCEPTOS("DIAST").Total
            Dias = mCONCEPTOS("DAUS").Total


            ' Cap1 wins over Cap2, and Cap2 over Cap3. A zero counts as not entered, so a captured
            ' concept with all three at zero gets Total 0 rather than the formula.
            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                Else
                    If mCon.Cap2 <> 0 Then
                        mCon.Total = mCon.Cap2
                    Else
                        If mCon.Cap3 <> 0 Then
                            mCon.Total = mCon.Cap3
                        Else
                            mCon.Total = 0
                        End If
                    End If
                End If
            Else
                mCon.Total = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * 0.05
            End If


        Catch ex As Exception
            MessageBox.Show("c_PINFP_ProvisionInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets PROAG either from a captured value or as the share of yearly bonus days earned in the
    ''' period, paid at the daily wage. The number of bonus days depends on worker type and
    ''' seniority.
    ''' </summary>
    Function c_PROAG_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_CONCEPTO
            mCon = mCONCEPTOS("PROAG")


            Dim DVIG, DVAC, DPend, DINCAP, DiasM, DiasT, Dias As Integer
            DVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            DVAC = mCONCEPTOS("DVAC").Total
            DPend = mCONCEPTOS("DPEND").Total
            DINCAP = mCONCEPTOS("DINCAP").Total
            DiasM = mCONCEPTOS("DIASM").Total
            DiasT = mCONCEPTOS("DIAST").Total
            Dias = mCONCEPTOS("DAUS").Total


            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                Else
                    If mCon.Cap2 <> 0 Then
                        mCon.Total = mCon.Cap2
                    Else
                        If mCon.Cap3 <> 0 Then
                            mCon.Total = mCon.Cap3
                        Else
                            mCon.Total = 0
                        End If
                    End If
                End If
            Else
                Dim antiguedad As Integer

                ' Seniority counts completed years plus 1. A hire late in one year with a period
                ' ending early in the next gives 1.
                antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim diasCorrespondientes As Integer
                Dim rows() As System.Data.DataRow
                Dim mTotal As Double

                ' The match is on the trimmed worker type and the seniority value. Only the first
                ' matching row is used.
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & antiguedad & "'")

                ' When no row matches, mTotal keeps its default 0, and that 0 is what gets stored.
                If rows.Length > 0 Then
                    diasCorrespondientes = rows(0)("dias_aguinaldo")

                    ' Here / is floating division. For example, 15 bonus days, 15 period days and
                    ' wage 200 give 15 / 365 * 15 * 200 ≈ 123.29.
                    mTotal = diasCorrespondientes / 365 * (DVIG + DVAC + DPend) * mTRABAJADOR.SueldoDiario
                End If

                mCon.Total = mTotal
            End If

        Catch ex As Exception
            MessageBox.Show("c_PROAG_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same computation as c_PROAG_ProvisionAguinaldo, including the captured-value
    ''' precedence, but stores the result in AGUI instead of PROAG.
    ''' </summary>
    Function c_AGUI_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_CONCEPTO
            mCon = mCONCEPTOS("AGUI")


            Dim DVIG, DVAC, DPend, DINCAP, DiasM, DiasT, Dias As Integer
            DVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            DVAC = mCONCEPTOS("DVAC").Total
            DPend = mCONCEPTOS("DPEND").Total
            DINCAP = mCONCEPTOS("DINCAP").Total
            DiasM = mCONCEPTOS("DIASM").Total
            DiasT = mCONCEPTOS("DIAST").Total
            Dias = mCONCEPTOS("DAUS").Total


            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                Else
                    If mCon.Cap2 <> 0 Then
                        mCon.Total = mCon.Cap2
                    Else
                        If mCon.Cap3 <> 0 Then
                            mCon.Total = mCon.Cap3
                        Else
                            mCon.Total = 0
                        End If
                    End If
                End If
            Else
                Dim antiguedad As Integer

                antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim diasCorrespondientes As Integer
                Dim rows() As System.Data.DataRow
                Dim mTotal As Double

                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & antiguedad & "'")

                ' When no integration row matches, AGUI is set to 0.
                If rows.Length > 0 Then
                    diasCorrespondientes = rows(0)("dias_aguinaldo")

                    mTotal = diasCorrespondientes / 365 * (DVIG + DVAC + DPend) * mTRABAJADOR.SueldoDiario
                End If

                mCon.Total = mTotal
            End If

        Catch ex As Exception
            MessageBox.Show("c_AGUI_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PVAC either from a captured value or as the share of yearly vacation days earned in the
    ''' period, paid at the daily wage. For example, 12 vacation days, 15 period days and wage 200
    ''' give 12 * 15 * 200 / 365 ≈ 98.63.
    ''' </summary>
    Function c_PVAC_ProvisionVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_CONCEPTO
            mCon = mCONCEPTOS("PVAC")


            Dim DVIG, DVAC, DPend, DINCAP, DiasM, DiasT, Dias As Integer
            DVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            DVAC = mCONCEPTOS("DVAC").Total
            DPend = mCONCEPTOS("DPEND").Total
            DINCAP = mCONCEPTOS("DINCAP").Total
            DiasM = mCONCEPTOS("DIASM").Total
            DiasT = mCONCEPTOS("DIAST").Total
            Dias = mCONCEPTOS("DAUS").Total


            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                Else
                    If mCon.Cap2 <> 0 Then
                        mCon.Total = mCon.Cap2
                    Else
                        If mCon.Cap3 <> 0 Then
                            mCon.Total = mCon.Cap3
                        Else
                            mCon.Total = 0
                        End If
                    End If
                End If
            Else
                Dim antiguedad As Integer

                antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim diasCorrespondientes As Integer
                Dim rows() As System.Data.DataRow
                Dim mTotal As Double

                ' The lookup is the same as for the bonus, but it reads the dias_vacaciones
                ' column.
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & antiguedad & "'")

                If rows.Length > 0 Then
                    diasCorrespondientes = rows(0)("dias_vacaciones")

                    mTotal = diasCorrespondientes / 365 * (DVIG + DVAC + DPend) * mTRABAJADOR.SueldoDiario
                End If

                mCon.Total = mTotal
            End If

        Catch ex As Exception
            MessageBox.Show("c_PVAC_ProvisionVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets PROPV either from a captured value or as the vacation provision scaled by the row's
    ''' porcentaje_prima. For example, 12 days, 15 period days, wage 200 and 25% give ≈ 98.63 * 0.25
    ''' ≈ 24.66.
    ''' </summary>
    Function c_PROPV_ProvisionPrimaVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_CONCEPTO
            mCon = mCONCEPTOS("PROPV")


            Dim DVIG, DVAC, DPend, DINCAP, DiasM, DiasT, Dias As Integer
            DVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            DVAC = mCONCEPTOS("DVAC").Total
            DPend = mCONCEPTOS("DPEND").Total
            DINCAP = mCONCEPTOS("DINCAP").Total
            DiasM = mCONCEPTOS("DIASM").Total
            DiasT = mCONCEPTOS("DIAST").Total
            Dias = mCONCEPTOS("DAUS").Total


            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                Else
                    If mCon.Cap2 <> 0 Then
                        mCon.Total = mCon.Cap2
                    Else
                        If mCon.Cap3 <> 0 Then
                            mCon.Total = mCon.Cap3
                        Else
                            mCon.Total = 0
                        End If
                    End If
                End If
            Else
                Dim antiguedad As Integer

                antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim diasCorrespondientes As Integer
                Dim porcentajePrima As Double
                Dim rows() As System.Data.DataRow
                Dim mTotal As Double

                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "'" & " AND antiguedad = '" & antiguedad & "'")

                ' The days and the percentage both come from the same row. With no match, PROPV
                ' becomes 0.
                If rows.Length > 0 Then
                    diasCorrespondientes = rows(0)("dias_vacaciones")
                    porcentajePrima = rows(0)("porcentaje_prima")
                    'FORMULA
                    mTotal = diasCorrespondientes / 365 * (DVIG + DVAC + DPend) * mTRABAJADOR.SueldoDiario * (porcentajePrima / 100)
                End If

                mCon.Total = mTotal
            End If


        Catch ex As Exception
            MessageBox.Show("c_PROPV_ProvisionPrimaVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SAR either from a captured value or as 2% of the integrated wage times the period days.
    ''' For example, wage 400 and 15 days give 400 * 15 * 0.02 = 120.
    ''' </summary>
    Function c_SAR_ProvisionSAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_CONCEPTO
            mCon = mCONCEPTOS("SAR")

            'calcular la Provision de SAR Valor 1.

            Dim DVIG, DVAC, DPend, DINCAP, DiasM, DiasT, Dias As Integer
            DVIG = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            DVAC = mCONCEPTOS("DVAC").Total
            DPend = mCONCEPTOS("DPEND").Total
            DINCAP = mCONCEPTOS("DINCAP").Total
            DiasM = mCONCEPTOS("DIASM").Total
            DiasT = mCONCEPTOS("DIAST").Total
            Dias = mCONCEPTOS("DAUS").Total


            Dim DiasPeriodo As Integer

            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                Else
                    If mCon.Cap2 <> 0 Then
                        mCon.Total = mCon.Cap2
                    Else
                        If mCon.Cap3 <> 0 Then
                            mCon.Total = mCon.Cap3
                        Else
                            mCon.Total = 0
                        End If
                    End If
                End If
            Else
                mCon.Total = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPend) * 0.02
            End If

        Catch ex As Exception
            MessageBox.Show("c_SAR_ProvisionSAR : " & ex.Message)
        End Try

    End Function

#End Region

#Region " PARA TOTALES GENERALESY DE GRUPO "

    ''' <summary>
    ''' Recomputes PERC as the sum of every concept of type P flagged Totaliza. It recomputes NOGR
    ''' as the sum of type P concepts whose class is AJUSTE. Each concept's own Total must already
    ''' be computed for the period.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_CONCEPTO

            'Calcular Todas las Percepciones.
            mCONCEPTOS("PERC").Total = 0
            ' Both totals are zeroed before the loop, so calling this again recomputes them
            ' instead of adding to old sums.
            mCONCEPTOS("NOGR").Total = 0
            Dim mC As CLS_CONCEPTO


            For Each mC In mCONCEPTOS
                ' The two tests are independent. A type P concept that is flagged Totaliza and has
                ' class AJUSTE adds to both PERC and NOGR.
                If mC.TipoConcepto.Trim = "P" And mC.Totaliza Then
                    mCon = mCONCEPTOS("PERC")
                    mCon.Total = mCon.Total + mC.Total
                End If

                If mC.TipoConcepto.Trim = "P" And mC.ClaseCon.Trim = "AJUSTE" Then
                    mCon = mCONCEPTOS("NOGR")
                    mCon.Total = mCon.Total + mC.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Recomputes DEDU as the sum of every concept of type D flagged Totaliza. It is zeroed first,
    ''' so repeated calls don't accumulate.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCon As CLS_CONCEPTO

            'Calcular Todas las Deducciones.
            mCONCEPTOS("DEDU").Total = 0
            Dim mC As CLS_CONCEPTO
            For Each mC In mCONCEPTOS
                If mC.TipoConcepto.Trim = "D" And mC.Totaliza Then
                    mCon = mCONCEPTOS("DEDU")
                    mCon.Total = mCon.Total + mC.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CHEQUES "
    ''' <summary>
    ''' Sets the net-pay concept. A captured CHEQ takes its first nonzero Cap value. Otherwise, for
    ''' card or check payment, the net PERC minus DEDU goes to CHEQ, or for some profit-sharing
    ''' cases to TOTA. PERC and DEDU must be computed first.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            If mCOL("CHEQ").Capturado Then

                If mCONCEPTOS("CHEQ").Cap1 <> 0 Then
                    mCOL("CHEQ").Total = mCONCEPTOS("CHEQ").Cap1
                Else

                    If mCONCEPTOS("CHEQ").Cap2 <> 0 Then
                        mCOL("CHEQ").Total = mCONCEPTOS("CHEQ").Cap2
                    Else
                        If mCONCEPTOS("CHEQ").Cap3 <> 0 Then
                            mCOL("CHEQ").Total = mCONCEPTOS("CHEQ").Cap3
                        Else
                            ' This branch is reached only when all three Cap values are zero, so
                            ' CHEQ becomes 0.
                            If mCONCEPTOS("CHEQ").Cap1 = 0 Then
                                mCOL("CHEQ").Total = mCONCEPTOS("CHEQ").Cap1
                            End If
                        End If
                    End If
                End If
            Else


                'si la clave no existe es nomina electronica
                ' Nomina electronica
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                    ' The payment type is trimmed and upper-cased before comparing, so any letter
                    ' case matches. Other payment types leave CHEQ unchanged.
                    If mPERIODO.IsPtu Then
                        Dim oComando As SqlClient.SqlCommand
                        Dim oDataTable As New DataTable
                        Dim oDataAdapter As System.Data.SqlClient.SqlDataAdapter
                        Dim mSQL As String
                        ' The worker key is passed as a parameter instead of being joined into the
                        ' SQL text. The query returns rows only where cve343 is 'NO' for that key.
                        mSQL = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @clave) and (T.cve343 = 'NO')"
                        'Conectamos con la base           
                        Using oConexion As New System.Data.SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)
                        ' A fresh connection is opened for each worker in a profit-sharing period.
                        ' The Using block closes it, even when Fill throws.
                        oConexion.Open()
                        oComando = New SqlClient.SqlCommand
                        oComando.Connection = oConexion
                        ' The timeout is 180 seconds, and an expired query surfaces through the
                        ' catch below as a message.
                        oComando.CommandTimeout = 180
                        oComando.CommandType = CommandType.Text
                        oComando.CommandText = mSQL
                        oComando.Parameters.AddWithValue("@clave", mTRABAJADOR.Clave.Trim)
                        oDataAdapter = New SqlClient.SqlDataAdapter(oComando)
                        'obtenemos los datos
                        oDataAdapter.Fill(oDataTable)

                        ' Exactly one matching row sends the net amount to TOTA and leaves CHEQ
                        ' unchanged. Zero rows, or more than one, send it to CHEQ.
                        If oDataTable.Rows.Count = 1 Then
                            mCOL("TOTA").Total = mCOL("PERC").Total - mCOL("DEDU").Total
                        Else

                            mCOL("CHEQ").Total = mCOL("PERC").Total - mCOL("DEDU").Total
                        End If
                        oComando.Dispose()
                        oDataTable.Dispose()
                        oDataAdapter.Dispose()
                        End Using


                    Else

                        mCOL("CHEQ").Total = mCOL("PERC").Total - mCOL("DEDU").Total

                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' For card or check payment, CHEQ1 is PERC minus the concepts 51, 59, 65 and REDO; DEDU is not
    ''' subtracted. For example, PERC 10000 with 500, 200, 0 and 300 gives 9000. Other payment types
    ''' leave CHEQ1 unchanged.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)



        Try
            Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCOL("CHEQ1").Total = mCOL("PERC").Total - (mCOL("51").Total + mCOL("59").Total + mCOL("65").Total + mCOL("REDO").Total)
            End If

        Catch ex As Exception
            ' A failure here, such as a missing concept key, is only shown, and CHEQ1 keeps its
            ' previous Total.
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
