' Computes payroll deductions for one worker and period: a social security contribution split into
' five parts, its pension share, pantry vouchers, union fees, savings fund, alimony and a housing
' credit. Every method takes the same worker, period and concept collection and writes its results
' into that collection's concepts by key; none sets a return value. Some methods read totals that
' others write, such as 45, 52 and 53, so a value depends on which method ran last. A captured
' concept usually overrides the calculation. Any exception is shown in a message box and
' swallowed, leaving concepts partly updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data
Imports LORVAVEX.ZALBENO

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Builds concept 52 from the latest rate row in dbPORCIMSS and the day counts in the
    ''' collection, and also sets 52A to the sum of the two capped parts. If the daily salary is
    ''' under the threshold, 52 is zeroed and 52A is left unchanged.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrabj As CLS_TRABAJADORc = mTRABAJADOR
            Dim mAum As CLS_CONCEPTO
            Dim mCol2 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim Cuota As Double
            Dim factor As Double
            Dim mDiasMesDF As Integer
            Dim mDiasIncluirAusentismo As Integer
            Dim mDiasIncluirIncapacidad As Integer
            Dim mDiasIncluirInjustificado As Integer
            Dim mDiasCuota As Integer
            Dim mDiasAusentismoTotal As Integer
            Dim DiasPagar As Integer
            Dim ausentismos As Integer
            Dim incapacidades As Integer
            Dim injustificado As Integer
            Dim ImssPrestaciones As Double
            Dim ImssPatron As Double
            Dim ImssTrabajador As Double
            Dim ImportePatron As Double
            Dim ImportePrestacionesRequerido As Double
            Dim ImportePrestacionesPatron As Double
            Dim ImportePrestacionesPrestaciones As Double
            Dim Aplica_Uma As String


            Dim SalarioMinimoDF As Double
            Dim UMA_Diario As Double


            Dim SueldoMensual As Double
            Dim SueldoBimestral As Double
            Dim SueldoIntegrado As Double
            Dim DiasBimestrePer As Integer
            Dim ImssPrestacionesPor As Double
            Dim ImssPatronPor As Double
            Dim ImssTrabajadorPor As Double
            Dim ImportePrestacionesMensualPor As Integer
            Dim ImportePrestacionesSemanalPor As Integer


            Dim Dias As DataRow()
            Dim FilaIMSS As DataRow

            ' The local named SalarioMinimoDF also receives the daily UMA value, so every formula
            ' below that uses it is based on the UMA.
            UMA_Diario = gPARAMS02.UMA_Diario
            SalarioMinimoDF = gPARAMS02.UMA_Diario

            ' Counts the days in the month of the period's start date, for example 31 when the
            ' period starts in January; only a count of 31 can enable the extra day below.
            DiasBimestrePer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Reads month-to-date totals from the annual collection and subtracts the
            ' incapacity-type days DINCAP, DIASM and DIAST from DAUS.
            ausentismos = mCol2("DAUS").AcumuladoMensual
            ausentismos = ausentismos - (mCol2("DINCAP").AcumuladoMensual + mCol2("DIASM").AcumuladoMensual + mCol2("DIAST").AcumuladoMensual)

            If (CInt(incapacidades) >= 7) Then
                ausentismos = (CInt(((CInt(ausentismos) - 7))))
            Else
                ausentismos = (0)
            End If
            ' Unexcused days for this period: DAUS minus the three incapacity-type totals. For
            ' example, DAUS 3 and DINCAP 2 give 1.
            injustificado = mCol("DAUS").Total
            injustificado = injustificado - (mCol("DINCAP").Total + mCol("DIASM").Total + mCol("DIAST").Total)

            mDiasAusentismoTotal = ausentismos + injustificado

            mDiasAusentismoTotal = System.Math.Max((CInt((CInt(mDiasAusentismoTotal)))), 0)

            ' Paid days are current days plus pending days. For example, DVIG 15 and DPEND 0 give
            ' 15.
            DiasPagar = mCol("DVIG").Total + mCol("DPEND").Total

            Dim AumentoFactor As Integer
            AumentoFactor = 0


            ' All five conditions must hold: a 31-day month, a category starting with Q or M, a
            ' month-end period, worker factor category C and the PagoConfianza flag. Only then is
            ' one day added to DiasPagar.
            If (DiasBimestrePer = 31 _
            And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
            And mPERIODO.IsMesFin _
            And mTrabj.CategoriaFactor = "C" _
            And gPARAMS02.PagoConfianza) Then
                AumentoFactor = 1
            End If
            mAum = mCONCEPTOS("52")

            DiasPagar = (CInt(((DiasPagar + AumentoFactor))))
            ' The day counts remove the incapacity-type days. The last two also remove unexcused
            ' days. For example, DiasPagar 16, DINCAP 2 and injustificado 1 give 14 for the first
            ' three and 13 for the last two.
            mDiasMesDF = DiasPagar - (mCol("DINCAP").Total + mCol("DIASM").Total + mCol("DIAST").Total)
            mDiasIncluirIncapacidad = DiasPagar - (mCol("DINCAP").Total + mCol("DIASM").Total + mCol("DIAST").Total)
            mDiasIncluirAusentismo = DiasPagar - (mCol("DINCAP").Total + mCol("DIASM").Total + mCol("DIAST").Total)
            mDiasIncluirInjustificado = (DiasPagar - injustificado) - (mCol("DINCAP").Total + mCol("DIASM").Total + mCol("DIAST").Total)
            mDiasCuota = (DiasPagar - injustificado) - (mCol("DINCAP").Total + mCol("DIASM").Total + mCol("DIAST").Total)

            ' Each day count is clamped at zero, so heavy absences give a zero part rather than a
            ' negative amount.
            mDiasMesDF = System.Math.Max((CInt((CInt(mDiasMesDF)))), 0)
            mDiasIncluirIncapacidad = System.Math.Max((CInt((CInt(mDiasIncluirIncapacidad)))), 0)
            mDiasIncluirAusentismo = System.Math.Max((CInt((CInt(mDiasIncluirAusentismo)))), 0)
            mDiasIncluirInjustificado = System.Math.Max((CInt((CInt(mDiasIncluirInjustificado)))), 0)
            mDiasCuota = System.Math.Max((CInt((CInt(mDiasCuota)))), 0)


            ' A captured amount wins over the calculation, with Cap1 first, then Cap2, then Cap3.
            ' No capture changes the DNOM total. When all three are zero the
            ' deduction is zero.
            If (mAum.Capturado) Then
                If (mAum.Cap1 <> 0) Then
                    mAum.Total = mAum.Cap1
                Else
                    If (mAum.Cap2 <> 0) Then
                        mAum.Total = mAum.Cap2
                    Else
                        If (mAum.Cap3 <> 0) Then
                            mAum.Total = mAum.Cap3
                        Else
                            mAum.Total = 0
                        End If
                    End If
                End If
            Else
                ' The threshold uses the global minimum-wage parameter times 1.0452. For example,
                ' with a parameter of 100 the threshold is 104.52, so a daily salary of 104 zeroes
                ' concept 52.
                If (mTrabj.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452)) Then
                    mCol("52").Total = 0
                Else
                    SueldoMensual = ((((mCol("DVAC").Total * mCol("21").Total) + mCol("30").Total)) / 365)
                    SueldoBimestral = (((mCol("10").Total + mCol("19").Total + mCol("18").Total + mCol("17").Total + mCol("45").Total)) / DiasPagar)
                    SueldoIntegrado = (mTrabj.SueldoIntegrado)

                    ' Keeps rate rows dated up to now and sorts them newest first, so Dias(0) is
                    ' the rate set in force.
                    Dias = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")

                    ' With no matching row every rate stays 0, so all five parts come out 0 and
                    ' concept 52 becomes 0.
                    If (Dias.Length > 0) Then
                        FilaIMSS = Dias(0)
                        ' Each column that holds DBNull falls back to 0. The last two limits are
                        ' stored in Integer variables, so their values are converted to whole
                        ' numbers.
                        ImssPrestaciones = IIf(Not IsDBNull(FilaIMSS("cpt")), FilaIMSS("cpt"), 0)
                        ImssPrestacionesPor = IIf(Not IsDBNull(FilaIMSS("pdt")), FilaIMSS("pdt"), 0)
                        ImssPatron = IIf(Not IsDBNull(FilaIMSS("crpt")), FilaIMSS("crpt"), 0)
                        ImssTrabajador = IIf(Not IsDBNull(FilaIMSS("ivt")), FilaIMSS("ivt"), 0)
                        ImssTrabajadorPor = IIf(Not IsDBNull(FilaIMSS("cvt")), FilaIMSS("cvt"), 0)
                        ImportePrestacionesMensualPor = IIf(Not IsDBNull(FilaIMSS("cvst")), FilaIMSS("cvst"), 0)
                        ImportePrestacionesSemanalPor = IIf(Not IsDBNull(FilaIMSS("ivst")), FilaIMSS("ivst"), 0)
                    End If

                    '/*RECALCULADOS POR PRESTACIONES */
                    ImportePrestacionesRequerido = ((SueldoIntegrado - (SalarioMinimoDF * 3)) * (ImssPrestaciones / 100) * mDiasMesDF)
                    ' Only the salary above three times the base is charged. For example, an
                    ' integrated salary of 500 with a base of 100 leaves 200, and at a cpt of 1.1
                    ' over 14 days that gives 30.8. A salary under 300 would go negative, so it is
                    ' clamped to 0.
                    If (ImportePrestacionesRequerido < 0) Then
                        ImportePrestacionesRequerido = 0
                    End If
                    ' Both parts apply a percentage to the full integrated salary, one over
                    ' mDiasIncluirIncapacidad and one over mDiasIncluirAusentismo.
                    ImportePrestacionesPatron = (SueldoIntegrado * (ImssPrestacionesPor / 100) * mDiasIncluirIncapacidad)
                    ImportePrestacionesPrestaciones = (SueldoIntegrado * (ImssPatron / 100) * mDiasIncluirAusentismo)

                    ' The salary base is capped at ivst times the base value. For example, an ivst
                    ' of 25 and a base of 100 cap it at 2500, so a salary of 3000 is charged as
                    ' 2500 while 2000 is charged as is.
                    If (mTrabj.SueldoIntegrado >= (ImportePrestacionesSemanalPor * SalarioMinimoDF)) Then
                        ImportePatron = ((SalarioMinimoDF * ImportePrestacionesSemanalPor) * (ImssTrabajador / 100) * mDiasIncluirInjustificado)
                    Else
                        ImportePatron = (mTrabj.SueldoIntegrado * (ImssTrabajador / 100) * mDiasIncluirInjustificado)
                    End If
                    ' Uses the same capping pattern as above, with the cvst limit and the cvt
                    ' percentage, over the days that exclude unexcused absences.
                    If (mTrabj.SueldoIntegrado >= (ImportePrestacionesMensualPor * SalarioMinimoDF)) Then
                        Cuota = ((SalarioMinimoDF * ImportePrestacionesMensualPor) * (ImssTrabajadorPor / 100) * mDiasCuota)
                    Else
                        Cuota = (mTrabj.SueldoIntegrado * (ImssTrabajadorPor / 100) * mDiasCuota)
                    End If

                    If (ImportePrestacionesRequerido < 0) Then ImportePrestacionesRequerido = 0

                    ' Concept 52 is the sum of all five parts. For example, parts of 30.8, 20, 15,
                    ' 10 and 12 give 87.8.
                    mCol("52").Total = ImportePrestacionesRequerido + ImportePrestacionesPatron + ImportePrestacionesPrestaciones + ImportePatron + Cuota

                    ' 52A holds only the two capped parts. When 52A is captured,
                    ' d_52A_IMSS_CESENTIA_VEJEZ_ replaces this with Cap1, and whichever method
                    ' writes last sets the value.
                    mCol("52A").Total = ImportePatron + Cuota
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 52A takes Cap1. Otherwise it keeps what d_52 wrote. In both cases its exempt and
    ''' taxable amounts are reset to 0.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCol("52A").Capturado Then
                mCol("52A").Total = mCol("52A").Cap1
            End If
            mCol("52A").Exento = 0
            mCol("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 52D takes Cap1; otherwise its total is left as it was. Its exempt and taxable
    ''' amounts are always reset to 0.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCol("52D").Capturado Then
                mCol("52D").Total = mCol("52D").Cap1
            End If


            mCol("52D").Exento = 0
            mCol("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 53 and 45 end up equal. A capture on 53 writes Cap1 into both, and without a
    ''' capture 53 copies the current total of 45.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR


            If (mCol("53").Capturado) Then
                mCol("53").Total = mCol("53").Cap1
                mCol("45").Total = mCol("53").Cap1
            Else
                mCol("53").Total = mCol("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' CURSO 3 po2
        ' NOMBRE: CUOTA SIND. EXTRAORDINARIA
        ' CLAVE: 53A (LXXXV)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Only a capture sets the total. Without one, the existing total stays, while exempt
            ' and taxable are still reset to 0.
            If mCol("53A").Capturado Then
                mCol("53A").Total = mCol("53A").Cap1
            End If


            mCol("53A").Exento = 0

            mCol("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' CURSO 3 po2
        ' NOMBRE:    CUOTA SIND. DEFUNCION
        ' CLAVE:     53B  (LXXXVI)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            ' A captured 53B takes Cap1. Otherwise its total and its exempt and taxable amounts
            ' are left as they were.
            If mCol("53B").Capturado Then
                mCol("53B").Total = mCol("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' CURSO 3 po2
        ' NOMBRE:    SEGURO DEFUNCION
        ' CLAVE:     53C  (LXXXVII)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

            ' A captured 53C takes Cap1. Otherwise its total is left as it was.
            If mCol("53C").Capturado Then
                mCol("53C").Total = mCol("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO


            ' A capture wins. Without one, 53D is set only for company 002 in a month-end period
            ' with factor type SPA, SNA or SMB, and in every other case its previous total stays.
            If (mCol("53D").Capturado) Then
                mCol("53D").Total = mCol("53D").Cap1
            Else
                If (mTrab.ClaveCompania.Trim = "002") And (mPer.IsMesFin) And (mTrab.TipoFactor.Trim = "SPA" Or mTrab.TipoFactor.Trim = "SNA" Or mTrab.TipoFactor.Trim = "SMB") Then
                    ' Takes one thousandth of the current 53 total, so for example 53 = 1000 gives
                    ' 1. It reads 53, so 53 must already be computed for the period.
                    mCol("53D").Total = mCol("53").Total * 0.001
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' CURSO 3 po2
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            ' A capture with Cap1 of zero leaves both 54 and 54A unchanged. A non-zero Cap1 is
            ' copied into both.
            If mCol("54").Capturado Then
                If (mCol("54").Cap1 <> 0) Then
                    mCol("54").Total = mCol("54").Cap1
                    mCol("54A").Total = mCol("54").Cap1
                End If
            Else
                ' Without a capture, 54 and 54A both mirror concept 42. Payroll type 6 then zeroes
                ' both.
                mCol("54").Total = mCol("42").Total
                mCol("54A").Total = mCol("42").Total

                If (mPer.TipoNomina = 6) Then
                    mCol("54").Total = 0
                    mCol("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' CURSO 3 po2
        ' NOMBRE: ANTICIPO FONDO AHORRO
        ' CLAVE: 54D
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            ' A captured 54D takes Cap1. Otherwise its total is left as it was.
            If mCol("54D").Capturado Then
                mCol("54D").Total = mCol("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim Percepcion As Double ' P_ns

            If mCol("55").Capturado Then
                mCol("55").Total = mCol("55").Cap1
            Else
                ' The deduction is computed from the sum of 51, 51B and 51C together with the
                ' PERC, 51A and 52 totals. Those totals must already be final, because their
                ' current values are passed along.
                Percepcion = mCol("51").Total + mCol("51B").Total + mCol("51C").Total


                ' The worker's basic record is loaded just before the shared alimony routine runs.
                ' The last five arguments are passed as 0.
                mTrab.LoadKardexBasico()
                mCol("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTrab.ClaveCompania, mTrab.Clave, CStr(mPer.TipoNomina), mPer.Clave, mCol("PERC").Total, Percepcion, mCol("51A").Total, mCol("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 56 from the worker's housing credit. A capture uses the first non-zero of Cap1,
    ''' Cap2 and Cap3. Movement type 1 gives 0. Credit types 1 to 4 are prorated over credit days,
    ''' and any other type leaves the total unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol2 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim DiasInfonavit As Double
            Dim DiasMensuales As Double
            Dim DiasPer As Double
            Dim porcentaje As Double = 0
            Dim SalarioMinimoDF As Double
            Dim Incapacidades As DataRow()
            Dim Incapacidades_ As Integer
            Dim ImporteBimestral As Double
            Dim AumentoFactor As Integer
            Dim mAum As CLS_CONCEPTO
            Dim filasDescuentos As DataRow()
            Dim SUELDO As Double


            DiasPer = System.DateTime.DaysInMonth(mPer.FechaInicial.Year, mPer.FechaInicial.Month)

            AumentoFactor = 0


            ' Uses the same five-condition test as in d_52 to add one day for 31-day months. Here
            ' the day only counts when days are not proportional.
            If (DiasPer = 31 _
                And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                And mPERIODO.IsMesFin _
                And mTrab.CategoriaFactor = "C" _
                And gPARAMS02.PagoConfianza) Then
                AumentoFactor = 1
            End If
            mAum = mCONCEPTOS.Item("56")


            If (mAum.Capturado) Then
                If (mAum.Cap1 <> 0) Then
                    mAum.Total = mAum.Cap1
                Else
                    If (mAum.Cap2 <> 0) Then
                        mAum.Total = mAum.Cap2
                    Else
                        If (mAum.Cap3 <> 0) Then
                            mAum.Total = mAum.Cap3
                        Else
                            mAum.Total = 0
                        End If
                    End If
                End If
            Else
                ' The name mTrabajador matches the mTRABAJADOR parameter because Visual Basic
                ' ignores case, so it is the same worker as mTrab.
                If (mTrabajador.Tipo_mov_infonavit <> 1) Then
                    If (mTrabajador.TipoCredito = 1 Or mTrabajador.TipoCredito = 2 Or mTrabajador.TipoCredito = 3 Or mTrabajador.TipoCredito = 4) Then
                        If (mTrabajador.InfonavitProporcional = True) Then
                            ' In proportional mode the worker's credit days lose one day for each
                            ' absence row of type F, O, P, R or S and each incapacity row of type
                            ' I, M or T. Rows are counted from the credit start date through the
                            ' period end.
                            DiasInfonavit = mTrabajador.DiasCalculoInfonavit ' numero de dias pagados al trabajador

                            Dim str As String = "(cve146='" & mTrab.Clave.Trim & "') and (fha194>='" & Format(mTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                            Incapacidades = gdtFALTAS.Select(str)
                            Incapacidades_ = Incapacidades.Length


                            'INCAPACIDADES
                            str = "(CLAVE_TRABAJADOR='" & mTrab.Clave.Trim & "') and (FECHA>='" & Format(mTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPer.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"


                            Incapacidades = gdtINCAPACIDADES.Select(str)
                            Incapacidades_ = Incapacidades_ + Incapacidades.Length

                            DiasInfonavit = DiasInfonavit - Incapacidades_
                            ' The count is clamped at zero, so more absence rows than days gives a
                            ' zero deduction instead of a negative one.
                            If DiasInfonavit <= 0 Then DiasInfonavit = 0

                        Else

                            ' In the other mode the days are the sum of the payroll, vacation,
                            ' DIASC, pending and SEPD day totals, plus the extra day when it
                            ' applies.
                            DiasInfonavit = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            DiasInfonavit = DiasInfonavit + AumentoFactor
                        End If

                        If (mTrabajador.TipoCredito = 1 Or mTrabajador.TipoCredito = 4) Then
                            '/* Credito A S.M.*/
                            If mTrab.FechaOtorgamiento <= CDate("30/1/1998") Then
                                SalarioMinimoDF = GetSalarioMinimo_(mTrab, mPer)

                                ' Expresses the integrated salary as a multiple of the base and
                                ' finds the row where the lower bound < SUELDO <= the upper bound.
                                ' If no row matches, porcentaje stays 0 and the deduction becomes
                                ' 0.
                                SUELDO = mTrab.SueldoIntegrado / SalarioMinimoDF
                                filasDescuentos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SUELDO & " AND Rango_superior >= " & SUELDO)
                                If (filasDescuentos.Length > 0) Then

                                    ' Credit values of 20, 25 and 30 select the matching column of
                                    ' the table. Any other value is used directly as the
                                    ' percentage.
                                    If (mTrab.ValorCredito = 20) Then
                                        porcentaje = filasDescuentos(0).Item("20%")
                                    ElseIf (mTrab.ValorCredito = 25) Then
                                        porcentaje = filasDescuentos(0).Item("25%")
                                    ElseIf (mTrab.ValorCredito = 30) Then
                                        porcentaje = filasDescuentos(0).Item("30%")
                                    Else
                                        porcentaje = mTrabajador.ValorCredito

                                    End If
                                End If

                            Else
                                porcentaje = mTrabajador.ValorCredito
                            End If

                            ' The deduction is a percentage of integrated salary times credit
                            ' days. For example, 20% on 400 over 15 days is 1200.
                            mAum.Total = porcentaje * (mTrabajador.SueldoIntegrado * DiasInfonavit) / 100
                            ImporteBimestral = (((mTrabajador.SueldoIntegrado * DiasPer) * (porcentaje / 100)))
                        ElseIf (mTrabajador.TipoCredito = 2) Then

                            '/* Credito fijo en pesos  */

                            mAum.Total = (mTrabajador.ValorCredito / DiasPer) * DiasInfonavit


                            ImporteBimestral = mTrabajador.ValorCredito
                            ImporteBimestral = (ImporteBimestral / 30) * DiasPer

                        ElseIf (mTrabajador.TipoCredito = 3) Then
                            Dim valorUMA_DIARIO As Double
                            ' Uses the UMA only when the worker's Aplica_Uma is exactly "SI"; any
                            ' other value falls back to the minimum-wage parameter.
                            If mTrab.Aplica_Uma = "SI" Then
                                valorUMA_DIARIO = gPARAMS02.UMA_Diario
                            Else
                                valorUMA_DIARIO = gPARAMS02.SalarioMinimoDf
                            End If
                            ' The credit value is converted into a daily rate over the bimonthly
                            ' days and then multiplied by the credit days. For example, a base of
                            ' 100, a value of 30 and 61 days give about 98.36 per day, or about
                            ' 1475.4 over 15 days.
                            mAum.Total = (valorUMA_DIARIO * mTrabajador.ValorCredito * 2 / mPer.Dias_Bim) * DiasInfonavit

                            ImporteBimestral = valorUMA_DIARIO * mTrabajador.ValorCredito

                            ImporteBimestral = (ImporteBimestral / 30) * DiasPer

                        End If

                    End If
                Else
                    mAum.Total = 0
                End If


            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            ' A captured 56B takes Cap1. Otherwise its total is left as it was.
            If mCol("56B").Capturado Then
                mCol("56B").Total = mCol("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' No Capturado flag is checked here. The first non-zero of Cap1, Cap2 and Cap3 becomes
            ' the total, and when all three are zero the existing total is kept rather than set to
            ' 0.
            If (mCol("56A").Cap1 <> 0) Then
                mCol("56A").Total = mCol("56A").Cap1
            Else
                If (mCol("56A").Cap2 <> 0) Then
                    mCol("56A").Total = mCol("56A").Cap2
                Else
                    If (mCol("56A").Cap3 <> 0) Then
                        mCol("56A").Total = mCol("56A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
