' Computes payroll concept totals for one worker and one period, with each method reading and
' writing entries of the shared concept collection keyed by short codes. The day-count methods
' fill totals that the provision methods later read. The IMSS, INFONAVIT and SAR provisions
' subtract DAUS and DINCAP, and the bonus and vacation provisions prorate over DNOM and DPEND, so
' the day concepts must be computed first. Both c_SEPD_SeptimoDia and c_DAUS_DiasAusentismos write
' DAUS, so whichever runs later decides its value. Every method catches its own exceptions, shows
' a message box and returns Nothing, so results travel through the collection.
Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets the DVIG total. A captured value wins; otherwise it is the worker's worked days minus
    ''' DVAC, DIASC and DPXP days, floored at zero. Example: DiasTrabajados 15 with DVAC 3 and the
    ''' other two at 0 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim iDiasTrabajados As Double = 0
        Dim iDiasFaltas As Double = 0

        Try
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS

            ' A captured concept copies Cap1 as is, so neither the quincena reset nor the zero
            ' floor below applies to it.
            If xCONCEPTOS("DVIG").Capturado Then
                xCONCEPTOS("DVIG").Total = xCONCEPTOS("DVIG").Cap1
            Else
                iDiasTrabajados = xCONCEPTOS("DVAC").Total + xCONCEPTOS("DIASC").Total + xCONCEPTOS("DPXP").Total
                ' The absence sum does not reduce DVIG; it is only compared against worked days in
                ' the quincena check below.
                iDiasFaltas = xCONCEPTOS("DIASF").Total + xCONCEPTOS("DIASO").Total + xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + xCONCEPTOS("DIASS").Total

                xCONCEPTOS("DVIG").Total = xTRABAJADOR.DiasTrabajados - iDiasTrabajados



                ' With PagoVigencia "NO" and a category starting with "Q", absences larger than
                ' worked days reset DVIG to the full worked days. Example: 16 absence days against
                ' 15 worked gives DVIG 15 instead of the subtracted figure.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(xPERIODO.Categoria, 1, 1) = "Q" And iDiasFaltas > xTRABAJADOR.DiasTrabajados Then
                        xCONCEPTOS("DVIG").Total = xTRABAJADOR.DiasTrabajados
                    End If
                End If

                ' A negative result is clamped to 0. Example: 15 worked minus 17 excluded days
                ' gives -2, which is stored as 0.
                If xCONCEPTOS("DVIG").Total < 0 Then xCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Seventh-day values are sixths of day counts: Cap1 is DNOM/6 and Total is DVIG/6, so DVIG 12
    ''' gives a Total of 2. The method also overwrites DAUS, which the provisions later subtract
    ''' from period days.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xTRABAJADOR As CLS_TRABAJADORc
        Dim xPERIODO As CLS_PERIODO
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim result_ As Object
        Dim iDiasIncapacidad As Integer = 0

        Try
            xTRABAJADOR = mTRABAJADOR
            xPERIODO = mPERIODO
            xCONCEPTOS = mCONCEPTOS


            If gPARAMS02.PagoVigencia = "NO" Then
                result_ = xCONCEPTOS("DNOM").Total / 6
            Else
                result_ = xCONCEPTOS("DVIG").Total / 6
            End If

            xCONCEPTOS("SEPD").Cap1 = xCONCEPTOS("DNOM").Total / 6
            xCONCEPTOS("SEPD").Total = xCONCEPTOS("DVIG").Total / 6

            ' In a seven-day period, both seventh-day values are zeroed, replacing the sixths
            ' computed just above.
            If xPERIODO.Dias = 7 Then
                xCONCEPTOS("SEPD").Cap1 = 0
                xCONCEPTOS("SEPD").Total = 0
            End If


            ' With PagoVigencia "NO", DAUS is the sum of eight absence and incapacity concepts;
            ' otherwise it is fixed at 7. Example: with the fixed 7, a 15-day period leaves 8 days
            ' in the INFONAVIT and SAR provisions.
            If gPARAMS02.PagoVigencia = "NO" Then
                xCONCEPTOS("DAUS").Total = xCONCEPTOS("DIASF").Total + xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total + xCONCEPTOS("DIASO").Total + xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + xCONCEPTOS("DIASS").Total
            Else
                xCONCEPTOS("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' A nonzero Cap1 or the captured flag makes Cap1 the DAUS total; a zero Cap1 without capture
    ''' falls back to the worker's DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If xCONCEPTOS("DAUS").Cap1 <> 0 Or xCONCEPTOS("DAUS").Capturado Then
                xCONCEPTOS("DAUS").Total = xCONCEPTOS("DAUS").Cap1
            Else
                xCONCEPTOS("DAUS").Total = xTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date lies within the period, with both
    ''' bounds inclusive, and stores the count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim dtablaAusentismos As DataTable
            Dim drAusentismos() As DataRow
            Dim cAusentismos As String
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mconcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOc As CLS_PERIODO = mPERIODO

            Dim iPermisoEspecial As Integer
            dtablaAusentismos = mTRABAJADORc.GetAusentismos()
            If Not dtablaAusentismos Is Nothing Then
                ' Dates go inside # delimiters in MM/dd/yyyy form, which is how DataTable.Select
                ' filter expressions read date literals.
                cAusentismos = "(fecha_ausentismo>=#" & Format(mPERIODOc.FechaInicial, "MM/dd/yyyy") & "#)" _
                & " AND (fecha_ausentismo<=#" & Format(mPERIODOc.FechaFinal, "MM/dd/yyyy") & "#)" _
                & " AND (tipo_ausentismo IN ('PE'))"
                drAusentismos = dtablaAusentismos.Select(cAusentismos)
                ' Each matching row counts as one day, so two rows with the same date count as
                ' two.
                iPermisoEspecial = CInt(drAusentismos.Length)
            End If

            ' When GetAusentismos returns Nothing, iPermisoEspecial keeps its default 0, so DPE
            ' becomes 0.
            mconcepto("DPE").Total = iPermisoEspecial
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' DDESC is copied straight from the worker, with no captured override, unlike DAUS and
            ' DINCAP.
            xCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)

        End Try

        Return Nothing

    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Same rule as DAUS: a nonzero Cap1 or the captured flag wins; otherwise the worker's
            ' DiasIncapacidad is used.
            If xCONCEPTOS("DINCAP").Cap1 <> 0 Or xCONCEPTOS("DINCAP").Capturado Then
                xCONCEPTOS("DINCAP").Total = xCONCEPTOS("DINCAP").Cap1
            Else
                xCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Employer IMSS provision. Each component is a daily base times a day count times a rate/100.
    ''' The components are summed into PIMSP, and the InfoNav and CV parts are also stored in PROIV
    ''' and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim UMA As Double
            Dim UMA_3 As Double
            Dim UMA_25 As Double

            ' The base is the daily UMA when PIMSP.AplicaUma is "SI", else the minimum wage; the
            ' 3x and 25x thresholds derive from it.
            UMA = CDbl(IIf(xCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            UMA_25 = UMA * 25
            UMA_3 = UMA * 3


            Dim DiasMes31 As Integer = DateTime.DaysInMonth(DateAndTime.Year(xPERIODO.FechaInicial), DateAndTime.Month(xPERIODO.FechaInicial))
            Dim DiasMes31_ As Integer = 0


            Dim vCF_iFORMULARIO As DataRow
            Dim drFORMULARIO() As DataRow
            Dim sSQL As String
            Dim cf_ As Double = 0
            Dim cp_ As Double = 0
            Dim pdp_ As Double = 0
            Dim crpp_ As Double = 0
            Dim ivp_ As Double = 0
            Dim guard_ As Double = 0
            Dim ivst_ As Double = 0

            Dim RetiroPct As Double = 0
            Dim CVP As Double = 0
            Dim APINF As Double = 0

            Dim cf_Cuota As Double
            Dim cp_cuota As Double
            Dim pdp_cuota As Double
            Dim crpp_Cuota As Double
            Dim ivp_Cuota As Double
            Dim guard_Cuota As Double
            Dim prima_riesgos As Double
            Dim prima_riesgos_Cuota As Double
            Dim InfoNavCuota As Double
            Dim ProCV As Double
            Dim ProCAINF As Double

            ' Takes the newest rate row dated on or before now. When no row matches, every rate
            ' stays 0 and the matching components come out 0.
            sSQL = "FECHA<='" & DateAndTime.Now & "'"
            drFORMULARIO = dbPORCIMSS.Select(sSQL, "FECHA DESC")

            If drFORMULARIO.Length > 0 Then

                vCF_iFORMULARIO = drFORMULARIO(0)

                cf_ = vCF_iFORMULARIO.Item("cfp") 'Cuota Fija Patronal 
                cp_ = vCF_iFORMULARIO.Item("cpp") 'Cuota Por Patronal
                pdp_ = vCF_iFORMULARIO.Item("pdp") 'Prestaciones en Dinero Patronal
                crpp_ = vCF_iFORMULARIO.Item("crpp") ' Cuota retiro y cesantia Patronal
                ivp_ = vCF_iFORMULARIO.Item("ivp")  'Invalidez y vida Patronal 
                guard_ = vCF_iFORMULARIO.Item("guard") '  Guarderia
                ivst_ = vCF_iFORMULARIO.Item("ivst") '  Invalidez y vida trabajador 
                ' Only retiro, cvp and APINF default to 0 on DBNull; the seven columns above are
                ' assigned directly from the row.
                RetiroPct = CDbl(IIf(Not IsDBNull(vCF_iFORMULARIO.Item("retiro")), vCF_iFORMULARIO.Item("retiro"), 0))
                CVP = CDbl(IIf(Not IsDBNull(vCF_iFORMULARIO.Item("cvp")), vCF_iFORMULARIO.Item("cvp"), 0))
                APINF = CDbl(IIf(Not IsDBNull(vCF_iFORMULARIO.Item("APINF")), vCF_iFORMULARIO.Item("APINF"), 0))

            End If


            ' Absence days exclude incapacity days, so components that subtract both do not deduct
            ' incapacity twice. Example: DAUS 3 with DINCAP 1 gives 2 here.
            Dim lcDiasSEMNOM As Integer = xCONCEPTOS("DAUS").Total - xCONCEPTOS("DINCAP").Total
            Dim lcDiasINC As Integer = xCONCEPTOS("DINCAP").Total



            ' The risk premium rate comes from the first employer-registration row for the
            ' worker's key, with quotes doubled for the filter; it is 0 when no row matches.
            sSQL = "CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'"

            drFORMULARIO = gdtREgPATRONALES.Select(sSQL)

            If drFORMULARIO.Length > 0 Then

                vCF_iFORMULARIO = drFORMULARIO(0)

                prima_riesgos = vCF_iFORMULARIO.Item("RIESGO_TRABAJO")

            Else

                prima_riesgos = 0

            End If


            ' Fixed fee on the UMA base over period days less incapacity days. Example: UMA 100,
            ' 15 days, 1 incapacity day and rate 20 give 100 x 14 x 0.20 = 280.
            cf_Cuota = UMA * (xPERIODO.Dias + DiasMes31_ - lcDiasINC) * (cf_ / 100)
            ' The surplus fee applies only to the part of the integrated salary above 3 UMA.
            ' Example: salary 400 with UMA 100 charges (400 - 300) x days x rate/100; a salary of
            ' 300 or less gives 0.
            If mTRABAJADOR.SueldoIntegrado > UMA_3 Then
                cp_cuota = (mTRABAJADOR.SueldoIntegrado - UMA_3) * (xPERIODO.Dias + DiasMes31_ - lcDiasINC) * (cp_ / 100)
            Else
                cp_cuota = 0
            End If

            pdp_cuota = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + DiasMes31_ - lcDiasINC) * (pdp_ / 100)
            crpp_Cuota = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + DiasMes31_ - lcDiasINC) * (crpp_ / 100)
            ' The risk, InfoNav, nursery and CV components subtract both incapacity and absence
            ' days, while the fixed, surplus, cash-benefit and retirement fees subtract only
            ' incapacity days.
            prima_riesgos_Cuota = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + DiasMes31_ - (lcDiasINC + lcDiasSEMNOM)) * (prima_riesgos / 100)
            ' At or above 25 UMA, the base switches from salary to UMA times the value read from
            ' the ivst column.
            If mTRABAJADOR.SueldoIntegrado >= UMA_25 Then
                InfoNavCuota = UMA * ivst_ * (xPERIODO.Dias - (lcDiasINC + lcDiasSEMNOM)) * (ivp_ / 100)
            Else
                InfoNavCuota = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + DiasMes31_ - (lcDiasINC + lcDiasSEMNOM)) * (ivp_ / 100)
            End If
            guard_Cuota = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + DiasMes31_ - (lcDiasINC + lcDiasSEMNOM)) * (guard_ / 100)

            If mTRABAJADOR.SueldoIntegrado >= UMA_25 Then
                ProCV = (UMA * ivst_) * (xPERIODO.Dias + DiasMes31_ - (lcDiasINC + lcDiasSEMNOM)) * (CVP / 100)
                ' ProCAINF counts DNOM plus DPEND days, not period days minus absences.
                ProCAINF = (UMA * ivst_) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + DiasMes31_) * (APINF / 100)
            Else
                ProCV = (mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + DiasMes31_ - (lcDiasINC + lcDiasSEMNOM)) * (CVP / 100))
                ProCAINF = mTRABAJADOR.SueldoIntegrado * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + DiasMes31_) * (APINF / 100)
            End If


            xCONCEPTOS("PROIV").Total = InfoNavCuota
            xCONCEPTOS("PROCV").Total = ProCV


            ' PIMSP includes InfoNavCuota and ProCV, so those amounts appear both here and in
            ' PROIV and PROCV.
            xCONCEPTOS("PIMSP").Total = cf_Cuota + cp_cuota + pdp_cuota + crpp_Cuota + prima_riesgos_Cuota + InfoNavCuota + guard_Cuota + ProCV

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' INFONAVIT provision: 5% of integrated salary over period days plus the optional extra day
    ''' minus DAUS. Example: 500 x (15 + 1 - 0) x 0.05 = 400.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xPERIODO As CLS_PERIODO = mPERIODO

            Dim DiasMes31 As Integer = DateTime.DaysInMonth(DateAndTime.Year(xPERIODO.FechaInicial), DateAndTime.Month(xPERIODO.FechaInicial))
            Dim DiasMes31_ As Integer = 0
            ' The extra day applies only when all five hold: the start month has 31 days, the
            ' category starts with "Q", IsMesFin is set, the worker type starts with "C" and
            ' PagoConfianza is on. VB And evaluates every operand.
            If DiasMes31 = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasMes31_ = 1
            End If

            ' CInt rounds a fractional DAUS to the nearest integer, with .5 going to the even
            ' number, before it is subtracted.
            Dim LcDiasSEMNOM As Integer = CInt(xCONCEPTOS("DAUS").Total)

            xCONCEPTOS("PINFP").Total = xTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + DiasMes31_ - LcDiasSEMNOM) * (5 / 100)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Bonus provision: aguinaldo days from the integration table for the worker type and
    ''' seniority, prorated over 365 and applied to DNOM plus DPEND days at the daily wage. Example:
    ''' 15 days, 15 paid days and a wage of 365 give 15/365 x 15 x 365 = 225.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtTipoIntegracion() As DataRow
            Dim Antiguedad As Integer
            Dim Dias_Aguinaldo As Integer
            Dim PROV_AGUINALDO As Double

            ' Completed years of service at the period end, plus one. Someone hired in December,
            ' with a period ending the next January, gets seniority 1.
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            ' Seniority is compared as a quoted value against the antiguedad column. With no
            ' matching row the provision stays 0, and 0 is still written to the concept.
            dtTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
            If dtTipoIntegracion.Length > 0 Then

                Dias_Aguinaldo = CInt(dtTipoIntegracion(0).Item("dias_aguinaldo"))

                PROV_AGUINALDO = (Dias_Aguinaldo / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario

            End If

            xCONCEPTOS("PROAG").Total = PROV_AGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Same proration as PROAG, but the optional 31st-day term is added to the DNOM plus DPEND
    ''' days; the result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim dtTipoIntegracion() As DataRow
            Dim Antiguedad As Integer
            Dim Dias_Aguinaldo As Integer
            Dim PROV_AGUINALDO As Double

            Dim DiasMes31 As Integer = DateTime.DaysInMonth(DateAndTime.Year(xPERIODO.FechaInicial), DateAndTime.Month(xPERIODO.FechaInicial))
            Dim DiasMes31_ As Integer = 0
            If DiasMes31 = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasMes31_ = 1
            End If

            ' Seniority is computed the same way as in c_PROAG_PROVISION_AGUINALDO_, so both
            ' methods read the same table row.
            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            dtTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
            If dtTipoIntegracion.Length > 0 Then

                Dias_Aguinaldo = CInt(dtTipoIntegracion(0).Item("dias_aguinaldo"))

                PROV_AGUINALDO = (Dias_Aguinaldo / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + DiasMes31_) * mTRABAJADOR.SueldoDiario

            End If

            xCONCEPTOS("AGUI").Total = PROV_AGUINALDO




        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Vacation provision: vacation days from the integration table over 365, times DNOM plus DPEND
    ''' plus the optional extra day, times the daily wage. With no matching row, PVAC becomes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO

            Dim dtTipoIntegracion() As DataRow
            Dim Antiguedad As Integer
            Dim Dias_Vacaciones As Integer
            Dim PROV_VACACIONES As Double

            Dim DiasMes31 As Integer = DateTime.DaysInMonth(DateAndTime.Year(xPERIODO.FechaInicial), DateAndTime.Month(xPERIODO.FechaInicial))
            Dim DiasMes31_ As Integer = 0
            If DiasMes31 = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasMes31_ = 1
            End If

            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            dtTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
            If dtTipoIntegracion.Length > 0 Then

                Dias_Vacaciones = CInt(dtTipoIntegracion(0).Item("dias_vacaciones"))

                PROV_VACACIONES = (Dias_Vacaciones / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + DiasMes31_) * mTRABAJADOR.SueldoDiario

            End If

            xCONCEPTOS("PVAC").Total = PROV_VACACIONES


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Vacation premium provision: vacation days over 365, times DNOM plus DPEND days, times the
    ''' daily wage, times the premium percent. Example: 12 days, 15 paid days, wage 365 and 25% give
    ''' 45.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dtTipoIntegracion() As DataRow
            Dim Antiguedad As Integer
            Dim Dias_Vacaciones As Integer
            Dim PROV_VACACIONES As Double

            Dim Porcentaje_Prima_Vacaciones As Double

            Antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            dtTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
            If dtTipoIntegracion.Length > 0 Then


                Dias_Vacaciones = CInt(dtTipoIntegracion(0).Item("dias_vacaciones"))
                Porcentaje_Prima_Vacaciones = CDbl(dtTipoIntegracion(0).Item("porcentaje_prima"))


                PROV_VACACIONES = (Dias_Vacaciones / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (Porcentaje_Prima_Vacaciones / 100)

            End If

            xCONCEPTOS("PROPV").Total = PROV_VACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' SAR provision: 2% of integrated salary over period days plus the optional extra day minus
    ''' DAUS. Example: 500 x (15 - 2) x 0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            Dim PROV_IMSS As Double

            Dim DiasMes31 As Integer = DateTime.DaysInMonth(DateAndTime.Year(xPERIODO.FechaInicial), DateAndTime.Month(xPERIODO.FechaInicial))
            Dim DiasMes31_ As Integer = 0
            If DiasMes31 = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasMes31_ = 1
            End If
            Dim LcDias As Integer = CInt(xCONCEPTOS("DAUS").Total)
            PROV_IMSS = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + DiasMes31_ - LcDias) * (2 / 100)

            xCONCEPTOS("SAR").Total = PROV_IMSS


        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type "SAB" at company "003", branch
    ''' "043". In every other case AYDE keeps whatever total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PROCF As Double

            If xTRABAJADOR.Activo Then
                If xTRABAJADOR.TipoTrabajador.Trim = "SAB" Then

                    If xTRABAJADOR.ClaveCompania.Trim = "003" And xTRABAJADOR.ClaveSucursal.Trim = "043" Then

                        xCONCEPTOS("AYDE").Total = 210.0

                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)

        End Try

        Return Nothing


    End Function

    ''' <summary>
    ''' PERC and NOGR are reset first so that repeated runs do not accumulate on earlier totals.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each xCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' PERC sums type-P concepts flagged Totaliza, and NOGR sums type-P concepts of
                ' class AJUSTE. A concept meeting both conditions counts toward both totals.
                If xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += xCONCEPTO.Total
                End If
                If xCONCEPTO.TipoConcepto.Trim = "P" And xCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += xCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
        Return Nothing
    End Function

End Class
