' Computes payroll concepts for one worker and one period. Each function reads and writes the
' Total, and sometimes Cap1, of entries in the shared concept collection, keyed by short codes. No
' function assigns its return value, so results reach later formulas only through that collection.
' Several formulas read totals written by others: DVIG reads DVAC, SEPD reads DVIG and DVAC and
' then rescales absence days and rebuilds DAUS, and the provisions read DAUS, DINCAP, DNOM, SEPD
' and DPEND, so results depend on the order in which the caller runs them. Parameters and rates
' come from gPARAMS02 and the DataTables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION.
' Every function catches its own exceptions and shows the message in a MessageBox, which leaves
' any totals already written in place.
Partial Public Class CLS_BELRETRO : Implements I_FORMULARIO

    ''' <summary>
    ''' Adds the Total of every concept whose Clave is in the comma-separated list
    ''' gPARAMS02.ConceptosPrevisionSocial and whose TipoConcepto is "P" onto concept 49, then
    ''' copies the result to EX49. The 49 Total is not reset first, so the sum builds on whatever 49
    ''' already holds. Running this a second time on the same collection adds the matching totals
    ''' again.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim _Tsueldos As Integer = mCONC("DNOM").Total + mCONC("DPEND").Total
            Dim _SalarioMinimo As Double = IIf(mCONC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim _TopeRangoS As Double = _SalarioMinimo * _Tsueldos
            _TopeRangoS = Decimal.Truncate(_TopeRangoS)

            For Each itemc As CLS_CONCEPTO In mCONCEPTOS
                ' The commas on both sides make the key match only a whole entry in the
                ' comma-terminated list, which is given a leading comma as well. InStr returns 0
                ' when the key is absent, and And with True (-1) keeps any position nonzero.
                Dim _Capacidad As String = "," & itemc.Clave.Trim & ","
                If InStr("," & gPARAMS02.ConceptosPrevisionSocial, _Capacidad) And itemc.TipoConcepto.Trim = "P" Then
                    mCONC("49").Total += itemc.Total
                End If
            Next
            ' EX49 mirrors 49 only as of this moment, so a later change to 49 is not carried over
            ' unless this function runs again.
            mCONC("EX49").Total = mCONC("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVAC is used only when Cap1 is nonzero, so a captured zero leaves the existing
    ''' Total untouched rather than clearing it. Without capture, the worker's DiasVacaciones is
    ''' written only when it is positive, so zero or negative days also keep the prior Total.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim _DiasVacaciones As Integer = 0

        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONC("DVAC").Capturado Then
                If mCONC("DVAC").Cap1 <> 0 Then
                    mCONC("DVAC").Total = mCONC("DVAC").Cap1
                End If
            Else
                _DiasVacaciones = mTRAB.DiasVacaciones
                If _DiasVacaciones > 0 Then
                    mCONC("DVAC").Total = _DiasVacaciones
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try
    End Function

#Region " c_DVIG_DIAS_TRABAJADOS_ "

    ''' <summary>
    ''' Works out DVIG as the worker's DiasTrabajados minus days already paid under DVAC, DIASC,
    ''' DPXP, DMAT and DDEF, then clamps the result by period category. Those totals must already be
    ''' computed. Example: 15 worked days with 3 vacation days gives 12, and in an S-category period
    ''' the 12 is then cut to 6.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim _DiasPagadosSdFalta As Double = 0.0
            Dim _DiasF As Double = 0.0

            ' A captured DVIG takes Cap1 as it is and skips every clamp below, including the floor
            ' at zero.
            If mCONC("DVIG").Capturado Then
                mCONC("DVIG").Total = mCONC("DVIG").Cap1
            Else

                _DiasPagadosSdFalta = mCONC("DVAC").Total + mCONC("DIASC").Total + mCONC("DPXP").Total + mCONC("DMAT").Total + mCONC("DDEF").Total
                ' _DiasF sums the absence-type day totals and is used only by the Q-category rule
                ' below.
                _DiasF = mCONC("DIASF").Total + mCONC("DIASO").Total + mCONC("DIASP").Total + mCONC("DIASR").Total + mCONC("DIASS").Total

                mCONC("DVIG").Total = mTRAB.DiasTrabajados - _DiasPagadosSdFalta

                ' Mid(..., 1, 1) takes the first character of Categoria, so any category starting
                ' with S gets the six-day cap.
                If Mid(mPERI.Categoria, 1, 1) = "S" And mCONC("DVIG").Total > 6 Then
                    mCONC("DVIG").Total = 6
                End If

                ' When PagoVigencia is "NO", a Q-category period with 15 or more absence days sets
                ' DVIG to exactly 15, replacing the subtraction result. With any other
                ' PagoVigencia value this override never applies.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(mPERI.Categoria, 1, 1) = "Q" And _DiasF >= 15 Then
                        mCONC("DVIG").Total = 15
                    End If
                End If

                ' The floor at zero runs last, so neither the subtraction nor the overrides can
                ' leave a negative count; for example, 10 worked days minus 12 paid days becomes
                ' 0.
                If mCONC("DVIG").Total < 0 Then
                    mCONC("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Sets both Cap1 and Total of SEPD to one sixth of DVIG + DPXP + DMAT + DDEF + DVAC, so DVIG
    ''' must be computed first; for example, DVIG 6 with the rest 0 gives 1. When PagoVigencia is
    ''' "NO", it then rescales the absence-day totals by the worker's FACTOR_SD and rebuilds DAUS
    ''' from them. Any formula reading those totals or DAUS therefore sees different values
    ''' depending on whether it runs before or after this one.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim _Septimo As Object


            If gPARAMS02.PagoVigencia = "NO" Then
                _Septimo = (mCONC("DVIG").Total + mCONC("DPXP").Total + mCONC("DMAT").Total + mCONC("DDEF").Total + mCONC("DVAC").Total) / 6
            Else
                _Septimo = (mCONC("DVIG").Total + mCONC("DPXP").Total + mCONC("DMAT").Total + mCONC("DDEF").Total + mCONC("DVAC").Total) / 6
            End If

            mCONC("SEPD").Cap1 = _Septimo
            mCONC("SEPD").Total = _Septimo

            If gPARAMS02.PagoVigencia = "NO" Then
                ' A day count of at least 1 is multiplied by FACTOR_SD, and anything below 1,
                ' fractions included, becomes 0; for example, 2 DIASF days with a factor of 1.5
                ' give 3. The scaling is applied to the stored Total, so a second run would scale
                ' it again.
                mCONC("DIASF").Total = IIf(mCONC("DIASF").Total >= 1, mCONC("DIASF").Total * mTRAB.FACTOR_SD, 0)
                mCONC("DIASP").Total = IIf(mCONC("DIASP").Total >= 1, mCONC("DIASP").Total * mTRAB.FACTOR_SD, 0)
                mCONC("DIASR").Total = IIf(mCONC("DIASR").Total >= 1, mCONC("DIASR").Total * mTRAB.FACTOR_SD, 0)
                mCONC("DIASS").Total = IIf(mCONC("DIASS").Total >= 1, mCONC("DIASS").Total * mTRAB.FACTOR_SD, 0)
                mCONC("DIASC").Total = IIf(mCONC("DIASC").Total >= 1, mCONC("DIASC").Total * mTRAB.FACTOR_SD, 0)
                mCONC("DIASX").Total = IIf(mCONC("DIASX").Total >= 1, mCONC("DIASX").Total * mTRAB.FACTOR_SD, 0)

                ' DAUS is rebuilt from the scaled DIASF, DIASP, DIASR and DIASS plus the unscaled
                ' DINCAP, DIASM, DIAST and DIASO. DIASC and DIASX are scaled but not added. This
                ' overwrites whatever c_DAUS_DiasAusentismos stored, or is overwritten by it,
                ' depending on which runs last.
                mCONC("DAUS").Total = mCONC("DIASF").Total + mCONC("DINCAP").Total + mCONC("DIASM").Total +
                                      mCONC("DIAST").Total +
                                      mCONC("DIASO").Total + mCONC("DIASP").Total + mCONC("DIASR").Total +
                                      mCONC("DIASS").Total
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


#Region " c_DAUS_DIAS_AUSENTISMO_ "

    ''' <summary>
    ''' Takes DAUS from Cap1 when Cap1 is nonzero or the concept is flagged as captured, otherwise
    ''' from the worker's DiasAusentismo. Unlike DVAC, a captured zero does write 0 here.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (mCONC("DAUS").Cap1 <> 0) Or mCONC("DAUS").Capturado Then
                mCONC("DAUS").Total = mCONC("DAUS").Cap1
            Else
                mCONC("DAUS").Total = mTRAB.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function


#End Region


    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose fecha_ausentismo lies within the period,
    ''' inclusive at both ends, and stores that count in DPE. Each row counts as one day, so two
    ''' rows for the same date count twice.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO

            Dim tbl As DataTable = mTRAB.GetAusentismos()
            Dim _TotalDPE As Integer

            ' If GetAusentismos returns Nothing, _TotalDPE keeps its default of 0 and DPE is set
            ' to 0.
            If Not tbl Is Nothing Then
                ' MM/dd/yyyy between # signs is the culture-invariant date literal form of
                ' DataTable.Select expressions. The end bound is midnight of FechaFinal, so a row
                ' whose date carries a time later that day falls outside the range.
                Dim vSelect As String = "(fecha_ausentismo>=#" + Format(mPERI.FechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mPERI.FechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('PE'))"
                Dim items() As DataRow = tbl.Select(vSelect)
                _TotalDPE = items.Length
            End If

            mCONC("DPE").Total = _TotalDPE

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso straight into DDESC; there is no captured-value override
    ''' here.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCONC("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture rule as DAUS: a nonzero Cap1 or a captured flag wins, otherwise the
    ''' worker's DiasIncapacidad is used, and a captured zero writes 0.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONC("DINCAP").Cap1 <> 0 Or mCONC("DINCAP").Capturado Then
                mCONC("DINCAP").Total = mCONC("DINCAP").Cap1
            Else
                mCONC("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds PIMSP as the sum of eight contribution parts. Each part is a daily base times a day
    ''' count times a percentage from the most recent dbPORCIMSS row dated on or before the period
    ''' start. Day counts start from mPERI.Dias, plus one day for S-category periods. The first four
    ''' parts subtract only DINCAP days, while the rest subtract all DAUS days. The function also
    ''' writes PROIV and PROCV for other formulas, and it needs DAUS, DINCAP, DNOM, SEPD and DPEND
    ''' already set.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim dt() As DataRow

            '---------------------------------------------
            Dim _Sm As Double
            Dim _CuotaFija As Double


            ' _Sm is the daily base: UMA_Diario when PIMSP's AplicaUma is "SI", otherwise
            ' SalarioMinimoDf. _CuotaFija (25 times _Sm) and _Si (3 times _Sm) are the thresholds
            ' compared with SueldoIntegrado below.
            _Sm = IIf(mCONC("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            _CuotaFija = _Sm * 25
            '---------------------------------------------
            Dim _Si As Double
            _Si = _Sm * 3

            '---------------------------------------------

            '----------------------------------------------------------------------------------------------------------------
            Dim _De_O_Qu As Integer
            ' S-category periods add one extra day to every day count below; all other categories
            ' add 0.
            _De_O_Qu = IIf(Mid(mPERI.Categoria, 1, 1) = "S", 1, 0)
            '----------------------------------------------------------------------------------------------------------------

            Dim _FD As Integer
            _FD = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            Dim _starQ As Integer
            _starQ = 0

            ' Incapacidades
            '-----------------------------------------------------------------------------------------------------------------

            Dim Dinc As Integer = mCONC("DAUS").Total - mCONC("DINCAP").Total
            ' Dinc holds absences other than incapacity (DAUS minus DINCAP) and Dinc2 holds
            ' incapacity days, so together they equal DAUS. The Integer conversion rounds
            ' fractional totals, such as FACTOR_SD-scaled days, using banker's rounding, so 2.5
            ' becomes 2.
            Dim Dinc2 As Integer = mCONC("DINCAP").Total
            '-------------------------------------------------------------------------------------------------------------------

            ' Fin Incapacidades

            Dim _CFI As Double = 0
            Dim _EXC As Double = 0
            Dim _PPD As Double = 0
            Dim _PPM As Double = 0
            Dim _RIESGOS As Double = 0
            Dim _RI As Double = 0
            Dim _INVE As Double = 0
            Dim _GUAR As Double = 0
            Dim _RET As Double = 0
            Dim _GMP As Double = 0
            '--
            Dim _RET_ As Double = 0
            Dim _CV_ As Double = 0
            Dim _PATRON As Double = 0

            '-------------------------------------------------------------------------------------------------------------------
            '' Porcentajes
            '-----------------------------------------------------------------------------------------------------------------
            dt = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
            ' The descending sort makes dt(0) the rate row in force at the period start. Without
            ' any such row, every rate field keeps its initial 0, which zeroes each part that uses
            ' those rates.
            If dt.Length > 0 Then
                Dim mrow As DataRow = dt(0)
                ' These columns are read without a DBNull check, unlike retiro, cvp and APINF
                ' below, which fall back to 0. A null in any of them throws, and the calculation
                ' stops at the MessageBox with PIMSP not written.
                _CFI = mrow.Item("cfp")
                _EXC = mrow.Item("cpp")
                _PPD = mrow.Item("pdp")
                _PPM = mrow.Item("crpp")
                _RI = mrow.Item("ivp")
                _GUAR = mrow.Item("guard")
                _INVE = mrow.Item("ivst")
                _RET_ = IIf(Not IsDBNull(mrow.Item("retiro")), mrow.Item("retiro"), 0)
                _CV_ = IIf(Not IsDBNull(mrow.Item("cvp")), mrow.Item("cvp"), 0)
                _PATRON = IIf(Not IsDBNull(mrow.Item("APINF")), mrow.Item("APINF"), 0)
            End If
            ' Looks up the worker's RIESGO_TRABAJO percentage by CLAVE_TRABAJADOR and uses the
            ' first match. A worker with no row gets 0, which zeroes the work-risk part.
            dt = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dt.Length > 0 Then
                Dim mrow As DataRow = dt(0)
                _RIESGOS = mrow.Item("RIESGO_TRABAJO")
            Else
                _RIESGOS = 0
            End If
            '-----------------------------------------------------------------------------------------------------------------

            '-------------------------------------------------------------------------------------------------------------------
            '' Calculos
            '-----------------------------------------------------------------------------------------------------------------
            'Enfermedad y Maternidad Cuota Fija
            _CFI = _Sm * (mPERI.Dias + _De_O_Qu + _starQ - Dinc2) * (_CFI / 100)

            'E1 Enfermedad y Maternidad Cuota Fija exedente de 3 Veces el SM 
            If mTRABAJADOR.SueldoIntegrado > _Si Then
                ' Only the part of SueldoIntegrado above three times _Sm is charged. Example: with
                ' _Sm 100, SueldoIntegrado 450, Dias 15, a Q period with no incapacity, and a rate
                ' of 1.1: (450 − 300) × 15 × 0.011 = 24.75.
                _EXC = (mTRABAJADOR.SueldoIntegrado - _Si) * (mPERI.Dias + _De_O_Qu + _starQ - Dinc2) * (_EXC / 100)
            Else
                _EXC = 0
            End If

            'E2 Enfermedad y Maternidad Cuota Fija en Dinero
            _PPD = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + _De_O_Qu + _starQ - Dinc2) * (_PPD / 100)

            'E3 Enfermedad y Maternidad aplicada al 1% por Asegurado
            _PPM = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + _De_O_Qu + _starQ - Dinc2) * (_PPM / 100)

            'E4 RIESGOS DE TRABAJO
            _RIESGOS = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + _De_O_Qu + _starQ - (Dinc2 + Dinc)) * (_RIESGOS / 100)

            'E5 Invalidez y Vida
            If mTRABAJADOR.SueldoIntegrado >= _CuotaFija Then
                ' At or above 25 times _Sm, the base becomes _Sm times the ivst value from the
                ' rate row instead of the worker's salary, so ivst acts as a multiple of _Sm
                ' rather than a percentage. For example, _Sm 100 and ivst 25 give a daily base of
                ' 2500; below the threshold, SueldoIntegrado is used.
                _RI = _Sm * _INVE * ((mPERI.Dias + _De_O_Qu) - (Dinc2 + Dinc)) * (_RI / 100)
            Else
                _RI = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + _De_O_Qu + _starQ - (Dinc2 + Dinc)) * (_RI / 100)
            End If

            'E6 GUARDERIAS
            _GUAR = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + _De_O_Qu + _starQ - (Dinc2 + Dinc)) * (_GUAR / 100)

            '------------------------------------------------------------------------------------------------------------------------
            'E7 CESANTIA Y VEJEZ PROVICION '
            If mTRABAJADOR.SueldoIntegrado >= _CuotaFija Then
                ' The same 25-times threshold chooses the base for _RET, which uses the cvp rate
                ' over days net of all absences, and for _GMP, which uses the APINF rate over DNOM
                ' + SEPD + DPEND days. SEPD must be set before this point.
                _RET = _Sm * _INVE * (mPERI.Dias + _De_O_Qu + _starQ - (Dinc2 + Dinc)) * (_CV_ / 100)
                _GMP = _Sm * _INVE * (mCONC("DNOM").Total + mCONC("SEPD").Total + mCONC("DPEND").Total + _starQ) * (_PATRON / 100)
            Else
                _RET = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + _De_O_Qu + _starQ - (Dinc2 + Dinc)) * (_CV_ / 100)
                _GMP = mTRABAJADOR.SueldoIntegrado * (mCONC("DNOM").Total + mCONC("SEPD").Total + mCONC("DPEND").Total + _starQ) * (_PATRON / 100)
            End If
            '----------------------------------------------------------------
            'SE CREA ESTE CONCEPTO POR QUE SE SU VALOR SE USA EN OTROS CONCEPTOS '
            mCONC("PROIV").Total = _RI
            'SE CREA ESTE CONCEPTO POR QUE SE SU VALOR SE USA EN OTROS CONCEPTOS '
            mCONC("PROCV").Total = _RET

            '-------------------------------------------------------------------------------------------------------------------
            mCONC("PIMSP").Total = _CFI + _EXC + _PPD + _PPM + _RIESGOS + _RI + _GUAR _
                                    + _RET
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " + ex.Message)
        End Try
    End Function

#Region "Provision"

    ''' <summary>
    ''' Provisions PINFP at a fixed 5 percent of SueldoIntegrado times the period days, plus one day
    ''' for S-category periods and one more under the rule below, minus the DAUS days. Example:
    ''' SueldoIntegrado 400, Dias 15, a Q period with no extra day and 2 DAUS days gives 400 × 13 ×
    ''' 0.05 = 260.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO

            Dim _DeO As Integer
            Dim _DiasMes As Integer
            Dim _Q31A_Cargar As Integer
            _DeO = IIf(Mid(mPERI.Categoria, 1, 1) = "S", 1, 0)

            _DiasMes = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            _Q31A_Cargar = 0

            'INFONAVIT '
            If _DiasMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                ' The extra day applies only when every condition holds: the start month has 31
                ' days, the category starts with Q, IsMesFin is set, TipoTrabajador starts with C
                ' and PagoConfianza is True. And does not short-circuit, so every operand is
                ' evaluated even after one is False.
                _Q31A_Cargar = 1
            End If
            Dim _DiasIncap As Integer
            ' _DiasIncap takes the whole DAUS total, rounded to Integer, so every absence reduces
            ' the days, not only incapacity. When PagoVigencia is "NO", DAUS as left by
            ' c_SEPD_SeptimoDia already includes the FACTOR_SD scaling.
            _DiasIncap = mCONC("DAUS").Total
            mCONC("PINFP").Total = mTRAB.SueldoIntegrado * ((mPERI.Dias + _DeO + _Q31A_Cargar) - (_DiasIncap)) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions PROAG as the dias_aguinaldo for the worker's type and seniority, prorated over
    ''' 365, times DNOM + DPEND days, times SueldoDiario. Example: 15 dias_aguinaldo, 15 days and
    ''' SueldoDiario 300 give 15/365 × 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'sueldo total sin incluir ningun concepto
            Dim _DiasAguinaldo As Integer
            Dim _Aguinaldo As Double

            ' Completed years of service up to FechaFinal, plus 1, so the first year is 1.
            Dim _AntigAnios As Long = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            Dim _Antiguedad As Integer = _AntigAnios + 1
            ' Each CLAVE_FACTOR has one row per seniority value. A worker whose seniority has no
            ' row leaves _Aguinaldo at 0, and PROAG is then overwritten with 0.
            Dim row() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _Antiguedad & "'")

            If row.Length > 0 Then
                Dim mrow As DataRow = row(0)
                _DiasAguinaldo = mrow.Item("dias_aguinaldo")
                _Aguinaldo = (_DiasAguinaldo / 365) * (mCONC("DNOM").Total + mCONC("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONC("PROAG").Total = _Aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same proration as c_PROAG_PROVISION_AGUINALDO_, but the day base also adds SEPD and
    ''' the extra day of the 31-day Q rule, and the result goes to AGUI, so SEPD must be set first.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO

            Dim _DiasAguinaldo As Integer
            Dim _Aguinaldo As Double

            Dim _DeO As Integer
            Dim _DiasMes As Integer
            Dim _Q31A_Cargar As Integer

            _DeO = IIf(Mid(mPERI.Categoria, 1, 1) = "S", 1, 0)
            '------------------------------------------
            _DiasMes = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            _Q31A_Cargar = 0
            ' This is the same all-conditions test used for the extra day in the PINFP provision.
            If _DiasMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                _Q31A_Cargar = 1
            End If
            '------------------------------------------

            Dim _AntigAnios As Long = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            Dim _Antiguedad As Integer = _AntigAnios + 1
            Dim row() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _Antiguedad & "'")

            If row.Length > 0 Then
                Dim mrow As DataRow = row(0)
                _DiasAguinaldo = mrow.Item("dias_aguinaldo")
                ' Example: 15 dias_aguinaldo, DNOM 12, SEPD 2, DPEND 0, one extra day and
                ' SueldoDiario 300 give 15/365 × 15 × 300 ≈ 184.93.
                _Aguinaldo = (_DiasAguinaldo / 365) * (mCONC("DNOM").Total + mCONC("SEPD").Total + mCONC("DPEND").Total + _Q31A_Cargar) * mTRABAJADOR.SueldoDiario
            End If

            mCONC("AGUI").Total = _Aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors the AGUI calculation day for day, but reads dias_vacaciones from the same seniority
    ''' row and writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO

            Dim _DiasVacaciones As Integer
            Dim _Vacaciones As Double


            Dim _DeO As Integer = 0
            Dim _DiasMes As Integer = 0
            Dim _Q31A_Cargar As Integer

            _DeO = IIf(Mid(mPERI.Categoria, 1, 1) = "S", 1, 0)
            _DiasMes = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            _Q31A_Cargar = 0
            If _DiasMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                _Q31A_Cargar = 1
            End If

            Dim _AntigAnios As Long = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
            Dim _Antiguedad As Integer = _AntigAnios + 1
            Dim row() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _Antiguedad & "'")

            If row.Length > 0 Then
                Dim mrow As DataRow = row(0)
                _DiasVacaciones = mrow.Item("dias_vacaciones")
                ' Example: 12 dias_vacaciones over a 15-day base with SueldoDiario 300 gives
                ' 12/365 × 15 × 300 ≈ 147.95.
                _Vacaciones = (_DiasVacaciones / 365) * (mCONC("DNOM").Total + mCONC("SEPD").Total + mCONC("DPEND").Total + _Q31A_Cargar) * mTRABAJADOR.SueldoDiario
            End If
            ' With no matching seniority row, _Vacaciones stays 0, so PVAC is overwritten with 0
            ' rather than left unchanged.
            mCONC("PVAC").Total = _Vacaciones


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try

    End Function

#End Region


End Class
