' Payroll formulas for one worker and one period. Each method reads totals from the shared concept
' collection, which is keyed by short text codes, and writes its result back into one or more
' concepts, so a method only sees what earlier calls have already stored. The day-count methods
' (DVAC, DVIG, DNOM, SEPD) build the paid-day figures and the DAUS absence sum. The aggregate
' methods then fill 49, EXEN, EXDED/EXNDE and PGR1-3, and the provision methods PIMSP, PINFP and
' AGUI read those day counts along with gPARAMS02 settings and the global tables. No method
' returns a value: each catches its own exceptions, shows them in a message box and keeps any
' totals already written.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CONSTANTES

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts vacation days as the number of rows in gdtVACACIONES that belong to the worker, fall
    ''' in the cut window and carry absence code 'V'. Each matching row counts as one day.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, mPER As CLS_PERIODO, mFecha1 As Date, mFecha2 As Date,
                mRows() As DataRow, mVAC As Integer, mStr As String, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mPER = mPERIODO
            mVAC = 0
            ' A captured DVAC skips the table lookup entirely and uses the typed-in Cap1 as the
            ' total.
            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                ' Setting "A" uses the period's vacation cut dates. Any other value uses the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFecha1 = mPER.FechaCorteInicial
                    mFecha2 = mPER.FechaCorteFinal
                Else
                    mFecha1 = mPER.FechaInicial
                    mFecha2 = mPER.FechaFinal
                End If
                ' A last movement (such as a rehire) inside the window moves the start forward.
                ' For a window from the 1st to the 15th with a last movement on the 10th, only
                ' vacation rows from the 10th to the 15th are counted.
                If TRABAJADOR.FechaUltimoMov >= mFecha1 And TRABAJADOR.FechaUltimoMov <= mFecha2 Then
                    mFecha1 = TRABAJADOR.FechaUltimoMov
                End If
                ' The filter compares FECHA against dates written as dd/MM/yyyy text. Both ends of
                ' the window are inclusive.
                mStr = "(" & "CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                        "(" & "FECHA>='" & Format(mFecha1, "dd/MM/yyyy") & "' and " &
                                 "FECHA<='" & Format(mFecha2, "dd/MM/yyyy") & "') and " &
                        "(" & "CLAVE_AUSENTISMO ='V')"
                mRows = gdtVACACIONES.Select(mStr)
                mVAC = mRows.Length
                CONCEPTOS("DVAC").Total = mVAC
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes worked days as the worker's DiasTrabajados minus vacation (DVAC), DIASC and DPXP
    ''' days. It reads DVAC.Total, so DVAC must already be computed for this worker.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR,
               mPER As CLS_PERIODO = mPERIODO,
                   CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                       mDAUS_VIG As Double = 0, mDAUS As Double = 0
            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                ' Example: DiasTrabajados 15, DVAC 3, DIASC 1, DPXP 0 gives DVIG 11.
                mDAUS_VIG = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                ' This second absence sum is only used by the fortnight rule below and is never
                ' subtracted here.
                mDAUS = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - mDAUS_VIG
                ' With PagoVigencia "NO", a period whose category starts with "Q" and whose
                ' DIASF+DIASO+DIASP+DIASR+DIASS absences reach 15 gets DVIG forced to exactly 15,
                ' replacing the subtraction result.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(mPER.Categoria, 1, 1) = "Q" And mDAUS >= 15 Then
                        CONCEPTOS("DVIG").Total = 15
                    End If
                End If
                ' The result is clamped so that more deductions than days give 0 rather than a
                ' negative count.
                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes payroll days (DNOM) from worked days, the seventh-day total SEPD, vacations and the
    ''' absence concepts. In the "NO" branch it also rebuilds DAUS and the absence Cap1 values that
    ''' other methods read.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR,
                  mPER As CLS_PERIODO = mPERIODO,
                      CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                         mDAUS_VIG As Double = 0, mDAUS As Double = 0, mDTRAB As Double = 0
            ' A captured DNOM also overwrites DVIG's total, so both day concepts hold the same
            ' typed-in figure.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1        'DATOS CAPTURADO
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                ' When DVIG was captured, DNOM copies DVIG's total without any further deduction.
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        mDTRAB = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = mDTRAB - (mDAUS_VIG + mDAUS) + CONCEPTOS("SEPD").Total
                    Else
                        ' SEPD is read as it currently stands. DNOM and SEPD each read the other,
                        ' so the value used here depends on which of the two ran last.
                        mDTRAB = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                        mDAUS_VIG = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        mDAUS = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DNOM").Total = mDTRAB - mDAUS_VIG
                        ' This intermediate clamp happens before absences are taken off. The final
                        ' check after the branches clamps again once DAUS has been subtracted.
                        If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
                        ' Each absence total is copied into its Cap1, so Cap1 mirrors the computed
                        ' figure for anything that reads Cap1 later.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                        ' Because the Cap1 values were just copied from the totals, DAUS gets the
                        ' same eight-concept sum in both Cap1 and Total.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        ' Example: DiasTrabajados 15 plus SEPD 2, minus DVAC 1 and DIASC 0, gives
                        ' 16. Subtracting DAUS 3 leaves DNOM at 13.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If
            End If
            ' Applies to every branch, including captured values, so DNOM is never negative.
            If CONCEPTOS("DNOM").Total < 0 Then
                CONCEPTOS("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes seventh-day days as one sixth of the paid days: DNOM under PagoVigencia "NO", DVIG
    ''' otherwise. The value is kept unrounded in both Cap1 and Total.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, mPER As CLS_PERIODO, mSeptimos As Object,
              CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mPER = mPERIODO
            ' A captured SEPD keeps its Cap1 and skips the weekly rule below.
            If CONCEPTOS("SEPD").Capturado Then
                CONCEPTOS("SEPD").Total = CONCEPTOS("SEPD").Cap1
            Else
                ' Example: DNOM 12 with PagoVigencia "NO" gives SEPD 2. DNOM 13 gives about
                ' 2.1667.
                If gPARAMS02.PagoVigencia = "NO" Then
                    mSeptimos = CONCEPTOS("DNOM").Total / 6
                Else
                    mSeptimos = CONCEPTOS("DVIG").Total / 6
                End If
                CONCEPTOS("SEPD").Cap1 = mSeptimos
                CONCEPTOS("SEPD").Total = mSeptimos
                ' For a 7-day period, SEPD is zeroed in both Cap1 and Total.
                If mPER.Dias = 7 Then
                    CONCEPTOS("SEPD").Cap1 = 0
                    CONCEPTOS("SEPD").Total = 0
                End If
            End If
            ' This recomputation runs even when SEPD was captured. It resets DAUS.Total to the sum
            ' of the eight absence concepts.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds up the totals of every "P" (perception) concept listed in
    ''' gPARAMS02.ConceptosPrevisionSocial into concept 49, then copies that sum into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, mPER As CLS_PERIODO = mPERIODO, mCAD As String, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                    mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' ConceptosPrevisionSocial is a comma-separated list of keys, and only a whole key
                ' counts as a match.
                mCAD = mCONCEPTO.Clave.Trim & ","
                ' Example: a setting of "P01, P02" becomes ",P01,P02," and is searched for
                ' ",P01,", so a key "P0" finds no match.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & mCAD) And mCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' Totals are added onto whatever 49 already holds. This method does not set 49
                    ' to zero first.
                    With CONCEPTOS("49")
                        .Total += mCONCEPTO.Total
                    End With
                End If
            Next
            ' EX49 receives the full accumulated 49 total.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the Exento amounts into EXEN, replacing EXEN's previous total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXEN As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or here. A concept counts when it is a nonzero "P"
                ' concept, and concept 49 counts whatever its type or total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    mEXEN += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = mEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the EXEN total by the FactorSubcidio percentage. EXEN must already be computed.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' With a factor of 0, EXDED and EXNDE are left as they were, not zeroed.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim mDEDUCIBLE As Double, mEXEN As Double, mNODEDUCIBLE As Double, mFactorSubsidio As Double
                mFactorSubsidio = gPARAMS02.FactorSubcidio / 100
                ' Example: EXEN 1000 with a factor of 53 gives EXDED 530 and EXNDE 470, so the two
                ' parts always add back to EXEN.
                mDEDUCIBLE = CONCEPTOS("EXEN").Total * mFactorSubsidio
                mNODEDUCIBLE = CONCEPTOS("EXEN").Total - mDEDUCIBLE

                CONCEPTOS("EXDED").Total = mDEDUCIBLE
                CONCEPTOS("EXNDE").Total = mNODEDUCIBLE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Groups the Gravado amounts by each concept's Reglamento: vacations in money go to PGR1, PTU
    ''' to PGR2 and social prevision to PGR3.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mGR1 As Double = 0, mGR2 As Double = 0, mGR3 As Double = 0
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' Concepts with any other Reglamento are left out of all three totals. Each total
                ' is assigned, so a category with no concepts ends at 0.
                Select Case mCONCEPTO.Reglamento
                    Case TipoPrevision.VACACIONES_EN_DINERO
                        mGR1 += mCONCEPTO.Gravado
                    Case TipoPrevision.PTU
                        mGR2 += mCONCEPTO.Gravado
                    Case TipoPrevision.PREVISION_SOCIAL
                        mGR3 += mCONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = mGR1
            mCONCEPTOS("PGR2").Total = mGR2
            mCONCEPTOS("PGR3").Total = mGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Estimates the employer's social-security provision. It multiplies rates from the newest
    ''' dbPORCIMSS row by either the minimum wage or the worker's SueldoIntegrado, over the period
    ''' days less incapacity and other absences. PROIV, PROCV and the PIMSP total are written from
    ''' these parts.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c_periodo As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR,
                     mFACT_IMSS As Double, mFACT_CMG As Double, mFACT_PDP As Double, mFACT_APP As Double, mFACT_CG As Double,
                         mFACT_INFONAVIT As Double, mFACT_PROV_IV As Double, mFACT_PROV_CV As Double,
                             mFI_CP As Double, mFI_GMP As Double, mFI_PRIMA_PENSION As Double, mFI_EXEDENTE As Double,
                                 mFI_IV As Double, mFI_GUARDERIA As Double, mFI_INFONAVIT As Double,
                                     mFI_IV_SH As Double, mFI_CV_INFONAVIT As Double, mFI_APX As Double,
                                         mRows() As DataRow, mDIAS_EX As Double, mRIE As Double, mRow As DataRow,
                                             mIncapacidad As Double, mRetiro As Double, mCV_INFONAVIT As Double, mDAUS As Integer,
                                                 mDtrab As Double, mDINCAP As Integer, mSmgdf As Double, mDosSmgdf As Double,
                                                     mTresSmgdf As Double, mPrimaRiesgo As Double, mFactor As Integer, mDiasDelMes As Integer,
                                                         mFechaAlta As Date, mComplemento As Integer, mAPINF As Double
            mSmgdf = gPARAMS02.SalarioMinimoDf
            ' The upper wage limit is 25 minimum wages, and the excess threshold below is 3
            ' minimum wages.
            mDosSmgdf = mSmgdf * 25
            mTresSmgdf = mSmgdf * 3
            ' Periods whose category starts with "S" add one extra day to every day base. All
            ' others add none. mComplemento stays 0 throughout this method.
            mFactor = IIf(Mid(c_periodo.Categoria, 1, 1) = "S", 1, 0)
            mDiasDelMes = Date.DaysInMonth(Year(c_periodo.FechaInicial), Month(c_periodo.FechaInicial))
            mComplemento = 0
            ' Takes the newest rate row dated on or before the period's start. If there is none, every
            ' rate stays zero and the provisions come out as zero.
            mRows = dbPORCIMSS.Select("FECHA<=#" & c_periodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If mRows.Length > 0 Then
                mRow = mRows(0)
                mFACT_IMSS = mRow("cfp")
                mFACT_CMG = mRow("cpp")
                mFACT_PDP = mRow("pdp")
                mFACT_APP = mRow("crpp")
                mFACT_PROV_IV = mRow("ivp")
                mFACT_INFONAVIT = mRow("guard")
                mFI_APX = mRow("ivst")
                mRetiro = IIf(Not IsDBNull(mRow("retiro")), mRow("retiro"), 0)
                mCV_INFONAVIT = IIf(Not IsDBNull(mRow("cvp")), mRow("cvp"), 0)
                mAPINF = IIf(Not IsDBNull(mRow("APINF")), mRow("APINF"), 0)
            End If

            ' DAUS is reduced by incapacity days, so incapacity is never subtracted twice where
            ' both are deducted.
            mDAUS = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            mDINCAP = CONCEPTOS("DINCAP").Total

            '  Calculo de la prima del seguro de riesgo del trabajador
            mRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' A worker with no row in gdtREgPATRONALES gets a risk premium of 0, which makes the
            ' risk term zero.
            If mRows.Length > 0 Then
                mRow = mRows(0)
                mRIE = mRow("RIESGO_TRABAJO")
            Else
                mRIE = 0
            End If
            ' The fixed quota uses the minimum wage rather than the worker's wage, over the period
            ' days less incapacity only.
            mFI_CP = mSmgdf * (mPERIODO.Dias + mFactor + mComplemento - mDINCAP) * (mFACT_IMSS / 100)

            ' Only the part of SueldoIntegrado above 3 minimum wages is charged. Example: minimum
            ' 100, SueldoIntegrado 400, 15 days and a cpp rate of 1.1 give 100 × 15 × 0.011 =
            ' 16.5.
            If mTRABAJADOR.SueldoIntegrado > mTresSmgdf Then
                mFI_EXEDENTE = (mTRABAJADOR.SueldoIntegrado - mTresSmgdf) * (mPERIODO.Dias + mFactor + mComplemento - mDINCAP) * (mFACT_CMG / 100)
            Else
                mFI_EXEDENTE = 0
            End If
            mFI_GMP = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactor + mComplemento - mDINCAP) * (mFACT_PDP / 100)
            mFI_PRIMA_PENSION = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactor + mComplemento - mDINCAP) * (mFACT_APP / 100)

            '22/04/2015 se agrega el riesgo de trabajo como provisión
            mFI_IV_SH = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactor + mComplemento - (mDINCAP + mDAUS)) * (mRIE / 100)

            ' At or above 25 minimum wages, the base becomes the minimum wage times the ivst
            ' column instead of the worker's wage. Below that, the wage is used over days less
            ' incapacity and other absences.
            If mTRABAJADOR.SueldoIntegrado >= mDosSmgdf Then
                mFI_IV = mSmgdf * mFI_APX * (mPERIODO.Dias + mFactor - (mDINCAP + mDAUS)) * (mFACT_PROV_IV / 100)
            Else
                mFI_IV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactor + mComplemento - (mDINCAP + mDAUS)) * (mFACT_PROV_IV / 100))
            End If
            ' The rate from the "guard" column is applied to SueldoIntegrado with no wage cap.
            mFI_GUARDERIA = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactor + mComplemento - (mDINCAP + mDAUS)) * (mFACT_INFONAVIT / 100)

            ' Uses the same 25-minimum-wage switch as above, with the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= mDosSmgdf Then
                mFI_INFONAVIT = mSmgdf * mFI_APX * (mPERIODO.Dias + mFactor + mComplemento - (mDINCAP + mDAUS)) * (mCV_INFONAVIT / 100)
                mFI_CV_INFONAVIT = mSmgdf * mFI_APX * (CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + mComplemento) * (mAPINF / 100)

            Else
                mFI_INFONAVIT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + mFactor + mComplemento - (mDINCAP + mDAUS)) * (mCV_INFONAVIT / 100)
                mFI_CV_INFONAVIT = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + mComplemento) * (mAPINF / 100)

            End If
            'Cuando llamas a esta funcion desde un concepto colocas la formula de este concepto 
            CONCEPTOS("PROIV").Total = mFI_IV
            ' PIMSP adds eight parts: fixed quota, excess, pdp, crpp, work risk, ivp, guard and
            ' cvp. PROIV and PROCV hold two of those parts on their own.
            CONCEPTOS("PROCV").Total = mFI_INFONAVIT

            CONCEPTOS("PIMSP").Total = mFI_CP + mFI_EXEDENTE + mFI_GMP + mFI_PRIMA_PENSION + mFI_IV_SH + mFI_IV + mFI_GUARDERIA + mFI_INFONAVIT
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the housing-fund provision as 5% of SueldoIntegrado over the period days, plus any
    ''' extra day, minus DAUS absences.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, c_periodo As CLS_PERIODO = mPERIODO, mDIAS_INF As Integer,
                  CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, mFactor As Integer,
                      mDiasDelMes As Integer, mComplemento As Integer = 0, mAusentismos As Integer
            mFactor = IIf(Mid(c_periodo.Categoria, 1, 1) = "S", 1, 0)
            mDiasDelMes = Date.DaysInMonth(Year(c_periodo.FechaInicial), Month(c_periodo.FechaInicial))
            ' The extra day applies only when all of these hold: a 31-day month, a category
            ' starting with "Q", a period flagged IsMesFin, a worker type starting with "C", and
            ' PagoConfianza enabled.
            If mDiasDelMes = 31 And Mid(c_periodo.Categoria, 1, 1) = "Q" And c_periodo.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mComplemento = 1
            End If
            mAusentismos = CONCEPTOS("DAUS").Total
            ' DAUS is converted to an Integer, so fractional absences are rounded before they are
            ' subtracted.
            mDIAS_INF = (c_periodo.Dias + mFactor + mComplemento) - mAusentismos
            ' Example: SueldoIntegrado 500, 15 days plus 1 extra, minus 2 absences gives 14 days,
            ' and 500 × 14 × 0.05 = 350.
            CONCEPTOS("PINFP").Total = TRABAJADOR.SueldoIntegrado * mDIAS_INF * (5 / 100)
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accrues the Christmas bonus for the days paid in this period. It uses the bonus days from
    ''' dbTIPOSINTEGRACION for the worker type and seniority.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'macros
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS,
                  TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, c_periodo As CLS_PERIODO = mPERIODO,
                      mANTIGUEDAD As Integer, mAUS As Integer, mDIAS_AGUI As Integer,
                          mFactor As Integer, mVAL_AGUI As Double, mRows() As DataRow, mDiasDelMes As Integer, mCOMPLE As Integer
            mFactor = IIf(Mid(c_periodo.Categoria, 1, 1) = "S", 1, 0)
            mDiasDelMes = Date.DaysInMonth(Year(c_periodo.FechaInicial), Month(c_periodo.FechaInicial))
            mAUS = 0
            ' mAUS is an extra paid day, not an absence. It follows the same 31-day rule as the
            ' housing-fund provision.
            If mDiasDelMes = 31 And Mid(c_periodo.Categoria, 1, 1) = "Q" And c_periodo.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mAUS = 1
            End If
            ' Seniority is the completed years of service plus one. A worker hired in December
            ' gets a seniority of 1 in a period ending the following January.
            mANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The lookup matches both the worker type and the seniority year. With no matching
            ' row, mVAL_AGUI stays 0 and AGUI is set to 0.
            mRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            If mRows.Length > 0 Then
                mDIAS_AGUI = mRows(0)("dias_aguinaldo")
                ' Example: 15 bonus days, DNOM 13, SEPD 2, DPEND 0 and one extra day give 16 days.
                ' At a SueldoDiario of 300, that is 15/365 × 16 × 300 ≈ 197.26.
                mVAL_AGUI = (mDIAS_AGUI / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + mAUS) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("AGUI").Total = mVAL_AGUI
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

End Class
