' Computes one worker's payroll day counts, exemptions and employer provisions for one period.
' Each method reads and writes the Total and Cap1 of named concepts in the shared concept
' collection, using the global parameters in gPARAMS02 and global DataTables. The day counts feed
' each other in a chain: DIASX and DVAC count table rows, DVIG and DNOM subtract those and other
' absence concepts from worked days, and SEPD derives from DNOM and DVIG. Concepts 49, EXEN,
' EXDED, PIMSP, PINFP and AGUI then read those results, so the calling order decides which values
' each method sees. Each method catches any exception and shows it in a message box tagged with
' its name, so a failure leaves the target concept as it was before the failing step.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES.MOD_FUNCIONES
Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO


    Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cFECHAFINAL As Date, cFECHAINICIO As Date
        Dim nDIAS As Integer
        Dim dRows() As DataRow
        Dim mFILTRO_AUSENTISMOS As String
        Dim cg As CLS_TRABAJADORc
        Dim mCREG As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO

        Try
            cg = mTRABAJADOR
            mCREG = mCONCEPTOS
            mPER = mPERIODO
            nDIAS = 0


            ' A captured DIASX is taken as is. Otherwise the count is computed only when
            ' PagoVigencia is "NO", and under any other setting Total keeps its previous value.
            If mCREG("DIASX").Capturado Then

                mCREG("DIASX").Total = mCREG("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then


                    ' "A" counts absences inside the period's cut-off window, and any other value
                    ' uses the calendar start and end of the period.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        cFECHAINICIO = mPER.FechaCorteInicial
                        cFECHAFINAL = mPER.FechaCorteFinal
                    Else
                        cFECHAINICIO = mPER.FechaInicial
                        cFECHAFINAL = mPER.FechaFinal
                    End If

                    ' A last movement that falls inside the window moves the start up to it. For
                    ' example, with a window of day 1 to day 15 and a movement on day 10, only
                    ' absences dated 10 to 15 are counted.
                    If cg.FechaUltimoMov >= cFECHAINICIO And cg.FechaUltimoMov <= cFECHAFINAL Then cFECHAINICIO = cg.FechaUltimoMov

                    ' Selects this worker's rows of absence type X with fha194 inside the
                    ' inclusive window.
                    mFILTRO_AUSENTISMOS = "(cve146='" & cg.Clave.Trim & "') and (fha194>='" & _
                                           Format$(cFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & _
                                           Format$(cFECHAFINAL, "dd/MM/yyyy") & "')" & _
                                           " and (tipo ='X')"

                    dRows = gdtAUSENTISMOSc.Select(mFILTRO_AUSENTISMOS)

                    ' Each matching row counts as one day, so two rows for the same date count
                    ' twice.
                    nDIAS = dRows.Length

                    mCREG("DIASX").Total = nDIAS

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try

    End Function

    '*** Funcion que calcula los Dias de Vacaciones Pagados
    Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mFILTRO_VACACIONES As String
        Dim dRows() As DataRow
        Dim dVACACIONES As Integer
        Dim mFECHAFINAL As Date, mFECHAINICIO As Date
        Dim cg As CLS_TRABAJADORc
        Dim mCREG As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO

        Try
            cg = mTRABAJADOR
            mCREG = mCONCEPTOS
            mPER = mPERIODO
            dVACACIONES = 0

            ' A captured DVAC overrides the table count.
            If mCREG("DVAC").Capturado Then

                mCREG("DVAC").Total = mCREG("DVAC").Cap1

            Else

                ' The window is chosen by TipoCorteVacaciones, which is separate from the absence
                ' setting used for DIASX. This count runs whatever the PagoVigencia value is.
                If gPARAMS02.TipoCorteVacaciones = "A" Then

                    mFECHAINICIO = mPER.FechaCorteInicial
                    mFECHAFINAL = mPER.FechaCorteFinal

                Else

                    mFECHAINICIO = mPER.FechaInicial
                    mFECHAFINAL = mPER.FechaFinal

                End If

                ' Same rule as for DIASX: a last movement inside the window becomes the start of
                ' the count.
                If cg.FechaUltimoMov >= mFECHAINICIO And cg.FechaUltimoMov <= mFECHAFINAL Then mFECHAINICIO = cg.FechaUltimoMov

                ' Counts this worker's vacation rows with CLAVE_AUSENTISMO 'V' and FECHA inside
                ' the inclusive window, one day per row.
                mFILTRO_VACACIONES = "(CLAVE_TRABAJADOR='" & cg.Clave.Trim & "')" & _
                                     " and (FECHA>='" & _
                                     Format$(mFECHAINICIO, "dd/MM/yyyy") & "' and FECHA<='" & _
                                     Format$(mFECHAFINAL, "dd/MM/yyyy") & "')" & " and (CLAVE_AUSENTISMO ='V')"

                dRows = gdtVACACIONES.Select(mFILTRO_VACACIONES)

                dVACACIONES = dRows.Length

                mCREG("DVAC").Total = dVACACIONES

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try

    End Function

    '********* Calcula los Dias Trabajados de la Vigencia  ************
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cTRANSITORIOS As Double = 0
        Dim cAUSENTISMOS As Double = 0
        Dim tg As CLS_TRABAJADORc
        Dim mCREG As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO

        Try
            tg = mTRABAJADOR
            mPER = mPERIODO
            mCREG = mCONCEPTOS

            ' Reads the DVAC, DIASC and DPXP totals, so DVAC must already be computed for this
            ' worker.
            If mCREG("DVIG").Capturado Then

                mCREG("DVIG").Total = mCREG("DVIG").Cap1

            Else

                ' Paid leave days (transitory) and unpaid absence days are summed separately. Only
                ' the paid group is subtracted here.
                cTRANSITORIOS = mCREG("DVAC").Total + mCREG("DIASC").Total + mCREG("DPXP").Total
                cAUSENTISMOS = mCREG("DIASF").Total + mCREG("DIASO").Total + mCREG("DIASP").Total + mCREG("DIASR").Total + mCREG("DIASS").Total

                ' For example, 15 worked days with 2 DVAC and 1 DIASC give 12.
                mCREG("DVIG").Total = tg.DiasTrabajados - (cTRANSITORIOS)

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' In a fortnightly period ("Q" category) with 15 or more absence days, DVIG is
                    ' forced to 15 and the subtraction is replaced.
                    If Mid(mPER.Categoria, 1, 1) = "Q" And cAUSENTISMOS >= 15 Then
                        mCREG("DVIG").Total = 15
                    End If
                End If

                ' The floor keeps DVIG from going negative when the leave days exceed the worked
                ' days.
                If mCREG("DVIG").Total < 0 Then mCREG("DVIG").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + tg.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    '********* Calcula Los Dias de Nomina el periodo  ************
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim nCTRANS As Double = 0
        Dim nAUSENT As Double = 0
        Dim dIMSS As Double = 0
        Dim tg As CLS_TRABAJADORc
        Dim mCREG As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO

        Try
            tg = mTRABAJADOR
            mPER = mPERIODO
            mCREG = mCONCEPTOS


            ' A captured DNOM also overwrites DVIG, so the two stay equal for this worker.
            If mCREG("DNOM").Capturado Then

                mCREG("DNOM").Total = mCREG("DNOM").Cap1
                mCREG("DVIG").Total = mCREG("DNOM").Cap1

            Else

                ' A captured DVIG is reused as the payroll days without any further subtraction.
                If mCREG("DVIG").Capturado Then
                    mCREG("DNOM").Total = mCREG("DVIG").Total
                Else

                    If gPARAMS02.PagoVigencia = "SI" Then

                        ' With PagoVigencia "SI", nCTRANS and nAUSENT are still 0 at this point.
                        ' The result is therefore DiasTrabajados minus DVAC plus the current SEPD
                        ' total.
                        mCREG("DNOM").Total = tg.DiasTrabajados - mCREG("DVAC").Total
                        dIMSS = mCREG("DNOM").Total
                        mCREG("DNOM").Total = dIMSS - (nCTRANS + nAUSENT) + mCREG("SEPD").Total

                    Else

                        ' Adds whatever SEPD.Total holds when this method runs. SEPD itself is
                        ' derived from DNOM, so the calling order decides which SEPD value is
                        ' included.
                        dIMSS = tg.DiasTrabajados + mCREG("SEPD").Total

                        nCTRANS = mCREG("DVAC").Total + mCREG("DIASC").Total

                        nAUSENT = mCREG("DIASF").Total + mCREG("DINCAP").Total + mCREG("DIASM").Total + mCREG("DIAST").Total _
                                 + mCREG("DIASO").Total + mCREG("DIASP").Total + mCREG("DIASR").Total + mCREG("DIASS").Total

                        ' For example, 14 worked days plus 2 SEPD minus 1 DVAC gives 15, and 3
                        ' absence days then bring it to 12.
                        mCREG("DNOM").Total = dIMSS - nCTRANS
                        If mCREG("DNOM").Total < 0 Then mCREG("DNOM").Total = 0

                        ' Copies each absence total into Cap1 so that Cap1 holds the values used
                        ' in this period.
                        mCREG("DIASF").Cap1 = mCREG("DIASF").Total
                        mCREG("DINCAP").Cap1 = mCREG("DINCAP").Total
                        mCREG("DIASM").Cap1 = mCREG("DIASM").Total
                        mCREG("DIAST").Cap1 = mCREG("DIAST").Total
                        mCREG("DIASO").Cap1 = mCREG("DIASO").Total
                        mCREG("DIASP").Cap1 = mCREG("DIASP").Total
                        mCREG("DIASR").Cap1 = mCREG("DIASR").Total
                        mCREG("DIASS").Cap1 = mCREG("DIASS").Total

                        mCREG("DAUS").Cap1 = mCREG("DINCAP").Cap1 + mCREG("DIASM").Cap1 + mCREG("DIAST").Cap1 _
                                           + mCREG("DIASF").Cap1 + mCREG("DIASO").Cap1 + mCREG("DIASP").Cap1 _
                                           + mCREG("DIASR").Cap1 + mCREG("DIASS").Cap1

                        ' DAUS is the sum of the eight absence concepts. PIMSP and PINFP read it
                        ' later to reduce their contribution days.
                        mCREG("DAUS").Total = mCREG("DINCAP").Total + mCREG("DIASM").Total + mCREG("DIAST").Total _
                                            + mCREG("DIASF").Total + mCREG("DIASO").Total + mCREG("DIASP").Total _
                                            + mCREG("DIASR").Total + mCREG("DIASS").Total

                        mCREG("DAUS").Total = mCREG("DIASF").Total + mCREG("DINCAP").Total + mCREG("DIASM").Total + mCREG("DIAST").Total _
                                            + mCREG("DIASO").Total + mCREG("DIASP").Total + mCREG("DIASR").Total + mCREG("DIASS").Total

                        mCREG("DNOM").Total = mCREG("DNOM").Total - mCREG("DAUS").Total

                    End If

                End If

            End If

            ' The final floor also applies to captured values and to the PagoVigencia "SI" branch.
            If mCREG("DNOM").Total < 0 Then mCREG("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" + tg.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    '********* Calcula el Pago del Septimo Dia ************
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim iCont As Integer = 0
        Dim tg As CLS_TRABAJADORc
        Dim nDias As Object
        Dim mCREG As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO

        Try
            tg = mTRABAJADOR
            mPER = mPERIODO
            mCREG = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then

                nDias = mCREG("DNOM").Total / 6

            Else

                nDias = mCREG("DVIG").Total / 6

            End If

            ' Cap1 carries the DNOM-based value and Total the DVIG-based one. For example, DNOM 12
            ' and DVIG 15 give Cap1 2 and Total 2.5.
            mCREG("SEPD").Cap1 = (mCREG("DNOM").Total / 6)
            mCREG("SEPD").Total = (mCREG("DVIG").Total / 6)

            ' Periods of exactly 7 days get no separate seventh-day amount.
            If mPER.Dias = 7 Then
                mCREG("SEPD").Cap1 = 0
                mCREG("SEPD").Total = 0
            End If

            ' Resets DAUS. Under "NO" it repeats the absence sum from DNOM, and otherwise it is
            ' fixed at 7, which PIMSP and PINFP later subtract as absence days.
            If gPARAMS02.PagoVigencia = "NO" Then

                mCREG("DAUS").Total = mCREG("DIASF").Total + mCREG("DINCAP").Total + mCREG("DIASM").Total + mCREG("DIAST").Total _
                                  + mCREG("DIASO").Total + mCREG("DIASP").Total + mCREG("DIASR").Total + mCREG("DIASS").Total

            Else

                mCREG("DAUS").Total = 7

            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + tg.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim nDNOM As Integer
        Dim nSUMM As Double, nSUMM01 As Double
        Dim dFIN As Double
        Dim cCLAVES As String
        Dim tg As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCREG As CLS_COLLECTION_CONCEPTOS
        Dim mCONC As CLS_CONCEPTO

        Try
            tg = mTRABAJADOR
            mPER = mPERIODO
            mCREG = mCONCEPTOS

            ' Assigned to an Integer, so a fractional day sum is rounded to the nearest whole
            ' number before it is multiplied.
            nDNOM = mCREG("DNOM").Total + mCREG("DPEND").Total
            nSUMM01 = GetSalarioMinimo_(tg, mPER)
            ' The cap is minimum wage times days, truncated. For example, a wage of 207.44 over 15
            ' days gives 3111.6, which becomes 3111.
            dFIN = (nSUMM01 * nDNOM)
            dFIN = Decimal.Truncate(dFIN)

            For Each mCONC In mCONCEPTOS

                cCLAVES = "," & mCONC.Clave.Trim & ","

                ' The parameter list has its spaces removed and is wrapped in commas. A list "P01,
                ' P05" becomes ",P01,P05,", which matches ",P05," but not ",P0,". Only perception
                ' (type "P") concepts are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", cCLAVES) And mCONC.TipoConcepto.Trim = "P" Then

                    ' Adds onto whatever 49 already holds, so 49 must start the period at zero. A
                    ' concept matches when its key appears as a whole entry in
                    ' ConceptosPrevisionSocial.
                    mCREG("49").Total += mCONC.Total

                End If

            Next

            ' EX49 takes the 49 total up to the minimum wage times payroll days.
            If mCREG("49").Total > dFIN Then
                mCREG("EX49").Total = dFIN
            Else
                mCREG("EX49").Total = mCREG("49").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try

    End Function

    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim nEXEN As Double
        Dim mCONC As CLS_CONCEPTO

        Try

            nEXEN = 0
            ' Sums Exento over every perception with a non-zero Total, plus concept 49 whatever
            ' its type. This needs 49 and the other perceptions' exempt parts to be set first.
            For Each mCONC In mCONCEPTOS

                If (mCONC.TipoConcepto.Trim = "P" And mCONC.Total <> 0) Or _
                         mCONC.Clave.Trim = "49" Then

                    nEXEN = nEXEN + mCONC.Exento

                End If

            Next

            mCONCEPTOS("EXEN").Total = nEXEN

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try

    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim nSUBS As Double, nSubs1 As Double
        Dim nLIMI As Double
        Dim mCREG As CLS_COLLECTION_CONCEPTOS

        Try

            mCREG = mCONCEPTOS
            ' FactorSubcidio is a percentage. For example, EXEN 1000 with factor 53 gives EXDED
            ' 530 and EXNDE 470. A factor of 0 leaves both concepts unchanged.
            If gPARAMS02.FactorSubcidio <> 0 Then

                nLIMI = gPARAMS02.FactorSubcidio / 100
                nSUBS = mCREG("EXEN").Total * nLIMI
                nSubs1 = mCREG("EXEN").Total - nSUBS

                mCREG("EXDED").Total = nSUBS
                mCREG("EXNDE").Total = nSubs1

            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim nGR01 As Double, nGR02 As Double, nGR03 As Double
        Dim mCREG As CLS_CONCEPTO

        Try

            ' All three taxable-perception concepts are set to 0 on every call.
            nGR01 = 0 : nGR02 = 0 : nGR03 = 0

            mCONCEPTOS("PGR1").Total = nGR01
            mCONCEPTOS("PGR2").Total = nGR02
            mCONCEPTOS("PGR3").Total = nGR03

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try

    End Function

    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mCPER As CLS_PERIODO, mCREG As CLS_COLLECTION_CONCEPTOS
        Dim iFALTISTA As Integer
        Dim mCTRA As CLS_TRABAJADORc
        Dim iDIASPRO As Integer
        Dim iDIASFALTANDOMEDIO As Integer, iDIASMES As Integer
        Dim cPIEP As Double, cPISIC As Double, cPIZAP As Double
        Dim cPIGUA As Double, cPICRP As Double
        Dim cPITAV As Double, dPIRIE As Double, cPIIVM As Double
        Dim cPINOV As Double, cAPORTACION_BECERRIL As Double
        Dim nAPINF As Double
        Dim dsEXCESO As DataRow()
        Dim mSEXCESO As DataRow
        Dim mBANDERA As Integer
        Dim mEST As Double
        Dim cSM As Double
        Dim mASM As Double
        Dim mSEP As Double
        Try
            mCPER = mPERIODO
            mCREG = mCONCEPTOS

            mCTRA = mTRABAJADOR
            cSM = gPARAMS02.SalarioMinimoDf
            ' mASM is the ceiling of 25 minimum wages and mSEP the threshold of 3 minimum wages.
            ' For example, a minimum wage of 100 gives 2500 and 300.
            mASM = cSM * 25
            mSEP = cSM * 3
            ' Adds one contribution day when the period category starts with "S".
            mBANDERA = IIf(Mid(mCPER.Categoria, 1, 1) = "S", 1, 0)
            iDIASMES = Date.DaysInMonth(Year(mCPER.FechaInicial), Month(mCPER.FechaInicial))
            iDIASPRO = 0
            'Recupera porcentajes
            Dim drPorcImss As DataRow() = dbPORCIMSS.Select("FECHA<='" & mCPER.FechaInicial & "'", "FECHA DESC")

            ' Uses the newest rate row in force at the period's start date. With no row, every
            ' rate stays 0 and so does every contribution.
            If drPorcImss.Length > 0 Then
                With drPorcImss(0)
                    cPIEP = .Item("cfp")
                    cPISIC = .Item("cpp")
                    cPIZAP = .Item("pdp")
                    cPICRP = .Item("crpp")
                    cPINOV = .Item("ivp")
                    cPIGUA = .Item("guard")

                    cPIIVM = .Item("ivst")
                    ' Only retiro, cvp and APINF are guarded against DBNull. The other rates are
                    ' read directly from the row.
                    mEST = IIf(Not IsDBNull(.Item("retiro")), .Item("retiro"), 0)
                    cPITAV = IIf(Not IsDBNull(.Item("cvp")), .Item("cvp"), 0)
                    nAPINF = IIf(Not IsDBNull(.Item("APINF")), .Item("APINF"), 0)
                End With
            End If

            ' Incapacity days (DINCAP) are kept apart from the other absences (iFALTISTA) because
            ' some contributions subtract only incapacity. For example, DAUS 3 with DINCAP 1 gives
            ' 1 and 2.
            iFALTISTA = mCREG("DAUS").Total - mCREG("DINCAP").Total
            iDIASFALTANDOMEDIO = mCREG("DINCAP").Total

            ' The work-risk rate comes from this worker's first employer-registration row. With no
            ' row it is 0.
            dsEXCESO = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If dsEXCESO.Length > 0 Then
                mSEXCESO = dsEXCESO(0)
                dPIRIE = mSEXCESO("RIESGO_TRABAJO")
            Else
                dPIRIE = 0
            End If

            ' The fixed fee is based on the minimum wage, not the worker's wage. For example, in a
            ' 15-day "Q" period with DINCAP 1, it is paid on 14 days.
            cPIEP = cSM * (mCPER.Dias() + mBANDERA + iDIASPRO - iDIASFALTANDOMEDIO) * (cPIEP / 100)

            ' The surplus contribution applies only to the part of SueldoIntegrado above 3 minimum
            ' wages. For example, with SDI 500 and mSEP 300 it is charged on 200 per day.
            If mTRABAJADOR.SueldoIntegrado > mSEP Then
                cAPORTACION_BECERRIL = (mTRABAJADOR.SueldoIntegrado - mSEP) * (mCPER.Dias() + mBANDERA + iDIASPRO - iDIASFALTANDOMEDIO) * (cPISIC / 100)
            Else
                cAPORTACION_BECERRIL = 0
            End If

            cPIZAP = (mTRABAJADOR.SueldoIntegrado * (mCPER.Dias() + mBANDERA + iDIASPRO - iDIASFALTANDOMEDIO)) * (cPIZAP / 100)

            cPICRP = mTRABAJADOR.SueldoIntegrado * (mCPER.Dias() + mBANDERA + iDIASPRO - iDIASFALTANDOMEDIO) * (cPICRP / 100)

            ' From the risk contribution onward, the day base also subtracts non-incapacity
            ' absences. With the earlier figures it becomes 15 − (1 + 2) = 12 days.
            dPIRIE = mTRABAJADOR.SueldoIntegrado * (mCPER.Dias() + mBANDERA + iDIASPRO - (iDIASFALTANDOMEDIO + iFALTISTA)) * (dPIRIE / 100)

            ' At or above the 25-minimum-wage ceiling, the wage base becomes cSM × cPIIVM. Here
            ' cPIIVM is still the ivst rate value read from the table.
            If mTRABAJADOR.SueldoIntegrado >= mASM Then
                cPINOV = cSM * cPIIVM * (mCPER.Dias + mBANDERA - (iDIASFALTANDOMEDIO + iFALTISTA)) * (cPINOV / 100)
            Else
                cPINOV = mTRABAJADOR.SueldoIntegrado * (mCPER.Dias + mBANDERA + iDIASPRO - (iDIASFALTANDOMEDIO + iFALTISTA)) * (cPINOV / 100)
            End If

            cPIGUA = (mTRABAJADOR.SueldoIntegrado * (mCPER.Dias + mBANDERA + iDIASPRO - (iDIASFALTANDOMEDIO + iFALTISTA)) * (cPIGUA / 100))

            If mTRABAJADOR.SueldoIntegrado >= mASM Then
                cPITAV = cSM * cPIIVM * (mCPER.Dias + mBANDERA + iDIASPRO - (iDIASFALTANDOMEDIO + iFALTISTA)) * (cPITAV / 100)
                cPIIVM = cSM * cPIIVM * (mCREG("DNOM").Total + mCREG("SEPD").Total + mCREG("DPEND").Total + iDIASPRO) * (nAPINF / 100)
            Else
                cPITAV = mTRABAJADOR.SueldoIntegrado * (mCPER.Dias + mBANDERA + iDIASPRO - (iDIASFALTANDOMEDIO + iFALTISTA)) * (cPITAV / 100)
                cPIIVM = mTRABAJADOR.SueldoIntegrado * (mCREG("DNOM").Total + mCREG("SEPD").Total + mCREG("DPEND").Total + iDIASPRO) * (nAPINF / 100)
            End If
            ' PROIV and PROCV are also stored on their own. PIMSP is the sum of all eight employer
            ' contributions computed above.
            mCREG("PROIV").Total = cPINOV
            mCREG("PROCV").Total = cPITAV

            mCREG("PIMSP").Total = cPIEP + cAPORTACION_BECERRIL + cPIZAP + cPICRP + dPIRIE + cPINOV + cPIGUA + cPITAV

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try

    End Function

    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim iDIASPRO As Integer, iFALTISTA As Integer, iDIASMES As Integer
            Dim mBANDERA As Integer
            Dim mCREG As CLS_COLLECTION_CONCEPTOS
            Dim mCTRA As CLS_TRABAJADORc
            Dim mCPER As CLS_PERIODO

            mCTRA = mTRABAJADOR
            mCREG = mCONCEPTOS
            mCPER = mPERIODO

            mBANDERA = IIf(Mid(mCPER.Categoria, 1, 1) = "S", 1, 0)
            iDIASMES = Date.DaysInMonth(Year(mCPER.FechaInicial), Month(mCPER.FechaInicial))

            iDIASPRO = 0
            ' Adds one day when the period is a "Q" fortnight that ends a 31-day month, the worker
            ' type starts with "C" and PagoConfianza is set.
            If iDIASMES = 31 And Mid(mCPER.Categoria, 1, 1) = "Q" And mCPER.IsMesFin And Mid(mCTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then iDIASPRO = 1

            ' All of DAUS is subtracted here, incapacity included, unlike most of the PIMSP bases.
            iFALTISTA = mCREG("DAUS").Total

            ' Uses a fixed 5% of SueldoIntegrado per day. For example, SDI 400 over 16 days with
            ' no absences gives 320.
            mCREG("PINFP").Total = mCTRA.SueldoIntegrado * (mCPER.Dias + mBANDERA + iDIASPRO - iFALTISTA) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try

    End Function


    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCREG As CLS_COLLECTION_CONCEPTOS
            Dim mCTRA As CLS_TRABAJADORc
            Dim mCPER As CLS_PERIODO

            mCREG = mCONCEPTOS
            mCTRA = mTRABAJADOR
            mCPER = mPERIODO

            Dim cMESFIN As Integer = IIf(Mid(mCPER.Categoria, 1, 1) = "S", 1, 0)

            Dim nDIASMES As Integer = Date.DaysInMonth(Year(mCPER.FechaInicial), Month(mCPER.FechaInicial))

            Dim iDIASPRO As Integer = 0
            If nDIASMES = 31 And Mid(mCPER.Categoria, 1, 1) = "Q" And mCPER.IsMesFin And Mid(mCTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then iDIASPRO = 1


            ' Completed years at the period end, plus 1.
            Dim dANTIGUEDAD As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The lookup matches the worker type and the seniority value as strings. With no
            ' matching row, AGUI is set to 0.
            Dim dsDiasAgui As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & dANTIGUEDAD & "'")

            Dim cDIASAGUI As Integer, dpub As Double = 0

            If dsDiasAgui.Length > 0 Then
                cDIASAGUI = dsDiasAgui(0).Item("dias_aguinaldo")
                ' Dividing by 365 gives a Double, so the Integer day count is not truncated. For
                ' example, 15 bonus days, 10 paid days and a daily wage of 365 give 15/365 × 10 ×
                ' 365 = 150.
                dpub = (cDIASAGUI / 365) * (mCREG("DNOM").Total + mCREG("SEPD").Total + mCREG("DPEND").Total + iDIASPRO) * mTRABAJADOR.SueldoDiario
            End If

            mCREG("AGUI").Total = dpub

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try

    End Function

    '************************************ FIN DE FORMULAS ******************************************
End Class
