' Computes payroll deduction concepts for one worker and period: IMSS social-security quotas (52,
' 52A, 52D), union dues and pantry vouchers (53 to 53D), savings fund (54, 54D), alimony (55) and
' Infonavit housing credit (56, 56B). Each routine reads and writes concept totals in place on the
' concept collection passed in, addressed by string key, and returns nothing. A captured (manually
' entered) amount overrides the calculation. Several routines read totals that others fill: 53D
' uses 53, 54 copies 42, 55 uses 51 to 51C, 52, PERC and NOGR, and d_52_Imss writes 52A. The
' callers must therefore run those concepts first. Any exception is shown in a message box and
' swallowed, leaving totals as far as they got.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS.DATA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

#Region "PERCEPCIONES"


#Region "CONCEPTOS POR RELACION LABORAL"

#Region "Cuotas IMSS"


    ''' <summary>
    ''' Builds the worker IMSS quota from five parts, each rate times a salary base times a day
    ''' count. It takes the most recent rate row from dbPORCIMSS and writes the sum into 52 and the
    ''' two retirement parts into 52A. A captured value short-circuits everything, and a daily
    ''' salary at or below the minimum wage forces 52 to zero while leaving 52A as it was. The
    ''' function's return value is never set.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String) As Object

        Dim ClaveCategoria As String
        Dim mSalBim As Double
        Dim mCUPO As Double 'CUOTA PATRONAL PARA ENFERMEDADES Y MATERNIDAD
        Dim mCAPOBRERO As Double 'CUOTA OBERA PARA ENFERMEDADES Y MATERNIDAD
        Dim mPDTIMSS As Double 'PRIMA DE RIESGOS DE TRABAJO
        Dim mIVDPLAZOS As Double 'INVALIDES Y VIDA
        Dim mCPD As Double 'CESANTIA PARA DESEMPLEO
        Dim mCV As Integer 'CUOTA VEJEZ
        Dim mIV As Integer 'INVALIDEZ y VIDA
        Dim mDiasConfianza As Integer
        Dim mcuenta As DataRow()
        Dim mrow As DataRow
        Dim TOTA As Double
        Dim TOT As Double
        Dim Itota As Double
        Dim IMSS_CASIFICACION As Integer
        Dim IMSS_CASIFICACIONT As Integer
        Dim mDiasBimestre As Integer
        Dim TOTA_DVIG As Double
        Dim TOT_DVIG As Double
        Dim CACIMSS As Integer
        Dim CTACIMSS As Integer
        Dim mCollector As CLS_COLLECTION_CONCEPTOS
        Dim mConcepto2 As CLS_CONCEPTO
        Dim mTrabajador2 As CLS_TRABAJADORc
        Dim mPeriodo2 As CLS_PERIODO
        Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS

        Dim mTope3SMGDF As Double
        Dim mFactor14 As Integer

        Try

            mCollector = mCONCEPTOS
            mPeriodo2 = mPERIODO
            mTrabajador2 = mTRABAJADOR
            mANUALES2 = mANUALES
            ' The base wage for every cap and threshold below is the UMA daily value when concept
            ' 52 has AplicaUma = "SI", otherwise the minimum wage; e.g. with UMA 100, three times
            ' base is 300.
            mSalBim = IIf(mCollector("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            mTope3SMGDF = IIf(mCollector("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Holds the number of days in the month where the period starts (31 for a January
            ' start). It is only used to test for 31-day months.
            mDiasBimestre = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim VACACIONESPAGADAS As Integer
            VACACIONESPAGADAS = mANUALES2("DAUS").AcumuladoMensual
            VACACIONESPAGADAS = VACACIONESPAGADAS - (mANUALES2("DINCAP").AcumuladoMensual + mANUALES2("DIASM").AcumuladoMensual + mANUALES2("DIAST").AcumuladoMensual)
            If mFactor14 >= 7 Then
                VACACIONESPAGADAS = VACACIONESPAGADAS - 7
            Else
                VACACIONESPAGADAS = 0
            End If

            Dim VACACIONESPAGADAS2 As Integer
            ' Days of DAUS in this period minus the period's incapacity and absence days (DINCAP,
            ' DIASM, DIAST); e.g. DAUS 5 and 3 such days gives 2. This is removed from the two
            ' retirement-branch day counts below.
            VACACIONESPAGADAS2 = mCollector("DAUS").Total
            VACACIONESPAGADAS2 = VACACIONESPAGADAS2 - (mCollector("DINCAP").Total + mCollector("DIASM").Total + mCollector("DIAST").Total)
            Dim VACACIONESPAGADASFINAL As Integer
            VACACIONESPAGADASFINAL = VACACIONESPAGADAS + VACACIONESPAGADAS2
            VACACIONESPAGADASFINAL = IIf(VACACIONESPAGADASFINAL < 0, 0, VACACIONESPAGADASFINAL)

            ' The starting day count is validity days (DVIG) plus pending days (DPEND).
            CACIMSS = mCollector("DVIG").Total + mCollector("DPEND").Total
            mDiasConfianza = 0

            ' One extra day is added only on a normal run (operacion "N"), in a 31-day month, for
            ' a Q or M period that closes the month, for category C workers, and only when
            ' PagoConfianza is on. For example, a second fortnight of March with 15 DVIG days
            ' counts 16.
            If mDiasBimestre = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTrabajador2.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                mDiasConfianza = 1
            End If
            mConcepto2 = mCollector("52")
            CACIMSS = CACIMSS + mDiasConfianza

            Dim CACIMSS_PATRON As Integer
            Dim CACIMSS_OBRERO As Integer
            Dim CACIMSS_RIESGO As Integer
            Dim CACIMSS_DOCUSAL As Integer
            Dim CACIMSS_INCAPA As Integer

            ' Every branch drops incapacity and absence days, and the last two also drop
            ' VACACIONESPAGADAS2; e.g. CACIMSS 16 with DINCAP 2, DIAST 1 and VACACIONESPAGADAS2 2
            ' gives 13 for patron/obrero/riesgo and 11 for docusal/incapa.
            CACIMSS_PATRON = CACIMSS - (mCollector("DINCAP").Total + mCollector("DIASM").Total + mCollector("DIAST").Total)
            CACIMSS_OBRERO = CACIMSS - (mCollector("DINCAP").Total + mCollector("DIASM").Total + mCollector("DIAST").Total)
            CACIMSS_RIESGO = CACIMSS - (mCollector("DINCAP").Total + mCollector("DIASM").Total + mCollector("DIAST").Total)
            CACIMSS_DOCUSAL = CACIMSS - VACACIONESPAGADAS2 - (mCollector("DINCAP").Total + mCollector("DIASM").Total + mCollector("DIAST").Total)
            CACIMSS_INCAPA = CACIMSS - VACACIONESPAGADAS2 - (mCollector("DINCAP").Total + mCollector("DIASM").Total + mCollector("DIAST").Total)

            ' Clamping at zero keeps a period with more excluded days than worked days from
            ' producing a negative quota.
            CACIMSS_PATRON = IIf(CACIMSS_PATRON < 0, 0, CACIMSS_PATRON)
            CACIMSS_OBRERO = IIf(CACIMSS_OBRERO < 0, 0, CACIMSS_OBRERO)
            CACIMSS_RIESGO = IIf(CACIMSS_RIESGO < 0, 0, CACIMSS_RIESGO)
            CACIMSS_DOCUSAL = IIf(CACIMSS_DOCUSAL < 0, 0, CACIMSS_DOCUSAL)
            CACIMSS_INCAPA = IIf(CACIMSS_INCAPA < 0, 0, CACIMSS_INCAPA)

            ' A captured amount takes the first non-zero of Cap1, Cap2, Cap3, else 0. Exit
            ' Function skips the calculation, so 52A keeps its prior value.
            If mConcepto2.Capturado = True Then
                If mConcepto2.Cap1 <> 0 Then
                    mConcepto2.Total = mConcepto2.Cap1
                Else
                    If mConcepto2.Cap2 <> 0 Then
                        mConcepto2.Total = mConcepto2.Cap2
                    Else
                        If mConcepto2.Cap3 <> 0 Then
                            mConcepto2.Total = mConcepto2.Cap3
                        Else
                            mConcepto2.Total = 0
                        End If
                    End If
                End If

                Exit Function

            End If

            ' This cut-off always compares against the minimum wage, even when the concept uses
            ' UMA for its base.
            If mTrabajador2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                mCollector("52").Total = 0
            Else

                Dim mCuota As Double
                Dim PVAC As Double
                mCuota = (mCollector("DVAC").Total * mCollector("21").Total + mCollector("30").Total) / 365

                PVAC = (mCollector("10").Total + mCollector("19").Total + mCollector("18").Total + mCollector("17").Total + mCollector("45").Total) / CACIMSS

                Dim SIBASE As Double
                SIBASE = mTrabajador2.SueldoIntegrado
                ' Filtering on FECHA up to now and sorting descending puts the newest applicable
                ' rate row first. If no row qualifies, all rates stay 0 and every part computes as
                ' 0.
                mcuenta = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                If mcuenta.Length > 0 Then
                    mrow = mcuenta(0)
                    ' mCV and mIV are Integer, so the cvst and ivst multipliers are rounded to
                    ' whole numbers when assigned.
                    mCUPO = IIf(Not IsDBNull(mrow("cpt")), mrow("cpt"), 0) 'CUOTA PATRONAL PARA ENFERMEDADES Y MATERNIDAD
                    mCAPOBRERO = IIf(Not IsDBNull(mrow("pdt")), mrow("pdt"), 0) 'CUOTA OBERA PARA ENFERMEDADES Y MATERNIDAD
                    mPDTIMSS = IIf(Not IsDBNull(mrow("crpt")), mrow("crpt"), 0) 'PRIMA DE RIESGOS DE TRABAJO
                    mIVDPLAZOS = IIf(Not IsDBNull(mrow("ivt")), mrow("ivt"), 0) 'INVALIDES Y VIDA
                    mCPD = IIf(Not IsDBNull(mrow("cvt")), mrow("cvt"), 0) 'CESANTIA PARA DESEMPLEO
                    mCV = IIf(Not IsDBNull(mrow("cvst")), mrow("cvst"), 0) 'CUOTA VEJEZ
                    mIV = IIf(Not IsDBNull(mrow("ivst")), mrow("ivst"), 0) 'INVALIDEZ y VIDA
                End If

                ' Only the salary above three times the base is charged; e.g. SIBASE 500, base
                ' 100, rate 0.4 and 15 days give (500 − 300) × 0.004 × 15 = 12. A salary under
                ' three times the base gives a negative product, which is clamped to 0 next.
                TOTA = (SIBASE - (mSalBim * 3)) * (mCUPO / 100) * CACIMSS_PATRON


                If TOTA < 0 Then
                    TOTA = 0

                End If


                ' Applied to the whole integrated salary with no cap; e.g. 500 × 0.0025 × 15 =
                ' 18.75.
                TOT = SIBASE * (mCAPOBRERO / 100) * CACIMSS_OBRERO

                ' Uses the crpt rate with the same uncapped salary and the riesgo day count.
                ITOTA = SIBASE * (mPDTIMSS / 100) * CACIMSS_RIESGO

                ' The salary is capped at mIV times the base; e.g. mIV 25 and base 100 cap it at
                ' 2500, so a 3000 salary is charged as 2500 × rate × days.
                If mTrabajador2.SueldoIntegrado >= (mIV * mSalBim) Then
                    TOTA_DVIG = (mSalBim * mIV * (mIVDPLAZOS / 100)) * (CACIMSS_DOCUSAL)
                Else
                    TOTA_DVIG = (mTrabajador2.SueldoIntegrado * (mIVDPLAZOS / 100)) * (CACIMSS_DOCUSAL)
                End If

                ' Same capping with the mCV multiplier and cvt rate over the incapa day count.
                If mTrabajador2.SueldoIntegrado >= (mCV * mSalBim) Then
                    TOT_DVIG = (mSalBim * mCV * (mCPD / 100)) * (CACIMSS_INCAPA)
                Else
                    TOT_DVIG = (mTrabajador2.SueldoIntegrado * (mCPD / 100)) * (CACIMSS_INCAPA)

                End If

                If TOTA < 0 Then
                    TOTA = 0

                End If

                ' 52 holds all five parts. 52A below gets only the two capped parts, so 52A is
                ' always part of 52 when both come from this calculation.
                mCollector("52").Total = TOTA + TOT + ITOTA + TOTA_DVIG + TOT_DVIG

                mCollector("52A").Total = TOTA_DVIG + TOT_DVIG

            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When 52A is captured, Cap1 replaces whatever d_52_Imss wrote. Otherwise that value stays.
    ''' Exento and Gravado are zeroed in every case, so 52A never feeds taxable or exempt income.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            mCollection = mCONCEPTOS

            If mCollection("52A").Capturado = True Then
                mCollection("52A").Total = mCollection("52A").Cap1
            End If

            mCollection("52A").Exento = 0
            mCollection("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The devolution is only ever set from Cap1 when captured; it is never computed. Exento and
    ''' Gravado are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            mCollection = mCONCEPTOS
            If mCollection("52D").Capturado = True Then
                mCollection("52D").Total = mCollection("52D").Cap1
            End If
            mCollection("52D").Exento = 0
            mCollection("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Keeps 53 and 45 equal after the call. A captured Cap1 is written into both, while an
    ''' uncaptured 53 copies the current 45 total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajador2 As CLS_TRABAJADORc
            Dim mPeriodo2 As CLS_PERIODO
            mCollection = mCONCEPTOS
            mTrabajador2 = mTRABAJADOR
            mPeriodo2 = mPERIODO

            If mCollection("53").Capturado Then
                mCollection("53").Total = mCollection("53").Cap1
                mCollection("45").Total = mCollection("53").Cap1
            Else
                mCollection("53").Total = mCollection("45").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-only pattern as 52A: the total changes only when captured, and Exento and
    ''' Gravado are always reset to 0.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            mCollection = mCONCEPTOS
            If mCollection("53A").Capturado = True Then
                mCollection("53A").Total = mCollection("53A").Cap1
            End If

            mCollection("53A").Exento = 0
            mCollection("53A").Gravado = 0


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Capture-only: an uncaptured 53B keeps its prior total, and unlike 53A its Exento and Gravado
    ''' are not touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajador2 As CLS_TRABAJADORc
            Dim mPeriodo2 As CLS_PERIODO
            mCollection = mCONCEPTOS
            mTrabajador2 = mTRABAJADOR
            mPeriodo2 = mPERIODO

            If mCollection("53B").Capturado = True Then
                mCollection("53B").Total = mCollection("53B").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Capture-only, like 53B: without a capture the total is left as it came in.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajador2 As CLS_TRABAJADORc
            Dim mPeriodo2 As CLS_PERIODO
            mCollection = mCONCEPTOS
            mTrabajador2 = mTRABAJADOR
            mPeriodo2 = mPERIODO

            If mCollection("53C").Capturado = True Then
                mCollection("53C").Total = mCollection("53C").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, a value is computed only for company "002" on a month-closing period with
    ''' TipoFactor SPA, SNA or SMB. It is 0.1% of 53, so 53 must already be set; e.g. 53 = 2000
    ''' gives 2. In every other case 53D keeps its prior total.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajador2 As CLS_TRABAJADORc
            Dim mPeriodo2 As CLS_PERIODO
            mCollection = mCONCEPTOS
            mTrabajador2 = mTRABAJADOR
            mPeriodo2 = mPERIODO

            If mCollection("53D").Capturado = True Then
                mCollection("53D").Total = mCollection("53D").Cap1
            Else
                If mTrabajador2.ClaveCompania.Trim = "002" And mPeriodo2.IsMesFin = True And (mTrabajador2.TipoFactor.Trim = "SPA" Or mTrabajador2.TipoFactor.Trim = "SNA" Or mTrabajador2.TipoFactor.Trim = "SMB") Then
                    mCollection("53D").Total = mCollection("53").Total * 0.001
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture with a non-zero Cap1 sets both 54 and 54A. A capture with Cap1 = 0 leaves both
    ''' unchanged rather than zeroing them. Without a capture both mirror concept 42, except that
    ''' TipoNomina 6 forces both to 0.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            Dim mPeriodo2 As CLS_PERIODO

            mCollection = mCONCEPTOS
            mPeriodo2 = mPERIODO

            If mCollection("54").Capturado = True Then
                If mCollection("54").Cap1 <> 0 Then
                    mCollection("54").Total = mCollection("54").Cap1
                    mCollection("54A").Total = mCollection("54").Cap1
                End If
            Else

                mCollection("54").Total = mCollection("42").Total
                mCollection("54A").Total = mCollection("42").Total
                If mPeriodo2.TipoNomina = 6 Then
                    mCollection("54").Total = 0
                    mCollection("54A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: 54D is set from Cap1 when captured and otherwise left unchanged.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajador2 As CLS_TRABAJADORc
            Dim mPeriodo2 As CLS_PERIODO
            mCollection = mCONCEPTOS
            mTrabajador2 = mTRABAJADOR
            mPeriodo2 = mPERIODO

            If mCollection("54D").Capturado = True Then
                mCollection("54D").Total = mCollection("54D").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The alimony amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia, after loading the
    ''' worker's basic kardex. It is given total perceptions (PERC), ISR as 51 + 51B + 51C with 51A
    ''' passed on its own, the IMSS quota 52, six zero arguments and NOGR. All of these must be
    ''' computed before this routine runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTrabajador2 As CLS_TRABAJADORc
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            Dim mPeriodo2 As CLS_PERIODO
            Dim mAntiguac As Double

            mTrabajador2 = mTRABAJADOR
            mCollection = mCONCEPTOS
            mPeriodo2 = mPERIODO
            If mCollection("55").Capturado = True Then
                mCollection("55").Total = mCollection("55").Cap1
            Else
                Dim mISRis51_51A_51B_51C As Double 'Isr de neto gravado 
                mISRis51_51A_51B_51C = mCollection("51").Total + mCollection("51B").Total + mCollection("51C").Total
                mTrabajador2.LoadKardexBasico()
                mCollection("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia _
                       (mTrabajador2.ClaveCompania, _
                        mTrabajador2.Clave, _
                        mPeriodo2.TipoNomina, _
                         mPeriodo2.Clave, _
                         mCollection("PERC").Total, _
                         mISRis51_51A_51B_51C, _
                         mCollection("51A").Total, _
                         mCollection("52").Total, 0, 0, 0, 0, 0, 0, mCollection("NOGR").Total _
                        )

            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Infonavit credit deduction 56 from the credit type, a day count and, for
    ''' percentage credits, the integrated salary. A captured value wins. A suspended movement
    ''' (Tipo_mov_infonavit 1) forces 0. Credit types outside 1 to 4 leave the total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mConcepto As CLS_CONCEPTO
        Dim mPeriodo2 As CLS_PERIODO
        Dim mCollector As CLS_COLLECTION_CONCEPTOS
        Dim mTrabajador2 As CLS_TRABAJADORc
        Dim DIASBIM As Double
        Dim mDiasBimestre As Double
        Dim DiasLab As Double

        Dim mInfonavit As Double = 0

        Dim Faltas As DataRow()

        Dim r_count As Integer
        Dim mFLT As String
        Try
            Dim FriendInfonavit As Double
            mPeriodo2 = mPERIODO
            mCollector = mANUALES
            mTrabajador2 = mTRABAJADOR

            ' DIASBIM is 30 for category C workers and the calendar days of the starting month for
            ' everyone else.
            DIASBIM = IIf(mTrabajador2.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPeriodo2.FechaInicial.Year, mPeriodo2.FechaInicial.Month))
            Dim mDiasConfianza As Integer

            mDiasConfianza = 0

            ' Same extra day rule as in d_52_Imss but without the operacion check, so it applies
            ' on any run type.
            If DateTime.DaysInMonth(mPeriodo2.FechaInicial.Year, mPeriodo2.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTrabajador2.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                mDiasConfianza = 1
            End If
            mConcepto = mCONCEPTOS("56")

            If mConcepto.Capturado Then

                ' Uses the first non-zero of Cap1, Cap2 and Cap3, else 0, then exits without
                ' calculating.
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                Else
                    If mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    Else
                        If mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                End If
                Exit Function
            End If

            Dim D_Minimopatron As Double

            If mTrabajador2.Tipo_mov_infonavit <> 1 Then  'tipo_mov_infonavit 1=suspendido/2=baja
                If mTrabajador2.TipoCredito = 1 Or mTrabajador2.TipoCredito = 2 Or mTrabajador2.TipoCredito = 3 Or mTrabajador2.TipoCredito = 4 Then
                    If mTrabajador2.InfonavitProporcional Then  'Proporcional al periodo o bimetre--Si se aplica 20/10/2016

                        ' In proportional mode the day count starts from DiasCalculoInfonavit and
                        ' loses one day per absence or incapacity record dated from the credit
                        ' start to the period end.
                        DiasLab = mTrabajador2.DiasCalculoInfonavit

                        'Faltas--------------------------
                        mFLT = "(cve146='" & mTrabajador2.Clave.Trim & "') and (fha194>='" & Format(mTrabajador2.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPeriodo2.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        ' Only absence rows of type F, O, P, R or S count; each matching row
                        ' subtracts one day.
                        Faltas = gdtFALTAS.Select(mFLT)
                        r_count = Faltas.Length
                        'Incapacidades------------------
                        mFLT = "(CLAVE_TRABAJADOR='" & mTrabajador2.Clave.Trim & "') and (FECHA>='" & Format(mTrabajador2.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPeriodo2.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        Faltas = gdtINCAPACIDADES.Select(mFLT)
                        r_count = r_count + Faltas.Length
                        '''Dias proporcionales.
                        DiasLab = DiasLab - r_count
                        ' More records than days yields 0 days, so the deduction cannot turn
                        ' negative.
                        If DiasLab <= 0 Then
                            DiasLab = 0 'Base cero
                        End If
                        '----
                    Else
                        'Dias sueldo del periodo
                        DiasLab = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total 'Base Normal
                        DiasLab = DiasLab + mDiasConfianza
                    End If
                    'TIPO DE CALCULO---------------------------------------
                    'TIPO DE CREDITO-----------------------------------------------------------------------

                    If mTrabajador2.TipoCredito = 1 Or mTrabajador2.TipoCredito = 4 Then
                        '----------------------------------------------------------------------------------
                        If mTrabajador2.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                            ' Credits granted on or before 30 January 1998 look up their
                            ' percentage by salary measured in multiples of the base wage.
                            D_Minimopatron = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim miv9 As Double
                            miv9 = mTrabajador2.SueldoIntegrado / D_Minimopatron
                            Dim DESCINFO() As DataRow
                            ' The lower bound is exclusive and the upper inclusive; e.g.
                            ' SueldoIntegrado 400 with base 100 gives 4, matching a row with
                            ' Rango_inferior < 4 and Rango_superior >= 4.
                            DESCINFO = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & miv9 & _
                                                              " AND Rango_superior >= " & miv9)
                            If DESCINFO.Length > 0 Then
                                ' ValorCredito 20, 25 or 30 selects that table column; any other
                                ' value is itself used as the percentage. If no row matches,
                                ' mInfonavit stays 0.
                                If mTrabajador2.ValorCredito = 20 Then
                                    mInfonavit = DESCINFO(0)("20%")
                                ElseIf mTrabajador2.ValorCredito = 25 Then
                                    mInfonavit = DESCINFO(0)("25%")
                                ElseIf mTrabajador2.ValorCredito = 30 Then
                                    mInfonavit = DESCINFO(0)("30%")
                                Else
                                    mInfonavit = mTrabajador2.ValorCredito
                                End If
                            End If

                        Else
                            mInfonavit = mTrabajador2.ValorCredito
                        End If

                        ' A percentage of salary times days; e.g. 20% with SueldoIntegrado 400 and
                        ' 15 days gives 20 × 400 × 15 / 100 = 1200.
                        mConcepto.Total = (mInfonavit * (mTrabajador2.SueldoIntegrado * DiasLab)) / 100

                        FriendInfonavit = mTrabajador2.SueldoIntegrado * DIASBIM * (mInfonavit / 100)

                    ElseIf mTrabajador2.TipoCredito = 2 Then

                        ' ValorCredito is a fixed monthly amount spread over DIASBIM; e.g. 3000 /
                        ' 30 × 15 days = 1500.
                        mConcepto.Total = (mTrabajador2.ValorCredito / DIASBIM) * DiasLab

                        FriendInfonavit = mTrabajador2.ValorCredito

                        FriendInfonavit = (FriendInfonavit / 30) * DIASBIM
                    ElseIf mTrabajador2.TipoCredito = 3 Then
                        ' ValorCredito is a multiple of a daily factor: FactorSubcidio when
                        ' positive, else the UMA or minimum-wage base. It is doubled and spread
                        ' over the period's Dias_Bim; e.g. 100 × 20 × 2 / 61 × 15 ≈ 983.61.
                        If gPARAMS02.FactorSubcidio > 0 Then
                            Dim bbb As Object = gPARAMS02.FactorSubcidio
                            mConcepto.Total = bbb * mTrabajador2.ValorCredito * 2 / mPeriodo2.Dias_Bim * DiasLab
                            FriendInfonavit = bbb * mTrabajador2.ValorCredito
                            FriendInfonavit = (FriendInfonavit / 30) * DIASBIM
                        Else
                            D_Minimopatron = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mConcepto.Total = D_Minimopatron * mTrabajador2.ValorCredito * 2 / mPeriodo2.Dias_Bim * DiasLab
                            FriendInfonavit = D_Minimopatron * mTrabajador2.ValorCredito
                            FriendInfonavit = (FriendInfonavit / 30) * DIASBIM
                        End If
                    End If
                End If

            Else
                ' A suspended credit movement produces a zero deduction whatever the credit type.
                mConcepto.Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capture-only: 56B takes Cap1 when captured and is never computed otherwise.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCollection As CLS_COLLECTION_CONCEPTOS
            Dim mTrabajador2 As CLS_TRABAJADORc
            Dim mPeriodo2 As CLS_PERIODO
            mCollection = mCONCEPTOS
            mTrabajador2 = mTRABAJADOR
            mPeriodo2 = mPERIODO

            If mCollection("56B").Capturado = True Then
                mCollection("56B").Total = mCollection("56B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

#End Region
#End Region
#End Region
End Class
