' Computes payroll concepts 52 through 62 for one worker and one period, in a partial class that
' implements I_FORMULARIO. Each method reads and writes CLS_CONCEPTO entries in a shared concept
' collection keyed by code, and a filled capture (Capturado, Cap1 to Cap3) takes precedence over a
' computed figure. Computed paths draw on totals that other concepts hold, such as the day counts
' DVIG, DPEND and DVAC and the amounts 42, 45, PERC, 51 and 52, and on gPARAMS02 and global
' DataTables, so those concepts must already be calculated. Concept 55 reads 52, and 52's Cap1
' path raises DVIG, which 59 later reads. Every method catches any exception, shows it in a
' message box and carries on, so totals keep whatever was assigned before the failure.
Partial Public Class CLS_SYVILIA : Implements I_FORMULARIO

#Region "52 IMSS_"
    ''' <summary>
    ''' Concept 52 comes from captures or, failing those, from the period's rate row and the period
    ''' day counts. Results go into mCONCEPTOS; the function returns no value.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim PERCEPCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSalarioMinimoFC As Double = gPARAMS02.SalarioMinimoDf
            Dim mSalarioMinimoZL As Double = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
            Dim mVEZES_BASE As Integer = PERCEPCIONES("DVIG").Total
            Dim v_52_CAP As CLS_CONCEPTO = mCONCEPTOS("52")
            ' When captured, the first nonzero of Cap1, Cap2 and Cap3 becomes the total, and if
            ' all three are zero the total is 0. No rate lookup is done in this case.
            If v_52_CAP.Capturado Then
                If v_52_CAP.Cap1 <> 0.0 Then
                    v_52_CAP.Total = v_52_CAP.Cap1
                    ' Only the Cap1 path feeds DVIG. Any concept computed after this one that
                    ' reads DVIG, such as 59, sees the larger day count.
                    mCONCEPTOS("DVIG").Total += v_52_CAP.Cap1 ' INDICA QUE AUN SE DEBE SUMAR A LAS VECES BASE 25.10.2017
                ElseIf v_52_CAP.Cap2 <> 0.0 Then
                    v_52_CAP.Total = v_52_CAP.Cap2
                ElseIf v_52_CAP.Cap3 <> 0.0 Then
                    v_52_CAP.Total = v_52_CAP.Cap3
                Else
                    v_52_CAP.Total = 0.0
                End If
            Else
                ' Workers whose integrated salary is below the minimum times 1.0452 pay nothing
                ' here. For example, with a minimum of 100 the threshold is 104.52, so a
                ' SueldoIntegrado of 104 gives 52 = 0 and 52A keeps its value.
                If mTRABAJADOR_.SueldoIntegrado < mSalarioMinimoFC * 1.0452 Then
                    PERCEPCIONES("52").Total = 0.0
                Else
                    ' ### APORTACION ############################################################
                    Dim mDIAS_AGUINALDO_PROVISION As Double

                    mDIAS_AGUINALDO_PROVISION = (PERCEPCIONES("DVAC").Total * PERCEPCIONES("21").Total + PERCEPCIONES("30").Total) / 365

                    Dim mSALARIOS_INTEGRADO_YAUX As Double = (PERCEPCIONES("10").Total + PERCEPCIONES("19").Total + PERCEPCIONES("18").Total + PERCEPCIONES("17").Total + PERCEPCIONES("45").Total) / mTRABAJADOR_.DiasTrabajados
                    Dim mNI_M As Double = mTRABAJADOR_.SueldoIntegrado
                    Dim mARRAY As DataRow()
                    Dim mArrRow As DataRow
                    Dim mIntervaloCesantiaMens As Double
                    Dim mIntervaloCesantiaDiar As Double
                    Dim mDescuento_Utilidad As Double
                    Dim mApatron_Diaria As Double
                    Dim mApatron_Variable_Vto_Excedente As Double
                    Dim mDescuento_Vto_Excedente As Integer
                    Dim mTestado As Integer

                    ' Takes the newest dbPORCIMSS row whose FECHA is not later than the period's
                    ' start. If no row matches, every rate stays 0 and each part below comes out
                    ' as 0, so concept 52 totals 0.
                    mARRAY = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    If mARRAY.Length > 0 Then
                        mArrRow = mARRAY(0)
                        ' Each rate is read from the matching column of the chosen row, and a
                        ' DBNull column gives 0. The cvst and ivst values go into Integer
                        ' variables, so they are rounded to whole numbers.
                        mDescuento_Utilidad = IIf(Not IsDBNull(mArrRow("cpt")), mArrRow("cpt"), 0)
                        mIntervaloCesantiaDiar = IIf(Not IsDBNull(mArrRow("pdt")), mArrRow("pdt"), 0)
                        mIntervaloCesantiaMens = IIf(Not IsDBNull(mArrRow("crpt")), mArrRow("crpt"), 0)
                        mApatron_Diaria = IIf(Not IsDBNull(mArrRow("ivt")), mArrRow("ivt"), 0)
                        mApatron_Variable_Vto_Excedente = IIf(Not IsDBNull(mArrRow("cvt")), mArrRow("cvt"), 0)
                        mDescuento_Vto_Excedente = IIf(Not IsDBNull(mArrRow("cvst")), mArrRow("cvst"), 0)
                        mTestado = IIf(Not IsDBNull(mArrRow("ivst")), mArrRow("ivst"), 0)

                    End If



                    Dim mINCAPACIDADES As Integer
                    Dim mFALTAS As Integer
                    Dim mVARIABLE As Double
                    Dim mOPERACION As Double
                    ' Taxable days are the DVIG base plus pending days, vacation days and the DPXP
                    ' count. The first three quotas also add the DAUS absences, while the last two
                    ' use these days alone.
                    mVEZES_BASE = mVEZES_BASE + PERCEPCIONES("DPEND").Total + PERCEPCIONES("DVAC").Total + PERCEPCIONES("DPXP").Total
                    mFALTAS = PERCEPCIONES("DAUS").Total
                    mINCAPACIDADES = PERCEPCIONES("DINCAP").Total

                    ' ************************************
                    ' INVALIDEZ Y VIDA APORTACION
                    ' ************************************
                    mOPERACION = (mNI_M - (mSalarioMinimoFC * 3)) * (mDescuento_Utilidad / 100) * (mVEZES_BASE + mFALTAS)
                    If mOPERACION < 0.0 Then mOPERACION = 0.0

                    ' ************************************
                    ' RETIRO APORTACION
                    ' ************************************
                    Dim mRetiro_Aportacion As Double = mNI_M * (mIntervaloCesantiaDiar / 100) * (mVEZES_BASE + mFALTAS)

                    ' ************************************
                    ' CESANTIA VEJEZ APORTACION
                    ' ************************************
                    Dim mCesantia_Vejez_Aportacion As Double = mNI_M * (mIntervaloCesantiaMens / 100) * (mVEZES_BASE + mFALTAS)

                    ' ********************
                    ' VARIABLE EXEDENTE
                    ' ********************
                    If mTRABAJADOR_.SueldoIntegrado >= (mTestado * mSalarioMinimoFC) Then
                        mVARIABLE = mSalarioMinimoFC * mTestado _
                                    * (mApatron_Diaria / 100) _
                                    * mVEZES_BASE
                    Else
                        mVARIABLE = mTRABAJADOR_.SueldoIntegrado _
                                    * (mApatron_Diaria / 100) _
                                    * mVEZES_BASE
                    End If

                    ' ********************
                    ' ENFERMEDAD MATERNIDAD
                    ' ********************
                    Dim mApatron_Integrado_Aportacion_Cuota As Double

                    ' This part follows the same cap pattern, using the cvst multiple of the
                    ' minimum as the ceiling and the cvt rate on the base days.
                    If mTRABAJADOR_.SueldoIntegrado >= (mDescuento_Vto_Excedente * mSalarioMinimoFC) Then
                        mApatron_Integrado_Aportacion_Cuota = mSalarioMinimoFC * mDescuento_Vto_Excedente _
                                                            * (mApatron_Variable_Vto_Excedente / 100) _
                                                            * mVEZES_BASE
                    Else
                        mApatron_Integrado_Aportacion_Cuota = mTRABAJADOR_.SueldoIntegrado _
                                                            * (mApatron_Variable_Vto_Excedente / 100) _
                                                            * mVEZES_BASE
                    End If

                    If mOPERACION < 0.0 Then
                        mOPERACION = 0.0
                    End If
                    ' The total is the sum of the five parts. Because every rate defaults to 0
                    ' when no rate row is found, the sum is then 0.
                    PERCEPCIONES("52").Total = mOPERACION + _
                                     mRetiro_Aportacion + _
                                     mCesantia_Vejez_Aportacion + _
                                     mVARIABLE + _
                                     mApatron_Integrado_Aportacion_Cuota
                    ' 52A is cleared only on this computed path, and the capture and
                    ' below-threshold paths leave it untouched.
                    PERCEPCIONES("52A").Total = 0.0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "53 VALES_DESPENSA"

    ''' <summary>
    ''' Concept 53 takes its value from concept 45, so 45 must be computed first, unless a nonzero
    ''' Cap1 is captured.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERCEPCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If PERCEPCIONES("53").Capturado Then
                ' A nonzero Cap1 overwrites both 53 and 45, which changes 45 for any concept read
                ' after this. A captured concept with Cap1 at 0 changes neither total.
                If PERCEPCIONES("53").Cap1 <> 0.0 Then 'SI EXISTE CAPTURA 1 LO CONSIDERA 08/NOV/2016
                    PERCEPCIONES("53").Total = PERCEPCIONES("53").Cap1
                    PERCEPCIONES("45").Total = PERCEPCIONES("53").Cap1
                End If
            Else
                ' When nothing is captured, 53 simply mirrors the total already held in concept
                ' 45.
                PERCEPCIONES("53").Total = PERCEPCIONES("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "54 FONDO_AHORRO_"

    ''' <summary>
    ''' Concepts 54 and its companion 54A both take the total of concept 42, or a nonzero captured
    ''' Cap1. Saldo is set only on the computed path.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERCEPCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If PERCEPCIONES("54").Capturado Then
                ' A captured 54 with Cap1 at 0 leaves 54, 54A and their saldos unchanged.
                If PERCEPCIONES("54").Cap1 <> 0 Then 'SI EXISTE CAPTURA LO CONSIDERA 10/NOV/2016
                    PERCEPCIONES("54").Total = PERCEPCIONES("54").Cap1
                    PERCEPCIONES("54A").Total = PERCEPCIONES("54").Cap1
                End If
            Else
                PERCEPCIONES("54").Total = PERCEPCIONES("42").Total
                PERCEPCIONES("54A").Total = PERCEPCIONES("42").Total
                ' The year-to-date saldo is the annual accumulated amount plus this period's
                ' total. For example, an accumulated 1200 with a total of 100 gives a saldo of
                ' 1300, and with no annual entry the saldo equals the total.
                If mANUALES("54") IsNot Nothing Then
                    PERCEPCIONES("54").Saldo = mANUALES("54").AcumuladoAnual + PERCEPCIONES("54").Total
                    PERCEPCIONES("54A").Saldo = mANUALES("54A").AcumuladoAnual + PERCEPCIONES("54A").Total
                Else
                    PERCEPCIONES("54").Saldo = PERCEPCIONES("54").Total
                    PERCEPCIONES("54A").Saldo = PERCEPCIONES("54A").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "55_PENSION_ALIMENTICIA"
    '55 PENSION ALIMENTICIA
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The captured path copies Cap1 even when it is 0. Otherwise the amount comes from
        ' CalculaPensionAlimenticia using the PERC, 51, 51A and 52 totals, so those must be
        ' computed before 55.
        Try
            Dim tRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pERIODO_ As CLS_PERIODO = mPERIODO
            If DEDUCCIONES("55").Capturado Then
                DEDUCCIONES("55").Total = DEDUCCIONES("55").Cap1
            Else
                ' The basic kardex is loaded on the worker before the calculation is called.
                tRABAJADOR_.LoadKardexBasico()
                DEDUCCIONES("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(tRABAJADOR_.ClaveCompania, tRABAJADOR_.Clave, pERIODO_.TipoNomina, pERIODO_.Clave, DEDUCCIONES("PERC").Total, DEDUCCIONES("51").Total, DEDUCCIONES("51A").Total, DEDUCCIONES("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "56 CREDITO_INFONAVIT"
    'AJUSTE AL INFONAVIT
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' This variant always sets concept 56 to 0, whatever is captured.
        Try
            Dim V_56 As CLS_CONCEPTO = mCONCEPTOS("56")
            V_56.Total = 0
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "56_INFONAVIT_AJUSTE"
    ''' <summary>
    ''' Computes the credit deduction for concept 56 from the worker's credit type, value and days,
    ''' unless a capture supplies it.
    ''' </summary>
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDIAS_BIMESTRE As Double

            Dim mINFONAVIT_Prop As Double

            Dim vc_56 As CLS_CONCEPTO
            Dim mSalarioMinimoDF As Double

            Dim mDESC As Double = 0.0

            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mARRAY As DataRow()
            Dim mVAL_QRY As String
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mTSIDXMES As Double

            ' This holds the number of days in the month of the period's start date, for example
            ' 29 for a period starting in February 2024.
            mDIAS_BIMESTRE = Date.DaysInMonth(mPERIODO_.FechaInicial.Year, mPERIODO_.FechaInicial.Month)

            vc_56 = mCONCEPTOS("56")
            If vc_56.Capturado Then
                If vc_56.Cap1 <> 0 Then
                    vc_56.Total = vc_56.Cap1
                ElseIf vc_56.Cap2 <> 0 Then
                    vc_56.Total = vc_56.Cap2
                ElseIf vc_56.Cap3 <> 0 Then
                    vc_56.Total = vc_56.Cap3
                Else
                    vc_56.Total = 0
                End If
            Else

                ' A Tipo_mov_infonavit of 1 forces 0. When AplicaInfonavit is false, the total is
                ' left as it was.
                If Not (mTRABAJADOR.Tipo_mov_infonavit = 1) Then
                    If mTRABAJADOR.AplicaInfonavit Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional workers use their own day count, floored at 0. The
                            ' others get 7 days for weekly payroll, 15 for biweekly, and the
                            ' period's Dias for any other category.
                            mINFONAVIT_Prop = mTRABAJADOR.DiasCalculoInfonavit 'SE TOMARAN EN CUENTA LOS DIAS COMPLETOS, 26,27,28,29 O 30
                            mVAL_QRY = "" _
                                     & "(cve146='" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(fha194>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and " _
                                     & "fha194<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and " _
                                     & "(tipo IN ('F','O','P','R','S'))"
                            mARRAY = gdtFALTAS.Select(mVAL_QRY)
                            Dim mFALTAS As Integer = 0
                            mVAL_QRY = "" _
                                     & "(CLAVE_TRABAJADOR='" & mTRABAJADOR_.Clave.Trim.Replace("'", "''") & "') and " _
                                     & "(FECHA>='" & Format(mTRABAJADOR_.FechaIniciaCredito, "dd/MM/yyyy") & "' and " _
                                     & "FECHA<='" & Format(mPERIODO_.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            mARRAY = gdtINCAPACIDADES.Select(mVAL_QRY)
                            Dim mINCAPACIDADES As Integer = 0
                            mINFONAVIT_Prop = mINFONAVIT_Prop - mINCAPACIDADES
                            If mINFONAVIT_Prop <= 0 Then mINFONAVIT_Prop = 0

                        Else
                            If mPERIODO_.Categoria = "SEMANAL" Then
                                mINFONAVIT_Prop = 7
                            ElseIf mPERIODO_.Categoria = "QUINCENAL" Then
                                mINFONAVIT_Prop = 15
                            Else
                                mINFONAVIT_Prop = mPERIODO_.Dias
                            End If
                        End If

                        ' Types 1 and 4 are percentage credits. Grants on or before the fixed
                        ' cutoff look up their percentage by the salary-to-minimum ratio, and
                        ' later grants use ValorCredito as the percentage itself.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR_.FechaOtorgamiento <= "30/1/1998" Then
                                Dim mSalarioMinimoZL As Double = GetSalarioMinimo_(mTRABAJADOR_, mPERIODO_)
                                Dim mPCTDESCUENTO As Double
                                Dim mARRAYPORCIMSS As DataRow()
                                ' This ratio of integrated salary to the zone minimum selects the
                                ' table row whose Rango_inferior to Rango_superior range contains
                                ' it. For example, 400 / 100 = 4.
                                mPCTDESCUENTO = (mTRABAJADOR_.SueldoIntegrado / mSalarioMinimoZL)
                                mARRAYPORCIMSS = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & mPCTDESCUENTO & " AND Rango_superior >= " & mPCTDESCUENTO)

                                If mARRAYPORCIMSS.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching
                                    ' percentage column, and any other value is used directly. If
                                    ' no range row matches, mDESC stays 0 and the total becomes 0.
                                    If mTRABAJADOR_.ValorCredito = 20 Then
                                        mDESC = mARRAYPORCIMSS(0)("20%")
                                    ElseIf mTRABAJADOR_.ValorCredito = 25 Then
                                        mDESC = mARRAYPORCIMSS(0)("25%")
                                    ElseIf mTRABAJADOR_.ValorCredito = 30 Then
                                        mDESC = mARRAYPORCIMSS(0)("30%")
                                    Else
                                        mDESC = mTRABAJADOR.ValorCredito
                                    End If
                                End If


                            Else
                                mDESC = mTRABAJADOR.ValorCredito
                            End If
                            ' The deduction is the percentage of integrated salary times days. For
                            ' example, 20 * (400 * 15) / 100 = 1200.
                            vc_56.Total = mDESC * (mTRABAJADOR.SueldoIntegrado * mINFONAVIT_Prop) / 100

                            mTSIDXMES = mTRABAJADOR.SueldoIntegrado * mDIAS_BIMESTRE * (mDESC / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as a monthly amount prorated over 30
                            ' days. For example, 900 / 30 * 15 = 450.
                            vc_56.Total = (mTRABAJADOR.ValorCredito / 30) * mINFONAVIT_Prop
                            mTSIDXMES = mTRABAJADOR.ValorCredito
                            mTSIDXMES = mTSIDXMES / 30
                            mTSIDXMES = mTSIDXMES * mDIAS_BIMESTRE


                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            mSalarioMinimoDF = gPARAMS02.SalarioMinimoDf
                            ' Type 3 expresses the credit in minimums per month. For example, 100
                            ' * 10 / 30 * 15 = 500. Any other credit type leaves the total as it
                            ' was.
                            vc_56.Total = ((mSalarioMinimoDF * mTRABAJADOR.ValorCredito) / 30) * mINFONAVIT_Prop

                            mTSIDXMES = mSalarioMinimoDF * mTRABAJADOR.ValorCredito
                            mTSIDXMES = mTSIDXMES / 30
                            mTSIDXMES = mTSIDXMES * mDIAS_BIMESTRE


                        End If

                    End If
                Else
                    vc_56.Total = 0.0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Concept 56A takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado, and
    ''' it keeps its existing total when all three are zero.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Not (DEDUCCIONES("56A").Cap1 = 0) Then
                DEDUCCIONES("56A").Total = DEDUCCIONES("56A").Cap1
            ElseIf Not (DEDUCCIONES("56A").Cap2 = 0) Then
                DEDUCCIONES("56A").Total = DEDUCCIONES("56A").Cap2
            ElseIf Not (DEDUCCIONES("56A").Cap3 = 0) Then
                DEDUCCIONES("56A").Total = DEDUCCIONES("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is set from Cap1 only when 56B is captured, even if Cap1 is 0, and is otherwise
    ''' left as it was.
    ''' </summary>
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If DEDUCCIONES("56B").Capturado Then
                DEDUCCIONES("56B").Total = DEDUCCIONES("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is set from Cap1 only when 56C is captured, even if Cap1 is 0, and is otherwise
    ''' left as it was.
    ''' </summary>
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If DEDUCCIONES("56C").Capturado Then
                DEDUCCIONES("56C").Total = DEDUCCIONES("56C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function

    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Cap1 wins when it is nonzero or when the concept is captured, so a captured 57 with
            ' Cap1 at 0 totals 0 even if Cap2 is set. Otherwise Cap2, then Cap3, is used, and when
            ' all are zero the total is kept.
            If Not (DEDUCCIONES("57").Cap1 = 0) Or DEDUCCIONES("57").Capturado Then
                DEDUCCIONES("57").Total = DEDUCCIONES("57").Cap1
            ElseIf Not (DEDUCCIONES("57").Cap2 = 0) Then
                DEDUCCIONES("57").Total = DEDUCCIONES("57").Cap2
            ElseIf Not (DEDUCCIONES("57").Cap3 = 0) Then
                DEDUCCIONES("57").Total = DEDUCCIONES("57").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured 58 totals Cap1, which may be 0. Otherwise the fixed union fee applies
            ' only to CategoriaFactor "S" with a nonzero parameter, and in any other case the
            ' total is left as it was.
            If DEDUCCIONES("58").Capturado Then
                If Not (DEDUCCIONES("58").Cap1 = 0) Then
                    DEDUCCIONES("58").Total = DEDUCCIONES("58").Cap1
                Else
                    DEDUCCIONES("58").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                    DEDUCCIONES("58").Total = gPARAMS02.CuotaSindicalMonto
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim INCAPACIDADES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim FALTAS As CLS_COLLECTION_CONCEPTOS = mANUALES
            ' A captured 58A totals Cap1 or 0. Otherwise the registration fee needs all three of
            ' the following conditions.
            If INCAPACIDADES("58A").Capturado Then
                If Not (INCAPACIDADES("58A").Cap1 = 0) Then
                    INCAPACIDADES("58A").Total = INCAPACIDADES("58A").Cap1

                Else
                    INCAPACIDADES("58A").Total = 0
                End If
            Else
                ' The last movement must be "A" (in any letter case), the worker type must be SA
                ' or SB, and either the movement date falls within the period or DPEND is above 0.
                ' Inside the last group, And binds before Or.
                If (Not (mTRABAJADOR.UltimoMovimiento Is Nothing) AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") _
                   And (mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB") _
                   And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or INCAPACIDADES("DPEND").Total > 0) Then
                    INCAPACIDADES("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

#Region "59_ALIMENTOS_"
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO_ As CLS_PERIODO = mPERIODO
            Dim UMA As Double = gPARAMS02.SalarioMinimoDf
            ' The cafeteria threshold is 2.4 times the minimum. For example, a minimum of 100
            ' gives 240.
            Dim mAplicaDescuentoComedor As Double = UMA * 2 * 1.2
            If DEDUCCIONES("59").Capturado Then
                If Not (DEDUCCIONES("59").Cap1 = 0) Then
                    DEDUCCIONES("59").Total = DEDUCCIONES("59").Cap1
                Else
                    DEDUCCIONES("59").Total = 0
                End If
            Else
                ' A captured 59 totals Cap1 or 0. Uncaptured, the discount applies only above the
                ' threshold and when the DescuentoComedor parameter is on, and otherwise the total
                ' is kept.
                If mTRABAJADOR_.SueldoDiario > mAplicaDescuentoComedor AndAlso gPARAMS02.DescuentoComedor Then
                    Dim mDIAS As Integer
                    mDIAS = DEDUCCIONES("DVIG").Total + DEDUCCIONES("DPEND").Total
                    ' The discount is 0.2 of the minimum per day over DVIG plus DPEND. For
                    ' example, 100 * 0.2 * 15 = 300. DVIG may already include a 52 Cap1 added
                    ' earlier.
                    DEDUCCIONES("59").Total = UMA * 0.2 * mDIAS
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the total regardless of Capturado, and when
    ''' all three are zero the total is kept.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not (DEDUCCIONES("60A").Cap1 = 0) Then
                DEDUCCIONES("60A").Total = DEDUCCIONES("60A").Cap1
            ElseIf Not (DEDUCCIONES("60A").Cap2 = 0) Then
                DEDUCCIONES("60A").Total = DEDUCCIONES("60A").Cap2
            ElseIf Not (DEDUCCIONES("60A").Cap3 = 0) Then
                DEDUCCIONES("60A").Total = DEDUCCIONES("60A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the same rule as 60A: the first nonzero capture wins, and otherwise the existing
    ''' total stays.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not (DEDUCCIONES("60B").Cap1 = 0) Then
                DEDUCCIONES("60B").Total = DEDUCCIONES("60B").Cap1
            ElseIf Not (DEDUCCIONES("60B").Cap2 = 0) Then
                DEDUCCIONES("60B").Total = DEDUCCIONES("60B").Cap2
            ElseIf Not (DEDUCCIONES("60B").Cap3 = 0) Then
                DEDUCCIONES("60B").Total = DEDUCCIONES("60B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the total, and when all three are zero the
    ''' total is kept.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim DEDUCCIONES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Not (DEDUCCIONES("61").Cap1 = 0) Then
                DEDUCCIONES("61").Total = DEDUCCIONES("61").Cap1
            ElseIf Not (DEDUCCIONES("61").Cap2 = 0) Then
                DEDUCCIONES("61").Total = DEDUCCIONES("61").Cap2
            ElseIf Not (DEDUCCIONES("61").Cap3 = 0) Then
                DEDUCCIONES("61").Total = DEDUCCIONES("61").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 is considered, regardless of Capturado, and a zero Cap1 sets the total to 0 rather
    ''' than keeping it.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("62").Cap1 <> 0 Then
                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
            Else
                mCONCEPTOS("62").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

End Class
