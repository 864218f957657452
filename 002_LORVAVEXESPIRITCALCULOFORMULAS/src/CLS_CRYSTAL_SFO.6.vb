' Computes payroll deduction concepts for one worker and period: VAT on fees, VAT withheld, the
' employee social-security charge, vouchers, union dues, savings fund, alimony and the Infonavit
' housing-credit discount. Each method reads and writes `Total`, `Exento` and `Gravado` on entries
' of the shared concepts collection, looked up by code. When an entry is flagged `Capturado`, its
' captured value overrides any calculation. Otherwise the value is derived from totals that other
' methods must already have set, so call order matters: 01A before 51J before 51F, 52 before 52A
' and 55, 45 before 53, 53 before 53D, and 42 before 54. Every method catches its own errors and
' shows them in a message box, so any totals already written stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_SFO
Implements I_FORMULARIO

    ''' <summary>
    ''' Sets 51J from the captured Cap1 if there is one; otherwise it is 16% of concept 01A with the
    ''' sign flipped, so 01A = 1000 gives 51J = -160.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                ' Both portions are cleared on either branch, so 51J never adds to the exempt or
                ' taxable splits.
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads 51J's total from the same collection, so d_51J must run first in the same pass or 51F
    ''' uses a stale value.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Two thirds of 51J with the sign flipped again: 51J = -160 gives -160 / 3 * 2
                    ' * -1 = 106.67, a positive amount.
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the employee social-security charge (52) from contribution days and rate
    ''' percentages. It takes the newest rate row on or before the current time. It also writes 52A
    ''' with the disability-and-life plus old-age share, which d_52A later keeps unless it is
    ''' captured.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DIASBaseB As Integer, DiasBase As Integer
            Dim DIASCRED2 As Integer
            Dim DiasImssBasesTotales As Integer
            Dim DiasCPT As Integer, DiasPDT As Integer, DiasCRPT As Integer, DiasIVT As Integer, DiasCVT As Integer
            Dim Prestaciones As Double, CesantiaConsolidade As Double, ProvSeguro As Double
            Dim BaseCotIntegrado As Double
            Dim CPT, PDT, CRPT, IVT, CVT, CESANTIAcred, CesantiaA, CesantiaF, F2 As Double
            Dim Cvst As Integer, Ivst As Integer
            Dim d() As DataRow
            Dim R As DataRow
            Dim M As CLS_TRABAJADORc = mTRABAJADOR
            Dim ANTESvigenciaGENERACIONv1 As Integer

            With CONCEPTOS
                Dim P As CLS_PERIODO = mPERIODO
                Dim MA As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The daily UMA value scales the 3-UMA threshold and the Cvst/Ivst caps below.
                Dim UMA As Double = gPARAMS02.UMA_Diario
                '---------CALCULO DE DIAS REALES DEL IMSS--------------
                Dim DIASMES As Integer
                DIASMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Monthly accumulated values from the annual collection: days DAUS minus the
                ' DINCAP, DIASM and DIAST days.
                DIASBaseB = MA("DAUS").AcumuladoMensual
                DIASBaseB = DIASBaseB - (MA("DINCAP").AcumuladoMensual + MA("DIASM").AcumuladoMensual + MA("DIAST").AcumuladoMensual)
                ' The accumulated base survives, reduced by 7, only when ANTESvigenciaGENERACIONv1
                ' is at least 7; otherwise it is zeroed.
                If ANTESvigenciaGENERACIONv1 >= 7 Then
                    DIASBaseB = DIASBaseB - 7
                Else
                    DIASBaseB = 0
                End If
                '
                DiasBase = .Item("DAUS").Total
                ' Period-level DAUS days minus the same three day kinds. The result is reused
                ' below as DiasBase, which lowers the day counts for the IVT and CVT branches.
                DiasBase = DiasBase - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DIASCRED2 = DIASBaseB + DiasBase
                DIASCRED2 = IIf(DIASCRED2 < 0, 0, DIASCRED2)
                ' Contribution days for the period are the DVIG plus DPEND totals.
                DiasImssBasesTotales = .Item("DVIG").Total + .Item("DPEND").Total
                '
                Dim meh2bisA As Integer = 0
                ' Adds one day in 31-day months when the category starts with Q or M, the period
                ' closes the month, the worker's factor category is "C" and the PagoConfianza
                ' parameter is on. The same rule appears as meh2bis in d_56.
                If DIASMES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And M.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    meh2bisA = 1
                End If
                Dim meh232 As CLS_CONCEPTO = mCONCEPTOS("52")
                DiasImssBasesTotales = DiasImssBasesTotales + meh2bisA
                '
                DiasCPT = DiasImssBasesTotales - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasPDT = DiasImssBasesTotales - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasCRPT = DiasImssBasesTotales - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasIVT = DiasImssBasesTotales - DiasBase - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasCVT = DiasImssBasesTotales - DiasBase - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' Clamps all five day counts at zero so large absence counts cannot produce
                ' negative contributions.
                DiasCPT = IIf(DiasCPT < 0, 0, DiasCPT)
                DiasPDT = IIf(DiasPDT < 0, 0, DiasPDT)
                DiasCRPT = IIf(DiasCRPT < 0, 0, DiasCRPT)
                DiasIVT = IIf(DiasIVT < 0, 0, DiasIVT)
                DiasCVT = IIf(DiasCVT < 0, 0, DiasCVT)
                ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or zero. Only a
                ' Cap1 value is also added to the DNOM total.
                If meh232.Capturado Then
                    If meh232.Cap1 <> 0 Then
                        meh232.Total = meh232.Cap1
                        mCONCEPTOS("DNOM").Total += meh232.Cap1
                    ElseIf meh232.Cap2 <> 0 Then
                        meh232.Total = meh232.Cap2
                    ElseIf meh232.Cap3 <> 0 Then
                        meh232.Total = meh232.Cap3
                    Else
                        meh232.Total = 0
                    End If
                Else
                    ' Workers whose daily wage is below 1.0452 times the minimum wage get 52 = 0
                    ' and an early exit, so 52A is not written in this path.
                    If M.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        .Item("52").Total = 0
                        Exit Function
                    End If
                    CesantiaConsolidade = (.Item("DVAC").Total * .Item("21").Total + .Item("30").Total) / 365
                    ProvSeguro = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DiasImssBasesTotales
                    BaseCotIntegrado = M.SueldoIntegrado
                    ' Picks rate rows dated on or before now, newest first, and uses the first. If
                    ' no row matches, every rate stays 0 and every contribution below is 0; a null
                    ' column also yields 0.
                    d = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    If d.Length > 0 Then
                        R = d(0)
                        CPT = IIf(Not IsDBNull(R("cpt")), R("cpt"), 0)
                        PDT = IIf(Not IsDBNull(R("pdt")), R("pdt"), 0)
                        CRPT = IIf(Not IsDBNull(R("crpt")), R("crpt"), 0)
                        IVT = IIf(Not IsDBNull(R("ivt")), R("ivt"), 0)
                        CVT = IIf(Not IsDBNull(R("cvt")), R("cvt"), 0)
                        Cvst = IIf(Not IsDBNull(R("cvst")), R("cvst"), 0)
                        Ivst = IIf(Not IsDBNull(R("ivst")), R("ivst"), 0)
                    End If
                    'modifiaco para los que no ganan mas de 3 SMG 2017 por aguinaldo
                    Prestaciones = (((BaseCotIntegrado - (UMA * 3))) * (CPT / 100)) * DiasCPT
                    If Prestaciones < 0 Then Prestaciones = 0
                    ' PDT and CRPT apply to the full integrated salary with no cap.
                    CESANTIAcred = BaseCotIntegrado * (PDT / 100) * DiasPDT
                    CesantiaA = BaseCotIntegrado * (CRPT / 100) * DiasCRPT
                    'modificaco para loq que ganan mas de 3 smg 2017 por rcv
                    If M.SueldoIntegrado >= Cvst * UMA Then
                        CesantiaF = UMA * Cvst * (CVT / 100) * DiasCVT
                    Else
                        'modificaco para loq que ganan mas de 3 smg 2017 por rcv
                        CesantiaF = (M.SueldoIntegrado * (CVT / 100)) * DiasCVT
                    End If
                    'modificaco para los que no ganan mas de 3 SMG 2017 por invalidez y vida
                    If M.SueldoIntegrado >= Ivst * UMA Then
                        ' IVT uses the same capping rule with its own Ivst multiple.
                        F2 = UMA * Ivst * (IVT / 100) * DiasIVT
                    Else
                        'modificaco para los que no ganan mas de 3 SMG 2017 por invalidez y vida
                        F2 = (M.SueldoIntegrado * (IVT / 100)) * DiasIVT
                    End If
                    If Prestaciones < 0 Then Prestaciones = 0
                    ' 52 is the sum of all five branches; 52A keeps only the IVT and CVT parts.
                    .Item("52").Total = Prestaciones + CESANTIAcred + CesantiaA + F2 + CesantiaF
                    .Item("52A").Total = F2 + CesantiaF
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the 52A value set by d_52 unless a captured Cap1 overrides it, so this must run after
    ''' d_52. The exempt and taxable portions are zeroed either way.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then .Item("52A").Total = .Item("52A").Cap1
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 52D changes only when captured; its exempt and taxable portions are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1
                .Item("52D").Exento = 0 : .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is written to both 53 and 45, so 45 follows the captured amount. Otherwise
    ''' 53 mirrors 45's total, which must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' 53A takes Cap1 only when captured and always has zero exempt and taxable portions.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("53A").Exento = 0 : .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Changes 53B only when captured; otherwise its total is left as it was. Its exempt and
    ''' taxable portions are not touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only rule for 53C, also leaving its exempt and taxable portions unchanged.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, 53D is set only for company "002" at month end with factor type SPA, SNA
    ''' or SMB, as 0.1% of 53: 2000 in 53 gives 2. In all other cases its total is left unchanged.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                        .Item("53D").Total = (.Item("53").Total) * 0.001
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The parameters here come in the order saldos then anuales, unlike the other methods, so
    ''' positional callers must match it.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' A captured 54 with Cap1 of zero leaves both 54 and 54A untouched; a nonzero Cap1
                ' sets both.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Both mirror concept 42, which must be computed first. Payroll type 6 then
                    ' forces both back to zero.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54D is set only when captured; otherwise its total stays as it was.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alimony: a captured Cap1 wins; otherwise the amount comes from CalculaPensionAlimenticia.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' Other perceptions are 51 + 51B + 51C. They are passed along with PERC, 51A
                    ' and the social-security charge 52, so d_52 must run before this method.
                    Dim TOT_OTRASPERCEP As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' Loads the worker's basic record before the shared calculation, which
                    ' receives the worker's keys.
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, TOT_OTRASPERCEP, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Infonavit housing-credit discount (56) from the credit type, the worker's
    ''' credit value and the days to charge.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim TotalDias As Double

            Dim D() As DataRow, D1() As DataRow
            Dim FtePorcentaje As Double = 0
            Dim InfonavitVeces As Double
            Dim DiasdelMes As Double
            Dim Incapacidad2 As Integer
            Dim S_MINIMO As Double, ValorRespCredito As Double
            Dim Monto As CLS_CONCEPTO
            Dim MA As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim P As CLS_PERIODO = mPeriodo
            Dim M As CLS_TRABAJADORc = mTrabajador
            With CType(mConceptos, CLS_COLLECTION_CONCEPTOS)
                '---------------------------------
                DiasdelMes = DateTime.DaysInMonth(P.FechaInicial.Year, P.FechaInicial.Month)
                ' Extra day for 31-day month-end periods, with the same conditions as meh2bisA in
                ' d_52.
                Dim meh2bis As Integer = 0
                If DiasdelMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And M.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    meh2bis = 1
                End If
                Monto = mCONCEPTOS("56")
                ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or zero.
                If Monto.Capturado Then
                    If Monto.Cap1 <> 0 Then
                        Monto.Total = Monto.Cap1
                    ElseIf Monto.Cap2 <> 0 Then
                        Monto.Total = Monto.Cap2
                    ElseIf Monto.Cap3 <> 0 Then
                        Monto.Total = Monto.Cap3
                    Else
                        Monto.Total = 0
                    End If
                Else
                    ' Movement type 1 forces 56 to zero. Credit types outside 1–4 leave the total
                    ' as it was.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTrabajador.TipoCredito = 3 Or mTrabajador.TipoCredito = 4 Then
                            ' Proportional mode starts from DiasCalculoInfonavit. It subtracts one
                            ' day per absence row of type F, O, P, R or S and per incapacity row
                            ' of type I, M or T, dated from the credit start to the period's end
                            ' date, with a floor of 0.
                            If mTrabajador.InfonavitProporcional Then
                                TotalDias = mTrabajador.DiasCalculoInfonavit
                                Dim fpc As String = "(cve146='" & M.Clave.Trim & "') and (fha194>='" & Format(M.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(P.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                D = gdtFALTAS.Select(fpc)
                                Incapacidad2 = D.Length
                                fpc = "(CLAVE_TRABAJADOR='" & M.Clave.Trim & "') and (FECHA>='" & Format(M.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(P.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                D = gdtINCAPACIDADES.Select(fpc)
                                Incapacidad2 = Incapacidad2 + D.Length
                                TotalDias = TotalDias - Incapacidad2
                                If TotalDias <= 0 Then TotalDias = 0
                            Else
                                ' Otherwise the days are the sum of DNOM, DVAC, DIASC, DPEND and
                                ' SEPD plus the extra day.
                                TotalDias = .Item("DNOM").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                TotalDias += meh2bis
                            End If

                            ' Types 1 and 4 charge a percentage of integrated salary.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' For credits granted on or before 30/1/1998, the percentage comes
                                ' from the discount table row whose range holds the ratio of
                                ' integrated salary to minimum wage. Values 20, 25 and 30 pick
                                ' that row's matching column; any other value is used as the
                                ' percentage directly. If no row matches, the percentage stays 0.
                                If M.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    S_MINIMO = CDbl(GetSalarioMinimo_(M, P))
                                    ValorRespCredito = M.SueldoIntegrado / S_MINIMO
                                    D1 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & ValorRespCredito & " AND Rango_superior >= " & ValorRespCredito)
                                    If D1.Length > 0 Then
                                        If M.ValorCredito = 20 Then
                                            FTePorcentaje = D1(0)("20%")
                                        ElseIf M.ValorCredito = 25 Then
                                            FTePorcentaje = D1(0)("25%")
                                        ElseIf M.ValorCredito = 30 Then
                                            FTePorcentaje = D1(0)("30%")
                                        Else
                                            FTePorcentaje = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    FTePorcentaje = mTRABAJADOR.ValorCredito
                                End If
                                ' Example: 20%, integrated salary 500 and 15 days give 20 * (500 *
                                ' 15) / 100 = 1500.
                                Monto.Total = FTePorcentaje * (mTRABAJADOR.SueldoIntegrado * TotalDias) / 100
                                InfonavitVeces = mTRABAJADOR.SueldoIntegrado * DiasdelMes * (FTePorcentaje / 100)
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Type 2 prorates a fixed monthly amount by calendar days: 3100 in
                                ' a 31-day month over 15 days gives 1500.
                                Monto.Total = (mTRABAJADOR.ValorCredito / DiasdelMes) * TotalDias
                                InfonavitVeces = mTRABAJADOR.ValorCredito
                                InfonavitVeces = InfonavitVeces / 30
                                InfonavitVeces = InfonavitVeces * DiasdelMes
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                Dim VSMG As Double
                                ' Type 3 counts credit value in multiples of UMA when Aplica_Uma
                                ' is "SI", else in multiples of minimum wage.
                                VSMG = IIf(M.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' A bimonthly amount of value × 2, spread over the bimester's
                                ' days: VSMG 100, value 30 and Dias_Bim 60 give 100 per day, so 15
                                ' days gives 1500.
                                Monto.Total = ((VSMG * mTRABAJADOR.ValorCredito) * 2 / (P.Dias_Bim)) * TotalDias
                                InfonavitVeces = VSMG * mTRABAJADOR.ValorCredito
                                InfonavitVeces = InfonavitVeces / 30
                                InfonavitVeces = InfonavitVeces * DiasdelMes
                            End If
                        End If
                    Else
                        Monto.Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    End Class
