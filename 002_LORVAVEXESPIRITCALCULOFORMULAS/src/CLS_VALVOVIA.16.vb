' Calculates payroll provisions and totals for one worker by reading and writing the Total of
' entries in a concept collection keyed by concept codes. Each function receives the worker, the
' period and the collection. It reads day counts that earlier calculations stored under keys such
' as DNOM, DPEND, DAUS or DINCAPR, and takes rates from global DataTables in MOD_TABLAS and from
' gPARAMS02. Functions whose names carry an R suffix repeat their counterpart using the R-suffixed
' keys. Results travel only through the collection, and no function sets a return value, so the
' totals functions must run after the concepts they sum have been filled.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.ORM.Procesos
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the employer IMSS provision from the rate row effective at the period start. The
    ''' components are a fixed fee on the minimum wage, an excess portion, cash and in-kind
    ''' benefits, work risk, invalidity and life, childcare, and CV. It writes PROIVR, PROCVR and
    ''' their combined sum PIMSPR.
    ''' </summary>
    Function c_PIMSP_R_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIODOx As CLS_PERIODO
            Dim mConceptosx As CLS_COLLECTION_CONCEPTOS

            mPERIODOx = mPERIODO
            mConceptosx = mCONCEPTOS

            Dim mSalarioDF, mTopeCvLocalidad, mTopeGuard As Double
            mSalarioDF = gPARAMS02.SalarioMinimoDf
            ' The minimum wage multiplied by 25 is the threshold that switches the invalidity/life
            ' and CV bases. The minimum wage multiplied by 3 is the floor above which the excess
            ' portion applies.
            mTopeCvLocalidad = mSalarioDF * 25
            mTopeGuard = mSalarioDF * 3

            Dim mCrPatronalPrima, mExcedente, mProvisionIMSS, mCrPatronalPrestDinero, mCrPatronalPrestEspecieP, mCrPatronalRiesgoT, _
                mCrPatronalInvVidaP, mCrPatronalGuarderia, mCrPatronalIvST, mProIV, mProIVST, mProCV, mCrPatronalCvS, mCrPatronalCvP, mProAPINF As Double
            Dim rows() As DataRow
            Dim row As DataRow
            ' The date is written as MM/dd/yyyy in the invariant culture because DataTable.Select
            ' date literals between # signs are parsed that way. Sorting by FECHA in descending
            ' order makes rows(0) the latest rate row on or before FechaInicial. With no such row
            ' every rate stays 0, so every component and PIMSPR come out 0.
            rows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODOx.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If rows.Length > 0 Then
                row = rows(0)
                mCrPatronalPrima = row("cfp")
                mExcedente = row("cpp")
                mCrPatronalPrestEspecieP = row("crpp")
                mCrPatronalPrestDinero = row("pdp")

                mCrPatronalInvVidaP = row("ivp")
                mCrPatronalGuarderia = row("guard")
                mCrPatronalIvST = row("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. A DBNull in any other rate
                ' column fails its conversion to Double, and the failure lands in the Catch block.
                mCrPatronalCvS = IIf(Not IsDBNull(row("retiro")), row("retiro"), 0)
                mCrPatronalCvP = IIf(Not IsDBNull(row("cvp")), row("cvp"), 0)
                mProAPINF = IIf(Not IsDBNull(row("APINF")), row("APINF"), 0)
            End If

            '   Concepto de faltas.
            Dim mDInc, mDAUP As Integer
            ' DAUSR holds absence days and DINCAPR holds incapacity days; both must already be
            ' filled in the collection. The fixed fee then equals minimum wage × (Dias −
            ' incapacity days) × cfp%.
            mDAUP = mConceptosx("DAUSR").Total
            mDInc = mConceptosx("DINCAPR").Total
            '   Provisión de la cuota fija.
            mProvisionIMSS = mSalarioDF * (mPERIODOx.Dias - mDInc) * (mCrPatronalPrima / 100)

            '   Excedente.
            Dim mProvisionExcedente As Double

            ' Only the part of the integrated salary above three minimum wages is charged.
            ' Example: with a minimum wage of 100, an integrated salary of 450, Dias 15, no
            ' incapacity and cpp 1.1, the result is (450 − 300) × 15 × 0.011 = 24.75.
            If mTRABAJADOR.SueldoIntegrado > mTopeGuard Then
                mProvisionExcedente = (mTRABAJADOR.SueldoIntegrado - mTopeGuard) * (mPERIODOx.Dias - mDInc) * (mExcedente / 100)
            Else
                mProvisionExcedente = 0
            End If

            '   Prestaciones en dinero.
            Dim provisionPrestDinero As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODOx.Dias - mDInc) * (mCrPatronalPrestDinero / 100)
            '   Prestaciones en especie asegurado permanente.
            Dim provisionPrestEspecieP As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODOx.Dias - mDInc) * (mCrPatronalPrestEspecieP / 100)
            ' The work-risk rate comes from the worker's row in the employer-registration table,
            ' matched by Clave. If no row matches, the rate is 0 and so is that component.
            rows = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rows.Length > 0 Then
                row = rows(0)
                mCrPatronalRiesgoT = row("RIESGO_TRABAJO")
            Else
                mCrPatronalRiesgoT = 0
            End If
            ' Work risk, invalidity/life, childcare and CV subtract both incapacity and absence
            ' days. The fixed fee, excess, cash and in-kind components subtract only incapacity
            ' days.
            Dim provisionPrestEspecieC As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODOx.Dias - (mDInc + mDAUP)) * (mCrPatronalRiesgoT / 100)
            '   PROIVR = Provisión de invalidez y vida.
            If mTRABAJADOR.SueldoIntegrado >= mTopeCvLocalidad Then
                ' At or above the 25-minimum-wage threshold, the base becomes the minimum wage
                ' times the ivst column instead of the integrated salary. Example: minimum wage
                ' 100, ivst 25, 15 days, ivp 0.625 gives 100 × 25 × 15 × 0.00625 = 234.375.
                mProIVST = mSalarioDF * mCrPatronalIvST * (mPERIODOx.Dias - (mDInc + mDAUP)) * (mCrPatronalInvVidaP / 100)
            Else
                mProIVST = mTRABAJADOR.SueldoIntegrado * (mPERIODOx.Dias - (mDInc + mDAUP)) * (mCrPatronalInvVidaP / 100)
            End If
            '   Provisión de guarderia.
            Dim mProvisionGuarderia As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODOx.Dias - (mDInc + mDAUP)) * (mCrPatronalGuarderia / 100)
            '   PROCVR = Provisión de C.V.
            Dim mProvisionAPINF As Double
            If mTRABAJADOR.SueldoIntegrado >= mTopeCvLocalidad Then
                ' CV uses the same capped base (minimum wage × ivst) as invalidity/life, paired
                ' with the cvp rate.
                mProCV = mSalarioDF * mCrPatronalIvST * (mPERIODOx.Dias - (mDInc + mDAUP)) * (mCrPatronalCvP / 100)
                mProvisionAPINF = mSalarioDF * mCrPatronalIvST * (mConceptosx("DNOMR").Total + mConceptosx("DPENDR").Total) * (mProAPINF / 100)
            Else
                mProCV = mTRABAJADOR.SueldoIntegrado * (mPERIODOx.Dias - (mDInc + mDAUP)) * (mCrPatronalCvP / 100)
                mProvisionAPINF = mTRABAJADOR.SueldoIntegrado * (mConceptosx("DNOMR").Total + mConceptosx("DPENDR").Total) * (mProAPINF / 100)
            End If

            ' A component turns negative when the deducted days exceed Dias, so each one is
            ' clamped to 0 before summing. IIf returns Object, which is converted back to Double
            ' on assignment.
            mProIVST = IIf(mProIVST <= 0, 0, mProIVST)
            mProCV = IIf(mProCV <= 0, 0, mProCV)
            mProvisionIMSS = IIf(mProvisionIMSS <= 0, 0, mProvisionIMSS)
            mProvisionExcedente = IIf(mProvisionExcedente <= 0, 0, mProvisionExcedente)
            provisionPrestDinero = IIf(provisionPrestDinero <= 0, 0, provisionPrestDinero)
            provisionPrestEspecieP = IIf(provisionPrestEspecieP <= 0, 0, provisionPrestEspecieP)
            provisionPrestEspecieC = IIf(provisionPrestEspecieC <= 0, 0, provisionPrestEspecieC)
            mProvisionGuarderia = IIf(mProvisionGuarderia <= 0, 0, mProvisionGuarderia)

            ' An exception raised before these assignments leaves PROIVR, PROCVR and PIMSPR with
            ' whatever values they held before this call.
            mConceptosx("PROIVR").Total = mProIVST
            mConceptosx("PROCVR").Total = mProCV
            mConceptosx("PIMSPR").Total = mProvisionIMSS + mProvisionExcedente + provisionPrestDinero + _
            provisionPrestEspecieP + provisionPrestEspecieC + mProIVST + mProvisionGuarderia + mProCV
        Catch ex As Exception
            ' The error is shown to the user and then swallowed, so the payroll run continues with
            ' the collection as it stands.
            MessageBox.Show("c_PIMSP_R_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INFONAVIT provision is 5% of the integrated salary for each day of the period not lost to
    ''' DAUS absences. Example: 400 × (15 − 2) × 0.05 = 260.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
                mConceptosx = mCONCEPTOS

                Dim mDAUS As Integer

                mDAUS = mConceptosx("DAUS").Total
                '   Provisión del infonavit 5%.
                mConceptosx("PINFP").Total = .SueldoIntegrado * (mPERIODO.Dias - mDAUS) * 0.05
                ' Clamps a negative result to 0, which arises when DAUS exceeds the period's days.
                mConceptosx("PINFP").Total = IIf(mConceptosx("PINFP").Total <= 0, 0, mConceptosx("PINFP").Total)
            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same 5% calculation as c_PINFP_PROVISION_INFONAVIT_, but it reads DAUSR and writes PINFPR.
    ''' </summary>
    Function c_PINFP_R_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mConceptosx As CLS_COLLECTION_CONCEPTOS

                mConceptosx = mCONCEPTOS
                Dim mDAUS As Integer
                mDAUS = mConceptosx("DAUSR").Total
                '   Provisión del infonavit 5%.
                mConceptosx("PINFPR").Total = .SueldoIntegrado * (mPERIODO.Dias - mDAUS) * 0.05
                mConceptosx("PINFPR").Total = IIf(mConceptosx("PINFPR").Total <= 0, 0, mConceptosx("PINFPR").Total)
            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_R_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Christmas-bonus provision: bonus days for the worker's type and seniority, prorated over
    ''' 365, times the days paid (DNOM + DPEND) and the daily wage. The result is written to PROAG.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim añosAntiguedad As Integer
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Dim diasAguinaldo As Integer
        Dim factorAguinaldo, montoAguinaldo As Double
        Try
            mConceptosx = mCONCEPTOS
            ' DateDiff with DateInterval.Year counts calendar-year boundaries crossed, not
            ' completed anniversaries, and then 1 is added. Hiring in December with a period
            ' ending the next January gives 1 + 1 = 2.
            añosAntiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim Rows() As DataRow
            ' Rows are matched by the trimmed worker type and the seniority value compared as
            ' text. If no row matches, montoAguinaldo stays 0.
            Rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & añosAntiguedad & "'")
            If Rows.Length > 0 Then
                diasAguinaldo = Rows(0)("dias_aguinaldo")
                ' Example: 15 bonus days, 15 days paid and a daily wage of 200 give 15 / 365 × 15
                ' × 200 ≈ 123.29.
                factorAguinaldo = diasAguinaldo / 365
                montoAguinaldo = factorAguinaldo * (mConceptosx("DNOM").Total + mConceptosx("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' PROAG is written even when no table row matched, so a previous value is replaced by
            ' 0.
            mConceptosx("PROAG").Total = montoAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same bonus-day formula as c_PROAG_PROVISION_AGUINALDO_, with the result stored under AGUI
    ''' instead of PROAG.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Try
            mConceptosx = mCONCEPTOS
            Dim añosAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim diasAguinaldo As Integer
            Dim factorAguinaldo As Double
            Dim montoAguinaldo As Double

            Dim Rows() As DataRow
            Rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & añosAntiguedad & "'")
            If Rows.Length > 0 Then
                diasAguinaldo = Rows(0)("dias_aguinaldo")
                factorAguinaldo = diasAguinaldo / 365
                montoAguinaldo = factorAguinaldo * (mConceptosx("DNOM").Total + mConceptosx("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            mConceptosx("AGUI").Total = montoAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R variant of the bonus calculation: it takes days paid from DNOMR and DPENDR and writes
    ''' AGUIR.
    ''' </summary>
    Function c_AGUI_R_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Try
            mConceptosx = mCONCEPTOS
            Dim añosAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim diasAguinaldo As Integer
            Dim factorAguinaldo As Double
            Dim montoAguinaldo As Double

            Dim Rows() As DataRow
            Rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & añosAntiguedad & "'")
            If Rows.Length > 0 Then
                diasAguinaldo = Rows(0)("dias_aguinaldo")
                factorAguinaldo = diasAguinaldo / 365
                montoAguinaldo = factorAguinaldo * (mConceptosx("DNOMR").Total + mConceptosx("DPENDR").Total) * mTRABAJADOR.SueldoDiario
            End If

            mConceptosx("AGUIR").Total = montoAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_R_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision: vacation days from the seniority table, prorated over 365, times the
    ''' days paid and the daily wage. Example: 12 / 365 × 15 × 200 ≈ 98.63 goes to PVAC, or 0 when
    ''' no table row matches.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Try
            mConceptosx = mCONCEPTOS
            Dim añosAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim diasVacaciones As Integer
            Dim factorVacaciones As Double
            Dim montoVaciones As Double


            Dim Rows() As DataRow
            Rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & añosAntiguedad & "'")
            If Rows.Length > 0 Then
                diasVacaciones = Rows(0)("dias_vacaciones")
                factorVacaciones = diasVacaciones / 365
                montoVaciones = factorVacaciones * (mConceptosx("DNOM").Total + mConceptosx("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mConceptosx("PVAC").Total = montoVaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R variant of the vacation provision: it reads DNOMR and DPENDR and writes PVACR.
    ''' </summary>
    Function c_PVAC_R_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Try
            mConceptosx = mCONCEPTOS
            Dim añosAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim diasVacaciones As Integer
            Dim factorVacaciones As Double
            Dim montoVaciones As Double

            Dim Rows() As DataRow
            Rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & añosAntiguedad & "'")
            If Rows.Length > 0 Then
                diasVacaciones = Rows(0)("dias_vacaciones")
                factorVacaciones = diasVacaciones / 365
                montoVaciones = factorVacaciones * (mConceptosx("DNOMR").Total + mConceptosx("DPENDR").Total) * mTRABAJADOR.SueldoDiario
            End If
            mConceptosx("PVACR").Total = montoVaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_R_PROVISION_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation-premium provision: the vacation provision formula multiplied by porcentaje_prima /
    ''' 100 from the same table row. Example: 12 days, 15 days paid, a daily wage of 200 and 25%
    ''' give ≈ 98.63 × 0.25 ≈ 24.66 in PROPV.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Try
            mConceptosx = mCONCEPTOS
            Dim añosAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim diasVacaciones As Integer
            Dim factorVacaciones As Double
            Dim porcentajePrimaVacaciones As Double
            Dim montoPrimaVacaciones As Double
            Dim Rows() As DataRow
            Rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & añosAntiguedad & "'")
            If Rows.Length > 0 Then
                diasVacaciones = Rows(0)("dias_vacaciones")
                porcentajePrimaVacaciones = Rows(0)("porcentaje_prima")
                factorVacaciones = diasVacaciones / 365
                montoPrimaVacaciones = factorVacaciones * (mConceptosx("DNOM").Total + mConceptosx("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentajePrimaVacaciones / 100)
            End If
            mConceptosx("PROPV").Total = montoPrimaVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' R variant of the vacation premium: it reads DNOMR and DPENDR and writes PROPVR.
    ''' </summary>
    Function c_PROPV_R_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Try
            mConceptosx = mCONCEPTOS
            Dim añosAntiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim diasVacaciones As Integer
            Dim factorVacaciones As Double
            Dim porcentajePrimaVacaciones As Double
            Dim montoPrimaVacaciones As Double
            Dim Rows() As DataRow
            Rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & añosAntiguedad & "'")
            If Rows.Length > 0 Then
                diasVacaciones = Rows(0)("dias_vacaciones")
                porcentajePrimaVacaciones = Rows(0)("porcentaje_prima")
                factorVacaciones = diasVacaciones / 365
                montoPrimaVacaciones = factorVacaciones * (mConceptosx("DNOMR").Total + mConceptosx("DPENDR").Total) * mTRABAJADOR.SueldoDiario * (porcentajePrimaVacaciones / 100)
            End If
            mConceptosx("PROPVR").Total = montoPrimaVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_R_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SAR provision is 2% of the integrated salary for the period's days minus DAUS absences,
    ''' clamped at 0. Example: 400 × (15 − 0) × 0.02 = 120.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Dim mDAUS As Integer
        Dim provisionSAR, pocentajecuotaobrera As Double
        Try
            mConceptosx = mCONCEPTOS
            mDAUS = mConceptosx("DAUS").Total
            provisionSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDAUS) * 0.02
            provisionSAR = IIf(provisionSAR <= 0, 0, provisionSAR)
            mConceptosx("SAR").Total = provisionSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same 2% calculation as c_SAR_PROVISION_SAR_, but it reads DAUSR and writes SARR.
    ''' </summary>
    Function c_SAR_R_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
        Dim mDAUS As Integer
        Dim provisionSAR, pocentajecuotaobrera As Double
        Try
            mConceptosx = mCONCEPTOS
            mDAUS = mConceptosx("DAUSR").Total
            provisionSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - mDAUS) * 0.02
            provisionSAR = IIf(provisionSAR <= 0, 0, provisionSAR)
            mConceptosx("SARR").Total = provisionSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_R_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for active SAB workers of company 003 and branch 043. For
    ''' anyone else, AYDE keeps whatever value it already had.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
            mConceptosx = mCONCEPTOS
            Dim pago As Double
            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SAB" Then
                        If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                            mConceptosx("AYDE").Total = 210
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets AYDER to 0 only for active workers of type SABS. For other workers, AYDER is left
    ''' unchanged.
    ''' </summary>
    Function c_AYDE_R_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptosx As CLS_COLLECTION_CONCEPTOS
            mConceptosx = mCONCEPTOS
            Dim pago As Double
            With mTRABAJADOR
                If .Activo Then
                    If .TipoTrabajador.Trim = "SABS" Then
                        mConceptosx("AYDER").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_R_Deportes_ : " & ex.Message)
        End Try
    End Function

#Region " totales "

    ''' <summary>
    ''' PERC becomes the sum of perception (type P) concepts marked Totaliza. NOGR becomes the sum
    ''' of type P concepts of class AJUSTE. Both are reset first so that a repeated run does not add
    ''' on top of an earlier total. A single concept can count toward both sums.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            Dim mConceptoxRow As CLS_CONCEPTO
            For Each mConceptoxRow In mCONCEPTOS
                ' Because And does not short-circuit, TipoConcepto and Totaliza are both evaluated
                ' for every concept. This reads the Total values at the moment of the call, so
                ' every perception must already be computed.
                If mConceptoxRow.TipoConcepto.Trim = "P" And mConceptoxRow.Totaliza Then mCONCEPTOS("PERC").Total += mConceptoxRow.Total
                If mConceptoxRow.TipoConcepto.Trim = "P" And mConceptoxRow.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += mConceptoxRow.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PERCR is reset to 0 and then accumulates the nonzero Totals of type P concepts marked
    ''' Totaliza, using the same pass over the collection as PERC.
    ''' </summary>
    Function c_PERC_R_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERCR").Total = 0
            Dim mConceptoxRow As CLS_CONCEPTO
            For Each mConceptoxRow In mCONCEPTOS
                If mConceptoxRow.TipoConcepto.Trim = "P" And mConceptoxRow.Totaliza And Not mConceptoxRow.Total = 0 Then mCONCEPTOS("PERCR").Total += mConceptoxRow.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_R_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
