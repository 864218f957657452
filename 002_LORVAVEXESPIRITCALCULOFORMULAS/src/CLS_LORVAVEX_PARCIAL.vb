' Payroll formulas that each take a worker, a period and that worker's concept collection, read
' totals, parameters and catalog rows, and write results into named virtual concepts of the same
' collection. Shared state is the global parameter object gPARAMS02 and the DataTables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION. Several methods read what others write. The IMSS,
' INFONAVIT and SAR provisions read DAUS and DINCAP, which c_NO_CALCULADO_INCAPACITADO fills from
' the worker. The net-pay split reads PERC and DEDU, so those must be computed first. Every method
' catches its own exceptions, shows the method name and message in a message box and returns,
' leaving whatever totals were already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports LORVAVEX.ESPIRIT.CONCEPTOS

Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO

    '---------------------------------------------------------------------------------------
    ' Procedure : c_EXEN_DEDUCIBLE_
    ' DateTime  : 27/03/2007 14:55
    '---------------------------------------------------------------------------------------
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        ' Splits the EXEN total by the percentage FactorSubcidio. For example, FactorSubcidio 40
        ' and EXEN 1000 give factorsub 0.4, EXDED 400 and EXNDE 600, so the two parts always add
        ' back to EXEN.
        Try
            With mCONCEPTOS
                ' With a factor of zero, EXDED and EXNDE are not touched at all and keep whatever
                ' totals they held before this call.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim factorsub As Double = (gPARAMS02.FactorSubcidio / 100)
                    Dim exededucible As Double = (.Item("EXEN").Total * factorsub)
                    Dim exenodeducible As Double = .Item("EXEN").Total - exededucible
                    'Asignamos los Valores Correspondientes al concepto virtual
                    .Item("EXDED").Total = exededucible
                    .Item("EXNDE").Total = exenodeducible
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Gravado part of each concept into three buckets by its Reglamento: Art111 into
    ''' PGR1, CCTits into PGR2 and Normal into PGR3. A concept under any other Reglamento counts in
    ''' none of them.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim exist As CLS_CONCEPTO

            'Calculando percepciones gravadas para Isr
            Dim Total1, Total2, Total3 As Double
            ' The totals start at zero and the three virtual concepts are overwritten rather than
            ' added to, so calling this again gives the same result.
            Total1 = 0
            Total2 = 0
            Total3 = 0
            For Each exist In mCONCEPTOS
                Select Case exist.Reglamento
                    Case cReglamento.Art111
                        Total1 = Total1 + exist.Gravado
                    Case cReglamento.CCTits
                        Total2 = Total2 + exist.Gravado
                    Case cReglamento.Normal
                        Total3 = Total3 + exist.Gravado
                End Select
            Next
            'Alimentando los Concepots Virtuales
            With mCONCEPTOS
                .Item("PGR1").Total = Total1
                .Item("PGR2").Total = Total2
                .Item("PGR3").Total = Total3
            End With
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision from eight components, each a daily base times a count of
    ''' days times a percentage rate from the newest applicable dbPORCIMSS row. PIMSP receives their
    ''' sum, while PROIV and PROCV also keep two of them separately.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'DIAS DE INCAPACIAD
            Dim cDnom As Integer
            'DIAS DE AUSENTISMO
            Dim cdAus As Integer
            'DIAS DE GRACIA
            Dim CdGra As Integer
            'CUOTA FIJA PATRONAL
            Dim Cfp As Double
            'CUOTA PATRONAL PRESTACIONES EN ESPECIE
            Dim CppE As Double
            'PATRONAL DORSAL PRESTACIONES EN DINERO
            Dim pdp As Double
            'CUOTA PATRONAL PRESTACIONES EN ESPECIE
            Dim cppI As Double
            'CUOTA PATRONAL PENSIONADOS
            Dim cpp As Double
            'CUOTA PATRONAL RETIRO
            Dim Crpp As Double
            'CUOTA PATRONAL SOBRE INVALIDEZ DE VIDA
            Dim ivp As Double
            'CUOTA PATRONAL SOBRE INVALIDEZ DE VIDA
            Dim ivst As Double
            'PORCENTAJE SOBRE EL RIESGO DE TRABAJO
            Dim spRt As Double
            'Este es el concpto
            Dim prr As Double
            'Este es el Concepto
            Dim IMSS As Double
            'PORCENTAJE GUARDER?
            Dim Guar As Double
            'CUOTA VARIABLE PATRONALES
            Dim CvP As Double
            'INVALIDEZ VIDA PATRONAL
            Dim ivpp As Double
            'ALGO TIONO DE PORCENTAJE DE LAS DAMAS PATRONALES
            Dim APINF As Double
            Dim provInf As Double
            Dim cDat As CLS_CONCEPTO
            'RETIRO PATRONAL
            Dim crp As Double
            Dim Reg As DataRow
            'Rieseos de Trabajo
            Dim RiTrab As Double
            'Salario Minimo Diario
            Dim smd As Double
            Dim SMD25 As Double
            Dim SMD3 As Double
            'Dias de Ausentismo a Criterio del Usuario
            Dim cdas As Integer
            Dim GCI As Integer 'Cual GCI
            With mCONCEPTOS
                ' Salary thresholds derived from the minimum daily wage: with smd 100, SMD3 is 300
                ' and SMD25 is 2500. SMD3 decides whether the excess-over-three part applies, and
                ' SMD25 switches the base of the invalidity and variable quotas.
                smd = gPARAMS02.SalarioMinimoDf
                SMD25 = smd * 25
                SMD3 = smd * 3
                ' Periods whose category starts with S get one extra day (GCI = 1) in every day
                ' count below that is built from mPERIODO.Dias; any other category adds none.
                GCI = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                CdGra = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                cdas = 0
                Dim reg_IMSS As DataRow
                Dim dt As DataTable = dbPORCIMSS
                ' Picks the rate row in force now: rows dated on or before Now, newest first, and
                ' only the first is used. If no row qualifies, every rate stays 0 and so does
                ' every component.
                Dim drs() As DataRow = dt.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If drs.Length > 0 Then
                    reg_IMSS = drs(0)
                    Cfp = reg_IMSS("cfp")
                    cpp = reg_IMSS("cpp")
                    ivpp = reg_IMSS("pdp")
                    Crpp = reg_IMSS("crpp")
                    'Parametro de provision IMSS
                    ivp = reg_IMSS("ivp")
                    'PORCENTAJE DE GUARDER?A
                    Guar = reg_IMSS("guard")
                    ivst = reg_IMSS("ivst")
                    ' The retiro, cvp and APINF columns may be null; a null becomes a rate of 0
                    ' instead of failing on the Double assignment.
                    crp = IIf(Not IsDBNull(reg_IMSS("retiro")), reg_IMSS("retiro"), 0)
                    CppE = IIf(Not IsDBNull(reg_IMSS("cvp")), reg_IMSS("cvp"), 0)
                    'PORCENTAJE FONACOT IMPORTE SOLO PARA VERSIONES MAYORES AL 2010
                    APINF = IIf(Not IsDBNull(reg_IMSS("APINF")), reg_IMSS("APINF"), 0)
                End If
                'INICIO CORRECION 18- 04-2007
                cdAus = .Item("DAUS").Total - .Item("DINCAP").Total
                ' Days are split so that cDnom + cdAus equals DAUS: with DAUS 3 and DINCAP 1,
                ' cDnom is 1 and cdAus is 2. The in-kind, pension, invalidity and retirement parts
                ' subtract only cDnom, while work risk, invalidity-and-life, nursery and variable
                ' quota subtract both.
                cDnom = .Item("DINCAP").Total
                Dim reg_patronal As DataRow
                ' The work-risk rate comes from the first employer-registration row for the
                ' worker's Clave; a worker with no row gets rate 0 and so no work-risk component.
                Dim drs2() As DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If drs2.Length > 0 Then
                    reg_patronal = drs2(0)
                    RiTrab = reg_patronal("RIESGO_TRABAJO")
                Else : RiTrab = 0
                End If
                'INICIO CORRECION 27- 02-2007
                'DEPURACION
                'PRESTACIONES EN ESPECIE
                cppI = (smd * (mPERIODO.Dias + GCI + cdas - cDnom)) * (Cfp / 100)
                'PENSIONADOS
                If mTRABAJADOR.SueldoIntegrado > SMD3 Then
                    ' Only the salary above three minimum wages counts. With SueldoIntegrado 500,
                    ' SMD3 300, 13 days and a rate of 1.1, cpp becomes 200 × 13 × 0.011 = 28.6.
                    cpp = ((mTRABAJADOR.SueldoIntegrado - SMD3) * (mPERIODO.Dias + GCI + cdas - cDnom)) * (cpp / 100)
                Else
                    cpp = 0
                End If
                'INVALIDEZ
                ivpp = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + GCI + cdas - cDnom)) * (ivpp / 100)
                'RETIRO PATRONAL
                crp = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + GCI + cdas - cDnom)) * (Crpp / 100)
                'RIESGO DE TRABAJO
                prr = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + GCI + cdas - (cDnom + cdAus))) * ((RiTrab / 100))
                'INVALIDEZ Y VIDA
                If mTRABAJADOR.SueldoIntegrado >= SMD25 Then
                    IMSS = (smd * ivst * (mPERIODO.Dias + GCI - (cDnom + cdAus))) * (ivp / 100)
                Else
                    IMSS = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + GCI + cdas - (cDnom + cdAus))) * (ivp / 100)
                End If
                'GUARDERIAS
                Guar = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + GCI + cdas - (cDnom + cdAus))) * (Guar / 100)
                'CUOTA VARIABLE IMCV PATRON
                If mTRABAJADOR.SueldoIntegrado >= SMD25 Then
                    CvP = (smd * ivst * (mPERIODO.Dias + GCI + cdas - (cDnom + cdAus))) * (CppE / 100)
                    provInf = (smd * ivst * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total + cdas)) * (APINF / 100)
                Else
                    CvP = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + GCI + cdas - (cDnom + cdAus))) * (CppE / 100)
                    provInf = (mTRABAJADOR.SueldoIntegrado * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total + cdas)) * (APINF / 100)
                End If


                'Alimentando el valor a los conceptos Virtuales NO EXISTENTES
                mCONCEPTOS.Item("PROIV").Total = IMSS
                mCONCEPTOS.Item("PROCV").Total = CvP
                ' PROIV and PROCV get only the invalidity-and-life and variable-quota amounts,
                ' while PIMSP adds all eight components, so those two are counted inside it as
                ' well.
                mCONCEPTOS.Item("PIMSP").Total = cppI + cpp + ivpp + crp + prr + IMSS + Guar + CvP
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision of 5% of the integrated salary times the period's days, plus the S-category day
    ''' and the month-end day, minus DAUS. For example, SueldoIntegrado 400, Dias 15, no extra days
    ''' and DAUS 2 give 400 × 13 × 0.05 = 260.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim CdGra As Integer
                Dim cDnom As Integer
                Dim cdAus As Integer
                Dim GCI As Integer ' Cual GCI
                Dim pgci As Integer

                GCI = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                CdGra = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                pgci = 0
                ' pgci adds one day only when all of these hold: the month has 31 days, the
                ' category starts with Q, the period closes the month, the worker type starts with
                ' C and PagoConfianza is on. The same test recurs in the aguinaldo, vacation and
                ' SAR provisions.
                If CdGra = 31 And Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid$(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    pgci = 1
                End If
                ' Here the whole DAUS total, incapacity days included, is subtracted from the
                ' period's days.
                cDnom = .Item("DAUS").Total
                'INICIO CORRECION 19- 04-2007
                mCONCEPTOS.Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + GCI + pgci - cDnom)) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the yearly aguinaldo days for the worker's type and seniority over the days paid in
    ''' the period: dias / 365 times (DNOM + SEPD + DPEND + pgci) times SueldoDiario.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cDnom As Integer
            Dim GCI As Integer  'Cual GCI
            Dim dias As Integer
            Dim pgci As Integer
            Dim promaguinaldo As Double
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim CdGra As Integer
                        Dim reg As DataRow
                        Dim antig As Integer
                        GCI = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        CdGra = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        pgci = 0

                        If CdGra = 31 And Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid$(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            pgci = 1
                        End If

                        ' Full years served up to the period end. The +1 makes the first year look
                        ' up antiguedad 1.
                        antig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        'PROPORCIONANDO LA PROVISION SOLO PERIODOS DE NOMINA.
                        Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                        ' Only the first matching type-and-seniority row is used; without one,
                        ' promAguinaldo stays 0 and AGUI is set to 0.
                        If drs.Length > 0 Then
                            reg = drs(0)
                            dias = reg("dias_aguinaldo")
                            ' Example: dias 15, DNOM+SEPD+DPEND 15, pgci 1 and SueldoDiario 300
                            ' give 15/365 × 16 × 300 ≈ 197.26. The / operator divides as Double,
                            ' so 15/365 is not truncated to 0.
                            promAguinaldo = (((dias / 365)) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + pgci)) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("AGUI").Total = promAguinaldo
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as the aguinaldo provision, but with dias_vacaciones from the
    ''' type-and-seniority row, and written to PVAC; with no row, PVAC becomes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim cDnom As Integer
                        Dim cdAus As Integer
                        Dim CdGra As Integer
                        Dim reg As DataRow
                        Dim antig As Integer
                        'Dias de vacasiones por Tipo
                        Dim dias As Integer
                        Dim GCI As Integer ' Cual GCI
                        Dim pgci As Integer
                        Dim promVacaciones As Double

                        GCI = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

                        CdGra = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        pgci = 0

                        If CdGra = 31 And Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid$(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            pgci = 1
                        End If

                        antig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        'PROPORCIONANDO LA PROVISION SOLO PERIODOS DE NOMINA.
                        Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                        If drs.Length > 0 Then
                            reg = drs(0)
                            dias = reg("dias_vacaciones")
                            ' With dias_vacaciones 12, 15 paid days, no pgci and SueldoDiario 200,
                            ' this gives 12/365 × 15 × 200 ≈ 98.63.
                            promVacaciones = (((dias / 365)) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + pgci)) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("PVAC").Total = promVacaciones
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision: 2% of the integrated salary times Dias plus pgci minus the DAUS total. Unlike
    ''' the INFONAVIT provision, it adds no GCI day for S categories.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim provSar As Double
                        Dim cDnom As Integer
                        Dim cdAus As Integer
                        Dim CdGra As Integer
                        Dim pgci As Integer ' Calculo de Dias de Gracia
                        CdGra = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        pgci = 0

                        If CdGra = 31 And Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid$(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            pgci = 1
                        End If
                        cDnom = mCONCEPTOS.Item("DAUS").Total

                        provSar = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + pgci - cDnom)) * 0.02
                        mCONCEPTOS.Item("SAR").Total = provSar
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation-premium provision: the vacation proration without pgci, further multiplied by
    ''' porcentaje_prima taken from the same type-and-seniority row.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CALCULO DE PROVISION DE PRIMA DE VACACIONES
            Dim antig As Integer
            Dim DiasV As Integer
            Dim PorcPrima As Double
            Dim ProvPPV As Double
            Dim GCI As Integer ' Cual GCI

            With mCONCEPTOS
                GCI = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                antig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'")
                If drs.Length > 0 Then
                    Dim reg As DataRow = drs(0)
                    DiasV = reg("dias_vacaciones")
                    PorcPrima = reg("porcentaje_prima")
                    'Calculo de la Provision de PPV
                    ProvPPV = (((DiasV / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (PorcPrima / 100))
                End If
                ' Example: DiasV 12, 15 paid days, SueldoDiario 200 and PorcPrima 25 give 12/365 ×
                ' 15 × 200 × 0.25 ≈ 24.66. With no matching row, ProvPPV stays 0 and PROPV is set
                ' to 0.
                .Item("PROPV").Total = ProvPPV
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accumulates three totals over the collection. B2%N is the base of the perceptions listed in
    ''' Conceptos2pSn, 2%SN is that base times _2PorcientoSobreNomina, and BIETU is the sum of every
    ''' concept listed in ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Con As String
            Dim exist As CLS_CONCEPTO
            ' The three accumulators are zeroed first, so a repeated call does not add onto the
            ' previous result.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each exist In mCONCEPTOS
                Con = exist.Clave.Trim & ","
                ' InStr returns a position, not a Boolean. Combined by bitwise And with the three
                ' Boolean tests (True is -1), the result is nonzero only when the key is found and
                ' all three tests hold. The list is wrapped in commas and the key searched as
                ' ",key,", so only a whole key in Conceptos2pSn matches, the last one included.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & Con) And _
                    (exist.TipoConcepto.Trim = "P") And _
                    (exist.Total <> 0) And _
                    exist.Totaliza = True) Then
                    ' The rate is applied as a plain multiplier with no division by 100, unlike
                    ' the IMSS rates, so a parameter of 0.03 on a total of 5000 adds 150.
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (exist.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total = mCONCEPTOS.Item("B2%N").Total + exist.Total
                End If
                ' 28/05/2020 A?ADIMOS LOS CONCEPTOS EXENTOS PARA EL IETU
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & exist.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS.Item("BIETU").Total = mCONCEPTOS.Item("BIETU").Total + exist.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim exist As CLS_CONCEPTO
            ' Both totals are reset before the loop, which keeps the call repeatable.
            mCONCEPTOS.Item("PERC").Total = 0 'Nuevo Concetopo
            mCONCEPTOS.Item("NOGR").Total = 0 'Nuevo Concetopo

            For Each exist In mCONCEPTOS

                ' PERC sums every perception (type P) marked Totaliza.
                If exist.TipoConcepto.Trim = "P" And exist.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total = mCONCEPTOS.Item("PERC").Total + exist.Total
                End If
                ' NOGR sums perceptions of class AJUSTE whether or not they are marked Totaliza,
                ' so an adjustment can count in both PERC and NOGR.
                If exist.TipoConcepto.Trim = "P" And exist.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total = mCONCEPTOS.Item("NOGR").Total + exist.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim exist As CLS_CONCEPTO
            ' DEDU sums every deduction (type D) marked Totaliza and is reset first so it can be
            ' recomputed.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each exist In mCONCEPTOS
                If exist.TipoConcepto.Trim = "D" And exist.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total = mCONCEPTOS.Item("DEDU").Total + exist.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim total As Double
                ' Net pay is read before the three targets are zeroed, so it needs PERC and DEDU
                ' already computed by their own methods.
                total = (.Item("PERC").Total - .Item("DEDU").Total)
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0 'Inicializamos el Concepto
                ' The payment type is compared ignoring case and surrounding spaces. Net pay goes
                ' to at most one of TARJ, CHEQ or TOTA, and any type other than TARJETA, CHEQUE or
                ' EFECTIVO leaves all three at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, which the IMSS,
    ''' INFONAVIT and SAR provisions read later.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' For card or cheque payment both CHEQ and TARJ are zeroed; any other payment type
                ' zeroes only TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                    .Item("TARJ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

End Class
