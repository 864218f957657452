' Computes the payroll totals for concept codes 52 through 56A for one worker and one period, by
' reading and writing entries in a shared concept collection keyed by code. Nearly every method
' lets captured amounts (Capturado, Cap1 to Cap3) override the calculation; otherwise the total is
' derived from other concepts' totals, worker fields, the global parameters in gPARAMS02 and
' tables in MOD_TABLAS. Several methods read totals that other methods write (52 feeds 52A and 55,
' 45 and 53 feed each other and 53D, 42 feeds 54), so those totals must already be set when a
' method runs. Each method catches its own exceptions and shows them in a message box, so
' assignments made before the failure stay in the collection.
Imports LORVAVEX.ESPIRIT.CALCULO.COMPONENTES
#Region " DECLARACIONES DE IMPORTACION "
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports CAGLOBAL = LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region
Partial Public Class CLS_CRYSTAL_VTA
    Implements FORMULAS.I_FORMULARIO

#Region "                GENERALES                  "

#Region "               INSERT "
#End Region

#End Region


#Region "                PROCEDIMIENTOS DE CALCULO  "


#Region "                    INGRESOS            "

#End Region

#Region "               EGRESOS "


    ''' <summary>
    ''' Derives concept 52 from the worker's integrated salary (SueldoIntegrado), the most recent
    ''' rate row in MOD_TABLAS.dbPORCIMSS and several day counts taken from the period's concepts,
    ''' then stores the part from pat5 and d_52_PAT in 52A. A captured 52 replaces the whole
    ''' calculation and leaves 52A untouched.
    ''' </summary>
    Public Function d_52_Imss( _
                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                              )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim dTrabajados As Integer
            Dim d_52 As Double
            Dim d_52_PAT As Double
            Dim c_ces_pat As Double
            Dim ces_pat_des As Double
            Dim pat1 As Double = 0
            Dim pat3 As Double = 0
            Dim pat4 As Double = 0
            Dim pat5 As Double = 0
            Dim DIMSS_R2 As Double = 0
            Dim Dias_ces_pat As Integer = 0

            '-----------NUEVO CESANTIA, VEJEZ IMSS PATRONAL
            Dim porcentajeAcumulado As Double = 0
            ' dt and dr hold the rate rows selected from dbPORCIMSS; the row's columns fill the
            ' percentage variables below.
            Dim dt As DataRow()
            Dim dr As DataRow

            ' These rates and factors stay at zero when no rate row qualifies, so every term built
            ' from them is zero too.
            Dim pdt As Double = 0
            Dim pcrpat As Double = 0
            Dim piv As Double = 0
            Dim pcv As Double = 0
            Dim ivcves As Integer = 0
            Dim ivcvej As Integer = 0
            Dim nmss As String
            Dim FDia As Double = 0
            '------------------------------------------


            Conceptos = mCONCEPTOS
            Dim Periodo As CLS_PERIODO
            Periodo = mPERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc
            mTRABAJADOR1 = mTRABAJADOR
            Dim mA_MANUALES As CLS_COLLECTION_CONCEPTOS
            mA_MANUALES = mANUALES

            ' FDia and DIMSS_R2 both take the daily UMA value; FDia is the unit used for the
            ' excess threshold and the caps on pat5 and d_52_PAT.
            FDia = gPARAMS02.UMA_Diario
            DIMSS_R2 = gPARAMS02.UMA_Diario

            ' mes_30 is the number of days in the month of the period's start date; only the value
            ' 31 matters below.
            Dim mes_30 As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '-------- DETERMINA LOS DIAS DOMINICALES
            Dim DiasDominicales As Integer
            Dim ADiasDominicales As Integer
            Dim DVAUS As Integer
            Dim DVIG As Integer
            Dim DAUS As Integer = 0
            Dim MELRETIX_1 As Integer = 0
            Dim MELRETIX_2 As Integer = 0
            Dim MELRETIX_3 As Integer = 0
            Dim d_PEND As Integer = 0
            Dim DAUS_ As Integer = 0
            Dim d_VIG As Integer = 0


            '--------------- DIAS LABORADOS A 30 DIAS POR MES
            DAUS = mA_MANUALES("DAUS").AcumuladoMensual

            '-------- DETERMINA LOS DIAS BASE IMSS
            DAUS = DAUS - (mA_MANUALES("DINCAP").AcumuladoMensual + mA_MANUALES("DIASM").AcumuladoMensual + mA_MANUALES("DIAST").AcumuladoMensual)
            ' DAUS keeps the manual days minus seven only when DiasDominicales reaches seven;
            ' otherwise it is set to zero before being added to the regular paid days.
            If DiasDominicales >= 7 Then
                DAUS = DAUS - 7
            Else
                DAUS = 0
            End If

            'DIAS PAGADOS EN NOMINA REAL O REGULAR
            DAUS_ = Conceptos("DAUS").Total
            ' Incapacity and related days (DINCAP, DIASM, DIAST) are removed from both the manual
            ' and the regular day counts, so they never count toward dTrabajados.
            DAUS_ = DAUS_ - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            '-------- DETERMINA LOS DIAS BASE R-2
            dTrabajados = DAUS + DAUS_


            ' IIf evaluates both branches and returns Object; the result is converted back to
            ' Integer on assignment.
            dTrabajados = IIf(dTrabajados < 0, 0, dTrabajados)

            Dim _pagoConfianza As Integer

            'DOMINICALES
            d_PEND = Conceptos("DVIG").Total + Conceptos("DPEND").Total

            _pagoConfianza = 0
            ' The extra day applies only when all five conditions hold: a 31-day month, a category
            ' starting with Q or M, a month-end period, worker CategoriaFactor "C" and
            ' PagoConfianza turned on. With any one missing, _pagoConfianza stays 0.
            If mes_30 = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR1.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                _pagoConfianza = 1
            End If

            Dim SSET As CLS_CONCEPTO
            ' SSET refers to the same concept object as Conceptos("52"), so assigning SSET.Total
            ' below changes that entry in the shared collection.
            SSET = mCONCEPTOS("52")

            ' d_PEND is the base day count for the period: DVIG plus DPEND plus the possible extra
            ' day. With DVIG 10, DPEND 5 and the extra day it is 16; with 2 incapacity days d_VIG
            ' becomes 14.
            d_PEND = d_PEND + _pagoConfianza

            'Dias que me junto para la Vigencia
            d_VIG = d_PEND - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            '-------------------IMSS
            MELRETIX_1 = d_PEND - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            MELRETIX_2 = d_PEND - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)
            ' MELRETIX_3 and Dias_ces_pat also subtract the regular paid days DAUS_, so they can be
            ' smaller than MELRETIX_1 and MELRETIX_2. Every day count is floored at zero below.
            MELRETIX_3 = d_PEND - DAUS_ - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            'DIAS APORTE PATRONAL CESANTIA
            Dias_ces_pat = d_PEND - DAUS_ - (Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total)

            ' Flooring at zero keeps negative day counts from producing negative contributions
            ' when incapacity days exceed the paid days.
            d_VIG = IIf(d_VIG < 0, 0, d_VIG)
            MELRETIX_1 = IIf(MELRETIX_1 < 0, 0, MELRETIX_1)
            MELRETIX_2 = IIf(MELRETIX_2 < 0, 0, MELRETIX_2)
            MELRETIX_3 = IIf(MELRETIX_3 < 0, 0, MELRETIX_3)
            Dias_ces_pat = IIf(Dias_ces_pat < 0, 0, Dias_ces_pat)

            ' The captured branch writes only 52, so 52A keeps whatever it held before this call.
            If SSET.Capturado Then
                ' Cap1 wins over Cap2, which wins over Cap3, and all three at zero force the total
                ' to zero.
                If SSET.Cap1 <> 0 Then
                    SSET.Total = SSET.Cap1
                ElseIf SSET.Cap2 <> 0 Then
                    SSET.Total = SSET.Cap2
                ElseIf SSET.Cap3 <> 0 Then
                    SSET.Total = SSET.Cap3
                Else
                    SSET.Total = 0
                End If
            Else
                ' When the worker's daily salary (SueldoDiario) is below the minimum wage times
                ' the factor shown, 52 is set to zero and 52A is left unchanged.
                If mTRABAJADOR1.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    Conceptos("52").Total = 0
                Else
                    pat1 = ((Conceptos("DVAC").Total * Conceptos("21").Total) + Conceptos("30").Total) / 365
                    pat3 = (Conceptos("10").Total + Conceptos("19").Total + Conceptos("18").Total + Conceptos("17").Total + Conceptos("45").Total) / d_PEND
                    pat4 = mTRABAJADOR1.SueldoIntegrado

                    ' The filter keeps rate rows dated no later than the current moment, and the
                    ' descending sort puts the most recent one first, so dt(0) is the rate in
                    ' force now.
                    dt = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If dt.Length > 0 Then
                        dr = dt(0)
                        ' A DBNull column is read as 0, which makes its contribution term zero
                        ' rather than raising an error.
                        porcentajeAcumulado = IIf(IsDBNull(dr.Item("cpt")) = False, dr.Item("cpt"), 0)
                        pdt = IIf(IsDBNull(dr.Item("pdt")) = False, dr.Item("pdt"), 0)
                        pcrpat = IIf(IsDBNull(dr.Item("crpt")) = False, dr.Item("crpt"), 0)
                        piv = IIf(IsDBNull(dr.Item("ivt")) = False, dr.Item("ivt"), 0)
                        pcv = IIf(IsDBNull(dr.Item("cvt")) = False, dr.Item("cvt"), 0)
                        ivcvej = IIf(IsDBNull(dr.Item("cvst")) = False, dr.Item("cvst"), 0) '//por covid-19
                        ivcves = IIf(IsDBNull(dr.Item("ivst")) = False, dr.Item("ivst"), 0) '//por covid-19
                    End If

                    ' Only the part of the integrated salary above three times FDia pays this
                    ' rate. With pat4 500, FDia 100, rate 1.1 and d_VIG 15: (500 - 300) * 0.011 *
                    ' 15 = 33; a salary at or below 300 gives a negative value, which is then
                    ' clamped to 0.
                    d_52 = ((pat4 - (FDia * 3)) * (porcentajeAcumulado / 100)) * (d_VIG)
                    If d_52 < 0 Then d_52 = 0
                    ' ces_pat_des and c_ces_pat apply their percentages to the full integrated
                    ' salary over MELRETIX_1 and MELRETIX_2 days, with no cap.
                    ces_pat_des = (pat4 * (pdt / 100)) * (MELRETIX_1)

                    c_ces_pat = (pat4 * (pcrpat / 100)) * MELRETIX_2

                    ' The base is the smaller of the integrated salary and ivcves times FDia. With
                    ' ivcves 25 and FDia 100 the cap is 2500, so a salary of 3000 is charged on
                    ' 2500 and a salary of 2000 on 2000, then times the rate and MELRETIX_3 days.
                    If mTRABAJADOR1.SueldoIntegrado >= (ivcves * FDia) Then
                        pat5 = (FDia * ivcves) * (piv / 100) * MELRETIX_3

                    Else
                        pat5 = mTRABAJADOR1.SueldoIntegrado * (piv / 100) * MELRETIX_3

                    End If

                    ' The same cap rule applies to d_52_PAT, using ivcvej as the multiple, the pcv
                    ' rate and Dias_ces_pat days.
                    If mTRABAJADOR1.SueldoIntegrado >= (ivcvej * FDia) Then
                        d_52_PAT = (FDia * ivcvej) * (pcv / 100) * Dias_ces_pat
                    Else
                        d_52_PAT = mTRABAJADOR1.SueldoIntegrado * (pcv / 100) * Dias_ces_pat

                    End If

                    If d_52 < 0 Then d_52 = 0
                    ' 52 is the sum of all five terms, while 52A repeats only the two capped
                    ' terms, so 52A is always a part of 52 on this branch.
                    Conceptos("52").Total = d_52 + ces_pat_des + c_ces_pat + pat5 + d_52_PAT

                    'VEJEZ y CESANTIA
                    Conceptos("52A").Total = (pat5 + d_52_PAT)

                End If

            End If

        Catch ex As Exception
            ' The error is shown and the method ends; totals already assigned in this call remain.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 52A replaces the total with Cap1; otherwise the total stored by d_52_Imss is
    ''' kept. Exento and Gravado are zeroed in every case.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                             )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            If Conceptos("52A").Capturado Then Conceptos("52A").Total = Conceptos("52A").Cap1
            Conceptos("52A").Exento = 0
            Conceptos("52A").Gravado = 0
        Catch ex As System.Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 52D takes Cap1 as its total; Exento and Gravado are always zeroed, whether
    ''' captured or not.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                             )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            If Conceptos("52D").Capturado Then Conceptos("52D").Total = Conceptos("52D").Cap1
            Conceptos("52D").Exento = 0
            Conceptos("52D").Gravado = 0
        Catch ex As System.Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Links concepts 53 and 45: a captured 53 writes Cap1 into both 53 and 45, otherwise 53 copies
    ''' the current total of 45. A captured zero therefore also zeroes 45.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc

            Conceptos = mCONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            Periodo = mPERIODO

            If Conceptos("53").Capturado Then
                Conceptos("53").Total = Conceptos("53").Cap1
                Conceptos("45").Total = Conceptos("53").Cap1
            Else
                Conceptos("53").Total = Conceptos("45").Total
            End If

        Catch ex As System.Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 53A takes Cap1 as its total; Exento and Gravado are zeroed on every call.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                             )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            If Conceptos("53A").Capturado Then Conceptos("53A").Total = Conceptos("53A").Cap1
            Conceptos("53A").Exento = 0
            Conceptos("53A").Gravado = 0
        Catch ex As System.Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 53B changes the total, to Cap1; otherwise the existing total is left as is.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_( _
                               ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc

            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            mTRABAJADOR1 = mTRABAJADOR

            '-----------------------------
            If Conceptos("53B").Capturado Then Conceptos("53B").Total = Conceptos("53B").Cap1
        Catch ex As System.Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53C changes the total, to Cap1; the other branch does nothing.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc

            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            mTRABAJADOR1 = mTRABAJADOR

            If Conceptos("53C").Capturado Then Conceptos("53C").Total = Conceptos("53C").Cap1
        Catch ex As System.Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 53D from Cap1 when captured, or else derives it from the current total of 53, so 53
    ''' must be final before this runs.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc

            Conceptos = mCONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            Periodo = mPERIODO

            '-----------------------------
            If Conceptos("53D").Capturado Then
                Conceptos("53D").Total = Conceptos("53D").Cap1
            Else
                ' The derived amount applies only to company "002" on a month-end period and a
                ' TipoFactor of SPA, SNA or SMB; for example, a 53 total of 1000 gives 1. For any
                ' other case the existing 53D total is not reset.
                If mTRABAJADOR1.ClaveCompania.Trim = "002" And Periodo.IsMesFin And (mTRABAJADOR1.TipoFactor.Trim = "SPA" Or mTRABAJADOR1.TipoFactor.Trim = "SNA" Or mTRABAJADOR1.TipoFactor.Trim = "SMB") Then
                    Conceptos("53D").Total = Conceptos("53").Total * 0.001
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps 54 and 54A equal: both take Cap1 when captured, or else both copy concept 42.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO

            Conceptos = mCONCEPTOS
            Periodo = mPERIODO


            '-----------------------------
            If Conceptos("54").Capturado Then
                ' A captured 54 with Cap1 equal to zero leaves both totals unchanged instead of
                ' zeroing them.
                If Conceptos("54").Cap1 <> 0 Then
                    Conceptos("54").Total = Conceptos("54").Cap1
                    Conceptos("54A").Total = Conceptos("54").Cap1
                End If
            Else
                Conceptos("54").Total = Conceptos("42").Total
                Conceptos("54A").Total = Conceptos("42").Total

                ' In an extraordinary payroll both totals are forced to zero after the copy from
                ' 42.
                If Periodo.TipoNomina = ENUM_TIPOSNOMINA.Extraordinarias Then
                    Conceptos("54").Total = 0
                    Conceptos("54A").Total = 0
                End If
            End If
        Catch ex As System.Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 54D changes the total, to Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc

            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            mTRABAJADOR1 = mTRABAJADOR
            If Conceptos("54D").Capturado Then Conceptos("54D").Total = Conceptos("54D").Cap1
        Catch ex As System.Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 55 from Cap1 when captured, or else from CLS_CONCEPTO.CalculaPensionAlimenticia, which
    ''' receives totals for PERC, 51A and 52 along with the sum of 51, 51B and 51C. Those concepts
    ''' must already hold this period's values.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            Dim Percepciones_GRV As Double
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc

            mTRABAJADOR1 = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            '-----------------------------
            If Conceptos("55").Capturado Then
                Conceptos("55").Total = Conceptos("55").Cap1
            Else
                Percepciones_GRV = Conceptos("51").Total + Conceptos("51B").Total + Conceptos("51C").Total
                ' LoadKardexBasico is called on the worker before the calculation call, which
                ' receives only the worker's keys.
                mTRABAJADOR1.LoadKardexBasico()
                Conceptos("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR1.ClaveCompania, _
                                                                               mTRABAJADOR1.Clave, _
                                                                               CStr(Periodo.TipoNomina), _
                                                                               Periodo.Clave, _
                                                                               Conceptos("PERC").Total, _
                                                                               Percepciones_GRV, _
                                                                               Conceptos("51A").Total, _
                                                                               Conceptos("52").Total, _
                                                                               0, 0, 0, 0, 0)
            End If

        Catch ex As System.Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 56 from the worker's credit type and value, using days either counted from
    ''' the absence and incapacity tables or summed from the period's day concepts. Credit types
    ''' outside 1 to 4 leave the total unchanged, and a Baja movement forces it to zero.
    ''' </summary>
    Public Function d_56_CreditoInfonavit( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                          )
        Try
            Dim Dias As Double
            Dim Dias_mes As Double
            Dim Periodo As CLS_PERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim porcentaje As Double = 0
            Dim registros As DataRow()
            Dim registros2 As DataRow()
            Dim ValueZona As Double
            Dim strexpress As String
            Dim mTRABAJADOR1 As CLS_TRABAJADORc
            Dim SMZona As Double

            Dim DCRED As Double = 0
            Dim _pagoConfianza As Integer

            Dim R_INF As Double = 0

            Periodo = mPERIODO
            Conceptos = mANUALES
            mTRABAJADOR1 = mTRABAJADOR

            ' Dias_mes is the number of days in the month of the period's start date; type 2
            ' prorates by it and it decides whether the extra day applies.
            Dias_mes = DateTime.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month)

            _pagoConfianza = 0
            ' These are the same five conditions used in d_52_Imss; when they all hold, one day is
            ' added to the non-proportional day count.
            If (Dias_mes = 31) And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR1.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                _pagoConfianza = 1
            End If

            '----------    CREDITO INFONAVIT
            Dim d56 As CLS_CONCEPTO
            d56 = mCONCEPTOS("56")
            ' Captured values take priority Cap1, then Cap2, then Cap3; all three at zero give a
            ' total of zero.
            If d56.Capturado Then
                If d56.Cap1 <> 0 Then
                    d56.Total = d56.Cap1
                ElseIf d56.Cap2 <> 0 Then
                    d56.Total = d56.Cap2
                ElseIf d56.Cap3 <> 0 Then
                    d56.Total = d56.Cap3
                Else
                    d56.Total = 0
                End If
            Else

                If mTRABAJADOR.Tipo_mov_infonavit <> ENUM_MovimientosAltaBaja.Baja Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day for each absence row of type F, O, P, R or S and each incapacity row
                        ' of type I, M or T dated from the credit start date to the period's end
                        ' date.
                        If mTRABAJADOR.InfonavitProporcional = True Then

                            Dias = mTRABAJADOR.DiasCalculoInfonavit

                            strexpress = "(cve146='" & mTRABAJADOR1.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR1.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            registros2 = MOD_TABLAS.gdtFALTAS.Select(strexpress)
                            Dim _dias_falta As Integer = registros2.Length

                            strexpress = "(CLAVE_TRABAJADOR='" & mTRABAJADOR1.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR1.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            registros2 = MOD_TABLAS.gdtINCAPACIDADES.Select(strexpress)
                            _dias_falta = _dias_falta + registros2.Length


                            Dias = Dias - _dias_falta

                            ' The count is floored at zero so the deduction cannot turn negative.
                            If Dias <= 0 Then Dias = 0

                        Else
                            ' Non-proportional credits use the period's paid day concepts DNOM,
                            ' DVAC, DIASC, DPEND and SEPD, plus the possible extra day.
                            Dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Dias = Dias + _pagoConfianza
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted on or before the cutoff date look up the percentage
                            ' in gdtDESCUENTOsINFONAVIT using the ratio of integrated salary to
                            ' the zone minimum wage; later credits use ValorCredito directly as
                            ' the percentage.
                            If mTRABAJADOR1.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                SMZona = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR1, Periodo)

                                porcentaje = mTRABAJADOR1.SueldoIntegrado / SMZona

                                ' The matching row is the one whose range has the ratio above
                                ' Rango_inferior and at or below Rango_superior. If no row
                                ' matches, DCRED stays 0 and the total becomes 0.
                                registros = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & porcentaje & " AND Rango_superior >= " & porcentaje)

                                If registros.Length > 0 Then
                                    ' ValorCredito 20, 25 or 30 picks the matching column of the
                                    ' row; any other value is used as the percentage itself.
                                    If mTRABAJADOR1.ValorCredito = 20 Then
                                        DCRED = registros(0)("20%")
                                    ElseIf mTRABAJADOR1.ValorCredito = 25 Then
                                        DCRED = registros(0)("25%")
                                    ElseIf mTRABAJADOR1.ValorCredito = 30 Then
                                        DCRED = registros(0)("30%")
                                    Else
                                        DCRED = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                DCRED = mTRABAJADOR.ValorCredito
                            End If
                            ' The total is the percentage of the integrated salary over the
                            ' counted days. With DCRED 20, salary 400 and 15 days: 20 * (400 * 15)
                            ' / 100 = 1200.
                            d56.Total = DCRED * (mTRABAJADOR.SueldoIntegrado * Dias) / 100
                            R_INF = (mTRABAJADOR.SueldoIntegrado * Dias_mes) * (DCRED / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            'RETENCION --- CONCEPTO
                            d56.Total = (mTRABAJADOR.ValorCredito / Dias_mes) * Dias
                            R_INF = mTRABAJADOR.ValorCredito
                            R_INF = (R_INF / 30) * Dias_mes

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            'RETENCION --- CONCEPTO
                            Dim UMAX As Double
                            ' Type 3 multiplies ValorCredito by the daily UMA when Aplica_Uma is
                            ' "SI", or else by the minimum wage.
                            UMAX = IIf(mTRABAJADOR1.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Twice the monthly amount is spread over the bimester's days and then
                            ' multiplied by the counted days. With UMAX 100, value 10, Dias_Bim 60
                            ' and 15 days: 100 * 10 * 2 / 60 * 15 = 500.
                            d56.Total = (UMAX * mTRABAJADOR.ValorCredito * 2 / Periodo.Dias_Bim) * Dias
                            R_INF = UMAX * mTRABAJADOR.ValorCredito
                            R_INF = (R_INF / 30) * Dias_mes

                        End If
                    End If
                Else
                    d56.Total = 0
                End If

            End If

        Catch ex As System.Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured 56B changes the total, to Cap1.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mTRABAJADOR1 As CLS_TRABAJADORc

            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            mTRABAJADOR1 = mTRABAJADOR


            '-----------------------------
            If Conceptos("56B").Capturado Then Conceptos("56B").Total = Conceptos("56B").Cap1
        Catch ex As System.Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 56A checks no Capturado flag: the first nonzero of Cap1, Cap2 and Cap3 becomes the total,
    ''' and when all three are zero the existing total is kept rather than zeroed.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_( _
                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Conceptos = mCONCEPTOS
            If Conceptos("56A").Cap1 <> 0 Then
                Conceptos("56A").Total = Conceptos("56A").Cap1
            ElseIf Conceptos("56A").Cap2 <> 0 Then
                Conceptos("56A").Total = Conceptos("56A").Cap2
            ElseIf Conceptos("56A").Cap3 <> 0 Then
                Conceptos("56A").Total = Conceptos("56A").Cap3
            End If
        Catch ex As System.Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
