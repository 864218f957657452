' Computes the deduction concepts for one worker in one payroll period by reading and writing the
' Total, Exento and Gravado of entries in the concepts collection, which are keyed by concept
' code. Most methods follow one pattern: a captured amount (Cap1) replaces Total, and otherwise
' Total comes from a formula over other concepts or is left as it was. None returns a value, so
' results pass between methods only through the shared collection, and call order matters: 51F
' reads 51J, 53D reads 53, 55 reads 52, and 52 writes 52A. Any exception is shown in a message box
' naming the method, and writes made before the failure stay in place.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math

Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, Total becomes Cap1; otherwise Total keeps whatever value it already had.
    ''' Exento and Gravado are set to 0 in both cases.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then .Item("51E").Total = .Item("51E").Cap1
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' There is no capture check, so a captured 51G amount is always overwritten. Total is 10% of
    ''' concept 01A's Total; for example, 01A = 5000 gives 500. The nested With blocks above are
    ''' empty and have no effect.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        With mANUALES
                        End With
                    End With
                    ' The enclosing With is mCONCEPTOS here, so .Item reads from the concepts
                    ' collection and not from the period or annual collections.
                    Dim vValorConceptoBase As Double = .Item("01A").Total
                    Dim vValor51G As Double = vValorConceptoBase * 0.1
                    .Item("51G").Total = vValor51G
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture-or-keep pattern as 51E and always zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then .Item("51H").Total = .Item("51H").Cap1
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same capture-or-keep pattern as 51E and always zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then .Item("51I").Total = .Item("51I").Cap1
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, the value is negative 16% of 01A's Total; for example, 01A =
                ' 5000 gives -800. 51F is derived from this Total, so this method has to run
                ' before d_51F for 51F to see the current value.
                If .Item("51J").Capturado Then .Item("51J").Total = .Item("51J").Cap1 Else .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When not captured, the value is two thirds of 51J's Total with the sign flipped.
                ' For example, 51J = -800 gives -800 / 3 * 2 * -1 = 533.33, a positive amount.
                If .Item("51F").Capturado Then .Item("51F").Total = .Item("51F").Cap1 Else .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' First derives several day counts from the attendance concepts. It then zeroes 52 for low
    ''' daily salaries, or else looks up the rate row in effect for the period and adds five
    ''' salary-times-rate-times-days components. The last two components are also written to 52A. A
    ''' captured 52 bypasses all of this, and in that case 52A is not touched.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' UMA is the unit for the 3-UMA excess threshold in cuota and for the ivst/cvst
                ' salary caps below.
                Dim UMA As Double = gPARAMS02.UMA_Diario
                Dim UMBS As Double = gPARAMS02.UMA_Diario
                Dim DiasTrabajadosPeriodo As Integer
                Dim DiasNoTrabajadosPeriodo As Integer
                ' This is the number of days in the month of the period's start date. It is used
                ' only to test for a 31-day month in the trusted-staff adjustment.
                Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DiasTrabajados As Integer
                With mANUALES
                    DiasTrabajados = .Item("DAUS").AcumuladoMensual
                    DiasTrabajados = DiasTrabajados - (.Item("DINCAP").AcumuladoMensual + .Item("DIASM").AcumuladoMensual + .Item("DIAST").AcumuladoMensual)
                End With
                Dim DomingosPagados As Integer
                If DomingosPagados >= 7 Then DiasTrabajados = DiasTrabajados - 7 Else DiasTrabajados = 0

                Dim DiasNomina As Integer
                ' DiasNomina is this period's DAUS minus its DINCAP, DIASM and DIAST days. It is
                ' not clamped here and can be negative; it is later subtracted in DiasVig52 and
                ' DiasPeriodo52.
                DiasNomina = .Item("DAUS").Total
                DiasNomina = DiasNomina - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                Dim DiasComplemento As Integer
                DiasComplemento = DiasTrabajados + DiasNomina
                DiasComplemento = IIf(DiasComplemento < 0, 0, DiasComplemento)

                Dim DiasBase As Integer
                ' DiasBase is DVIG plus DPEND from this period. Every day count used as a
                ' multiplier below starts from this value.
                DiasBase = .Item("DVIG").Total + .Item("DPEND").Total

                Dim DiasPeriodo52 As Integer
                Dim vAplicaPagoPorConfianza As Integer = 0
                ' Adds one day to DiasBase only when all five conditions hold together. For
                ' example, a month-end period starting in a 31-day month with a category beginning
                ' "Q" or "M", a CategoriaFactor of "C" and PagoConfianza on turns DiasBase 15 into
                ' 16. With And, every operand is evaluated.
                If DiasDelMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    vAplicaPagoPorConfianza = 1
                End If
                With mCONCEPTOS.Item("52")
                    DiasBase = DiasBase + vAplicaPagoPorConfianza
                    ' DiasNoTrabajadosPeriodo, DiasNoTrabajadosPeriodoOBR and DiasVig52OBR all get
                    ' the same value: DiasBase minus this period's DINCAP, DIASM and DIAST.
                    DiasNoTrabajadosPeriodo = DiasBase - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    Dim DiasNoTrabajadosPeriodoOBR As Integer
                    DiasNoTrabajadosPeriodoOBR = DiasBase - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    Dim DiasVig52OBR As Integer
                    DiasVig52OBR = DiasBase - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    Dim DiasVig52 As Integer
                    ' DiasVig52 and DiasPeriodo52 also subtract DiasNomina. Trace with DiasBase
                    ' 15, DAUS 15, DINCAP 2 and the rest 0: DiasNomina is 13, the counts above are
                    ' 13, and these two are 15 - 13 - 2 = 0.
                    DiasVig52 = DiasBase - DiasNomina - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    DiasPeriodo52 = DiasBase - DiasNomina - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                    ' Negative counts are clamped to 0, so no component below can turn negative
                    ' through its day multiplier.
                    DiasNoTrabajadosPeriodo = IIf(DiasNoTrabajadosPeriodo < 0, 0, DiasNoTrabajadosPeriodo)
                    DiasNoTrabajadosPeriodoOBR = IIf(DiasNoTrabajadosPeriodoOBR < 0, 0, DiasNoTrabajadosPeriodoOBR)
                    DiasVig52OBR = IIf(DiasVig52OBR < 0, 0, DiasVig52OBR)
                    DiasVig52 = IIf(DiasVig52 < 0, 0, DiasVig52)
                    DiasPeriodo52 = IIf(DiasPeriodo52 < 0, 0, DiasPeriodo52)
                    ' For a captured 52, the first nonzero of Cap1, Cap2 and Cap3 becomes Total,
                    ' and Total is 0 if all three are zero. Only the Cap1 branch also adds the
                    ' amount to DNOM's Total.
                    If .Capturado Then
                        If .Cap1 Then
                            .Total = .Cap1
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ElseIf .Cap2 Then
                            .Total = .Cap2
                        ElseIf .Cap3 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' A daily salary below the minimum wage parameter times 1.0452 gives Total
                        ' 0. In that case 52A keeps its earlier value.
                        If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                            mCONCEPTOS.Item("52").Total = 0
                        Else
                            Dim mVacaciones As Double
                            mVacaciones = (mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total) / 365
                            Dim PTU = (mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total) / DiasBase
                            Dim cpt As Double
                            Dim pdt As Double
                            Dim crpt As Double
                            Dim ivt As Double
                            Dim cvt As Double
                            Dim cvst As Integer
                            Dim ivst As Integer
                            Dim SueldoIntegrado As Double
                            ' SueldoIntegrado holds the same value that the ivst/cvst cap tests
                            ' read directly from mTRABAJADOR.
                            SueldoIntegrado = mTRABAJADOR.SueldoIntegrado
                            Dim rows() As DataRow
                            Dim row As DataRow
                            ' The newest rate row dated up to the start of the period is used. If
                            ' no row matches, every rate stays 0
                            ' and all the quotas below come out 0.
                            rows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                            ' Because rows are sorted by FECHA descending, the first row is the
                            ' newest one not later than the period start.
                            If rows.Length > 0 Then
                                row = rows(0)

                                ' A DBNull column becomes 0. cvst and ivst are Integer, so a
                                ' fractional cap from the table is rounded to a whole number of
                                ' UMAs.
                                cpt = IIf(IsDBNull(row("cpt")) = False, row("cpt"), 0)
                                pdt = IIf(IsDBNull(row("pdt")) = False, row("pdt"), 0)
                                crpt = IIf(IsDBNull(row("crpt")) = False, row("crpt"), 0)
                                ivt = IIf(IsDBNull(row("ivt")) = False, row("ivt"), 0)
                                cvt = IIf(IsDBNull(row("cvt")) = False, row("cvt"), 0)
                                cvst = IIf(IsDBNull(row("cvst")) = False, row("cvst"), 0)
                                ivst = IIf(IsDBNull(row("ivst")) = False, row("ivst"), 0)
                            End If
                            ''''''''''''''CUOTAS'''''''''''''''''''
                            Dim cuota As Double 'cuora enfermedad patronaly especie
                            Dim cuota1 As Double '.25% de la UMA
                            Dim PrimaRT As Double
                            'si sueldodiario > 3 uma cuota =sueldodiario - (3* UMA)* prima% * diasbase-  diasnotrab,pagados incap cali,, etc
                            'cuotaeeyp 1.05% de uma * diasnotb,pag,inc,ca,lic,etc

                            cuota = (SueldoIntegrado - (UMA * 3)) * (cpt / 100) * (DiasNoTrabajadosPeriodo)
                            'dias nb , pag,inc,cal
                            If cuota < 0 Then cuota = 0
                            ' cuota1 applies pdt to the full integrated salary with no UMA
                            ' threshold. For example, salary 500, pdt 1 and 13 days give 500 *
                            ' 0.01 * 13 = 65.
                            cuota1 = SueldoIntegrado * (pdt / 100) * (DiasNoTrabajadosPeriodoOBR)
                            ' PrimaRT applies crpt to the full integrated salary over DiasVig52OBR
                            ' days.
                            PrimaRT = SueldoIntegrado * (crpt / 100) * (DiasVig52OBR)

                            Dim CyExtVig As Double
                            Dim CyExpVig As Double

                            ' The ivt component is capped at ivst UMAs of salary. For example,
                            ' with UMA 100 and ivst 25, a salary of 3000 uses 2500 as its base and
                            ' a salary of 2000 uses 2000. If ivst is 0, this branch is always
                            ' taken and the component is 0.
                            If mTRABAJADOR.SueldoIntegrado >= ivst * UMA Then
                                CyExtVig = UMA * ivst * (ivt / 100) * DiasVig52
                            Else
                                CyExtVig = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * DiasVig52 ''DIAS DE VIGENCIA

                            End If

                            ' The cvt component uses the same cap rule with cvst and multiplies by
                            ' DiasPeriodo52 instead of DiasVig52.
                            If mTRABAJADOR.SueldoIntegrado >= cvst * UMA Then
                                CyExpVig = UMA * cvst * (cvt / 100) * DiasPeriodo52
                            Else
                                CyExpVig = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * DiasPeriodo52
                            End If
                            If cuota < 0 Then cuota = 0
                            ' Total is the sum of all five components, while 52A gets only the two
                            ' capped ones. Both are written on every computed path that reaches
                            ' here.
                            mCONCEPTOS.Item("52").Total = cuota + cuota1 + PrimaRT + CyExtVig + CyExpVig
                            mCONCEPTOS.Item("52A").Total = CyExtVig + CyExpVig
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' If d_52 runs after this method, its computed path writes 52A again and replaces even a
    ''' captured amount. Exento and Gravado are always set to 0.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Follows the same capture-or-keep pattern as 51E and always zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then .Item("52D").Total = .Item("52D").Cap1
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured amount is written to both 53 and 45. Otherwise 53 copies 45's Total. d_53D
    ''' derives its value from 53, so this method comes first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                    End With
                End With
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
    ''' Follows the same capture-or-keep pattern as 51E and always zeroes Exento and Gravado.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then .Item("53A").Total = .Item("53A").Cap1
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only the captured override is applied. Exento and Gravado are not reset, unlike in the
    ''' six-argument methods.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                    End With
                End With
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only the captured override is applied, and Exento and Gravado are left as they were.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                    End With
                End With
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, a value is computed only for one company key, a month-end period and
    ''' TipoFactor SPA, SNA or SMB: 0.1% of 53, so 53 = 2000 gives 2. Otherwise Total is left
    ''' unchanged. A Nothing ClaveCompania or TipoFactor makes Trim throw, and the catch shows the
    ''' error.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                    End With
                End With
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The parameter order differs from the other six-argument methods, with mSALDOS before
    ''' mANUALES. A captured 54 with Cap1 equal to 0 changes neither 54 nor 54A.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                End With
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' When TipoNomina is 6, both 54 and 54A are forced back to 0 after being
                    ' copied from 42.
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
    ''' Only the captured override is applied, and Exento and Gravado are left as they were.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                    End With
                End With
                If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, the amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia. It receives
    ''' PERC, the sum of 51, 51B and 51C, and the 51A and 52 Totals as they stand, so 52 should
    ''' already be computed for the current period. The remaining five numeric arguments are passed
    ''' as 0.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                    End With
                    If .Item("55").Capturado Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        Dim mConceptoAplicable As Double
                        mConceptoAplicable = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                        ' The worker's kardex is loaded right before the calculation, and only on
                        ' the non-captured path.
                        mTRABAJADOR.LoadKardexBasico()
                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, mConceptoAplicable, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
End Class
