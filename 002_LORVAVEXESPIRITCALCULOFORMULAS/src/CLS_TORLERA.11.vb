' Payroll calculators for a partial class implementing I_FORMULARIO, each computing one group of
' day counts or employer provisions for one worker and period. Every method reads and writes the
' Total and Cap1 fields of keyed entries in the shared concept collection, so results pass between
' methods through that collection rather than through return values. Later methods read totals
' that earlier ones write: seventh day reads DVIG and DVAC, payroll days reads SEPD and the
' absence totals, and the IMSS, INFONAVIT and bonus provisions read DNOM, DAUS and DINCAP. They
' also share the global parameters in gPARAMS02 and the lookup tables. Each method catches its own
' exceptions and shows a message box, so a failure midway keeps any writes made before it.
Imports System.Windows.Forms

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DNOM, the payable days. A captured value wins, then a captured DVIG, and only otherwise
    ''' is it derived from worked days. The result is never below 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDNOM As Double
        Dim mDAUS As Double
        Dim mDIASC As Double
        Dim XTRABAJADOR As CLS_TRABAJADORc
        Dim XPERIODO As CLS_PERIODO
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        mDNOM = 0
        mDAUS = 0
        mDIASC = 0
        Try
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO
            XCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG, so both concepts hold the same captured days.
            If XCONCEPTOS.Item("DNOM").Capturado Then
                XCONCEPTOS.Item("DNOM").Total = XCONCEPTOS.Item("DNOM").Cap1
                XCONCEPTOS.Item("DVIG").Total = XCONCEPTOS.Item("DNOM").Cap1
            Else
                ' A captured DVIG is copied as is. SEPD and absences are not applied on this path.
                If XCONCEPTOS.Item("DVIG").Capturado Then
                    XCONCEPTOS.Item("DNOM").Total = XCONCEPTOS.Item("DVIG").Total
                Else
                    ' Only the exact text "SI" selects this branch. Every other value goes to the
                    ' absence-based branch.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        XCONCEPTOS.Item("DNOM").Total = XTRABAJADOR.DiasTrabajados - XCONCEPTOS.Item("DVAC").Total
                        mDNOM = XCONCEPTOS.Item("DNOM").Total
                        ' mDAUS and mDIASC are still 0 here, so this adds SEPD to the first
                        ' result. Example: 6 worked days, 1 vacation day and SEPD 1 give 6 - 1 + 1
                        ' = 6.
                        XCONCEPTOS.Item("DNOM").Total = mDNOM - (mDAUS + mDIASC) + XCONCEPTOS.Item("SEPD").Total
                    Else
                        mDNOM = XTRABAJADOR.DiasTrabajados + XCONCEPTOS.Item("SEPD").Total
                        ' Vacation and DIASC days are subtracted first. The other absence types
                        ' come out through DAUS below.
                        mDAUS = XCONCEPTOS.Item("DVAC").Total + XCONCEPTOS.Item("DIASC").Total
                        mDIASC = XCONCEPTOS.Item("DIASF").Total + XCONCEPTOS.Item("DINCAP").Total + XCONCEPTOS.Item("DIASM").Total + XCONCEPTOS.Item("DIAST").Total + XCONCEPTOS.Item("DIASO").Total + XCONCEPTOS.Item("DIASP").Total + XCONCEPTOS.Item("DIASR").Total + XCONCEPTOS.Item("DIASS").Total
                        XCONCEPTOS.Item("DNOM").Total = mDNOM - mDAUS
                        ' For categories starting with "S" the cap of 6 applies before DAUS is
                        ' subtracted. Example: 7 worked days plus SEPD 1 gives 8, capped to 6.
                        ' With DAUS 2 the result is 4.
                        If Mid(XPERIODO.Categoria, 1, 1) = "S" And XCONCEPTOS.Item("DNOM").Total > 6 Then XCONCEPTOS.Item("DNOM").Total = 6
                        If XCONCEPTOS.Item("DNOM").Total < 0 Then XCONCEPTOS.Item("DNOM").Total = 0
                        ' The current absence totals are copied into Cap1, so later readers of
                        ' Cap1, such as the DAUS calculator, see these figures.
                        XCONCEPTOS.Item("DIASF").Cap1 = XCONCEPTOS.Item("DIASF").Total
                        XCONCEPTOS.Item("DINCAP").Cap1 = XCONCEPTOS.Item("DINCAP").Total
                        XCONCEPTOS.Item("DIASM").Cap1 = XCONCEPTOS.Item("DIASM").Total
                        XCONCEPTOS.Item("DIAST").Cap1 = XCONCEPTOS.Item("DIAST").Total
                        XCONCEPTOS.Item("DIASO").Cap1 = XCONCEPTOS.Item("DIASO").Total
                        XCONCEPTOS.Item("DIASP").Cap1 = XCONCEPTOS.Item("DIASP").Total
                        XCONCEPTOS.Item("DIASR").Cap1 = XCONCEPTOS.Item("DIASR").Total
                        XCONCEPTOS.Item("DIASS").Cap1 = XCONCEPTOS.Item("DIASS").Total
                        ' DAUS gets the sum of the eight absence types in both Cap1 and Total.
                        ' DVAC and DIASC are not in it because they were already subtracted.
                        XCONCEPTOS.Item("DAUS").Cap1 = XCONCEPTOS.Item("DINCAP").Cap1 + XCONCEPTOS.Item("DIASM").Cap1 + XCONCEPTOS.Item("DIAST").Cap1 + XCONCEPTOS.Item("DIASF").Cap1 + XCONCEPTOS.Item("DIASO").Cap1 + XCONCEPTOS.Item("DIASP").Cap1 + XCONCEPTOS.Item("DIASR").Cap1 + XCONCEPTOS.Item("DIASS").Cap1
                        XCONCEPTOS.Item("DAUS").Total = XCONCEPTOS.Item("DINCAP").Total + XCONCEPTOS.Item("DIASM").Total + XCONCEPTOS.Item("DIAST").Total + XCONCEPTOS.Item("DIASF").Total + XCONCEPTOS.Item("DIASO").Total + XCONCEPTOS.Item("DIASP").Total + XCONCEPTOS.Item("DIASR").Total + XCONCEPTOS.Item("DIASS").Total
                        XCONCEPTOS.Item("DAUS").Total = XCONCEPTOS.Item("DIASF").Total + XCONCEPTOS.Item("DINCAP").Total + XCONCEPTOS.Item("DIASM").Total + XCONCEPTOS.Item("DIAST").Total + XCONCEPTOS.Item("DIASO").Total + XCONCEPTOS.Item("DIASP").Total + XCONCEPTOS.Item("DIASR").Total + XCONCEPTOS.Item("DIASS").Total
                        ' The earlier 0 floor can still leave this negative, and the floor at the
                        ' end catches that.
                        XCONCEPTOS.Item("DNOM").Total = XCONCEPTOS.Item("DNOM").Total - XCONCEPTOS.Item("DAUS").Total
                    End If
                End If
            End If

            ' This floor applies to every branch, including a negative captured value.
            If XCONCEPTOS.Item("DNOM").Total < 0 Then XCONCEPTOS.Item("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & XTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of the listed perception concepts into concept 49 and sets EX49 to that sum,
    ''' capped at the daily UMA or minimum wage times the paid days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XTRABAJADOR As CLS_TRABAJADORc
        Dim XPERIODO As CLS_PERIODO
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TOTAL As Integer
        Dim UMASMD As Double
        Dim TOPE49 As Double
        Dim TEMP As String
        Dim CONCEPTO As CLS_CONCEPTO

        Try
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO
            XCONCEPTOS = mCONCEPTOS

            ' Paid days are DNOM plus DPEND held in an Integer, so a fractional sum is rounded
            ' before it is used in the cap.
            TOTAL = XCONCEPTOS.Item("DNOM").Total + XCONCEPTOS.Item("DPEND").Total
            UMASMD = IIf(XCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            TOPE49 = UMASMD * TOTAL
            ' The fraction is dropped. Example: 108.57 × 7 = 759.99 gives a cap of 759.
            TOPE49 = Decimal.Truncate(TOPE49)

            For Each CONCEPTO In mCONCEPTOS
                ' The commas on both sides stop a key from matching only part of a longer key in
                ' the comma-separated list.
                TEMP = CONCEPTO.Clave.Trim() & ","
                ' InStr returns the match position or 0. The Boolean test for type "P" converts to
                ' -1 when true, so the bitwise And keeps the position. When false it converts to
                ' 0, so only listed concepts of type "P" pass.
                If ((InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & TEMP) And CONCEPTO.TipoConcepto.Trim() = "P") <> 0) Then
                    ' This adds onto whatever concept 49 already holds. It is not reset here, so
                    ' any earlier value is part of the sum.
                    mCONCEPTOS.Item("49").Total += CONCEPTO.Total
                End If
            Next
            ' EX49 is the smaller of the sum and the cap. Example: a sum of 1000 with a cap of 759
            ' gives 759.
            mCONCEPTOS.Item("EX49").Total = IIf(mCONCEPTOS.Item("49").Total > TOPE49, TOPE49, mCONCEPTOS.Item("49").Total)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from the captured days or else from the worker's vacation days. When neither gives
    ''' a value, DVAC keeps whatever Total it had.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim XTRABAJADOR As CLS_TRABAJADORc
        Dim XPERIODO As CLS_PERIODO
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDiasVac As Integer
        Dim TmpDiasVac As Integer = 0

        Try
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO
            XCONCEPTOS = mCONCEPTOS

            If XCONCEPTOS.Item("DVAC").Capturado Then
                ' A captured 0 leaves the existing Total unchanged, and the method still stops
                ' here, so the worker's days are not used.
                If XCONCEPTOS.Item("DVAC").Cap1 <> 0 Then XCONCEPTOS.Item("DVAC").Total = XCONCEPTOS.Item("DVAC").Cap1
                Exit Function
            End If

            mDiasVac = XTRABAJADOR.DiasVacaciones

            ' 0 or negative worker days leave DVAC untouched rather than setting it to 0.
            If mDiasVac > 0 Then
                XCONCEPTOS.Item("DVAC").Total = mDiasVac
                Exit Function
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG, the days in force, from the captured value or from worked days minus paid
    ''' absences. The result is never below 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mAUSENT As Double = 0 'Dias De Ausentismo
        Dim XTRABAJADOR As CLS_TRABAJADORc
        Dim XPERIODO As CLS_PERIODO
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mAUSENT_INFONAVIT As Double = 0
        Try
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO
            XCONCEPTOS = mCONCEPTOS

            If XCONCEPTOS.Item("DVIG").Capturado Then
                XCONCEPTOS.Item("DVIG").Total = XCONCEPTOS.Item("DVIG").Cap1
            Else
                ' These five absence types come straight off the worked days.
                mAUSENT = XCONCEPTOS.Item("DVAC").Total + XCONCEPTOS.Item("DIASC").Total + XCONCEPTOS.Item("DPXP").Total + XCONCEPTOS.Item("DMAT").Total + XCONCEPTOS.Item("DDEF").Total
                ' This sum only drives the fortnightly override below. It does not reduce DVIG
                ' directly.
                mAUSENT_INFONAVIT = XCONCEPTOS.Item("DIASF").Total + XCONCEPTOS.Item("DIASO").Total + XCONCEPTOS.Item("DIASP").Total + XCONCEPTOS.Item("DIASR").Total + XCONCEPTOS.Item("DIASS").Total
                XCONCEPTOS.Item("DVIG").Total = XTRABAJADOR.DiasTrabajados - mAUSENT
                ' Categories starting with "S" get at most 6 days.
                If Mid(XPERIODO.Categoria, 1, 1) = "S" And XCONCEPTOS.Item("DVIG").Total > 6 Then XCONCEPTOS.Item("DVIG").Total = 6
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With PagoVigencia exactly "NO", a category starting with "Q" with 15 or more
                    ' of these absence days is forced to 15, even when the subtraction gave fewer.
                    ' Example: 13 computed days become 15.
                    If Mid(XPERIODO.Categoria, 1, 1) = "Q" And mAUSENT_INFONAVIT >= 15 Then XCONCEPTOS.Item("DVIG").Total = 15
                End If

                ' This floor only runs on the calculated path. A captured DVIG is kept as is, even
                ' if negative.
                If XCONCEPTOS.Item("DVIG").Total < 0 Then XCONCEPTOS.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & XTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes SEPD as one sixth of the days in force plus paid leave. When PagoVigencia is "NO"
    ''' it also scales several absence totals by the worker's factor and rebuilds DAUS from them.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XTRABAJADOR As CLS_TRABAJADORc
        Dim XPERIODO As CLS_PERIODO
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mSD As Object = 0
        Dim mDAUS As Integer = 0
        Dim mSEPTIMO_DIA As Integer = 0

        Try
            XTRABAJADOR = mTRABAJADOR
            XPERIODO = mPERIODO
            XCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                ' Both branches use the same formula. Example: 6 counted days give SEPD 1, and 3
                ' days give 0.5.
                mSD = (XCONCEPTOS.Item("DVIG").Total + XCONCEPTOS.Item("DPXP").Total + XCONCEPTOS.Item("DMAT").Total + XCONCEPTOS.Item("DDEF").Total + XCONCEPTOS.Item("DVAC").Total) / 6
            Else
                mSD = (XCONCEPTOS.Item("DVIG").Total + XCONCEPTOS.Item("DPXP").Total + XCONCEPTOS.Item("DMAT").Total + XCONCEPTOS.Item("DDEF").Total + XCONCEPTOS.Item("DVAC").Total) / 6
            End If

            XCONCEPTOS.Item("SEPD").Cap1 = mSD 'DE LO CAPTURO PASA AL Calculo
            XCONCEPTOS.Item("SEPD").Total = mSD
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Each total of 1 or more is multiplied by FACTOR_SD, and anything below 1 becomes
                ' 0. Example: 2 days with factor 1.1667 give 2.3334. These totals are rewritten in
                ' place, so running this again would scale them again.
                XCONCEPTOS.Item("DIASF").Total = IIf(XCONCEPTOS.Item("DIASF").Total >= 1, XCONCEPTOS.Item("DIASF").Total * XTRABAJADOR.FACTOR_SD, 0)
                XCONCEPTOS.Item("DIASP").Total = IIf(XCONCEPTOS.Item("DIASP").Total >= 1, XCONCEPTOS.Item("DIASP").Total * XTRABAJADOR.FACTOR_SD, 0)
                XCONCEPTOS.Item("DIASR").Total = IIf(XCONCEPTOS.Item("DIASR").Total >= 1, XCONCEPTOS.Item("DIASR").Total * XTRABAJADOR.FACTOR_SD, 0)
                XCONCEPTOS.Item("DIASS").Total = IIf(XCONCEPTOS.Item("DIASS").Total >= 1, XCONCEPTOS.Item("DIASS").Total * XTRABAJADOR.FACTOR_SD, 0)
                XCONCEPTOS.Item("DIASC").Total = IIf(XCONCEPTOS.Item("DIASC").Total >= 1, XCONCEPTOS.Item("DIASC").Total * XTRABAJADOR.FACTOR_SD, 0)
                XCONCEPTOS.Item("DIASX").Total = IIf(XCONCEPTOS.Item("DIASX").Total >= 1, XCONCEPTOS.Item("DIASX").Total * XTRABAJADOR.FACTOR_SD, 0)
                ' DAUS is rebuilt from the scaled totals. DIASC and DIASX are scaled above but
                ' left out of this sum.
                XCONCEPTOS.Item("DAUS").Total = XCONCEPTOS.Item("DIASF").Total + XCONCEPTOS.Item("DINCAP").Total + XCONCEPTOS.Item("DIASM").Total + XCONCEPTOS.Item("DIAST").Total + XCONCEPTOS.Item("DIASO").Total + XCONCEPTOS.Item("DIASP").Total + XCONCEPTOS.Item("DIASR").Total + XCONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & XTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS from Cap1 when Cap1 is non-zero or the concept is flagged as captured. Otherwise
    ''' it uses the worker's absence days.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim XTRABAJADOR As CLS_TRABAJADORc
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            XTRABAJADOR = mTRABAJADOR
            XCONCEPTOS = mCONCEPTOS

            ' A non-zero Cap1 counts as captured even without the flag. That includes the Cap1
            ' that the payroll-days calculator writes for DAUS.
            If XCONCEPTOS.Item("DAUS").Cap1 <> 0 Or XCONCEPTOS.Item("DAUS").Capturado = True Then
                XCONCEPTOS.Item("DAUS").Total = XCONCEPTOS.Item("DAUS").Cap1
            Else
                XCONCEPTOS.Item("DAUS").Total = XTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period and stores that count
    ''' in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim XTRABAJADOR As CLS_TRABAJADORc
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim XPERIODO As CLS_PERIODO
        Dim mAUSENTISMOS As DataTable
        Dim mRens() As DataRow
        Dim mFiltro As String
        Dim mTotal As Integer

        Try
            XTRABAJADOR = mTRABAJADOR
            XCONCEPTOS = mCONCEPTOS
            XPERIODO = mPERIODO

            mAUSENTISMOS = XTRABAJADOR.GetAusentismos

            If Not mAUSENTISMOS Is Nothing Then
                ' Both period bounds are inclusive in the filter.
                mFiltro = "(fecha_ausentismo>=#" & Format(XPERIODO.FechaInicial, "MM/dd/yyyy") & "#)" & " AND (fecha_ausentismo<=#" & Format(XPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                mRens = mAUSENTISMOS.Select(mFiltro)

                ' Each matching row adds one, so two rows on the same date count 2. With no
                ' absence table, mTotal keeps its default 0 and DPE becomes 0.
                mTotal = mRens.Length
            End If

            XCONCEPTOS.Item("DPE").Total = mTotal
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            XCONCEPTOS = mCONCEPTOS

            XCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP from Cap1 when Cap1 is non-zero or the concept is flagged as captured. Otherwise
    ''' it uses the worker's incapacity days.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            XCONCEPTOS = mCONCEPTOS

            If XCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or XCONCEPTOS.Item("DINCAP").Capturado = True Then
                XCONCEPTOS.Item("DINCAP").Total = XCONCEPTOS.Item("DINCAP").Cap1
            Else
                XCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the IMSS provision from the dated rate table, the worker's integrated salary and the
    ''' period days less incapacity and absence. IV and CV are also stored on their own.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XPERIODO As CLS_PERIODO
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim XTRABAJADOR As CLS_TRABAJADORc
        Dim mFiltro As String
        Dim RENGLONES() As DataRow
        Dim R_DATOS As DataRow
        Dim USMD As Double
        Dim TOPE_1_E As Double
        Dim TOPE_3 As Double
        Dim CFP As Double
        Dim CPP As Double
        Dim PDP As Double
        Dim CRPP As Double
        Dim IVP As Double
        Dim GUARD As Double
        Dim IVST As Double
        Dim RETIRO As Double
        Dim CVP As Double
        Dim APINF As Double
        Dim IND_AUSENTISMO As Integer
        Dim IND_INCAPACIDAD As Integer
        Dim mRIESGO As Double
        Dim CF As Double
        Dim CP As Double
        Dim PD As Double
        Dim CRP As Double
        Dim RT As Double
        Dim IV As Double
        Dim GP As Double
        Dim CV As Double
        Dim AP As Double
        Dim DIAS As Integer
        Dim IND31 As Integer
        Dim DiasSemana As Integer

        Try
            XPERIODO = mPERIODO
            XCONCEPTOS = mCONCEPTOS
            XTRABAJADOR = mTRABAJADOR

            ' USMD is the daily UMA when PIMSP applies UMA, and otherwise the minimum wage. The
            ' two caps are 25 and 3 times that value.
            USMD = IIf(XCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            TOPE_1_E = USMD * 25
            TOPE_3 = USMD * 3
            ' Categories starting with "S" add one day to every day base below.
            DIAS = IIf(Mid(XPERIODO.Categoria, 1, 1) = "S", 1, 0)
            DiasSemana = DateTime.DaysInMonth(Year(XPERIODO.FechaInicial), Month(XPERIODO.FechaInicial))
            IND31 = 0

            '____________________TASAS IMSS Y GRUPO DE RIESGO______________________
            mFiltro = "FECHA<=#" & XPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#"
            ' The newest rate row dated up to the period's start date is used. With no row every rate stays 0 and the
            ' provision comes out 0. retiro, cvp and APINF may be null and then count as 0, while
            ' a null in the other columns throws into the Catch.
            RENGLONES = dbPORCIMSS.Select(mFiltro, "FECHA DESC")
            If RENGLONES.Length > 0 Then
                R_DATOS = RENGLONES(0)
                CFP = R_DATOS.Item("cfp")
                CPP = R_DATOS.Item("cpp")
                PDP = R_DATOS.Item("pdp")
                CRPP = R_DATOS.Item("crpp")
                IVP = R_DATOS.Item("ivp")
                GUARD = R_DATOS.Item("guard")
                IVST = R_DATOS.Item("ivst")
                RETIRO = IIf(Not IsDBNull(R_DATOS.Item("retiro")), R_DATOS.Item("retiro"), 0)
                CVP = IIf(Not IsDBNull(R_DATOS.Item("cvp")), R_DATOS.Item("cvp"), 0)
                APINF = IIf(Not IsDBNull(R_DATOS.Item("APINF")), R_DATOS.Item("APINF"), 0)
            End If
            ' DAUS already includes DINCAP, so DINCAP is removed here. IND_INCAPACIDAD +
            ' IND_AUSENTISMO then equals DAUS. Example: DAUS 3 and DINCAP 1 give 2 here and 3 in
            ' the sum.
            IND_AUSENTISMO = XCONCEPTOS.Item("DAUS").Total - XCONCEPTOS.Item("DINCAP").Total

            '_________________ Día Ausentismo IMSS __________________'
            IND_INCAPACIDAD = XCONCEPTOS.Item("DINCAP").Total

            ' The first registration row for the worker supplies the risk rate. With no row, the
            ' risk part of the provision is 0.
            mFiltro = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            RENGLONES = gdtREgPATRONALES.Select(mFiltro)
            If RENGLONES.Length > 0 Then
                R_DATOS = RENGLONES(0)
                mRIESGO = R_DATOS.Item("RIESGO_TRABAJO")
            Else
                mRIESGO = 0
            End If

            '-- OBRERO
            CF = USMD * (mPERIODO.Dias + DIAS + IND31 - IND_INCAPACIDAD) * (CFP / 100)
            ' Only the salary above 3 times USMD is charged here. Example: salary 500 and USMD 100
            ' give an excess of 200. Over 8 days at 1.1 percent this gives 17.6.
            If mTRABAJADOR.SueldoIntegrado > TOPE_3 Then
                CP = (mTRABAJADOR.SueldoIntegrado - TOPE_3) * (mPERIODO.Dias + DIAS + IND31 - IND_INCAPACIDAD) * (CPP / 100)
            Else
                CP = 0
            End If
            PD = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIAS + IND31 - IND_INCAPACIDAD) * (PDP / 100)
            CRP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIAS + IND31 - IND_INCAPACIDAD) * (CRPP / 100)
            ' From here on the day base also drops absence days. The earlier parts only drop
            ' incapacity days.
            RT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIAS + IND31 - (IND_INCAPACIDAD + IND_AUSENTISMO)) * (mRIESGO / 100)
            ' At or above 25 times USMD, USMD times the table's ivst value replaces the salary.
            If mTRABAJADOR.SueldoIntegrado >= TOPE_1_E Then
                IV = USMD * IVST * (mPERIODO.Dias + DIAS - (IND_INCAPACIDAD + IND_AUSENTISMO)) * (IVP / 100)
            Else
                IV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIAS + IND31 - (IND_INCAPACIDAD + IND_AUSENTISMO)) * (IVP / 100)
            End If
            GP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIAS + IND31 - (IND_INCAPACIDAD + IND_AUSENTISMO)) * (GUARD / 100)

            '-- PATRON
            If mTRABAJADOR.SueldoIntegrado >= TOPE_1_E Then
                ' CV uses the same salary cap as IV.
                CV = USMD * IVST * (mPERIODO.Dias + DIAS + IND31 - (IND_INCAPACIDAD + IND_AUSENTISMO)) * (CVP / 100)
                AP = USMD * IVST * (XCONCEPTOS.Item("DNOM").Total + XCONCEPTOS.Item("SEPD").Total + XCONCEPTOS.Item("DPEND").Total + IND31) * (APINF / 100)
            Else
                CV = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIAS + IND31 - (IND_INCAPACIDAD + IND_AUSENTISMO)) * (CVP / 100)
                AP = mTRABAJADOR.SueldoIntegrado * (XCONCEPTOS.Item("DNOM").Total + XCONCEPTOS.Item("SEPD").Total + XCONCEPTOS.Item("DPEND").Total + IND31) * (APINF / 100)
            End If

            XCONCEPTOS.Item("PROIV").Total = IV
            XCONCEPTOS.Item("PROCV").Total = CV
            ' PIMSP is the sum of the eight obrero and patron parts listed here.
            XCONCEPTOS.Item("PIMSP").Total = CF + CP + PD + CRP + RT + IV + GP + CV
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT provision as 5 percent of the integrated salary times the period
    ''' days, less DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS As Integer
        Dim IND31 As Integer
        Dim IND_AUSENTISMO As Integer
        Dim DiasSemana As Integer

        Try
            Dim XTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim XPERIODO As CLS_PERIODO = mPERIODO

            DIAS = IIf(Mid(XPERIODO.Categoria, 1, 1) = "S", 1, 0)
            DiasSemana = DateTime.DaysInMonth(Year(XPERIODO.FechaInicial), Month(XPERIODO.FechaInicial))
            IND31 = 0
            ' IND31 adds a 31st day only when all five conditions hold. That means the start month
            ' has 31 days, the category starts with "Q", the period is flagged as month end, the
            ' worker type starts with "C" and PagoConfianza is set.
            If DiasSemana = 31 And Mid(XPERIODO.Categoria, 1, 1) = "Q" And XPERIODO.IsMesFin And Mid(XTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                IND31 = 1
            End If
            IND_AUSENTISMO = XCONCEPTOS.Item("DAUS").Total

            ' Example: salary 400, 15 days, IND31 1 and DAUS 0 give 400 × 16 × 0.05 = 320.
            XCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIAS + IND31 - IND_AUSENTISMO) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus provision from the bonus days for the worker's type and
    ''' seniority, spread over 365 days.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim XCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANTIGUEDAD As Integer
        Dim RENGLONES() As DataRow
        Dim DIAS As Integer
        Dim TOTAL As Double

        Try
            XCONCEPTOS = mCONCEPTOS

            ' Completed years of service plus one. Someone hired in December with a period ending
            ' the next January gets 0 + 1 = 1.
            ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority value is matched as quoted text, and the first matching row is used.
            RENGLONES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If RENGLONES.Length > 0 Then
                DIAS = RENGLONES(0).Item("dias_aguinaldo")
                ' The / operator divides as floating point, so no truncation happens. Example: 15
                ' bonus days, 7 paid days and a daily salary of 300 give 15/365 × 7 × 300 ≈ 86.30.
                TOTAL = (DIAS / 365) * (XCONCEPTOS.Item("DNOM").Total + XCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' With no matching row, TOTAL stays 0 and PROAG is set to 0.
            XCONCEPTOS.Item("PROAG").Total = TOTAL
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
End Class
