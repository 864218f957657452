' Computes the deduction concepts of one worker's payroll run: the social security charge 52 and
' its part 52A, the vouchers 53 and 53D, the savings fund 54, the support pension 55, the housing
' credit 56, and several entries that only pass a captured amount through. Each method reads and
' writes entries of the same concept collection, keyed by code, so one method's output is
' another's input. 53 copies 45, 53D scales 53, 54 copies 42, and 55 reads 51, 51A to 51C, 52,
' PERC and NOGR, so those sources must be settled before the reader runs. A concept flagged
' Capturado takes its captured amount in place of the computed one. Rates and limits come from
' gPARAMS02 and global tables, and each method reports any exception in a message box, leaving
' earlier writes in place.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_NORVALIX_032 : Implements I_FORMULARIO

#Region "Impuestos y Seguridad Social"

#Region "52 IMSS CARGO"

    ''' <summary>
    ''' Sets concept 52, and on the computed path also 52A. When 52 is captured, the first non-zero
    ''' capture wins. Otherwise a worker whose SueldoDiario is at or below SalarioMinimoDf gets 0.
    ''' Anyone above that gets five parts built from day counts and from the percentages in the
    ''' newest dbPORCIMSS row. The operacion argument matters only for the extra month-end day: it
    ''' must be "N" for that day to be added.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal operacion As String
                              )
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES


            ' The base is UMA_Diario only when concept 52's AplicaUma is exactly "SI". Any other
            ' text, including a lower-case value, selects SalarioMinimoDf.
            Dim ValorUMA As Double = IIf(lCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim ValorUMA_ExentoIMSS As Double = IIf(lCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Used only below, to tell whether the period starts in a 31-day month.
            Dim DiasDelMesCalendario As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '====================================================================================================
            'LAS FALTAS EN LA CATEGORIA QUINCENAL NO LIMITAN EL ASIMILADOS
            Dim DAUS_ASIM As Integer
            ' Monthly accumulated DAUS minus the monthly incapacity-type days (DINCAP, DIASM,
            ' DIAST).
            DAUS_ASIM = mANUALES("DAUS").AcumuladoMensual
            DAUS_ASIM = DAUS_ASIM - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)

            'validacion por el hecho se daban regularmente 15 faltas  y se trataban de descontar para el nuevo calculo se requiere
            Dim FaltasExcedentes As Integer
            If (FaltasExcedentes < 7) Then
                DAUS_ASIM = 0
            Else
                DAUS_ASIM = DAUS_ASIM - 7
            End If

            Dim DAUS_ASIM2 As Integer
            ' The same subtraction on this period's totals. For example, DAUS 5 with DINCAP 2
            ' gives 3. This value, unlike the monthly one, shortens the IV and CV day counts
            ' below.
            DAUS_ASIM2 = lCONCEPTOS("DAUS").Total
            DAUS_ASIM2 = DAUS_ASIM2 - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)

            Dim d_10_DaysASIM As Integer

            d_10_DaysASIM = DAUS_ASIM + DAUS_ASIM2
            ' Negative sums are clamped to 0.
            d_10_DaysASIM = IIf(d_10_DaysASIM < 0, 0, d_10_DaysASIM)

            '====================================================================================================


            Dim DiasIMSS As Integer

            ' The base contribution days are DVIG plus DPEND, before the month-end extra day is
            ' added.
            DiasIMSS = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DPEND").Total  'Dias normales

            Dim FactorConfianza As Integer = 0
            Dim ImpSueldo As Double, ImpSueldo_1 As Double


            ' One extra day is paid only when all six tests hold: a 31-day month, a period
            ' Categoria whose first character is Q or M, a month-end period, a worker
            ' CategoriaFactor of "C", PagoConfianza on, and operacion "N".
            If DiasDelMesCalendario = 31 And
                (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                mPERIODO.IsMesFin = True And
                lTRABAJADOR.CategoriaFactor = "C" And
                gPARAMS02.PagoConfianza = True And
                operacion = "N" Then
                FactorConfianza = 1
            End If

            Dim c As CLS_CONCEPTO
            c = lCONCEPTOS("52")

            DiasIMSS = DiasIMSS + FactorConfianza

            Dim d_8_DaysINCAP, d_9_DaysFALTAS, d_13_DaysINCfAP, d_11_DaysIV, d_12_DaysCV As Integer

            ' The three counts on this and the next two lines are identical: the days less the
            ' incapacity-type days. The IV and CV counts also subtract DAUS_ASIM2. For example,
            ' DVIG 15 plus the extra day gives 16. With DINCAP 2 and DAUS 5 (so DAUS_ASIM2 3), the
            ' first three counts are 14 and IV and CV are 11.
            d_9_DaysFALTAS = DiasIMSS - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            d_13_DaysINCfAP = DiasIMSS - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            d_8_DaysINCAP = DiasIMSS - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            d_11_DaysIV = DiasIMSS - DAUS_ASIM2 - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)
            d_12_DaysCV = DiasIMSS - DAUS_ASIM2 - (lCONCEPTOS("DINCAP").Total + lCONCEPTOS("DIASM").Total + lCONCEPTOS("DIAST").Total)

            ' Each count is floored at 0, so heavy absence cannot turn a charge negative.
            d_9_DaysFALTAS = IIf(d_9_DaysFALTAS < 0, 0, d_9_DaysFALTAS)
            d_13_DaysINCfAP = IIf(d_13_DaysINCfAP < 0, 0, d_13_DaysINCfAP)
            d_8_DaysINCAP = IIf(d_8_DaysINCAP < 0, 0, d_8_DaysINCAP)
            d_11_DaysIV = IIf(d_11_DaysIV < 0, 0, d_11_DaysIV)
            d_12_DaysCV = IIf(d_12_DaysCV < 0, 0, d_12_DaysCV)

            ' Among the captured values, the first non-zero of Cap1, Cap2, Cap3 wins, and all
            ' zero gives 0. 52A is not touched on the captured path.
            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                ' prueba de tratamiento impuesto imss 1 sm
                ' trabajadores vigencia sueldo 171.87 o igual
                If lTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' 52A is not rewritten on this path, so it keeps whatever value it held
                    ' before.
                    lCONCEPTOS("52").Total = 0
                Else

                    Dim ImpAguinaldo As Double
                    Dim ImpVacaciones As Double
                    Dim ImpVariables As Double
                    Dim SINDICAL As Double
                    Dim EYM As Double
                    Dim SDI As Double

                    '==================================================================================================
                    'SUELDO
                    ImpSueldo = (lCONCEPTOS("DVAC").Total * lCONCEPTOS("21").Total + lCONCEPTOS("30").Total) / 365
                    '==================================================================================================


                    '==============================================================================================
                    'VARIABLES
                    ImpVariables = (lCONCEPTOS("10").Total + lCONCEPTOS("19").Total + lCONCEPTOS("18").Total + lCONCEPTOS("17").Total + lCONCEPTOS("45").Total) / DiasIMSS
                    '==============================================================================================

                    '=============================================================================================
                    'SUELDO INTEGRADO
                    SDI = lTRABAJADOR.SueldoIntegrado
                    '=============================================================================================


                    Dim FILAS As DataRow()
                    ' Takes rows dated on or before the current moment, newest first; only the
                    ' first row supplies rates. If no row matches, every rate stays 0 and all five
                    ' parts come out 0.
                    FILAS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    Dim cpt, pdt, crpt, ivt, cvt As Double
                    Dim cvst, ivst As Integer

                    If FILAS.Length > 0 Then
                        Dim ROW_FILA As DataRow = FILAS(0)
                        ' Each DBNull column falls back to 0. cvst and ivst are Integer, so a
                        ' fractional table value is rounded when assigned.
                        cpt = IIf(IsDBNull(ROW_FILA("cpt")) = False, ROW_FILA("cpt"), 0)
                        pdt = IIf(IsDBNull(ROW_FILA("pdt")) = False, ROW_FILA("pdt"), 0)
                        crpt = IIf(IsDBNull(ROW_FILA("crpt")) = False, ROW_FILA("crpt"), 0)
                        ivt = IIf(IsDBNull(ROW_FILA("ivt")) = False, ROW_FILA("ivt"), 0)
                        cvt = IIf(IsDBNull(ROW_FILA("cvt")) = False, ROW_FILA("cvt"), 0)
                        cvst = IIf(IsDBNull(ROW_FILA("cvst")) = False, ROW_FILA("cvst"), 0)
                        ivst = IIf(IsDBNull(ROW_FILA("ivst")) = False, ROW_FILA("ivst"), 0)
                    End If


                    ' The charge applies only to the part of SDI above three times ValorUMA, so a
                    ' negative result is floored at 0 below. For example, SDI 400, ValorUMA 100,
                    ' cpt 1.1 and 14 days give (400 − 300) × 0.011 × 14 = 15.4.
                    ImpSueldo_1 = (SDI - ValorUMA * 3) * (cpt / 100) * d_9_DaysFALTAS

                    If ImpSueldo_1 < 0 Then ImpSueldo_1 = 0

                    ' These two parts apply pdt and crpt to the whole SDI, with no lower
                    ' threshold.
                    ImpAguinaldo = SDI * (pdt / 100) * d_8_DaysINCAP
                    ImpVacaciones = SDI * (crpt / 100) * d_13_DaysINCfAP

                    ' The CV base is capped at cvst times ValorUMA. For example, cvst 25 and
                    ' ValorUMA 100 give a cap of 2500; a SueldoIntegrado of 400 is below it, so
                    ' 400 × cvt/100 × the CV days is charged.
                    If lTRABAJADOR.SueldoIntegrado >= cvst * ValorUMA Then
                        SINDICAL = ValorUMA * cvst * (cvt / 100) * d_12_DaysCV
                    Else
                        SINDICAL = lTRABAJADOR.SueldoIntegrado * (cvt / 100) * d_12_DaysCV
                    End If

                    ' The same capping for the IV part, using ivst, ivt and the IV day count.
                    If lTRABAJADOR.SueldoIntegrado >= ivst * ValorUMA Then
                        EYM = ValorUMA * ivst * (ivt / 100) * d_11_DaysIV
                    Else
                        EYM = lTRABAJADOR.SueldoIntegrado * (ivt / 100) * d_11_DaysIV
                    End If

                    If ImpSueldo_1 < 0 Then ImpSueldo_1 = 0

                    ' 52 carries the sum of all five parts.
                    lCONCEPTOS("52").Total = ImpSueldo_1 + ImpAguinaldo + ImpVacaciones + EYM + SINDICAL

                    ' 52A receives only the EYM and SINDICAL parts, a subset of 52, which
                    ' d_52A_IMSS_CESENTIA_VEJEZ_ then keeps unless 52A was captured.
                    lCONCEPTOS("52A").Total = EYM + SINDICAL

                End If  ' lTRABAJADOR.SueldoDiario > gPARAMS02.SalarioMinimoDf Then

            End If ' if capturado


        Catch ex As Exception
            ' The function returns no value; callers see only the concept totals written before
            ' the failure.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "52A IMSS EXENTO PENSIONADOS POR INVALIDEZ Y VEJEZ"

    ''' <summary>
    ''' Run after d_52_Imss: the computed path there overwrites 52A.Total, so a captured Cap1
    ''' survives only when this runs later. Cap1 is taken even when it is zero. Exento and Gravado
    ''' are zeroed on every call, captured or not.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "52D DEVOLUCION IMSS"

    ''' <summary>
    ''' Same pattern as 52A for concept 52D. A captured Cap1 replaces Total; otherwise Total is left
    ''' as found. Exento and Gravado are reset to 0.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "Descuentos"

#Region "53 VALES DESPENSA"

    ''' <summary>
    ''' A captured Cap1 is written to both 53 and 45, so later readers of 45 see the captured
    ''' amount. Without a capture, 53 mirrors 45, which must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                    )
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            With lCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "53A CUOTAS SIND EXTRAORDINARIO"

    ''' <summary>
    ''' Cap1 replaces Total only when captured, and Exento and Gravado are reset to 0 on every call.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "53B CUOTA SINDICAL POR DEFUNCION"

    ''' <summary>
    ''' Only a captured Cap1 is applied. Unlike 53A, Exento and Gravado are not reset and an
    ''' uncaptured Total is left unchanged.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With lCONCEPTOS
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "53C SEGURO POR DEFUNCION"

    ''' <summary>
    ''' Same capture-only behaviour as 53B, for concept 53C.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With lCONCEPTOS
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "53D VALES DESPENSA"

    ''' <summary>
    ''' Without a capture, a value is computed only for company "002" at month-end with TipoFactor
    ''' SPA, SNA or SMB. It is 0.001 of concept 53, so a 53 of 2000 gives 2. Any other worker keeps
    ''' the prior Total, and d_53_VALES_DESPENSA_ must run first.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                    )
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            With lCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    If lTRABAJADOR.ClaveCompania.Trim = "002" And
                       lPERIODO.IsMesFin = True And
                       (lTRABAJADOR.TipoFactor.Trim = "SPA" Or lTRABAJADOR.TipoFactor.Trim = "SNA" Or lTRABAJADOR.TipoFactor.Trim = "SMB") Then
                        .Item("53D").Total = lCONCEPTOS("53").Total * 0.001
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "54 FONDO AHORRO"

    ''' <summary>
    ''' A capture with Cap1 of 0 leaves 54 and 54A untouched. A non-zero Cap1 goes to both. Without
    ''' a capture, both copy concept 42, which must already be set.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            With lCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Nómina type 6 overrides the copied amount, leaving both 54 and 54A at 0.
                    If lPERIODO.TipoNomina = 6 Then
                        'SE INVOLUCRO POR PROBLEMAS CON EL descuento de FONACOT y Retenciones 
                        '28/10/2013

                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "54D ANTICIPO FONDO AHORRO"

    ''' <summary>
    ''' Only a captured Cap1 is applied; otherwise Total is left as found.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With lCONCEPTOS
                If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "55 PENSION ALIMENTICIA"

    ''' <summary>
    ''' Without a capture, this delegates to CLS_CONCEPTO.CalculaPensionAlimenticia. It needs 51,
    ''' 51A, 51B, 51C, 52, PERC and NOGR already computed. The 51, 51B and 51C totals are summed and
    ''' passed as one amount.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                    )
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            If lCONCEPTOS("55").Capturado Then
                lCONCEPTOS("55").Total = lCONCEPTOS("55").Cap1
            Else
                Dim DISMINUYE_ISRPER As Double = (lCONCEPTOS("51").Total + lCONCEPTOS("51B").Total + lCONCEPTOS("51C").Total)

                ' Called before the calculation so the worker data it loads is in place when the
                ' pension is computed.
                lTRABAJADOR.LoadKardexBasico()

                lCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(lTRABAJADOR.ClaveCompania,
                                                                                lTRABAJADOR.Clave, lPERIODO.TipoNomina, lPERIODO.Clave,
                                                                                lCONCEPTOS("PERC").Total,
                                                                                DISMINUYE_ISRPER,
                                                                                lCONCEPTOS("51A").Total,
                                                                                lCONCEPTOS("52").Total,
                                                                                0, 0, 0, 0, 0,
                                                                                0, lCONCEPTOS("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "56 INFONAVIT"

    ''' <summary>
    ''' Sets concept 56. A capture takes the first non-zero of Cap1 to Cap3, or 0. Otherwise a
    ''' Tipo_mov_infonavit of 1 gives 0. Credit types 1 to 4 compute an amount from contribution
    ''' days. Any other TipoCredito leaves Total unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTO As CLS_CONCEPTO
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR


            ' Despite its name this holds a day count, not a UMA: 30 for CategoriaFactor "C",
            ' otherwise the calendar days of FechaInicial's month. It is the divisor for type 2
            ' credits.
            Dim ValorUMA As Double = IIf(lTRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month))

            Dim ImpInfonavit As Double
            Dim DiasIMSS As Double
            Dim Descuento As Double = 0
            Dim FiltroAcumulador As String

            Dim ValorUMA_Infonavit As Double

            Dim FactorConfianza As Integer = 0
            ' The same month-end extra-day test as in d_52_Imss, but without the operacion check.
            ' It is added only on the non-proportional day count.
            If Date.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month) = 31 And
                (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                mPERIODO.IsMesFin = True And
                lTRABAJADOR.CategoriaFactor = "C" And
                gPARAMS02.PagoConfianza = True Then
                FactorConfianza = 1
            End If
            lCONCEPTO = mCONCEPTOS("56")

            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then

                    lCONCEPTO.Total = lCONCEPTO.Cap1

                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else
                '------------------------------------------------------------------------------------------------
                'inicio
                ' mTRABAJADOR.Tipo_mov_infonavit  'Definie si el crédito INFONAVIT corresponde a periodo n actual o a periodo n-1
                ' 1 = periodo n  ( el periodo actual que corresponde a primera y segunda nomina del mes de aplicacion del credito) 
                ' 2 = periodo n-1 (el periodo inmediato anterior a primera y segunda nomina del mes de aplicacion del credito)

                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    '------------------------------------------------------------------------------------------------

                    If mTRABAJADOR.TipoCredito = 1 Or
                       mTRABAJADOR.TipoCredito = 2 Or
                       mTRABAJADOR.TipoCredito = 3 Or
                       mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day per matching absence row and per incapacity row between
                        ' FechaIniciaCredito and the period end. For example, 30 days with 2
                        ' absences and 1 incapacity gives 27. Zero or fewer becomes 0.
                        If mTRABAJADOR.InfonavitProporcional = True Then

                            '*******************************************************************************************
                            '07/11/2013
                            'Correccion: 6341
                            'agrego faltas proporcionales a partir de la fecha inicio de Credito

                            DiasIMSS = mTRABAJADOR.DiasCalculoInfonavit

                            'verifica si existen faltas 
                            Dim Numero_faltas As Integer
                            ' Absence rows count only for tipo F, O, P, R or S, matched on the
                            ' trimmed worker Clave.
                            FiltroAcumulador = "(cve146='" & lTRABAJADOR.Clave.Trim & "')" &
                                                                      " and " & "(fha194>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "'" &
                                                                      " and fha194<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                            Dim FILAS_TABLA As DataRow()
                            FILAS_TABLA = gdtFALTAS.Select(FiltroAcumulador)
                            Numero_faltas = FILAS_TABLA.Length


                            FiltroAcumulador = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim & "')" &
                                                       " and " & "(FECHA>='" & Format(lTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "'" &
                                                       " and FECHA<='" & Format(lPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                            ' Incapacity rows count only for tipo I, M or T, in the same date
                            ' window.
                            FILAS_TABLA = gdtINCAPACIDADES.Select(FiltroAcumulador)

                            Numero_faltas = Numero_faltas + FILAS_TABLA.Length

                            DiasIMSS = DiasIMSS - Numero_faltas

                            If DiasIMSS <= 0 Then DiasIMSS = 0

                            '*******************************************************************************************
                        Else

                            ' The non-proportional day count is the sum of DNOM, DVAC, DIASC,
                            ' DPEND and SEPD, plus the month-end extra day.
                            DiasIMSS = (mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total)

                            DiasIMSS = DiasIMSS + FactorConfianza

                        End If


                        ' Types 1 and 4 charge a percentage. For a FechaOtorgamiento on or before
                        ' the fixed cutoff, the percentage is looked up from SDI expressed in UMA
                        ' or minimum-wage multiples, according to AplicaUma. The
                        ' gdtDESCUENTOsINFONAVIT row whose range is exclusive below and inclusive
                        ' above supplies the "20%", "25%" or "30%" column matching ValorCredito.
                        ' Any other ValorCredito is used directly. If no row matches, Descuento
                        ' stays 0. Later grants use ValorCredito directly.
                        If mTRABAJADOR.TipoCredito = 1 Or
                         mTRABAJADOR.TipoCredito = 4 Then


                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                'Validado en sanitaria en noviembre 2004
                                Dim ValorUMAdiario_Infonavit As Double
                                ValorUMAdiario_Infonavit = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim SDI_Umas As Double = mTRABAJADOR.SueldoIntegrado / ValorUMAdiario_Infonavit
                                Dim Row_ As DataRow()

                                Row_ = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SDI_Umas & " AND Rango_superior >= " & SDI_Umas)
                                If Row_.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        Descuento = Row_(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        Descuento = Row_(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        Descuento = Row_(0).Item("30%")
                                    Else
                                        Descuento = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                Descuento = mTRABAJADOR.ValorCredito
                            End If


                            ' Descuento is a percentage of SDI times the days. For example, 20,
                            ' SDI 400 and 15 days give 20 × 6000 / 100 = 1200.
                            lCONCEPTO.Total = Descuento * (mTRABAJADOR.SueldoIntegrado * DiasIMSS) / 100
                            ImpInfonavit = mTRABAJADOR.SueldoIntegrado * ValorUMA * (Descuento / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 spreads the monthly ValorCredito per day. For example, 3000 /
                            ' 30 × 15 days = 1500.
                            lCONCEPTO.Total = mTRABAJADOR.ValorCredito / ValorUMA * DiasIMSS
                            ImpInfonavit = mTRABAJADOR.ValorCredito
                            ImpInfonavit = ImpInfonavit / 30 * ValorUMA
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' Type 3 multiplies a factor by ValorCredito, doubles it, divides by
                            ' the bimester days and scales by the days. The factor is
                            ' FactorSubcidio when positive, otherwise UMA or the minimum wage per
                            ' AplicaUma. For example, 100 × 15 × 2 / 61 × 15 ≈ 737.70.
                            If gPARAMS02.FactorSubcidio > 0 Then

                                Dim FACTOR_CUOTA_FIJA As Double

                                FACTOR_CUOTA_FIJA = gPARAMS02.FactorSubcidio

                                lCONCEPTO.Total = FACTOR_CUOTA_FIJA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasIMSS
                                ImpInfonavit = FACTOR_CUOTA_FIJA * mTRABAJADOR.ValorCredito
                                ImpInfonavit = ImpInfonavit / 30 * ValorUMA

                            Else

                                ValorUMA_Infonavit = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                lCONCEPTO.Total = ValorUMA_Infonavit * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasIMSS

                                ImpInfonavit = ValorUMA_Infonavit * mTRABAJADOR.ValorCredito
                                ImpInfonavit = ImpInfonavit / 30 * ValorUMA

                            End If


                        End If
                    End If

                    'fin INFONAVIT
                    '------------------------------------------------------------------------------------------------
                Else
                    '------------------------------------------------------------------------------------------------

                    lCONCEPTO.Total = 0

                    '------------------------------------------------------------------------------------------------
                End If

                '------------------------------------------------------------------------------------------------

            End If

        Catch ex As Exception
            ' The function returns no value; a failure leaves concept 56 with whatever it held
            ' when the error occurred.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "56 REEMBOLSO INFONAVIT"

    ''' <summary>
    ''' Only a captured Cap1 is applied; otherwise Total is left as found.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With lCONCEPTOS
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "56A AJUSTE INFONAVIT"
    ''' <summary>
    ''' There is no Capturado test: any non-zero capture field applies, in the order Cap1, Cap2,
    ''' Cap3. When all three are 0, Total is left unchanged rather than set to 0.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With lCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1

                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2

                ElseIf .Item("56A").Cap3 <> 0 Then

                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
