' Computes a worker's payroll deduction concepts for one period. Each function reads totals of
' other concepts from the code-keyed concept collection and writes its own Total back to that
' collection. The return value is never set, so results travel only through that collection. A
' concept marked Capturado takes a captured amount instead of the computed one. Several functions
' read totals that other functions write: d_53D reads 53, d_55 reads 52 and the 51 series, and
' d_52 fills 52A for d_52A. An exception stops a function where it failed and is shown in a
' message box.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports Procesos.MinetraModels


Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO
#Region "Usados en MME"

#Region "Usados en MME 2019"

    ''' <summary>
    ''' Computes the worker's IMSS quota as concept 52, and the share from the two capped quotas as
    ''' 52A. It builds several day counts from current-period totals. It fetches the percentage row
    ''' in force for the period, then adds five quota parts, each of which is a base times a rate
    ''' times one of those day counts.
    ''' </summary>
    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String) As Object
        Try
            'DIAS AUSENTISMO
            With mCONCEPTOS
                Dim Umas As Double
                Dim AplicaPagoConfianza As Integer
                Dim concepto As CLS_CONCEPTO 'obtiene informacion anterior para el total
                Dim cPERIODO As CLS_PERIODO
                Dim cTRABAJADOR As CLS_TRABAJADORc
                Dim cANUALES As CLS_COLLECTION_CONCEPTOS
                cPERIODO = mPERIODO
                cTRABAJADOR = mTRABAJADOR
                cANUALES = mANUALES
                ' The daily unit is the UMA when concept 52 has AplicaUma set to "SI", and the DF
                ' minimum wage otherwise. It sets the three-unit threshold for the medical part
                ' and the caps on the two capped quotas.
                Umas = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lUMAS As Double
                lUMAS = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim diasMes As Integer
                ' Only a month of 31 days can add the extra confidence-pay day below.
                diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim diasAusentismo, diasAusentismo1 As Integer
                Dim diaInicio As Integer
                ' Absence days accumulated for the month, net of incapacity days and the DIASM and
                ' DIAST days, so that those days are not counted twice.
                diasAusentismo = cANUALES.Item("DAUS").AcumuladoMensual
                diasAusentismo = diasAusentismo - (cANUALES.Item("DINCAP").AcumuladoMensual + cANUALES.Item("DIASM").AcumuladoMensual + cANUALES.Item("DIAST").AcumuladoMensual)
                If diaInicio < 7 Then
                    diasAusentismo = 0
                Else
                    diasAusentismo = diasAusentismo - 7
                End If
                ' Absence days for this period, net of the same three day kinds. This count is
                ' taken off only the day counts for the two capped quotas (diasSSImss and
                ' tdiasTrab).
                diasAusentismo1 = .Item("DAUS").Total
                diasAusentismo1 = diasAusentismo1 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim diasausent As Integer
                diasausent = diasAusentismo + diasAusentismo1
                diasausent = IIf(diasausent < 0, 0, diasausent)
                'DIAS SIN FALTAS, NO INCLUYE INCAPACIDADES, AUSENTISMOS, DIAS PENDIENTES
                Dim DiasImss As Integer
                ' Base quota days are the period's DVIG days plus its DPEND pending days.
                DiasImss = .Item("DVIG").Total + .Item("DPEND").Total

                AplicaPagoConfianza = 0
                ' One extra day is added only when all of these hold: the month has 31 days, the
                ' period category starts with Q or M, the period ends the month, the worker's
                ' CategoriaFactor is "C", the global PagoConfianza flag is on, and operacion is
                ' "N". For example, 15 DVIG days in such a period become 16.
                If diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                mPERIODO.IsMesFin And cTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                    AplicaPagoConfianza = 1
                End If
                concepto = CType(mCONCEPTOS.Item("52"), CLS_CONCEPTO)
                DiasImss = DiasImss + AplicaPagoConfianza
                '- Incapacidades (fa) 
                '- Ausentismos que no pagan (sinr)
                '- Días virtuales extemporáneo
                Dim DIAS, diasau, diasTrab As Integer

                Dim DIASSSF, diasSemana, diasSSImss As Integer
                ' diasSemana and DIASSSF both equal the base days minus incapacity, DIASM and
                ' DIAST days. diasSSImss and tdiasTrab also subtract the period's net absences.
                ' Example: base 16, DINCAP 2, DAUS 3 gives a net absence of 1, so diasSemana is 14
                ' and diasSSImss is 16 - 1 - 2 = 13.
                diasSemana = DiasImss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DIASSSF = DiasImss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                diasSSImss = DiasImss - diasAusentismo1 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim tdiasTrab As Integer
                tdiasTrab = DiasImss - diasAusentismo1 - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' Visual Basic names are case-insensitive, so DIASIMSS is the same variable as
                ' DiasImss. This line reduces DiasImss itself, so it comes after the counts above,
                ' and the reduced value is what the promvar divisor below reads.
                DIASIMSS = DiasImss - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' Every day count is floored at zero, so heavy incapacity or absence yields a zero
                ' quota instead of a negative one.
                DIASIMSS = IIf(DIASIMSS < 0, 0, DIASIMSS)
                diasSemana = IIf(diasSemana < 0, 0, diasSemana)
                DIASSSF = IIf(DIASSSF < 0, 0, DIASSSF)
                diasSSImss = IIf(diasSSImss < 0, 0, diasSSImss)
                tdiasTrab = IIf(tdiasTrab < 0, 0, tdiasTrab)
                ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
                ' zero. Only a Cap1 amount is also added to the DNOM total. In this branch 52A is
                ' not touched.
                If concepto.Capturado Then
                    If concepto.Cap1 <> 0 Then
                        concepto.Total = concepto.Cap1
                        Dim conceptoAcum As CLS_CONCEPTO = mCONCEPTOS.Item("DNOM")
                        conceptoAcum.Total += concepto.Cap1
                    Else
                        If concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        Else
                            If concepto.Cap3 <> 0 Then
                                concepto.Total = concepto.Cap3
                            Else
                                concepto.Total = 0
                            End If
                        End If
                    End If
                Else
                    ' A worker whose daily wage is at or below the DF minimum wage pays no
                    ' employee quota. The function returns here, before 52A is written, so 52A
                    ' keeps its prior value.
                    If cTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("52").Total = 0
                        Exit Function
                    End If

                    Dim PRIMAVAC As Double
                    PRIMAVAC = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                    Dim promvar As Double
                    promvar = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DiasImss
                    Dim SDI_Imss As Double
                    ' The integrated daily wage is the base for all five quota parts.
                    SDI_Imss = cTRABAJADOR.SueldoIntegrado
                    Dim dr As DataRow
                    Dim drSem As DataRow()
                    Dim cme, cmp, rcme, imtsflsf, imtms As Double
                    Dim msflcsf, mscsf As Integer
                    ' The rate row is the latest one dated no later than the period's start date.
                    drSem = dbPORCIMSS.Select("FECHA<=#" & cPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' When no rate row is dated on or before the period start, every rate and cap
                    ' multiple stays 0, and so every part computes to 0. A null column also reads
                    ' as 0.
                    If drSem.Length > 0 Then
                        dr = drSem(0)
                        cme = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                        cmp = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                        rcme = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                        imtsflsf = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                        imtms = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                        msflcsf = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                        mscsf = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                    End If
                    Dim cmedico, primaVar, retCesVejez, CVTSisFvsfs, CVTIms As Double
                    ' The medical part applies only to the wage above three daily units, over
                    ' DIASIMSS days. Example: SDI 500, unit 100, rate 0.4 and 13 days give (500 -
                    ' 300) × 0.004 × 13 = 10.4. A wage below three units is clamped to 0.
                    cmedico = ((SDI_Imss) - (Umas * 3)) * (cme / 100) * DIASIMSS
                    If cmedico < 0 Then cmedico = 0
                    ' These two parts use the full integrated wage, with no cap, over diasSemana
                    ' and DIASSSF days respectively.
                    primaVar = SDI_Imss * (cmp / 100) * diasSemana
                    retCesVejez = SDI_Imss * (rcme / 100) * DIASSSF

                    '- Cuota por Trabajador para el seguro de invalidez y vida.
                    If cTRABAJADOR.SueldoIntegrado >= mscsf * Umas Then
                        ' The base is capped at mscsf daily units. For example, with mscsf 25 and
                        ' a unit of 100, an SDI of 3000 is charged on 2500.
                        CVTSisFvsfs = Umas * mscsf * (imtsflsf / 100) * diasSSImss
                    Else
                        CVTSisFvsfs = cTRABAJADOR.SueldoIntegrado * (imtsflsf / 100) * diasSSImss
                    End If
                    ' The same capping uses the msflcsf multiple, over tdiasTrab days.
                    If cTRABAJADOR.SueldoIntegrado >= msflcsf * Umas Then
                        CVTIms = Umas * msflcsf * (imtms / 100) * tdiasTrab
                    Else
                        CVTIms = cTRABAJADOR.SueldoIntegrado * (imtms / 100) * tdiasTrab
                    End If
                    If cmedico < 0 Then cmedico = 0
                    ' 52 holds the sum of all five parts, while 52A holds only the two capped
                    ' parts, so 52A is always part of 52.
                    .Item("52").Total = cmedico + primaVar + retCesVejez + CVTSisFvsfs + CVTIms
                    .Item("52A").Total = CVTSisFvsfs + CVTIms
                End If
            End With
        Catch ex As Exception
            ' Any failure, such as a missing concept code, leaves whatever totals were already
            ' written and shows the message.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps the 52A value written by d_52 unless 52A is captured, in which case Cap1 replaces it.
    ''' Exento and Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' A captured 52D takes Cap1, otherwise its Total is left as is. Exento and Gravado are zeroed
    ''' in both cases.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' Pantry vouchers: concept 53 mirrors concept 45. A captured Cap1 is written to both, so the
    ''' two stay equal either way.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc
                Dim cPERIODO As CLS_PERIODO
                cTRABAJADOR = mTRABAJADOR
                cPERIODO = mPERIODO
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                    Exit Function
                End If
                .Item("53").Total = .Item("45").Total
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53A takes Cap1, otherwise its Total is left as is. Exento and Gravado are zeroed
    ''' in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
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
    ''' <summary>
    ''' Set only from a captured Cap1, with no computed value, so an uncaptured 53B keeps its Total.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim cPERIODO As CLS_PERIODO
                Dim cTRABAJADOR As CLS_TRABAJADORc
                cPERIODO = mPERIODO
                cTRABAJADOR = mTRABAJADOR
                If .Item("53B").Capturado Then .Item("53B").Total = .Item("53B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Set only from a captured Cap1, so an uncaptured 53C keeps its Total.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim cPERIODO As CLS_PERIODO
                Dim cTRABAJADOR As CLS_TRABAJADORc
                cPERIODO = mPERIODO
                cTRABAJADOR = mTRABAJADOR
                If .Item("53C").Capturado Then .Item("53C").Total = .Item("53C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 53D takes Cap1. Otherwise 53D is computed only for company "002" at month end
    ''' with TipoFactor SPA, SNA or SMB, and in every other case its Total is untouched.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc
                Dim cPERIODO As CLS_PERIODO
                cTRABAJADOR = mTRABAJADOR
                cPERIODO = mPERIODO
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                    Exit Function
                End If
                If cTRABAJADOR.ClaveCompania.Trim = "002" And cPERIODO.IsMesFin And
                    (cTRABAJADOR.TipoFactor.Trim = "SPA" Or cTRABAJADOR.TipoFactor.Trim = "SNA" Or cTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    ' The result is 0.001 of concept 53, so 53 must already hold its period value.
                    ' For example, 53 = 1000 gives 1.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund: 54 and 54A both copy concept 42, except when the period's TipoNomina is 6,
    ''' which forces both to 0.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim cPERIODO As CLS_PERIODO
                cPERIODO = mPERIODO
                If .Item("54").Capturado Then
                    ' A captured 54 with Cap1 of 0 still exits, leaving 54 and 54A unchanged and
                    ' skipping the copy from 42.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                    Exit Function
                End If
                .Item("54").Total = .Item("42").Total
                .Item("54A").Total = .Item("42").Total
                If cPERIODO.TipoNomina = 6 Then
                    .Item("54").Total = 0
                    .Item("54A").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Set only from a captured Cap1, so an uncaptured 54D keeps its Total.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim cPERIODO As CLS_PERIODO
                Dim cTRABAJADOR As CLS_TRABAJADORc
                cPERIODO = mPERIODO
                cTRABAJADOR = mTRABAJADOR
                If .Item("54D").Capturado Then .Item("54D").Total = .Item("54D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Alimony: a captured Cap1 wins. Otherwise the shared CalculaPensionAlimenticia receives the
    ''' perceptions total (PERC), the sum of 51, 51B and 51C, concept 51A, the IMSS quota 52 and
    ''' NOGR, so those concepts must be computed first.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim cTRABAJADOR As CLS_TRABAJADORc
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim cPERIODO As CLS_PERIODO
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            If cCONCEPTOS.Item("55").Capturado Then
                cCONCEPTOS.Item("55").Total = cCONCEPTOS.Item("55").Cap1
            Else
                Dim SDIMas As Double
                SDIMas = cCONCEPTOS.Item("51").Total + cCONCEPTOS.Item("51B").Total + cCONCEPTOS.Item("51C").Total
                ' Called on the worker before the shared calculation runs.
                cTRABAJADOR.LoadKardexBasico()
                cCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(cTRABAJADOR.ClaveCompania, cTRABAJADOR.Clave, cPERIODO.TipoNomina, cPERIODO.Clave,
                  cCONCEPTOS.Item("PERC").Total, SDIMas, cCONCEPTOS.Item("51A").Total, cCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, cCONCEPTOS.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Infonavit credit deduction as concept 56, computed from the credit type, the worker's credit
    ''' value and a count of contributed days.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim concepto As CLS_CONCEPTO
        Dim PorcInfonavit As Double
        Try
            Dim DIASAFECTANInfonavit As Double
#Region "Periodo Dias_mes"
            Dim cPERIODO As CLS_PERIODO
            Dim cANUALES As CLS_COLLECTION_CONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc
            cPERIODO = mPERIODO
            cANUALES = mANUALES
            cTRABAJADOR = mTRABAJADOR
            Dim diasMes As Double
            Dim SBC As Double

            ' A month counts as 30 days for category "C" workers and as its calendar length for
            ' everyone else. The cuota fija and factor branches use this month length.
            diasMes = IIf(cTRABAJADOR.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(cPERIODO.FechaInicial.Year, cPERIODO.FechaInicial.Month))
            Dim AplicaPagoConfianza As Integer = 0
            ' Uses the same extra-day rule as d_52, but without the operacion check.
            If Date.DaysInMonth(cPERIODO.FechaInicial.Year, cPERIODO.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                AplicaPagoConfianza = 1
            End If
#End Region
            concepto = CType(mCONCEPTOS.Item("56"), CLS_CONCEPTO)
            ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero.
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                '20071031
                If mTRABAJADOR.Tipo_mov_infonavit <> siNo.Si Then
                    Dim diasCotizados As Double
                    Dim TotalFaltas As Integer
                    ' Only these four credit types are computed, and any other type leaves the
                    ' Total unchanged. A cuota fija credit pays ValorCredito / diasMes ×
                    ' diasCotizados. For example, 900 / 30 × 15 = 450.
                    If mTRABAJADOR.TipoCredito = TipoInfonavit.Porcentaje Or mTRABAJADOR.TipoCredito = TipoInfonavit.CuotaFija_VSM Or mTRABAJADOR.TipoCredito = TipoInfonavit.Factor_de_descuento Or mTRABAJADOR.TipoCredito = TipoInfonavit.UMI Then

                        'DIAS COTIZADOS PARA DERECHO.,TRAB.SUSTITUTO O ADIESTRAMIENTO Y PROYECTO ESPECIFICO
                        '- Días de trabajo ordinario (dnom)
                        '- Vacaciones disfrutadas o remuneradas (dvd)
                        '- Incapacidades (fa) 
                        '- Días de licencia de Maternidad o beneficiario menores
                        '- 7%  Séptimos 
                        '- Días pendientes (para bimestre anterior) 
                        Dim dy As String
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' For a proportional credit, the count starts from
                            ' DiasCalculoInfonavit, and each matching absence row or incapacity
                            ' row removes one day.
                            diasCotizados = mTRABAJADOR.DiasCalculoInfonavit
                            'Al credito Infonavit
                            dy = "(cve146='" & Replace(cTRABAJADOR.Clave.Trim, "'", "''") & "') and " &
                            "(fha194>='" & Format(cTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(cPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " &
                            "(tipo IN ('F','O','P','R','S'))"
                            ' Counts absence rows of type F, O, P, R or S for this worker dated
                            ' from the credit start date to the period end. Single quotes in the
                            ' worker key are doubled so that the filter string stays valid.
                            Dim rFaltas As DataRow()
                            rFaltas = gdtFALTAS.Select(dy)
                            TotalFaltas = rFaltas.Length
                            dy = "(CLAVE_TRABAJADOR='" & Replace(cTRABAJADOR.Clave.Trim, "'", "''") & "') and " &
                            "(FECHA>='" & Format(cTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(cPERIODO.FechaFinal, "dd/MM/yyyy") & "') " &
                                  "and (tipo in ('I','M','T'))"
                            ' Incapacity rows of type I, M or T in the same date range are added
                            ' to the count, and the result is then floored at zero.
                            rFaltas = gdtINCAPACIDADES.Select(dy)
                            TotalFaltas += rFaltas.Length

                            diasCotizados = diasCotizados - TotalFaltas
                            If diasCotizados <= 0 Then
                                diasCotizados = 0
                            End If
                        Else
                            ' Otherwise the contributed days are the period's DNOM, DVAC, DIASC,
                            ' DPEND and SEPD days, plus the confidence-pay day.
                            diasCotizados = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                            diasCotizados = diasCotizados + AplicaPagoConfianza
                        End If
                        ' The percentage and UMI types charge PorcInfonavit × SDI × diasCotizados
                        ' / 100. For example, 20 × 300 × 15 / 100 = 900.
                        If mTRABAJADOR.TipoCredito = TipoInfonavit.Porcentaje Or mTRABAJADOR.TipoCredito = TipoInfonavit.UMI Then
                            ' Credits granted on or before 30 Jan 1998 take their percentage from
                            ' the discount table by wage range. Later credits use ValorCredito
                            ' directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then
                                'Porcentajes de descuento infonavit 31/01/2006
                                'BUSCAR EN TABLA dbo.Descuentos_infonavit31ENERO2006
                                'Cuando sueldo menor a 1 vsmv el 15%
                                'Cuando sueldo es mayor o igual a 1 vsmv y menor a 2,5 vsmv 20%
                                'Cuando sueldo es mayor o igual a 2,5 vsmv 28%
                                Dim VSM As Double
                                Dim RangoSalario As Double
                                Dim SueldoVsm() As DataRow
                                VSM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' The wage is expressed in daily units. An SDI of 250 with a unit
                                ' of 100 gives 2.5, which selects the row whose lower bound is
                                ' below 2.5 and whose upper bound is at least 2.5.
                                RangoSalario = mTRABAJADOR.SueldoIntegrado / VSM
                                'Buscar en que rango se encuentro con el Salario dado
                                SueldoVsm = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & RangoSalario & " AND Rango_superior >= " & RangoSalario)
                                If SueldoVsm.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 picks the matching column of
                                    ' the row, and any other value is used as the percentage
                                    ' itself. If no row matches, PorcInfonavit stays 0 and so does
                                    ' the deduction.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        PorcInfonavit = SueldoVsm(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        PorcInfonavit = SueldoVsm(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        PorcInfonavit = SueldoVsm(0)("30%")
                                    Else
                                        PorcInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PorcInfonavit = mTRABAJADOR.ValorCredito
                            End If
                            'pagos infonavit como porcentaje
                            concepto.Total = (PorcInfonavit * (mTRABAJADOR.SueldoIntegrado * diasCotizados) / 100)

                            SBC = mTRABAJADOR.SueldoIntegrado * diasMes * (PorcInfonavit / 100)

                        ElseIf mTRABAJADOR.TipoCredito = TipoInfonavit.CuotaFija_VSM Then
                            'pago infonavit como cuota fija en VSM
                            concepto.Total = mTRABAJADOR.ValorCredito / diasMes * diasCotizados
                            SBC = mTRABAJADOR.ValorCredito
                            SBC = SBC / 30 * diasMes
                        ElseIf mTRABAJADOR.TipoCredito = TipoInfonavit.Factor_de_descuento Then
                            ' A positive FactorSubcidio is the per-unit value: factor ×
                            ' ValorCredito × 2 / Dias_Bim × diasCotizados. For example, 100 × 5 ×
                            ' 2 / 61 × 15 ≈ 245.90.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim FacDes As Object
                                FacDes = gPARAMS02.FactorSubcidio
                                'pago infonavit como FACTOR DE DESCUENTO
                                concepto.Total = (FacDes * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * diasCotizados
                                SBC = FacDes * mTRABAJADOR.ValorCredito
                                SBC = SBC / 30 * diasMes
                            Else
                                Dim Salario_Min_PagoInfonavit As Double
                                ' Without a factor, the UMA or the DF minimum wage takes its
                                ' place, chosen by concept 56's AplicaUma flag.
                                Salario_Min_PagoInfonavit = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                'pago infonavit como veces al salario minimo
                                concepto.Total = (Salario_Min_PagoInfonavit * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * diasCotizados
                                SBC = Salario_Min_PagoInfonavit * mTRABAJADOR.ValorCredito
                                SBC = SBC / 30 * diasMes
                            End If
                        End If
                    End If
                Else
                    ' When Tipo_mov_infonavit is Si, no credit deduction is taken this period.
                    concepto.Total = 0
                End If
            End If

        Catch ex As Exception
            ' A failure leaves 56 with whatever Total it had before or was given before the error.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Public Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim cPERIODO As CLS_PERIODO
                Dim cTRABAJADOR As CLS_TRABAJADORc
                cPERIODO = mPERIODO
                cTRABAJADOR = mTRABAJADOR
                ' Set only from a captured Cap1, so an uncaptured 56B keeps its Total.
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

#End Region 'Usados en MME 2019

#End Region 'Usados en MME
End Class
