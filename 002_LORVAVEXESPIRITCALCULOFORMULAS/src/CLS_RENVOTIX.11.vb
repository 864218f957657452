' Payroll formulas that run once per worker and period. Each one computes a single concept, keyed
' by a code string in the shared concept collection, by writing its Total and sometimes its Cap1.
' Concepts flagged Capturado, or with a non-zero Cap1 in some methods, use the captured value
' instead of computing one. Later formulas read totals written by earlier ones, so DVAC, DAUS and
' DINCAP must be set before DVIG, DNOM and the provisions, and DNOM and DPEND before 49, PROAG and
' AGUI. Global parameters (gPARAMS02) and global DataTables supply settings and rates, and
' exceptions are shown in a message box and then swallowed.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts vacation days as the worker's rows in gdtVACACIONES that have absence key V inside a
    ''' date window. For example, with a window of 01/03 to 15/03 and a rehire on 10/03, the window
    ''' narrows to 10/03 to 15/03, and each matching row adds one day.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CNC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO
            Dim IMSS As Integer = 0

            ' A captured DVAC always wins over the counted rows.
            If CNC("DVAC").Capturado Then
                CNC("DVAC").Total = CNC("DVAC").Cap1
            Else
                Dim _strFILTRO As String
                Dim DR() As DataRow
                Dim _FECHA_INICIAL As Date
                Dim _FECHA_FINAL As Date

                ' When TipoCorteVacaciones is "A" the window is the period's cut dates; for any
                ' other value it is the period's own dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    _FECHA_INICIAL = P.FechaCorteInicial
                    _FECHA_FINAL = P.FechaCorteFinal
                Else
                    _FECHA_INICIAL = P.FechaInicial
                    _FECHA_FINAL = P.FechaFinal
                End If

                'Si tuvo un movimiento de alta o reingreso en el periodo, sus dias se calculan a partir de ese movimiento.
                If T.FechaUltimoMov >= _FECHA_INICIAL And _
                   T.FechaUltimoMov <= _FECHA_FINAL Then
                    _FECHA_INICIAL = T.FechaUltimoMov
                End If

                ' Single quotes in the worker key are doubled so the key stays one string literal
                ' in the filter expression. Dates are written into the filter as dd/MM/yyyy text.
                _strFILTRO = "(CLAVE_TRABAJADOR='" & T.Clave.Trim.Replace("'", "''") & "') and " & _
                      "(FECHA>='" & Format(_FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(_FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                      "(CLAVE_AUSENTISMO ='V')"
                DR = gdtVACACIONES.Select(_strFILTRO)
                ' When no rows match, the length is 0, so DVAC becomes 0.
                IMSS = DR.Length
                CNC("DVAC").Total = IMSS
            End If

        Catch Ex As Exception
            ' On error DVAC keeps whatever Total it held before the call.
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes payroll days (DNOM). A captured DNOM also overwrites DVIG. A captured DVIG copies
    ''' DVIG's Total, not its Cap1, so c_DVIG_DiasTrabajados must already have run. Otherwise the
    ''' result depends on PagoVigencia and reads DVAC, SEPD and the absence concepts.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim CNC As CLS_COLLECTION_CONCEPTOS

        Dim _dDiasVacaciones As Double = 0
        Dim _dDiasAusentismo As Double = 0
        Dim _dDiasTrabajados As Double = 0

        Try
            T = mTRABAJADOR
            P = mPERIODO
            CNC = mCONCEPTOS
            If CNC("DNOM").Capturado Then
                CNC("DNOM").Total = CNC("DNOM").Cap1
                CNC("DVIG").Total = CNC("DNOM").Cap1

            Else
                If CNC("DVIG").Capturado Then
                    CNC("DNOM").Total = CNC("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' In this branch the vacation and absence locals are still zero, so the
                        ' result is DiasTrabajados − DVAC + SEPD. For example, 15 − 2 + 2.5 =
                        ' 15.5.
                        CNC("DNOM").Total = T.DiasTrabajados - CNC("DVAC").Total
                        _dDiasTrabajados = CNC("DNOM").Total
                        CNC("DNOM").Total = _dDiasTrabajados - (_dDiasVacaciones + _dDiasAusentismo) + CNC("SEPD").Total

                    Else
                        ' Seventh-day days are added before vacations and absences are removed.
                        ' For example, 15 worked days plus 2 SEPD, minus 3 DVAC and 0 DIASC, gives
                        ' 14. Absences summing to 2 then leave DNOM at 12.
                        _dDiasTrabajados = T.DiasTrabajados + CNC("SEPD").Total
                        _dDiasVacaciones = CNC("DVAC").Total + CNC("DIASC").Total
                        _dDiasAusentismo = CNC("DIASF").Total + CNC("DINCAP").Total + CNC("DIASM").Total + CNC("DIAST").Total + CNC("DIASO").Total + CNC("DIASP").Total + CNC("DIASR").Total + CNC("DIASS").Total
                        CNC("DNOM").Total = _dDiasTrabajados - _dDiasVacaciones

                        ' This clamp happens before absences are subtracted, so absences are never
                        ' taken from a negative base.
                        If CNC("DNOM").Total < 0 Then CNC("DNOM").Total = 0

                        ' Each absence concept's Cap1 is set to its Total so that the captured
                        ' side matches the computed side.
                        CNC("DIASF").Cap1 = CNC("DIASF").Total
                        CNC("DINCAP").Cap1 = CNC("DINCAP").Total
                        CNC("DIASM").Cap1 = CNC("DIASM").Total
                        CNC("DIAST").Cap1 = CNC("DIAST").Total
                        CNC("DIASO").Cap1 = CNC("DIASO").Total
                        CNC("DIASP").Cap1 = CNC("DIASP").Total
                        CNC("DIASR").Cap1 = CNC("DIASR").Total
                        CNC("DIASS").Cap1 = CNC("DIASS").Total

                        ' DAUS is rebuilt here as the sum of the eight absence concepts, replacing
                        ' any value that c_DAUS_DiasAusentismos wrote.
                        CNC("DAUS").Cap1 = CNC("DINCAP").Cap1 + CNC("DIASM").Cap1 + CNC("DIAST").Cap1 + CNC("DIASF").Cap1 + CNC("DIASO").Cap1 + CNC("DIASP").Cap1 + _
CNC("DIASR").Cap1 + CNC("DIASS").Cap1

                        CNC("DAUS").Total = CNC("DINCAP").Total + CNC("DIASM").Total + CNC("DIAST").Total + CNC("DIASF").Total + CNC("DIASO").Total + _
CNC("DIASP").Total + CNC("DIASR").Total + CNC("DIASS").Total

                        CNC("DAUS").Total = CNC("DIASF").Total + CNC("DINCAP").Total + CNC("DIASM").Total + CNC("DIAST").Total + CNC("DIASO").Total + _
CNC("DIASP").Total + CNC("DIASR").Total + CNC("DIASS").Total

                        CNC("DNOM").Total = CNC("DNOM").Total - CNC("DAUS").Total

                    End If
                End If
            End If

            ' This final clamp applies to every branch, including captured values and the
            ' PagoVigencia "SI" result.
            If CNC("DNOM").Total < 0 Then CNC("DNOM").Total = 0

        Catch Ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & T.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Total of every perception concept listed in gPARAMS02.ConceptosPrevisionSocial into
    ''' concept 49, then mirrors the result into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim CNC As CLS_COLLECTION_CONCEPTOS

        Dim dTOPE01 As Double        'TOPE...
        Dim sUMA As Double
        Dim Aux1 As Double
        Dim _iDias As Integer

        Try
            T = mTRABAJADOR
            P = mPERIODO
            CNC = mCONCEPTOS

            _iDias = CNC("DNOM").Total + CNC("DPEND").Total

            sUMA = IIf(CNC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            dTOPE01 = sUMA * _iDias
            dTOPE01 = Decimal.Truncate(dTOPE01)

            Dim sPREVISION_SOCIAL As String
            Dim mCNC As CLS_CONCEPTO
            For Each mCNC In mCONCEPTOS

                ' The key is matched between commas, and the list gets a comma at both ends and
                ' loses its blanks, so only a whole key of ConceptosPrevisionSocial matches.
                sPREVISION_SOCIAL = mCNC.Clave.Trim & ","
                ' For example, the list "A1, B2" becomes ",A1,B2,". Key B2 is searched as ",B2,"
                ' and found, while key B is searched as ",B," and not found. Only concepts of type
                ' "P" are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & sPREVISION_SOCIAL) And _
                mCNC.TipoConcepto.Trim = "P" Then
                    ' Adds onto 49's Total as it stands when the loop starts.
                    CNC("49").Total += mCNC.Total
                End If

            Next

            ' EX49 receives the full accumulated 49 amount.
            CNC("EX49").Total = CNC("49").Total

        Catch Ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC from the worker's DiasVacaciones. A captured DVAC whose Cap1 is 0 leaves the Total
    ''' unchanged, and so does a computed value of zero or less.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, _
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim _iDIAS_VACACIONES As Integer
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim CNC As CLS_COLLECTION_CONCEPTOS
        Dim IMSS As Integer = 0

        Try
            T = mTRABAJADOR
            P = mPERIODO
            CNC = mCONCEPTOS

            If CNC("DVAC").Capturado Then
                If CNC("DVAC").Cap1 <> 0 Then CNC("DVAC").Total = CNC("DVAC").Cap1
            Else
                _iDIAS_VACACIONES = T.DiasVacaciones
                If _iDIAS_VACACIONES > 0 Then
                    CNC("DVAC").Total = _iDIAS_VACACIONES
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes days in force (DVIG) as DiasTrabajados minus the vacation-type days DVAC, DIASC and
    ''' DPXP. For example, 15 worked days minus 3 vacation days gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim CNC As CLS_COLLECTION_CONCEPTOS

        Dim _dDiasVacaciones As Double = 0
        Dim _dDiasAusentismo As Double = 0

        Try
            T = mTRABAJADOR
            P = mPERIODO
            CNC = mCONCEPTOS
            If CNC("DVIG").Capturado Then
                CNC("DVIG").Total = CNC("DVIG").Cap1
            Else
                _dDiasVacaciones = CNC("DVAC").Total + CNC("DIASC").Total + CNC("DPXP").Total
                ' This absence sum uses five concepts only; DINCAP, DIASM and DIAST are not
                ' included.
                _dDiasAusentismo = CNC("DIASF").Total + CNC("DIASO").Total + CNC("DIASP").Total + CNC("DIASR").Total + CNC("DIASS").Total
                CNC("DVIG").Total = T.DiasTrabajados - _dDiasVacaciones
                ' When PagoVigencia is "NO", the category starts with Q and the absences exceed
                ' the worked days, DVIG resets to DiasTrabajados. For example, absences of 16
                ' against 15 worked days give 15.
                If gPARAMS02.PagoVigencia = "NO" Then
                    'Para Quincenales Sindicalizados que sobrepasa sus dias trabajados
                    If Mid(P.Categoria, 1, 1) = "Q" And _
                       _dDiasAusentismo > T.DiasTrabajados Then

                        CNC("DVIG").Total = T.DiasTrabajados

                    End If
                End If
                ' A negative result, for example vacations above worked days, is clamped to 0.
                If CNC("DVIG").Total < 0 Then CNC("DVIG").Total = 0
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & T.Clave.Trim & "): " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the seventh day as one sixth of the days: Cap1 from DNOM and Total from DVIG. For
    ''' example, a DVIG of 12 gives a Total of 2. This method reads DNOM, while c_DNOM_DiasDeNomina
    ''' in "SI" mode reads SEPD, so whichever runs second sees the other's current value.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim CNC As CLS_COLLECTION_CONCEPTOS
        Dim Aux1

        Dim iTERMINO_VIGENCIA As Integer = 0

        Dim IMSS As Integer = 0

        Try
            T = mTRABAJADOR
            P = mPERIODO
            CNC = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                Aux1 = CNC("DNOM").Total / 6
            Else
                Aux1 = CNC("DVIG").Total / 6
            End If

            CNC("SEPD").Cap1 = CNC("DNOM").Total / 6
            CNC("SEPD").Total = CNC("DVIG").Total / 6

            ' For seven-day periods both SEPD values are forced to 0.
            If P.Dias = 7 Then
                CNC("SEPD").Cap1 = 0
                CNC("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS becomes the sum of the eight absence concepts;
            ' otherwise it is set to the fixed value 7.
            If gPARAMS02.PagoVigencia = "NO" Then

                CNC("DAUS").Total = CNC("DIASF").Total + CNC("DINCAP").Total + CNC("DIASM").Total + CNC("DIAST").Total + CNC("DIASO").Total + _
CNC("DIASP").Total + CNC("DIASR").Total + CNC("DIASS").Total

            Else

                CNC("DAUS").Total = 7

            End If

        Catch Ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & T.Clave.Trim & "): " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets absence days (DAUS). A non-zero Cap1 or the captured flag uses Cap1, so a captured Cap1
    ''' of 0 yields 0. Otherwise the worker's DiasAusentismo is used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, _
                                           mPERIODO As CLS_PERIODO, _
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           mSALDOS As CLS_SALDOS_COLLECTION, _
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CNC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CNC("DAUS").Cap1 <> 0 Or CNC("DAUS").Capturado Then
                CNC("DAUS").Total = CNC("DAUS").Cap1
            Else
                CNC("DAUS").Total = T.DiasAusentismo
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type PE dated inside the period. The dates go into the
    ''' filter as #MM/dd/yyyy# DataTable date literals.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              mSALDOS As CLS_SALDOS_COLLECTION, _
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CNC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim dtAusentismos As DataTable = T.GetAusentismos
            Dim SQL As String
            Dim DR() As DataRow
            Dim dias As Integer

            ' When GetAusentismos returns Nothing, dias stays at its default of 0 and DPE is set
            ' to 0.
            If Not dtAusentismos Is Nothing Then
                SQL = "(fecha_ausentismo>=#" & Format(P.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                          "(fecha_ausentismo<=#" & Format(P.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                          "(tipo_ausentismo IN ('PE'))"
                DR = dtAusentismos.Select(SQL)
                dias = DR.Length
            End If
            CNC("DPE").Total = dias

        Catch Ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC unconditionally.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, _
                                         mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         mSALDOS As CLS_SALDOS_COLLECTION, _
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CNC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            CNC("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch Ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP with the same rule as DAUS: a non-zero Cap1 or the captured flag uses Cap1,
    ''' otherwise the worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, _
                                             mPERIODO As CLS_PERIODO, _
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             mSALDOS As CLS_SALDOS_COLLECTION, _
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CNC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CNC("DINCAP").Cap1 <> 0 Or CNC("DINCAP").Capturado Then
                CNC("DINCAP").Total = CNC("DINCAP").Cap1
            Else
                CNC("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch Ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the employer IMSS provision. Rates come from the newest dbPORCIMSS row and the risk
    ''' factor from the worker's employer-registration row. Wage ceilings are 25 × and 3 × sUMA.
    ''' Eight terms are summed into PIMSP, and two of them are also exposed as PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                            mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim T As CLS_TRABAJADORc
        Dim P As CLS_PERIODO
        Dim CNC As CLS_COLLECTION_CONCEPTOS

        Dim DR() As DataRow
        Dim DR0 As DataRow

        Dim TOPE01 As Double
        Dim TOPE02 As Double
        Dim TOPE03 As Double

        Dim Aux1 As Double
        Dim Aux2 As Double
        Dim Aux3 As Double

        Dim ENF As Double
        Dim RTR As Double
        Dim GMP As Double
        Dim PDP As Double
        Dim RCV As Double

        Dim IV As Double
        Dim GUARD As Double
        Dim IVST As Double

        Dim RETIRO As Double
        Dim CV As Double
        Dim APINF As Double

        Dim Aux4 As Double
        Dim Aux5 As Double

        Dim Aux6 As Double
        Dim Aux7 As Double
        Dim Aux8 As Double
        Dim Aux9 As Double
        Dim Aux10 As Double

        Dim sUMA As Double

        Dim _iDias As Integer
        Dim _iDiasAguinaldo As Integer
        Dim _iDiasAusentismo As Integer
        Dim _dFactor_Riesgo As Double


        Try
            T = mTRABAJADOR
            P = mPERIODO
            CNC = mCONCEPTOS


            ' AplicaUma "SI" selects the daily UMA as the base unit; any other value selects the
            ' minimum wage.
            sUMA = IIf(CNC("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'EN SALARIOS MINIMOS
            TOPE01 = sUMA * 25
            TOPE02 = sUMA * 3


            Dim _iDiasMes As Integer
            Dim _iDiasMes1 As Integer
            Dim _iDiasMes2 As Integer

            _iDiasMes = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

            _iDiasMes2 = 0
            ' The rate row is the newest one with FECHA on or before the period's start.
            DR = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' When no rate row exists, every rate stays 0. PIMSP then reduces to the risk term
            ' Aux5.
            If DR.Length > 0 Then
                DR0 = DR(0)

                ENF = DR0("cfp")
                RTR = DR0("cpp")
                GMP = DR0("pdp")
                PDP = DR0("crpp")
                IV = DR0("ivp")

                GUARD = DR0("guard")
                IVST = DR0("ivst")
                ' These three columns fall back to 0 on DBNull, while the other five are read
                ' directly.
                RCV = IIf(Not IsDBNull(DR0("retiro")), DR0("retiro"), 0)

                RETIRO = IIf(Not IsDBNull(DR0("cvp")), DR0("cvp"), 0)

                CV = IIf(Not IsDBNull(DR0("APINF")), DR0("APINF"), 0)


            End If

            ' Totals are Doubles, so assigning them to Integer locals rounds to the nearest whole
            ' number, with ties going to even. The first local holds the absences other than
            ' incapacity; _iDiasAguinaldo holds DINCAP.
            _iDiasAusentismo = CNC("DAUS").Total - CNC("DINCAP").Total
            _iDiasAguinaldo = CNC("DINCAP").Total

            '------------------------------------------------------------------------------------
            DR = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            If DR.Length > 0 Then
                DR0 = DR(0)
                ' When the worker has no registration row, the factor is 0 and Aux5 is 0.
                _dFactor_Riesgo = DR0("RIESGO_TRABAJO")
            Else
                _dFactor_Riesgo = 0
            End If

            'LA PARTE PATRONAL
            '-----------------------------------------------------------------
            Aux1 = sUMA * (P.Dias + _iDiasMes2 - _iDiasAguinaldo) * (ENF / 100)

            If mTRABAJADOR.SueldoIntegrado > TOPE02 Then
                ' Only the wage above 3 × sUMA is charged here. In the example above, (400 − 300)
                ' × 13 × RTR/100.
                Aux2 = (mTRABAJADOR.SueldoIntegrado - TOPE02) * (P.Dias + _iDiasMes2 - _iDiasAguinaldo) * (RTR / 100)
            Else
                Aux2 = 0
            End If

            Aux3 = (mTRABAJADOR.SueldoIntegrado * (P.Dias + _iDiasMes2 - _iDiasAguinaldo)) * (GMP / 100)
            Aux4 = (mTRABAJADOR.SueldoIntegrado * (P.Dias + _iDiasMes2 - _iDiasAguinaldo)) * (PDP / 100)

            Aux5 = (mTRABAJADOR.SueldoIntegrado * (P.Dias + _iDiasMes2 - (_iDiasAguinaldo + _iDiasAusentismo))) * (_dFactor_Riesgo / 100)

            ' At or above 25 × sUMA, the base becomes sUMA × IVST instead of the integrated wage.
            If mTRABAJADOR.SueldoIntegrado >= TOPE01 Then
                Aux6 = (sUMA * IVST) * (P.Dias - (_iDiasAguinaldo + _iDiasAusentismo)) * (IV / 100)
            Else
                Aux6 = (mTRABAJADOR.SueldoIntegrado * (P.Dias + _iDiasMes2 - (_iDiasAguinaldo + _iDiasAusentismo))) * (IV / 100)
            End If

            '------------------------------------------------------------------------ GUARDERIAS
            Aux7 = (mTRABAJADOR.SueldoIntegrado * (P.Dias + _iDiasMes2 - (_iDiasAguinaldo + _iDiasAusentismo))) * (GUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= TOPE01 Then
                Aux8 = ((sUMA * IVST) * (P.Dias + _iDiasMes2 - (_iDiasAguinaldo + _iDiasAusentismo))) * (RETIRO / 100)
                Aux9 = ((sUMA * IVST) * (CNC("DNOM").Total + CNC("DPEND").Total + _iDiasMes2)) * (CV / 100)
            Else
                Aux8 = (mTRABAJADOR.SueldoIntegrado * (P.Dias + _iDiasMes2 - (_iDiasAguinaldo + _iDiasAusentismo))) * (RETIRO / 100)
                Aux9 = (mTRABAJADOR.SueldoIntegrado * (CNC("DNOM").Total + CNC("DPEND").Total + _iDiasMes2)) * (CV / 100)
            End If

            ' PIMSP excludes Aux9.
            CNC("PROIV").Total = Aux6
            CNC("PROCV").Total = Aux8
            CNC("PIMSP").Total = Aux1 + Aux2 + Aux3 + Aux4 + Aux5 + Aux6 + Aux7 + Aux8

        Catch Ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT provision as 5% of the integrated wage over the period days plus an
    ''' extra day, minus DAUS. For example, SueldoIntegrado 400, Dias 15, the extra day and DAUS 2
    ''' give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                 mPERIODO As CLS_PERIODO, _
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim CNC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Aux2 As Double
            Dim _iDias As Integer
            Dim _iDiasMes As Integer
            Dim _iDiasMes2 As Integer

            _iDiasMes = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

            'Si el mes tiene 31 dias, la 2a. mitad del mes aguinaldo siempre es pagado
            _iDiasMes2 = 0
            ' The extra day is added only when every condition holds: a 31-day month, a category
            ' starting with Q, the month-end period, a worker type starting with C and
            ' PagoConfianza set.
            If _iDiasMes = 31 And Mid(P.Categoria, 1, 1) = "Q" And P.IsMesFin = True And Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then _iDiasMes2 = 1


            _iDias = CNC("DAUS").Total
            CNC("PINFP").Total = T.SueldoIntegrado * (P.Dias + _iDiasMes2 - _iDias) * 0.05

        Catch Ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the aguinaldo as dias_aguinaldo / 365 × (DNOM + DPEND) × SueldoDiario. For
    ''' example, 15 / 365 × 15 × 365 = 225. When no integration row matches, Resultado stays 0 and
    ''' PROAG is set to 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                 mPERIODO As CLS_PERIODO, _
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Estos conceptos no necesitan hacer referencia directamente a mANUALES, ni a mTIEMPOEXTRA, ni a mSALDOS
        Try

            Dim CNC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DR() As DataRow
            Dim iFactor As Integer
            Dim Resultado As Double

            Dim _AÑO As Integer
            ' Whole years up to the last anniversary on or before the period end, plus one. A
            ' worker hired in December with a period ending the next January gets 0 + 1 = 1.
            _AÑO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The row is chosen by worker type and seniority year, and the year is compared as
            ' quoted text.
            DR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & _AÑO & "'")
            If DR.Length > 0 Then
                iFactor = DR(0)("dias_aguinaldo")
                Resultado = iFactor / 365 * (CNC("DNOM").Total + CNC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            CNC("PROAG").Total = Resultado

        Catch Ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & Ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Works the same way as c_PROAG_PROVISION_AGUINALDO_, but writes AGUI and adds the 31-day
    ''' extra day to the days. In the previous example, 16 days would give 240.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                mPERIODO As CLS_PERIODO, _
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CNC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim P As CLS_PERIODO = mPERIODO

            Dim DR() As DataRow
            Dim iFactor As Integer

            Dim _iDias As Integer
            Dim _iDiasMes As Integer
            Dim _iDiasMes2 As Integer

            _iDiasMes = DateTime.DaysInMonth(Year(P.FechaInicial), Month(P.FechaInicial))

            'Si el mes tiene 31 dias, la 2a. mitad del mes aguinaldo siempre es pagado
            _iDiasMes2 = 0
            ' The conditions for the extra day are the same as in c_PINFP_PROVISION_INFONAVIT_.
            If _iDiasMes = 31 And Mid(P.Categoria, 1, 1) = "Q" And P.IsMesFin = True And Mid(T.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then _iDiasMes2 = 1

            Dim _AÑO As Integer
            _AÑO = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim Resultado As Double
            DR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & _AÑO & "'")
            If DR.Length > 0 Then
                iFactor = DR(0)("dias_aguinaldo")
                ' The / operator performs floating-point division, so a factor of 15 gives 15/365
                ' and not 0.
                Resultado = iFactor / 365 * (CNC("DNOM").Total + CNC("DPEND").Total + _iDiasMes2) * mTRABAJADOR.SueldoDiario
            End If

            CNC("AGUI").Total = Resultado

        Catch Ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & Ex.Message)
        End Try
    End Function

End Class
