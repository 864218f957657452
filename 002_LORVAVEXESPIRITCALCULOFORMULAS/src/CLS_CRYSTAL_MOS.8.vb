' Per-concept formulas that fill a worker's concept totals for one period, each reading and
' writing entries of the concept collection by code such as "51J" or "52". Most follow one
' pattern: a captured concept takes Cap1 as its Total, otherwise the Total already present is
' kept, and some also reset Exento and Gravado. Several read totals written by others, so call
' order matters: 01A before 51G and 51J, 51J before 51F, 45 before 53, 53 before 53D, 42 before
' 54, and 52 before 55. d_52_Imss also writes 52A, which d_52A_IMSS_CESENTIA_VEJEZ_ may then
' override. Every formula catches its own exceptions and shows them in a message box instead of
' propagating them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_MOS
   Implements I_FORMULARIO

#Region " Formularios "
     ''' <summary>
     ''' A captured 51E takes Cap1 as its Total, and an uncaptured one keeps its existing Total.
     ''' Exento and Gravado are zeroed in both cases. A missing "51E" key raises inside the Try and
     ''' is only reported, and the function returns no value.
     ''' </summary>
     Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
         With mCONCEPTOS
             Try
                 If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1
                 .Item("51E").Exento = 0
                 .Item("51E").Gravado = 0
             Catch ex As Exception
                 ' Errors are shown but not rethrown, so the caller carries on with whatever
                 ' totals were written before the failure.
                 MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
             End Try
         End With
     End Function
   ''' <summary>
   ''' 51G is always 0.1 times the 01A total, with no Capturado check and no change to Exento or
   ''' Gravado. For 01A = 5000 the result is 500. 01A must already hold its final total when this
   ''' runs.
   ''' </summary>
   Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      With mTRABAJADOR
         With mPERIODO
            With mANUALES
               With mCONCEPTOS
                  Try
                     Dim mTOTAL As Double = .Item("01A").Total
                     Dim mRESULT As Double = mTOTAL * 0.1  'Buscar en tPRIPERSLARGO
                     .Item("51G").Total = mRESULT
                  Catch ex As Exception
                     MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
                  End Try
               End With
            End With
         End With
      End With
   End Function
   ''' <summary>
   ''' The capture rule of 51E, applied to 51H: Cap1 overrides the Total only when captured, and
   ''' Exento and Gravado are always reset to 0.
   ''' </summary>
   Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      With mCONCEPTOS
         Try
            'si esta capturado
            If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
            .Item("51H").Exento = 0
            .Item("51H").Gravado = 0
         Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
         End Try
      End With
   End Function
   ''' <summary>
   ''' The same capture rule for 51I. An uncaptured 51I keeps its existing Total.
   ''' </summary>
   Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      With mCONCEPTOS
         Try
            If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1
            .Item("51I").Exento = 0
            .Item("51I").Gravado = 0
         Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
         End Try
      End With
   End Function
   Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      With mCONCEPTOS
         Try
                 ' An uncaptured 51J is derived from 01A and stored as a negative amount: 01A =
                 ' 1000 gives 1000 * 0.16 * -1 = -160. d_51F_IVA_RETENIDO_ reads this value, so
                 ' this formula must run first.
                 If .Item("51J").Capturado Then
                     .Item("51J").Total = .Item("51J").Cap1
                 Else
                     .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                 End If
            .Item("51J").Exento = 0
            .Item("51J").Gravado = 0
         Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
         End Try
      End With
   End Function
   Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      With mCONCEPTOS
         Try
            ' An uncaptured 51F is two thirds of 51J with the sign flipped back to positive. With
            ' 51J = -160, -160 / 3 * 2 * -1 = 106.67, kept unrounded as a Double. If 51J was
            ' captured, its Cap1 feeds this value instead.
            If .Item("51F").Capturado Then .Item("51F").Total = .Item("51F").Cap1 Else .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
            .Item("51F").Exento = 0
            .Item("51F").Gravado = 0
         Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
         End Try
      End With
   End Function
   ''' <summary>
   ''' Computes 52 as the sum of five parts, each based on the worker's integrated daily wage and
   ''' multiplied by a net day count, and stores two of those parts in 52A. A captured 52 bypasses
   ''' all of this and leaves 52A unchanged. Rates come from the newest MOD_TABLAS.dbPORCIMSS row
   ''' dated no later than now.
   ''' </summary>
   Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      'Declaracion de variables
      Dim mDAUS As Integer, mDAUS_FONACOT As Integer
      Dim mDVIG As Integer
      Dim mSALARIO_MINIMO_MES As Double
      Dim mSALARIO_MINIMO_DIARIO As Double
      Dim mCFIJAPORCIMSS As Double
      Dim mGARANTIA_PRESTACIONES As Double
      Dim mCESANTIA_VEJEZ As Double
      Dim mINVALIDEZ_VIDA As Double
      Dim mDIAS_CONCEP_IMSS As Integer
      Dim mACUM_FALTANTES_TOT As Double
      Dim mCuotasFijasPorcByFechaMax As Double
      Dim mExcedentePorcByFechaMax As Double
      Dim mPrestacionesMasivoByFechaMax As Double
      Dim mGarantiaPrestacionesPorcByFechaMax As Double
      Dim mCesantiaVejezPorcByFechaMax As Double
      Dim mIvstByFechaMax As Integer
      Dim mCvstByFechaMax As Integer
      Dim mDIAS_BASE_CONCEP_IMSS As Integer
      Dim mBASE_DIAS_IMSS_CONCEP_RESTO As Integer
      Dim mFac_Limpia_Dias As Double
      Dim mfacturadosW As Integer
      Dim mDIAS_FACT_IMSS As Integer
      Dim mDIAS_APLICABLE_IMSS As Integer
      Dim mEXCEDENTE3SMIMSS As Double
      Dim mDAUS_PTU As Integer
      Dim tPorcImss() As DataRow
      Dim tPorcImsss As DataRow
      Dim mFACT_COTISEMA_IMSS As Double

      With mPERIODO
         With mTRABAJADOR
            With mCONCEPTOS
                  Try
                     ' Both the monthly and the daily reference amount are set to
                     ' gPARAMS02.UMA_Diario, so every threshold below is a multiple of that daily
                     ' value.
                     mSALARIO_MINIMO_MES = gPARAMS02.UMA_Diario
                     mSALARIO_MINIMO_DIARIO = gPARAMS02.UMA_Diario
                     ' This is the number of days in the month containing the period's start date.
                     ' Only a 31-day month can add the extra day below.
                     Dim mDiasMesPeriodoInicial As Integer = Now.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                     mDAUS = mANUALES.Item("DAUS").AcumuladoMensual
                     mDAUS = mDAUS - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                     If mfacturadosW >= 7 Then
                         mDAUS = mDAUS - 7
                     Else
                         mDAUS = 0
                     End If
                     ' Current-period DAUS net of DINCAP, DIASM and DIAST. This count is later
                     ' taken off the days used for the garantía and cesantía parts. The Double
                     ' totals are converted to Integer on assignment.
                     mDAUS_FONACOT = .Item("DAUS").Total
                     mDAUS_FONACOT = mDAUS_FONACOT - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                     mDAUS_PTU = mDAUS + mDAUS_FONACOT
                     mDAUS_PTU = IIf(mDAUS_PTU < 0, 0, mDAUS_PTU)
                     ' DVIG plus DPEND is the starting day count for every IMSS day figure below.
                     mDVIG = .Item("DVIG").Total + .Item("DPEND").Total
                     Dim mAlfMConfianza As Integer = 0
                     ' One extra day is added only when all of these hold: the start month has 31
                     ' days, the category starts with Q or M, the period is month-end,
                     ' CategoriaFactor is "C", and gPARAMS02.PagoConfianza is on. VB And evaluates
                     ' every operand, so all properties are read even when an earlier test fails.
                     ' Example: 15 days become 16.
                     If mDiasMesPeriodoInicial = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                                     And mPERIODO.IsMesFin _
                                     And mTRABAJADOR.CategoriaFactor = "C" _
                                     And gPARAMS02.PagoConfianza Then
                         mAlfMConfianza = 1
                     End If

                     mDVIG = mDVIG + mAlfMConfianza 'Dias de AlfM (De Confianza)

                     '52 IMSS
                     Dim mCONCEPTO52 As CLS_CONCEPTO
                     mCONCEPTO52 = mCONCEPTOS("52")

                     ' All five counts are DVIG minus DINCAP, DIASM and DIAST, and the last two
                     ' also subtract mDAUS_FONACOT. Example: DVIG 15, DINCAP 2, DIASM 0, DIAST 1
                     ' and DAUS 5 give DAUS_FONACOT 2. That yields 12 days for cuota fija,
                     ' excedente and invalidez, and 10 days for garantía and cesantía.
                     mDIAS_CONCEP_IMSS = mDVIG - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                     mDIAS_APLICABLE_IMSS = mDVIG - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                     mDIAS_BASE_CONCEP_IMSS = mDVIG - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                     mBASE_DIAS_IMSS_CONCEP_RESTO = mDVIG - mDAUS_FONACOT - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                     mDIAS_FACT_IMSS = mDVIG - mDAUS_FONACOT - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                     ' A negative count (more absence days than valid days) is clamped to 0, which
                     ' zeroes the matching part instead of producing a negative charge.
                     mDIAS_CONCEP_IMSS = IIf(mDIAS_CONCEP_IMSS < 0, 0, mDIAS_CONCEP_IMSS)
                     mDIAS_APLICABLE_IMSS = IIf(mDIAS_APLICABLE_IMSS < 0, 0, mDIAS_APLICABLE_IMSS)
                     mDIAS_BASE_CONCEP_IMSS = IIf(mDIAS_BASE_CONCEP_IMSS < 0, 0, mDIAS_BASE_CONCEP_IMSS)
                     mBASE_DIAS_IMSS_CONCEP_RESTO = IIf(mBASE_DIAS_IMSS_CONCEP_RESTO < 0, 0, mBASE_DIAS_IMSS_CONCEP_RESTO)
                     mDIAS_FACT_IMSS = IIf(mDIAS_FACT_IMSS < 0, 0, mDIAS_FACT_IMSS)
                  ' A captured 52 takes the first non-zero of Cap1, Cap2 and Cap3, or 0 when all
                  ' three are zero. Only the Cap1 case also adds the amount to DNOM's Total. 52A
                  ' is not touched on this path.
                  If mCONCEPTO52.Capturado Then
                     If mCONCEPTO52.Cap1 <> 0 Then
                        mCONCEPTO52.Total = mCONCEPTO52.Cap1
                        .Item("DNOM").Total += mCONCEPTO52.Cap1
                     ElseIf mCONCEPTO52.Cap2 <> 0 Then
                        mCONCEPTO52.Total = mCONCEPTO52.Cap2
                     ElseIf mCONCEPTO52.Cap3 <> 0 Then
                        mCONCEPTO52.Total = mCONCEPTO52.Cap3
                     Else
                        mCONCEPTO52.Total = 0
                     End If
                  Else
                     ' A worker whose daily wage is below SalarioMinimoDf * 1.0452 gets a 52 of 0,
                     ' and 52A keeps whatever value it already had.
                     If mTRABAJADOR.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                        .Item("52").Total = 0

                     Else
                        mACUM_FALTANTES_TOT = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                        mFac_Limpia_Dias = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mDVIG
                        ' The integrated daily wage is the base of every part computed below.
                        mFACT_COTISEMA_IMSS = mTRABAJADOR.SueldoIntegrado  'FACTOR_INTEGRACION
                        ' The filter keeps rows with FECHA not after the current time, sorted
                        ' newest first, so index 0 is the rate set in force. The time goes into
                        ' the filter string in the current culture's format. With no matching row,
                        ' every rate and cap stays 0, and 52 and 52A both come out 0.
                        tPorcImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If tPorcImss.Length > 0 Then
                           tPorcImsss = tPorcImss(0)
                           ' A DBNull column counts as 0. cvst and ivst are stored in Integer
                           ' variables and act as UMA multiples that cap the base of the garantía
                           ' and cesantía parts.
                           mCuotasFijasPorcByFechaMax = IIf(IsDBNull(tPorcImsss("cpt")) = False, tPorcImsss("cpt"), 0)
                           mExcedentePorcByFechaMax = IIf(IsDBNull(tPorcImsss("pdt")) = False, tPorcImsss("pdt"), 0)
                           mPrestacionesMasivoByFechaMax = IIf(IsDBNull(tPorcImsss("crpt")) = False, tPorcImsss("crpt"), 0)
                           mGarantiaPrestacionesPorcByFechaMax = IIf(IsDBNull(tPorcImsss("ivt")) = False, tPorcImsss("ivt"), 0)
                           mCesantiaVejezPorcByFechaMax = IIf(IsDBNull(tPorcImsss("cvt")) = False, tPorcImsss("cvt"), 0)
                           mCvstByFechaMax = IIf(IsDBNull(tPorcImsss("cvst")) = False, tPorcImsss("cvst"), 0)
                           mIvstByFechaMax = IIf(IsDBNull(tPorcImsss("ivst")) = False, tPorcImsss("ivst"), 0)
                        End If
                        'Calculo independiente del acumulado
                        'Factor Cuota Fija
                        mCFIJAPORCIMSS = ((mFACT_COTISEMA_IMSS - (mSALARIO_MINIMO_MES * 3)) * (mCuotasFijasPorcByFechaMax / 100)) * mDIAS_CONCEP_IMSS
                        ' Cuota fija is charged only on the wage above three UMA. With
                        ' SueldoIntegrado 400, UMA 100, cpt 1.1 and 12 days, (400 - 300) * 0.011 *
                        ' 12 = 13.2. A wage under three UMA yields a negative product, which is
                        ' reset to 0 here.
                        If mCFIJAPORCIMSS < 0 Then mCFIJAPORCIMSS = 0
                        'Factor Excedente
                        mEXCEDENTE3SMIMSS = mFACT_COTISEMA_IMSS * (mExcedentePorcByFechaMax / 100) * mDIAS_APLICABLE_IMSS
                        'Factor Invalidez y vida
                        mINVALIDEZ_VIDA = mFACT_COTISEMA_IMSS * (mPrestacionesMasivoByFechaMax / 100) * mDIAS_BASE_CONCEP_IMSS
                        'Factor Garantía en prestaciones en dinero
                        If mTRABAJADOR.SueldoIntegrado >= (mIvstByFechaMax * mSALARIO_MINIMO_MES) Then
                           ' Once the integrated wage reaches ivst UMAs, the base is capped at UMA
                           ' * ivst. For example, ivst 25 with UMA 100 caps a 3000 wage at 2500.
                           ' This day count excludes mDAUS_FONACOT.
                           mGARANTIA_PRESTACIONES = mSALARIO_MINIMO_MES * mIvstByFechaMax * (mGarantiaPrestacionesPorcByFechaMax / 100) * mBASE_DIAS_IMSS_CONCEP_RESTO
                        Else
                           mGARANTIA_PRESTACIONES = mTRABAJADOR.SueldoIntegrado * (mGarantiaPrestacionesPorcByFechaMax / 100) * mBASE_DIAS_IMSS_CONCEP_RESTO
                        End If
                        'Factor cesantia y vejez
                        If mTRABAJADOR.SueldoIntegrado >= (mCvstByFechaMax * mSALARIO_MINIMO_MES) Then
                           ' The same cap applies to cesantía y vejez, using cvst and cvt on the
                           ' day count that excludes mDAUS_FONACOT.
                           mCESANTIA_VEJEZ = mSALARIO_MINIMO_MES * mCvstByFechaMax * (mCesantiaVejezPorcByFechaMax / 100) * mDIAS_FACT_IMSS
                        Else
                           mCESANTIA_VEJEZ = mTRABAJADOR.SueldoIntegrado * (mCesantiaVejezPorcByFechaMax / 100) * mDIAS_FACT_IMSS
                        End If
                        If mCFIJAPORCIMSS < 0 Then mCFIJAPORCIMSS = 0
                        ' 52 is the sum of all five parts, while 52A keeps only garantía plus
                        ' cesantía.
                        .Item("52").Total = mCFIJAPORCIMSS + mEXCEDENTE3SMIMSS + mINVALIDEZ_VIDA + mGARANTIA_PRESTACIONES + mCESANTIA_VEJEZ
                        .Item("52A").Total = mGARANTIA_PRESTACIONES + mCESANTIA_VEJEZ
                     End If
                  End If
                     'Termina de Calcular el concepto 52

                  Catch ex As Exception
                     MessageBox.Show("d_52_IMSS_ : " & ex.Message)
               End Try
            End With
         End With
      End With
   End Function
     ''' <summary>
     ''' This formula must run after d_52_Imss for a captured Cap1 to win, because d_52_Imss
     ''' overwrites 52A on its computed path. Exento and Gravado are zeroed either way.
     ''' </summary>
     Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
         With mCONCEPTOS
             Try
                 If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1
                 .Item("52A").Exento = 0
                 .Item("52A").Gravado = 0
             Catch ex As Exception
                 MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
             End Try
         End With
     End Function
     ''' <summary>
     ''' 52D gets no computed value here: only a captured Cap1 sets it, and its Exento and Gravado
     ''' are always zeroed.
     ''' </summary>
     Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
         With mCONCEPTOS
             Try
                 If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1
                 .Item("52D").Exento = 0
                 .Item("52D").Gravado = 0
             Catch ex As Exception
                 MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
             End Try
         End With
     End Function
     ''' <summary>
     ''' 53 and 45 are kept equal. A captured 53 also overwrites 45 with Cap1; otherwise 53 copies
     ''' 45's Total. This variant takes only three parameters.
     ''' </summary>
     Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
         With mPERIODO
             With mTRABAJADOR
                 With mCONCEPTOS
                     Try
                         If .Item("53").Capturado Then
                             .Item("53").Total = .Item("53").Cap1
                             .Item("45").Total = .Item("53").Cap1
                         Else
                             .Item("53").Total = .Item("45").Total
                         End If
                     Catch ex As Exception
                         MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
                     End Try
                 End With
             End With
         End With
     End Function
     ''' <summary>
     ''' The same capture rule for 53A, with Exento and Gravado reset.
     ''' </summary>
     Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
         With mCONCEPTOS
             Try
                 If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                 .Item("53A").Exento = 0
                 .Item("53A").Gravado = 0
             Catch ex As Exception
                 MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
             End Try
         End With
     End Function
     ''' <summary>
     ''' Only a captured 53B changes anything. Unlike the five-parameter formulas, it leaves Exento
     ''' and Gravado as they are.
     ''' </summary>
     Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
         With mPERIODO
             With mTRABAJADOR
                 With mCONCEPTOS
                     Try
                         If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
                     Catch ex As Exception
                         MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
                     End Try
                 End With
             End With
         End With
     End Function
''' <summary>
''' Works like 53B, for 53C: Cap1 replaces the Total only when captured.
''' </summary>
Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
         With mPERIODO
             With mTRABAJADOR
                 With mCONCEPTOS
                     Try
                         If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
                     Catch ex As Exception
                         MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
                     End Try
                 End With
             End With
         End With
     End Function
     Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
         With mTRABAJADOR
         With mPERIODO
         With mCONCEPTOS
         Try
            If .Item("53D").Capturado Then
               .Item("53D").Total = .Item("53D").Cap1
            Else
               ' An uncaptured 53D is set to 0.001 times 53 only for company key "002", a
               ' month-end period and a trimmed TipoFactor of SPA, SNA or SMB. In every other case
               ' its Total is left as it was. 53 must already be final; for example, 53 = 2000
               ' gives 2.
               If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                  .Item("53D").Total = .Item("53").Total * 0.001
               End If
            End If
         Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
         End Try
         End With
         End With
         End With
     End Function


     ''' <summary>
     ''' The parameter order here is concepts, saldos, anuales, unlike the other formulas, so
     ''' positional callers must pass them in this order.
     ''' </summary>
     Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
         With mPERIODO
             With mCONCEPTOS
                 Try
                     ' A captured 54 with a Cap1 of 0 changes neither 54 nor 54A. Otherwise 54 and
                     ' 54A are set together, either to Cap1 or to 42's Total, and TipoNomina 6
                     ' forces both back to 0.
                     If .Item("54").Capturado Then
                         If .Item("54").Cap1 <> 0 Then
                             .Item("54").Total = .Item("54").Cap1
                             .Item("54A").Total = .Item("54").Cap1
                         End If
                     Else
                         .Item("54").Total = .Item("42").Total
                         .Item("54A").Total = .Item("42").Total
                         If mPERIODO.TipoNomina = 6 Then
                             .Item("54").Total = 0
                             .Item("54A").Total = 0
                         End If
                     End If
                 Catch ex As Exception
                     MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
                 End Try
             End With
         End With
     End Function

     Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
         With mPERIODO
             With mTRABAJADOR
                 With mCONCEPTOS
                     Try
                         ' 54D changes only when captured, taking Cap1 as its Total.
                         If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
                     Catch ex As Exception
                         MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
                     End Try
                 End With
             End With
         End With
     End Function

     'D55_PENSION_ALIMENTICIA 
     Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


         With mTRABAJADOR
             Dim BasePenAlim As Double
             With mPERIODO
                 With mCONCEPTOS
                     Try
                         ' A captured 55 uses Cap1 and skips both the kardex load and the
                         ' calculation.
                         If .Item("55").Capturado Then
                             .Item("55").Total = .Item("55").Cap1
                         Else
                             ' The base passed on is 51 + 51B + 51C. 51A and 52 are passed
                             ' separately, so 52 should already hold this period's value from
                             ' d_52_Imss.
                             BasePenAlim = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                             ' LoadKardexBasico is called on the worker before
                             ' CLS_CONCEPTO.CalculaPensionAlimenticia. That call receives the
                             ' company, worker, payroll type and period keys plus the PERC total,
                             ' and its five trailing arguments are fixed at 0.
                             mTRABAJADOR.LoadKardexBasico()
                             .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                                                                        mTRABAJADOR.Clave,
                                                                                        mPERIODO.TipoNomina,
                                                                                        mPERIODO.Clave,
                                                                                        .Item("PERC").Total,
                                                                                        BasePenAlim,
                                                                                        .Item("51A").Total,
                                                                                        .Item("52").Total,
                                                                                        0, 0, 0, 0, 0)
                         End If
                     Catch ex As Exception
                         MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
                     End Try
                 End With
             End With
         End With
     End Function

#End Region
End Class
