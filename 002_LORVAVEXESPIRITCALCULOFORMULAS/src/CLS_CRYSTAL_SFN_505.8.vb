' Computes a worker's payroll deduction concepts for one period: social security (IMSS) quotas,
' their exempt splits, pantry vouchers, union and death fees, the savings fund, alimony and the
' housing-credit (INFONAVIT) discount. Every method works on the shared concept collection keyed
' by string codes and writes each concept's Total. A concept marked Capturado takes its captured
' amount from Cap1 (some methods fall back to Cap2 and Cap3); otherwise the amount is derived from
' other concepts, worker fields, period fields, the global parameters and the global rate tables.
' Several methods read totals that other concepts must already hold (53 reads 45, 53D reads 53, 54
' reads 42, 55 reads 51, 52 and PERC), so the calling order matters. Each method catches its own
' exceptions and shows them in a message box, so a failure is shown but not passed on to the
' caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFN_505
    Implements I_FORMULARIO


    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            With mCONCEPTOS
                'VACACIONES - PRIMA VACACIONAL - AGUINALDO
                'VARIABLES PARA EL CALCULO DEL PROMEDIO
                Dim SD As Double
                Dim PromedioDiario As Double
                Dim SDI As Double
                Dim dt() As DataRow
                Dim dr As DataRow
                'VALORES INICIALES PARA LAS CUOTAS
                Dim vCUO_EXT As Double
                Dim pCUO_EXT As Double
                Dim pCVT As Double
                Dim pIVT As Double
                Dim tIVT As Double
                Dim tCVT As Double
                Dim vCVST As Integer
                Dim vIVST As Integer
                Dim vCVT As Double
                Dim vIVT As Double
                With mCONCEPTOS
                    With mPERIODO
                    End With
                    ' SD is the base daily unit for the IMSS caps. It is the daily UMA when
                    ' concept 52 is flagged AplicaUma = "SI", otherwise the minimum daily wage.
                    SD = IIf(.item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    PromedioDiario = IIf(.item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Number of days in the month where the period starts. A value of 31 is one
                    ' condition for the extra paid day below.
                    Dim DiasMesIni As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DiasT As Integer
                    Dim DiasA As Integer
                    Dim vdias1 As Integer

                    'Cuota DiasT
                    DiasA = mANUALES.item("DAUS").AcumuladoMensual
                    DiasA -= mANUALES.item("DINCAP").AcumuladoMensual + mANUALES.item("DIASM").AcumuladoMensual + mANUALES.item("DIAST").AcumuladoMensual
                    If Not vdias1 >= 7 Then
                        DiasA = 0
                    Else
                        DiasA = DiasA - 7
                    End If

                    ' DiasT is this period's DAUS days minus incapacity days (DINCAP, DIASM,
                    ' DIAST). For example, DAUS 3 with DINCAP 2 gives 1. It lowers the day count
                    ' for the invalidity and old-age parts further down.
                    DiasT = mCONCEPTOS.item("DAUS").Total
                    DiasT -= mCONCEPTOS.item("DINCAP").Total + mCONCEPTOS.item("DIASM").Total + mCONCEPTOS.item("DIAST").Total

                    Dim DiasAutorizados As Integer = DiasA + DiasT

                    ' Authorized days are floored at zero so later subtractions never start from a
                    ' negative value.
                    DiasAutorizados = IIf(DiasAutorizados < 0, 0, DiasAutorizados)

                    ' FALTAS Y INCAPACIDADES 
                    Dim vdias As Integer
                    'FALTAS INJUSTIFICADAS
                    Dim vdifj As Integer

                    'TIEMPO EXTRA CON INCAPACIDAD
                    Dim vdias1A As Integer
                    Dim vdias2 As Integer
                    Dim vdias2A As Integer
                    Dim vdifjA As Integer
                    Dim vdifj1A As Integer
                    Dim vdifj2A As Integer

                    ' DIAS DE COTIZACION
                    vdias = mCONCEPTOS.item("DVIG").Total + mCONCEPTOS.item("DPEND").Total

                    'validacion para pago adicional de confianza quincenal 860
                    Dim idv6 As Integer = 0
                    ' One extra day is counted only when all of these hold: a 31-day month, a
                    ' period category starting with "Q" or "M", a month-end period, worker factor
                    ' "C", the PagoConfianza parameter on, and operation "N". For example, a
                    ' 15-day fortnight ending on the 31st is quoted on 16 days.
                    If DiasMesIni = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then idv6 = 1

                    'PATRON        
                    Dim pIMSS = mCONCEPTOS.item("52")

                    vdias += idv6

                    'SbD - Indemnización
                    Dim DiasSDI As Integer

                    'DiasT = Dias Trabajados realmente por el Trabajador
                    'DiasAutorizados = Dias Autorizados Imss
                    'vdifj = (cuotas) Faltas Injustificadas

                    'DiasSDI = Dias para el SDI
                    DiasSDI = vdias - (mCONCEPTOS.item("DINCAP").Total + mCONCEPTOS.item("DIASM").Total + mCONCEPTOS.item("DIAST").Total)

                    'Dias Retroactivos
                    vdifjA = vdias - (mCONCEPTOS.item("DINCAP").Total + mCONCEPTOS.item("DIASM").Total + mCONCEPTOS.item("DIAST").Total)

                    'DiasCotizados = Dias de Cotización reales del trabador menos las Injustificadas
                    vdifj = vdias - (mCONCEPTOS.item("DINCAP").Total + mCONCEPTOS.item("DIASM").Total + mCONCEPTOS.item("DIAST").Total)

                    'DiasRetroactivos Real = Dias Reales menos IMSS
                    vdifj1A = vdias - DiasT - (mCONCEPTOS.item("DINCAP").Total + mCONCEPTOS.item("DIASM").Total + mCONCEPTOS.item("DIAST").Total)
                    vdifj2A = vdias - DiasT - (mCONCEPTOS.item("DINCAP").Total + mCONCEPTOS.item("DIASM").Total + mCONCEPTOS.item("DIAST").Total)


                    ' Every day count is floored at zero so a period with more incapacity than
                    ' quoted days yields a zero quota instead of a negative one.
                    DiasSDI = IIf(DiasSDI < 0, 0, DiasSDI)
                    vdifj = IIf(vdifj < 0, 0, vdifj)
                    vdifjA = IIf(vdifjA < 0, 0, vdifjA)
                    vdifj1A = IIf(vdifj1A < 0, 0, vdifj1A)
                    vdifj2A = IIf(vdifj2A < 0, 0, vdifj2A)


                    ' A captured 52 takes the first nonzero of Cap1, Cap2, Cap3, or 0 if all are
                    ' zero. Only the Cap1 case also adds the amount to concept DNOM's Total.
                    If pIMSS.Capturado Then
                        If pIMSS.Cap1 <> 0 Then
                            pIMSS.Total = pIMSS.Cap1
                            .item("DNOM").Total += pIMSS.Cap1
                        Else
                            If pIMSS.Cap2 <> 0 Then
                                pIMSS.Total = pIMSS.Cap2
                            Else
                                If pIMSS.Cap3 <> 0 Then
                                    pIMSS.Total = pIMSS.Cap3
                                Else
                                    pIMSS.Total = 0
                                End If
                            End If
                        End If
                    Else
                        ' The quota is computed only when the daily salary is at least the minimum
                        ' wage times 1.0452. Below that, 52 is set to 0 and 52A is left as it was.
                        If mTRABAJADOR.SueldoDiario >= (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                            ' Vacaciones - Prima Vacacional - Aguinaldo	
                            Dim vVACCIONES As Double = (mCONCEPTOS.item("DVAC").Total * mCONCEPTOS.item("21").Total + mCONCEPTOS.item("30").Total) / 365

                            ' Promedio de Variables (PRL, PREMIO ,FALTA ,FOVI)
                            Dim vvariables As Double = (mCONCEPTOS.item("10").Total + mCONCEPTOS.item("19").Total + mCONCEPTOS.item("18").Total + mCONCEPTOS.item("17").Total + mCONCEPTOS.item("45").Total) / vdias

                            'SbD Imss
                            SDI = mTRABAJADOR.SueldoIntegrado


                            'Buscamos las variables de retencion
                            dt = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                            If dt.Length > 0 Then
                                dr = dt(0)
                                ' Missing (DBNull) columns read as 0. The cvst and ivst
                                ' multipliers are stored in Integer variables, so fractional
                                ' values are converted to whole numbers.
                                pCUO_EXT = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0) 'Cuota Patronal Temporal
                                pCVT = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0) 'Prestacion Especie Temporal
                                pIVT = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0) 'Prestacion Dinero Temporal
                                tIVT = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0) 'Invalidez y Vida Temporal
                                tCVT = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0) 'Cuota de Vejez Temporal
                                vCVST = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0) 'Cuota Vejez sin tope
                                vIVST = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0) 'Invalidez y Vida sin tope
                            End If

                            'SbD Imss - 3 UMA's
                            '(SDI - 3 UMA's) * (Cuota Patronal Temporal / 100) * DiasSDI
                            vCUO_EXT = (SDI - (SD * 3)) * (pCUO_EXT / 100) * DiasSDI
                            ' The surplus part charges only the amount of SDI above three times
                            ' SD. For example, SDI 500, SD 100, rate 1.1 and 14 days give (500 -
                            ' 300) * 0.011 * 14 = 30.8. When SDI is below three SD the result
                            ' would be negative, so it is floored at 0.
                            If vCUO_EXT < 0 Then vCUO_EXT = 0


                            ' SbD Imss * (Prestacion en Especie Temporal / 100) * vdifj
                            pCVT = (SDI * (pCVT / 100)) * vdifj


                            ' SbD Imss * (Prestaciones en Dinero (Enfermedad y Maternidad) Temporal / 100) * vdifjA
                            pIVT = (SDI * (pIVT / 100)) * vdifjA


                            ' Invalidez y vida sin tope  
                            'Si el Sueldo del Trabajador es Mayor a la Cuota de Vida sin tope * UMA
                            If mTRABAJADOR.SueldoIntegrado >= vIVST * SD Then
                                ' UMA * Cuota sin tope * (Invalidez y Vida Temporal / 100) * Lo que considere la nomina Completa
                                vIVT = SD * vIVST * (tIVT / 100) * vdifj1A
                                'en caso de que el sueldo sea menor Aplica el SBD IMSS 
                            Else
                                ' SBD IMSSS * (Invalidez y Vida Temporal / 100) * Lo que considere la nomina completa 
                                vIVT = mTRABAJADOR.SueldoIntegrado * (tIVT / 100) * vdifj1A
                            End If

                            'Cuota de Vejez Temporal
                            'Si el Sueldo del Trabajador es Mayor a la Cuota de Vejez sin tope * UMA
                            If mTRABAJADOR.SueldoIntegrado >= vCVST * SD Then
                                ' UMA * Cuota sin tope * (Cuota de Vejez Temporal / 100) * Lo que considere la nomina completa
                                vCVT = SD * vCVST * (tCVT / 100) * vdifj2A
                            Else
                                ' SBD IMSSS * (Cuota de Vejez Temporal / 100) * Lo que considere la nomina completa
                                vCVT = mTRABAJADOR.SueldoIntegrado * (tCVT / 100) * vdifj2A
                            End If

                            If vCUO_EXT < 0 Then vCUO_EXT = 0
                            ' Concept 52 is the sum of five parts: the surplus part, in-kind
                            ' benefits (SDI times the rate times vdifj), cash benefits (SDI times
                            ' the rate times vdifjA), invalidity and life, and old age. The last
                            ' two use a base capped at SD times their multiplier. For example,
                            ' with SD 100, ivst 25 and SDI 3000, the invalidity base is 2500, not
                            ' 3000.
                            .item("52").Total = (vCUO_EXT + pCVT + pIVT + vIVT + vCVT)
                            ' 52A keeps only the invalidity-and-life and old-age portion, for
                            ' d_52A_IMSS_CESENTIA_VEJEZ_ to use later.
                            .item("52A").Total = vIVT + vCVT

                        Else

                            .item("52").Total = 0

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' An exception stops the remaining assignments, so 52 and 52A may keep their earlier
            ' values. The error is only shown, not passed on to the caller.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps the 52A amount from d_52 unless it is captured, in which case Cap1 replaces it, even
    ''' when Cap1 is zero. In both cases the whole amount is marked as neither exempt nor taxed.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'Imss Excento Vejez
                If .item("52A").Capturado Then .item("52A").Total = .item("52A").Cap1

                .item("52A").Exento = 0
                .item("52A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Refund of IMSS: only a captured Cap1 sets the Total. Otherwise the existing Total stays, and
    ''' the exempt and taxed parts are always reset to zero.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("52D").Capturado Then .item("52D").Total = .item("52D").Cap1
                .item("52D").Exento = 0
                .item("52D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pantry vouchers 53 mirror concept 45, so 45 must be computed before this runs. A captured
    ''' Cap1 is written into both concepts so they stay equal.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                End With
                With mPERIODO
                End With
                If .item("53").Capturado Then
                    .item("53").Total = .item("53").Cap1
                    .item("45").Total = .item("53").Cap1
                Else
                    .item("53").Total = .item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extraordinary union fee: capture-only. It takes Cap1 when captured, and its exempt and taxed
    ''' parts are zeroed in either case.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("53A").Capturado Then .item("53A").Total = .item("53A").Cap1
                .item("53A").Exento = 0
                .item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union death fee: changes only when captured. Otherwise its Total is left as it is.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                With mTRABAJADOR

                End With
                If .item("53B").Capturado Then .item("53B").Total = .item("53B").Cap1
            End With


        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Death insurance: capture-only. A non-captured concept keeps its current Total.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                With mTRABAJADOR

                End With
                If .item("53C").Capturado Then .item("53C").Total = .item("53C").Cap1
            End With


        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, 53D is 0.001 times concept 53. This applies only for company key "002" at
    ''' month end with factor type SPA, SNA or SMB; for example, 1500 in vouchers gives 1.5. For any
    ''' other worker the Total is not touched.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                End With
                With mPERIODO
                End With
                If .item("53D").Capturado Then
                    .item("53D").Total = .item("53D").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin = True And
                        (mTRABAJADOR.TipoFactor.Trim = "SPA" Or
                        mTRABAJADOR.TipoFactor.Trim = "SNA" Or
                        mTRABAJADOR.TipoFactor.Trim = "SMB") Then .item("53D").Total = .item("53").Total * 0.001
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund 54 and its taxed copy 54A mirror concept 42, except for payroll type 6, where
    ''' both are forced to 0. A captured 54 with Cap1 equal to 0 leaves both concepts unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                If .item("54").Capturado Then
                    If .item("54").Cap1 <> 0 Then
                        .item("54").Total = .item("54").Cap1 'Fondo de Ahorro
                        .item("54A").Total = .item("54").Cap1 'Fondo Ahorro Gravado
                    End If
                Else
                    .item("54").Total = .item("42").Total
                    .item("54A").Total = .item("42").Total
                    If mPERIODO.TipoNomina = 6 Then
                        .item("54").Total = 0
                        .item("54A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund advance: set only from a captured Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                With mTRABAJADOR

                End With
                If .item("54D").Capturado Then .item("54D").Total = .item("54D").Cap1 'Anticipo de fondo de ahorro
            End With


        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Alimony: a captured value is taken as is. Otherwise the shared CalculaPensionAlimenticia
    ''' receives the perceptions total, the gross net (51 + 51B + 51C), 51A, the IMSS quota 52 and
    ''' NOGR, so those concepts must be final first.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                    End With
                    If .item("55").Capturado Then
                        .item("55").Total = .item("55").Cap1 'PENSION ALIMENTICIA
                    Else
                        Dim LiquidoBruto As Double
                        LiquidoBruto = .item("51").Total + .item("51B").Total + .item("51C").Total
                        ' The worker's basic kardex is loaded before the shared pension
                        ' calculation is called.
                        mTRABAJADOR.LoadKardexBasico()

                        .item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .item("PERC").Total, LiquidoBruto, .item("51A").Total, .item("52").Total, 0, 0, 0, 0, 0, 0, .item("NOGR").Total)
                    End If
                End With
            End With
        Catch ex As Exception
            ' A failure leaves 55 with its previous Total and only shows a message.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    'd_56_CreditoInfonavit
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' vTotal holds a full-month equivalent of the discount. It is computed for each credit
        ' type but not written to any concept.
        Try
            Dim vCuota As Double
            Dim vTotal As Double
            Dim vDiasBim As Double
            Dim salvsm As Double = 0
            With mANUALES
                With mPERIODO
                    ' The month base is a fixed 30 days for workers of category "C", otherwise the
                    ' real length of the period's starting month.
                    vDiasBim = IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month))
                End With
                With mTRABAJADOR
                End With

                Dim DT() As DataRow

                Dim rc As Integer

                Dim sqlc As String

                Dim idv6 As Integer = 0
                ' Same extra-day rule as in d_52_Imss, without the operation check. It is added to
                ' the day count only for workers who are not on the proportional day count.
                If Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then idv6 = 1


                With mCONCEPTOS.item("56")
                    ' A captured credit takes the first nonzero of Cap1, Cap2, Cap3, or 0.
                    If .Capturado Then

                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else

                        ' Movement type 1 cancels the discount for this period.
                        If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            .Total = 0
                        Else
                            ' Credit types other than 1 to 4 leave the method at once, keeping the
                            ' previous Total of 56.
                            If Not mTRABAJADOR.TipoCredito = 1 And
                                   Not mTRABAJADOR.TipoCredito = 2 And
                                   Not mTRABAJADOR.TipoCredito = 3 And
                                   Not mTRABAJADOR.TipoCredito = 4 Then Exit Function


                            Dim vDiasCalcular As Double

                            'Obtenemos Los días a descontar
                            If mTRABAJADOR.InfonavitProporcional Then


                                ' Proportional workers start from DiasCalculoInfonavit. Each
                                ' absence row of type F, O, P, R or S and each incapacity row of
                                ' type I, M or T dated from the credit start through the period
                                ' end removes one day. The date bounds are compared as dd/MM/yyyy
                                ' text.
                                vDiasCalcular = mTRABAJADOR.DiasCalculoInfonavit

                                'Checamos Sus Faltas
                                sqlc = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                DT = MOD_TABLAS.gdtFALTAS.Select(sqlc)
                                rc = DT.Length

                                'Checamos Sus Incapacidades
                                sqlc = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                DT = MOD_TABLAS.gdtINCAPACIDADES.Select(sqlc)
                                rc += DT.Length

                                ' For example, 15 days with 2 absence rows and 1 incapacity row
                                ' leave 12 days. The count is floored at 0 so the discount cannot
                                ' turn negative.
                                vDiasCalcular -= rc
                                If vDiasCalcular <= 0 Then vDiasCalcular = 0
                            Else
                                'EMPLEADO PROPORCIONAL
                                vDiasCalcular = mCONCEPTOS.item("DNOM").Total + mCONCEPTOS.item("DVAC").Total + mCONCEPTOS.item("DIASC").Total + mCONCEPTOS.item("DPEND").Total + mCONCEPTOS.item("SEPD").Total
                                '626 VALIDACION PARA PAGO DIARIO EN QUINCENA                            
                                vDiasCalcular += idv6


                            End If

                            ' Types 1 and 4 discount a percentage of the integrated salary. The
                            ' days come either from the count above or, for other workers, from
                            ' DNOM + DVAC + DIASC + DPEND + SEPD plus the extra day.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'DESCUENTO POR VSMNG

                                ' Credits granted on or before the date literal get their
                                ' percentage from the discount table. Later credits use
                                ' ValorCredito directly as the percentage.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    Dim VSMG As Double

                                    'Definir Salario Minimo Dependiendo su Categoria
                                    VSMG = IIf(mCONCEPTOS.item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    'Convertir DE: Sueldo Integrado, A VSMG
                                    Dim vVSMG As Double
                                    ' The integrated salary is expressed as a multiple of the
                                    ' daily UMA or the minimum wage, chosen by concept 56's
                                    ' AplicaUma flag.
                                    vVSMG = mTRABAJADOR.SueldoIntegrado / VSMG

                                    'Obtener su Porcentaje a Descontar
                                    Dim drDescuentos() As DataRow
                                    ' The table row whose lower bound is below the multiple and
                                    ' whose upper bound is at or above it gives the percentage.
                                    ' ValorCredito 20, 25 or 30 picks the matching column, and any
                                    ' other value is used as the percentage itself. With no
                                    ' matching row the percentage stays 0.
                                    drDescuentos = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vVSMG & " AND Rango_superior >= " & vVSMG)
                                    If drDescuentos.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            salvsm = drDescuentos(0).Item("20%")
                                        Else
                                            If mTRABAJADOR.ValorCredito = 25 Then
                                                salvsm = drDescuentos(0).Item("25%")
                                            Else
                                                If mTRABAJADOR.ValorCredito = 30 Then
                                                    salvsm = drDescuentos(0).Item("30%")
                                                Else
                                                    salvsm = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        End If
                                    End If
                                Else

                                    salvsm = mTRABAJADOR.ValorCredito

                                End If

                                ' Discount = percentage of integrated salary times days. For
                                ' example, 20%, salary 400 and 15 days give 20 * 400 * 15 / 100 =
                                ' 1200.
                                .Total = (salvsm * (mTRABAJADOR.SueldoIntegrado * vDiasCalcular)) / 100

                                vTotal = (mTRABAJADOR.SueldoIntegrado * vDiasBim) * (salvsm / 100)

                            Else
                                If mTRABAJADOR.TipoCredito = 2 Then  'DESCUENTO POR CUOTA FIJA

                                    ' Type 2 spreads a fixed monthly amount over the month base.
                                    ' For example, 3000 over 30 days for 15 days gives 1500.
                                    .Total = (mTRABAJADOR.ValorCredito / vDiasBim) * vDiasCalcular
                                    vTotal = (mTRABAJADOR.ValorCredito)
                                    vTotal = (vTotal / 30) * vDiasBim
                                Else

                                    ' Type 3 multiplies ValorCredito by a factor, doubles it and
                                    ' spreads it over the period's Dias_Bim. The factor is the
                                    ' subsidy parameter when it is positive, otherwise the UMA or
                                    ' minimum wage.
                                    If mTRABAJADOR.TipoCredito = 3 Then '  63 CREDITO POR SUBCIDIO         
                                        If gPARAMS02.FactorSubcidio > 0 Then
                                            salvsm = gPARAMS02.FactorSubcidio

                                            ' For example, factor 100, ValorCredito 20, Dias_Bim
                                            ' 61 and 15 days give 4000 / 61 * 15 ≈ 983.61.
                                            .Total = ((salvsm * mTRABAJADOR.ValorCredito * 2) / (mPERIODO.Dias_Bim)) * vDiasCalcular

                                            vTotal = salvsm * mTRABAJADOR.ValorCredito
                                            vTotal = (vTotal / 30) * vDiasBim

                                        Else


                                            salvsm = IIf(mCONCEPTOS.item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                            'Factor diario * (UMA * Credito)
                                            .Total = ((salvsm * mTRABAJADOR.ValorCredito * 2) / (mPERIODO.Dias_Bim)) * vDiasCalcular

                                            vTotal = salvsm * mTRABAJADOR.ValorCredito
                                            vTotal = (vTotal / 30) * vDiasBim
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' A failure leaves 56 with whatever Total it had reached and is only shown in a
            ' message.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    'REEMBOLSO DE INFONAVIT
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                With mTRABAJADOR
                End With
                If .item("56B").Capturado Then .item("56B").Total = .item("56B").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
End Class
