' Computes one worker's payroll concepts for one period. These are the day counts (worked,
' vacation, absence, rest and disability), the exempt and taxed split of concept 49, employer
' provisions for IMSS, INFONAVIT, retirement savings, year-end bonus and vacation, and the
' perception and deduction totals. Every function reads and writes Total, Exento and Gravado on
' the shared concept collection, so later functions depend on values earlier ones left there. DVAC
' must be set before DVIG, and the day concepts before the provisions that read them. Every
' function catches its own exceptions, shows the message in a message box and returns Nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_IMSS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Caps the exempt part of concept 49 at the value from GetSalarioMinimo_ times the paid days
    ''' DVIG + DVAC + DPEND. For example, a value of 100.50 over 15 days gives 1507.5, truncated to
    ''' 1507. With a concept 49 total of 2000, Exento becomes 1507 and Gravado 493. With a total of
    ''' 1200, everything is exempt and Gravado is 0.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim sumTotal As Integer
                        Dim _01UMA As Double
                        Dim mTotalPrevisionSocial As Double
                        Dim Totaliza As Double


                        ' The sum is stored in an Integer, so a fractional day total is rounded
                        ' before the cap is computed.
                        sumTotal = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                        _01UMA = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        mTotalPrevisionSocial = _01UMA * sumTotal
                        ' Going through Decimal and truncating drops the fraction toward zero, so
                        ' the cap is always a whole amount.
                        mTotalPrevisionSocial = Math.Truncate(CDec(mTotalPrevisionSocial))

                        ' Adds each listed concept's total to whatever concept 49 already holds,
                        ' without resetting it first. The sum being capped therefore includes any
                        ' earlier value of 49.
                        For Each nn As Object In gPARAMS02.ConceptosPrevisionSocial
                            .Item("49").Total += .Item(nn).Total()
                        Next

                        ' Picks the smaller of the accumulated total and the cap. IIf evaluates
                        ' both operands, which is harmless here because both are plain reads.
                        Totaliza = IIf(.Item("49").Total <= mTotalPrevisionSocial, .Item("49").Total, mTotalPrevisionSocial)


                        .Item("EX49").Total = Totaliza

                        ' EXEN and PGR1 are running totals shared with other concepts, so this
                        ' adds the exempt amount and the taxed remainder instead of overwriting
                        ' them.
                        .Item("EXEN").Total += .Item("EX49").Total
                        'pendiente Gravado
                        .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total

                        ' The concept's own Exento and Gravado repeat the same split, so Exento +
                        ' Gravado always equals Total.
                        .Item("49").Exento = Totaliza
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets vacation days. A captured concept uses Cap1 only when it is nonzero; otherwise it uses
    ''' the worker's DiasVacaciones only when positive. In the remaining cases Total keeps its prior
    ''' value. DVIG subtracts this total, so this must run first.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim I As Integer = 0
        Dim mDiasVacaciones As Integer
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                        Else

                            mDiasVacaciones = mTRABAJADOR.DiasVacaciones
                            If mDiasVacaciones > 0 Then
                                .Item("DVAC").Total = mDiasVacaciones
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Sets worked days. A nonzero Cap1 wins outright. Otherwise the days are a base minus the
    ''' vacation days already in DVAC: the worker's DiasTrabajados normally, or a fixed 15 when
    ''' concept 50 was captured.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim I As Integer = 0
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("DVIG").Cap1
                        Else
                            If .Item("50").Capturado Then
                                ' Example: with concept 50 captured and DVAC of 4, DVIG becomes 11
                                ' regardless of the worker's DiasTrabajados.
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                ' Example: DiasTrabajados 15 and DVAC 3 give DVIG 12.
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Totals absence days as the sum of three helper counts plus the number of recorded absence
    ''' rows of type 'O' for the worker. IMSS, INFONAVIT and SAR provisions later subtract this
    ''' total from the period days.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim DiasFaltas As Double
        Dim DiasFaltas_WE As Double
        Dim DiasFaltas_Extras As Double
        Dim Reingreso As DataRow
        Dim DiasAusentismo As Double
        Dim TotalFIXED As Integer = 0
        Dim Criterio As String

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' Looks up the worker's latest movement of type "R" on or before the
                        ' period end. The date window passed to the three helpers depends on it.
                        Reingreso = mTRABAJADOR.GetUltimoMovimiento(mPERIODO.FechaFinal, "R")

                        If Not Reingreso Is Nothing Then
                            ' A movement dated inside the period's own start and end dates makes
                            ' the helpers count over those dates. Otherwise they count over the
                            ' cutoff dates FechaCorteInicial to FechaCorteFinal.
                            If Reingreso("fecha_movimiento") <= mPERIODO.FechaFinal And Reingreso("fecha_movimiento") >= mPERIODO.FechaInicial Then
                                DiasFaltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaInicial, mPERIODO.FechaFinal)
                                DiasFaltas_WE = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaInicial, mPERIODO.FechaFinal)
                                DiasFaltas_Extras = fnGetFaltasPremioPuntualidadAsistencia_LORVEZA(mTRABAJADOR.Clave, mPERIODO.FechaInicial, mPERIODO.FechaFinal)
                            Else
                                DiasFaltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                                DiasFaltas_WE = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                                DiasFaltas_Extras = fnGetFaltasPremioPuntualidadAsistencia_LORVEZA(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                            End If

                        Else
                            ' With no such movement at all, the cutoff window is used as well.
                            DiasFaltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                            DiasFaltas_WE = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                            DiasFaltas_Extras = fnGetFaltasPremioPuntualidadAsistencia_LORVEZA(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                        End If
                        ' This filter always uses the cutoff window, whatever movement was found.
                        ' Dates are written as dd/MM/yyyy text and the worker key is trimmed.
                        Criterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                        Dim View() As DataRow = gdtFALTAS.Select(Criterio)
                        ' Each matching row counts as one absence day.
                        TotalFIXED = View.Length


                        If DiasFaltas >= 1 Then
                            DiasAusentismo = DiasFaltas * 0.1666
                            ' Example: helper counts of 2, 1 and 0 plus one matching row give DAUS
                            ' 4.
                            mCONCEPTOS.Item("DAUS").Total = DiasFaltas_WE + DiasFaltas + TotalFIXED + DiasFaltas_Extras
                        Else
                            mCONCEPTOS.Item("DAUS").Total = DiasFaltas_WE + DiasFaltas + TotalFIXED + DiasFaltas_Extras
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC unchanged.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS


                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' When Cap1 is nonzero or the concept was captured, DINC takes Cap1 and the same amount is
    ''' taken off DVIG. Otherwise DINC is the worker's DiasIncapacidad and DVIG is left alone.
    ''' Example: DVIG 15 and Cap1 2 give DINC 2 and DVIG 13.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS
                If .Item("DINC").Cap1 <> 0 Or .Item("DINC").Capturado Then
                    .Item("DINC").Total = .Item("DINC").Cap1
                    .Item("DVIG").Total -= .Item("DINC").Cap1
                Else
                    .Item("DINC").Total = mTRABAJADOR.DiasIncapacidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the employer IMSS provision from the rate row in effect at the period start and the
    ''' worker's integrated salary. Fixed quota, excess, cash benefits and cesantia count period
    ''' days minus disability days. Work risk, invalidity, nursery and PROCV count period days minus
    ''' both disability and absence days. The eight parts are stored summed in PIMSP, and two of
    ''' them also in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mPorcCuotaFija As Double
        Dim mPorcCuotaPat As Double
        Dim mPorcPrestaDinPat As Double
        Dim mPorcCesantia As Double
        Dim mPorcInVida As Double
        Dim mPorcGuarderia As Double
        Dim mPorcCuotadinPat As Double
        Dim mINBA As Double
        Dim mInBatas As Double
        Dim mExcedente3UMAp As Double
        Dim mPrestadinPat As Double
        Dim mInvaVida As Double
        Dim mGuarderia As Double
        Dim mCuotaFija As Double
        Dim mExcede3VSM As Double
        Dim mPrestadinProv As Double
        Dim mCesantiaProv As Double
        Dim mPorcRiesgTrabajo As Double
        Dim mRiesgoTrabajo As Double
        Dim SalarioMinimo As Double
        Dim SMDF As Double
        Dim SMDF25 As Double
        Dim SMDF3 As Double
        Dim dr As DataRow()
        Dim mFaltas As Integer
        Dim mIncapacidades As Integer
        Dim mRiesg As Double
        Dim mrow_tr As DataRow

        Try
            With mPERIODO
                With mCONCEPTOS

                    ' The minimum-wage figure sets two thresholds: 3 times it for the excess quota
                    ' and 25 times it for the capped bases below.
                    SMDF = gPARAMS02.SalarioMinimoDf
                    SMDF25 = SMDF * 25
                    SMDF3 = SMDF * 3
                    ' Takes the newest rate row dated no later than the period start. With no
                    ' row every rate stays 0, but the work-risk part still uses the worker's
                    ' own percentage.
                    dr = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If dr.Length > 0 Then
                        With dr(0)
                            ' Rates are held as whole percentages and divided by 100 where they
                            ' are applied.
                            mPorcCuotaFija = .Item("cfp")
                            mPorcCuotaPat = .Item("cpp")
                            mPorcPrestaDinPat = .Item("pdp")
                            mPorcCesantia = .Item("crpp")
                            mPorcInVida = .Item("ivp")
                            mPorcGuarderia = .Item("guard")
                            SalarioMinimo = .Item("ivst")
                            ' These three columns may be null in the rate row, and a null becomes
                            ' 0 so the products below stay defined.
                            mExcedente3UMAp = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                            mPorcCuotadinPat = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                            mPorcRiesgTrabajo = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)

                        End With
                    End If

                    ' Stored in Integers, so fractional DAUS or DINC totals are rounded before
                    ' they reduce the day counts.
                    mFaltas = .Item("DAUS").Total
                    mIncapacidades = .Item("DINC").Total

                    ' The work-risk percentage comes from the worker's first employer-registry
                    ' row. With no row it is 0, which makes mRiesgoTrabajo 0.
                    dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    If dr.Length > 0 Then
                        mrow_tr = dr(0)
                        mRiesg = mrow_tr("RIESGO_TRABAJO")
                    Else
                        mRiesg = 0
                    End If
                    ' Example: SMDF 100, a 15-day period, 1 disability day and a 20.4 rate give
                    ' 100 × 14 × 0.204 = 285.6.
                    mCuotaFija = SMDF * (mPERIODO.Dias - mIncapacidades) * (mPorcCuotaFija / 100)

                    ' Only the part of the integrated salary above 3 × SMDF is charged. Example:
                    ' salary 400 with SMDF 100 charges 100 per day, and a salary of 300 or less
                    ' charges nothing.
                    If mTRABAJADOR.SueldoIntegrado > SMDF3 Then
                        mExcede3VSM = (mTRABAJADOR.SueldoIntegrado - SMDF3) * (mPERIODO.Dias - mIncapacidades) * (mPorcCuotaPat / 100)
                    Else
                        mExcede3VSM = 0
                    End If

                    mPrestadinProv = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mIncapacidades) * (mPorcPrestaDinPat / 100)
                    mCesantiaProv = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mIncapacidades) * (mPorcCesantia / 100)
                    mRiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mIncapacidades + mFaltas)) * (mRiesg / 100)

                    ' At or above 25 × SMDF, the base changes from the integrated salary to SMDF
                    ' times the ivst column of the rate row.
                    If mTRABAJADOR.SueldoIntegrado >= SMDF25 Then

                        mInvaVida = SMDF * SalarioMinimo * (mPERIODO.Dias - (mIncapacidades + mFaltas)) * (mPorcInVida / 100)
                    Else

                        mInvaVida = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mIncapacidades + mFaltas)) * (mPorcInVida / 100)

                    End If

                    mGuarderia = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mIncapacidades + mFaltas)) * (mPorcGuarderia / 100)

                    ' PROCV uses the same 25 × SMDF switch as the invalidity part, with the cvp
                    ' rate.
                    If mTRABAJADOR.SueldoIntegrado >= SMDF25 Then
                        mPrestadinPat = SMDF * SalarioMinimo * (mPERIODO.Dias - (mIncapacidades + mFaltas)) * (mPorcCuotadinPat / 100)


                        mInBatas = SMDF * SalarioMinimo * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mPorcRiesgTrabajo / 100)
                    Else

                        mPrestadinPat = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mIncapacidades + mFaltas)) * (mPorcCuotadinPat / 100)

                        mInBatas = mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * (mPorcRiesgTrabajo / 100)


                    End If

                    ' PROIV and PROCV are also stored separately so they can be read without
                    ' decomposing PIMSP.
                    .Item("PROIV").Total = mInvaVida
                    .Item("PROCV").Total = mPrestadinPat

                    ' PIMSP is the sum of the eight parts computed above.
                    .Item("PIMSP").Total = mCuotaFija +
                                        mExcede3VSM +
                                        mPrestadinProv +
                                        mCesantiaProv +
                                        mRiesgoTrabajo +
                                        mInvaVida +
                                        mGuarderia +
                                        mPrestadinPat
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' INFONAVIT provision at a fixed 5 percent of the integrated salary over period days minus
    ''' absence days. Example: salary 300, 15 days and 1 absence give 300 × 14 × 0.05 = 210.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mFaltas As Integer
                    mFaltas = .Item("DAUS").Total
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mFaltas)) * (5 / 100)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Year-end bonus provision. The worker type and seniority year select a row of the integration
    ''' table, and its bonus days over 365 are applied to the paid days DVIG + DVAC + DPEND at the
    ''' daily salary. Example: 15 bonus days, 15 paid days and a 200 daily salary give 15/365 × 15 ×
    ''' 200 ≈ 123.29. With no matching row the provision is 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mAntiguedadReal As Integer
        Dim rs As DataRow()
        Dim mDiasAguinaldo As Integer
        Dim mTotalAguinaldo As Double
        Try
            With mCONCEPTOS
                ' Completed years plus one. Hiring in December with a period ending the
                ' following January gives 0 + 1 = 1.
                mAntiguedadReal = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Seniority is compared as quoted text and the worker type is trimmed, so both
                ' must match the table's stored values exactly.
                rs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedadReal & "'")
                If rs.Length > 0 Then
                    mDiasAguinaldo = rs(0).Item("dias_aguinaldo")
                    mTotalAguinaldo = (mDiasAguinaldo / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    .Item("PROAG").Total = mTotalAguinaldo
                Else
                    .Item("PROAG").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same lookup and formula as the PROAG provision, with the result written to AGUI instead.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mAntiguedadReal As Integer
        Dim rs As DataRow()
        Dim mDiasAguinaldo As Integer
        Dim mTotalAguinaldo As Double
        Try
            With mCONCEPTOS
                mAntiguedadReal = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                rs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedadReal & "'")
                If rs.Length > 0 Then
                    mDiasAguinaldo = rs(0).Item("dias_aguinaldo")
                    mTotalAguinaldo = (mDiasAguinaldo / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    .Item("AGUI").Total = mTotalAguinaldo
                Else
                    .Item("AGUI").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Vacation provision using the row's vacation days in place of bonus days. Example: 12
    ''' vacation days, 15 paid days and a 200 daily salary give 12/365 × 15 × 200 ≈ 98.63. With no
    ''' row it is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mAntiguedadReal As Integer
        Dim rs As DataRow()
        Dim mDiasVacaciones As Integer
        Dim mTotalVacaciones As Double
        Try
            With mCONCEPTOS
                mAntiguedadReal = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                rs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedadReal & "'")
                If rs.Length > 0 Then
                    mDiasVacaciones = rs(0).Item("dias_vacaciones")
                    mTotalVacaciones = (mDiasVacaciones / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    .Item("PVAC").Total = mTotalVacaciones
                Else
                    .Item("PVAC").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Vacation premium provision: the vacation provision multiplied by the row's premium
    ''' percentage. Example: 98.63 at 25 percent gives about 24.66. With no matching row it is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mAntiguedadReal As Integer
        Dim rs As DataRow()
        Dim mDiasVacaciones As Integer
        Dim mTotalPrimasVacacionales As Double
        Dim mPorcentajeVacaciones As Double
        Try
            With mCONCEPTOS
                mAntiguedadReal = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                rs = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedadReal & "'")
                If rs.Length > 0 Then
                    mDiasVacaciones = rs(0).Item("dias_vacaciones")
                    mPorcentajeVacaciones = rs(0).Item("porcentaje_prima")
                    mTotalPrimasVacacionales = (mDiasVacaciones / 365) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) _
                                               * mTRABAJADOR.SueldoDiario * (mPorcentajeVacaciones / 100)
                    .Item("PROPV").Total = mTotalPrimasVacacionales
                Else
                    .Item("PROPV").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Retirement savings provision at a fixed 2 percent of the integrated salary over period days
    ''' minus absence days. Example: salary 300, 15 days and 1 absence give 300 × 14 × 0.02 = 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mFaltas As Integer
        Dim TotalDias As Integer
        Dim mTotalSar As Double
        Dim rs As DataRow()
        Dim mMontoSar As Double

        Try
            With mCONCEPTOS
                ' Stored in an Integer, so a fractional absence total is rounded before it is
                ' subtracted.
                mFaltas = .Item("DAUS").Total
                mMontoSar = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (mFaltas)) * 0.02
                .Item("SAR").Total = mMontoSar
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Total perceptions. PERC is reset to 0, then either takes its captured Cap1 or sums the Total
    ''' of each concept of type "P" flagged Totaliza. It must run after every perception it adds up.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            mCONCEPTOS.Item("PERC").Total = 0
            If mCONCEPTOS.Item("PERC").Capturado Then
                mCONCEPTOS.Item("PERC").Total = mCONCEPTOS.Item("PERC").Cap1
            Else
                For Each c As CLS_CONCEPTO In mCONCEPTOS
                    ' The type is trimmed before the comparison, so padded codes still match.
                    If c.TipoConcepto.Trim() = "P" And c.Totaliza = True Then
                        mCONCEPTOS.Item("PERC").Total += c.Total
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Total deductions, built the same way as PERC over concepts of type "D" flagged Totaliza. It
    ''' must run after every deduction it adds up.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            ' Resetting first keeps a repeated run from adding onto the previous total.
            mCONCEPTOS.Item("DEDU").Total = 0
            If mCONCEPTOS.Item("DEDU").Capturado Then
                mCONCEPTOS.Item("DEDU").Total = mCONCEPTOS.Item("DEDU").Cap1
            Else
                For Each c As CLS_CONCEPTO In mCONCEPTOS
                    If c.TipoConcepto.Trim() = "D" And c.Totaliza = True Then
                        mCONCEPTOS.Item("DEDU").Total += c.Total
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

End Class
