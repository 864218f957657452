' Computes payroll deduction amounts for one worker in one period by reading and writing entries
' of a concept collection keyed by short codes such as "52", "53" or "DVIG". Each method changes
' Total (and in some cases Exento or Gravado) on the concepts it owns in place and returns
' Nothing. A shared rule is that a concept flagged Capturado takes its captured amount instead of
' the computed one. Several methods read totals that other concepts must already hold: 53 reads
' 45, 53D reads 53, 54 reads 42, 55 reads 52, and 52A starts from the value d_52_Imss writes.
' Exceptions are caught and shown in a message box with the method name, and any totals already
' written stay as they are.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 52 to the sum of five contribution parts and 52A to two of those parts. Each
    ''' part is a rate from the newest row of dbPORCIMSS, times a salary base, times a day count
    ''' built from this payroll's concept totals. Only an operacion of "N" allows the extra
    ''' month-end day.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocPeriodo As CLS_PERIODO
            Dim vLocTrabajador As CLS_TRABAJADORc
            Dim vLocAnuales As CLS_COLLECTION_CONCEPTOS
            Dim vLocConcepto As CLS_CONCEPTO
            Dim vNewRow As DataRow
            Dim dsColl As DataRow()
            Dim vCpt As Double
            Dim vPdt As Double
            Dim vCrpt As Double
            Dim vIvt As Double
            Dim vCvt As Double
            Dim vCvst As Integer
            Dim vIvst As Integer
            Dim vFactorSueldoTrabajador As Double
            Dim vFactorSueldoPatron As Double

            vLocConceptos = mCONCEPTOS
            vLocPeriodo = mPERIODO
            vLocTrabajador = mTRABAJADOR
            vLocAnuales = mANUALES
            ' When concept 52 has AplicaUma set to "SI", the daily UMA is the salary factor;
            ' otherwise the minimum wage is used. Both factors are set by the same choice.
            vFactorSueldoTrabajador = CDbl(Microsoft.VisualBasic.IIf(vLocConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            vFactorSueldoPatron = CDbl(Microsoft.VisualBasic.IIf(vLocConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' DiasMes is the number of days in the calendar month of the period's start date, for
            ' example 31 for a period that starts in January. It only decides whether the extra
            ' day below applies.
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim DiasAusentismo As Integer = 0
            Dim DiasUsentismoNomina As Integer = 0
            Dim DiasCotizacion As Integer = 0
            Dim DiasCFB As Integer = 0
            ' Takes the worker's monthly accumulated absence days from the annual collection and
            ' subtracts the monthly accumulations of DINCAP, DIASM and DIAST.
            DiasAusentismo = vLocAnuales.Item("DAUS").AcumuladoMensual
            DiasAusentismo = DiasAusentismo - (vLocAnuales.Item("DINCAP").AcumuladoMensual + vLocAnuales.Item("DIASM").AcumuladoMensual + vLocAnuales.Item("DIAST").AcumuladoMensual)
            If DiasCFB >= 7 Then
                DiasAusentismo = DiasAusentismo - 7
            Else
                DiasAusentismo = 0
            End If
            ' Does the same subtraction using this payroll's own totals. The result feeds the day
            ' counts for the two capped parts.
            DiasUsentismoNomina = vLocConceptos.Item("DAUS").Total
            DiasUsentismoNomina = DiasUsentismoNomina - (vLocConceptos.Item("DINCAP").Total + vLocConceptos.Item("DIASM").Total + vLocConceptos.Item("DIAST").Total)

            Dim DiasTotalesMesAusentimosIMSS As Integer
            DiasTotalesMesAusentimosIMSS = DiasAusentismo + DiasUsentismoNomina
            DiasTotalesMesAusentimosIMSS = IIf(DiasTotalesMesAusentimosIMSS < 0, 0, DiasTotalesMesAusentimosIMSS)

            ' The base day count is the sum of the DVIG and DPEND totals. Every contribution part
            ' starts from this number.
            DiasCotizacion = vLocConceptos("DVIG").Total + vLocConceptos("DPEND").Total

            Dim PagoConfianza As Integer = 0
            'Se agrego condicion para que solo lo considere en calculo de sueldo de contrato, porque en dispersion agrega un dia
            If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And vLocTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then
                ' The extra day applies only when all six tests hold at once: a 31-day month, a
                ' category starting with Q or M, a month-closing period, worker CategoriaFactor
                ' "C", the global PagoConfianza flag, and operacion "N". Because And is used,
                ' every operand is evaluated.
                PagoConfianza = 1
            End If

            vLocConcepto = mCONCEPTOS.Item("52")
            DiasCotizacion = DiasCotizacion + PagoConfianza
            ' Worked example: DVIG 15 plus the extra day gives 16. With DINCAP 2, and DIASM and
            ' DIAST at 0, the first three counts are 14. The fourth count and the AC count also
            ' subtract DiasUsentismoNomina, so with DAUS 5 that gives 16 - 3 - 2 = 11.
            DiasTotalesMesAusentimosIMSS = DiasCotizacion - (vLocConceptos.Item("DINCAP").Total + vLocConceptos.Item("DIASM").Total + vLocConceptos.Item("DIAST").Total)
            Dim DiasTotalesMesAusentimosIMSS2 As Integer = DiasCotizacion - (vLocConceptos.Item("DINCAP").Total + vLocConceptos.Item("DIASM").Total + vLocConceptos.Item("DIAST").Total)
            Dim DiasTotalesMesAusentimosIMSS3 As Integer = DiasCotizacion - (vLocConceptos.Item("DINCAP").Total + vLocConceptos.Item("DIASM").Total + vLocConceptos.Item("DIAST").Total)
            Dim DiasTotalesMesAusentimosIMSS4 As Integer = DiasCotizacion - DiasUsentismoNomina - (vLocConceptos.Item("DINCAP").Total + vLocConceptos.Item("DIASM").Total + vLocConceptos.Item("DIAST").Total)
            Dim DiasTotalesMesAusentimosIMSSAC As Integer = DiasCotizacion - DiasUsentismoNomina - (vLocConceptos.Item("DINCAP").Total + vLocConceptos.Item("DIASM").Total + vLocConceptos.Item("DIAST").Total)


            ' Each count is clamped at zero, so excess absences give a zero part rather than a
            ' negative one.
            DiasTotalesMesAusentimosIMSS = IIf(DiasTotalesMesAusentimosIMSS < 0, 0, DiasTotalesMesAusentimosIMSS)
            DiasTotalesMesAusentimosIMSS2 = IIf(DiasTotalesMesAusentimosIMSS2 < 0, 0, DiasTotalesMesAusentimosIMSS2)
            DiasTotalesMesAusentimosIMSS3 = IIf(DiasTotalesMesAusentimosIMSS3 < 0, 0, DiasTotalesMesAusentimosIMSS3)
            DiasTotalesMesAusentimosIMSS4 = IIf(DiasTotalesMesAusentimosIMSS4 < 0, 0, DiasTotalesMesAusentimosIMSS4)
            DiasTotalesMesAusentimosIMSSAC = IIf(DiasTotalesMesAusentimosIMSSAC < 0, 0, DiasTotalesMesAusentimosIMSSAC)

            ' A captured value wins, tried in the order Cap1, Cap2, Cap3, otherwise 0.
            If vLocConcepto.Capturado = True Then
                ' Only concept 52 is set in this branch; 52A keeps whatever value it already had.
                If vLocConcepto.Cap1 <> 0 Then
                    vLocConcepto.Total = vLocConcepto.Cap1
                ElseIf vLocConcepto.Cap2 <> 0 Then
                    vLocConcepto.Total = vLocConcepto.Cap2
                ElseIf vLocConcepto.Cap3 <> 0 Then
                    vLocConcepto.Total = vLocConcepto.Cap3
                Else
                    vLocConcepto.Total = 0
                End If
            Else
                ' Below the wage threshold, the method sets 52 to zero and returns before 52A is
                ' written. For example, a minimum wage of 200 gives a threshold of 209.04.
                If vLocTrabajador.SueldoDiario < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    vLocConceptos("52").Total = 0
                    Return Nothing
                End If

                Dim vFacIntegra As Double
                Dim vFacPSueldo As Double
                Dim vSueldoIntegrado As Double
                Dim vProcCesantiaVejez As Double
                Dim vProcIMSS As Double
                Dim vProcRven As Double


                vFacIntegra = ((vLocConceptos("DVAC").Total * vLocConceptos("21").Total) + vLocConceptos("30").Total) / 365
                vFacPSueldo = (vLocConceptos("10").Total + vLocConceptos("19").Total + vLocConceptos("18").Total + vLocConceptos("17").Total + vLocConceptos("45").Total) / DiasCotizacion
                vSueldoIntegrado = vLocTrabajador.SueldoIntegrado

                ' Selects the rows whose FECHA is not later than the current time, newest first,
                ' so row 0 holds the rates in force. If no row matches, every rate stays 0, every
                ' part is 0, and 52 ends at 0.
                dsColl = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")


                If dsColl.Length > 0 Then
                    vNewRow = dsColl(0)
                    ' Each rate column is a percentage, and a DBNull becomes 0. The columns cvst
                    ' and ivst are read as integers and used as multiples of the salary factor,
                    ' which cap the salary base.
                    vCpt = CDbl(Microsoft.VisualBasic.IIf(IsDBNull(vNewRow("cpt")) = False, vNewRow("cpt"), 0))
                    vPdt = CDbl(Microsoft.VisualBasic.IIf(IsDBNull(vNewRow("pdt")) = False, vNewRow("pdt"), 0))
                    vCrpt = CDbl(Microsoft.VisualBasic.IIf(IsDBNull(vNewRow("crpt")) = False, vNewRow("crpt"), 0))
                    vIvt = CDbl(Microsoft.VisualBasic.IIf(IsDBNull(vNewRow("ivt")) = False, vNewRow("ivt"), 0))
                    vCvt = CDbl(Microsoft.VisualBasic.IIf(IsDBNull(vNewRow("cvt")) = False, vNewRow("cvt"), 0))
                    vCvst = CInt(Microsoft.VisualBasic.IIf(IsDBNull(vNewRow("cvst")) = False, vNewRow("cvst"), 0))
                    vIvst = CInt(Microsoft.VisualBasic.IIf(IsDBNull(vNewRow("ivst")) = False, vNewRow("ivst"), 0))
                End If
                'la restriccion que no exista sueldo negativo 
                vProcIMSS = ((vSueldoIntegrado - (vFactorSueldoTrabajador * 3)) * (vCpt / 100)) * DiasTotalesMesAusentimosIMSS
                ' The cpt rate applies only to the integrated salary above three times the factor.
                ' Example: salary 800, factor 100, cpt 1.1 and 14 days gives (800 - 300) * 0.011 *
                ' 14 = 77. A salary below the threshold makes this negative, so it is clamped to
                ' zero.
                If vProcIMSS < 0 Then
                    vProcIMSS = 0
                End If

                ' The pdt and crpt parts apply to the whole integrated salary. For example, 800 *
                ' 1% * 14 days = 112.
                vProcCesantiaVejez = vSueldoIntegrado * (vPdt / 100) * DiasTotalesMesAusentimosIMSS2
                vProcRven = (vSueldoIntegrado) * (vCrpt / 100) * DiasTotalesMesAusentimosIMSS3

                Dim vProcentVejez As Double
                Dim vProcentInvalidez As Double

                ' Caps the salary base at ivst times the factor. For example, a factor of 100 and
                ' ivst 25 give a cap of 2500, so a salary of 3000 is charged on 2500 and a salary
                ' of 2000 on 2000.
                If vLocTrabajador.SueldoIntegrado >= (vIvst * vFactorSueldoTrabajador) Then
                    vProcentVejez = (vFactorSueldoTrabajador * vIvst * (vIvt / 100) * DiasTotalesMesAusentimosIMSS4)
                Else
                    vProcentVejez = (vLocTrabajador.SueldoIntegrado * (vIvt / 100) * DiasTotalesMesAusentimosIMSS4)
                End If

                ' Applies the same cap with cvst, the cvt rate and the AC day count.
                If vLocTrabajador.SueldoIntegrado >= (vCvst * vFactorSueldoTrabajador) Then
                    vProcentInvalidez = vFactorSueldoTrabajador * vCvst * (vCvt / 100) * DiasTotalesMesAusentimosIMSSAC
                Else
                    vProcentInvalidez = vLocTrabajador.SueldoIntegrado * (vCvt / 100) * DiasTotalesMesAusentimosIMSSAC

                End If
                If vProcIMSS < 0 Then
                    vProcIMSS = 0
                End If

                ' 52A gets only the two capped parts, so its amount is already included in the 52
                ' total.
                vLocConceptos("52").Total = vProcIMSS + vProcCesantiaVejez + vProcRven + vProcentVejez + vProcentInvalidez
                vLocConceptos("52A").Total = vProcentVejez + vProcentInvalidez

            End If

            Return Nothing
        Catch ex As Exception
            ' On an error the method shows the message and returns Nothing. Any concept totals
            ' written before the failure are kept.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 52A uses Cap1 only, not Cap2 or Cap3, when captured. Otherwise it keeps the amount
    ''' d_52_Imss gave it. Exento and Gravado are always reset to zero.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS

            vLocConceptos = mCONCEPTOS

            With vLocConceptos
                If .Item("52A").Capturado = True Then .Item("52A").Total = .Item("52A").Cap1

                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 52D takes Cap1 when captured and otherwise is left unchanged. Its Exento and Gravado
    ''' are always set to zero.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS

            vLocConceptos = mCONCEPTOS

            With vLocConceptos
                If .Item("52D").Capturado = True Then .Item("52D").Total = .Item("52D").Cap1

                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ties concepts 53 and 45 together. A captured Cap1 is written to both, so later readers of 45
    ''' see it. Otherwise 53 copies the current 45 total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocTrabajador As CLS_TRABAJADORc
            Dim vLocPeriodo As CLS_PERIODO

            vLocConceptos = mCONCEPTOS
            vLocTrabajador = mTRABAJADOR
            vLocPeriodo = mPERIODO

            With vLocConceptos
                If .Item("53").Capturado = True Then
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
    ''' Concept 53A takes Cap1 when captured. Its Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS

            vLocConceptos = mCONCEPTOS

            With vLocConceptos
                If .Item("53A").Capturado = True Then .Item("53A").Total = .Item("53A").Cap1

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 changes 53B. Otherwise its Total, Exento and Gravado keep their values.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocPeriodo As CLS_PERIODO
            Dim vLocTrabajador As CLS_TRABAJADORc

            vLocConceptos = mCONCEPTOS
            vLocPeriodo = mPERIODO
            vLocTrabajador = mTRABAJADOR

            With vLocConceptos
                If .Item("53B").Capturado = True Then .Item("53B").Total = .Item("53B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 changes 53C. Without a capture the Total is left as it was.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocPeriodo As CLS_PERIODO
            Dim vLocTrabajador As CLS_TRABAJADORc

            vLocConceptos = mCONCEPTOS
            vLocPeriodo = mPERIODO
            vLocTrabajador = mTRABAJADOR

            With vLocConceptos
                If .Item("53C").Capturado = True Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' If 53D is not captured, it is set only for company key "002" in a month-closing period when
    ''' TipoFactor is SPA, SNA or SMB. In that case it is 0.1% of the 53 total, so 53 = 1500 gives
    ''' 1.5, and 53 must already be computed. In every other case 53D keeps its Total.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocTrabajador As CLS_TRABAJADORc
            Dim vLocPeriodo As CLS_PERIODO

            vLocConceptos = mCONCEPTOS
            vLocTrabajador = mTRABAJADOR
            vLocPeriodo = mPERIODO

            With vLocConceptos
                If .Item("53D").Capturado = True Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    If vLocTrabajador.ClaveCompania.Trim() = "002" And vLocPeriodo.IsMesFin = True And _
                    (vLocTrabajador.TipoFactor.Trim() = "SPA" Or _
                    vLocTrabajador.TipoFactor.Trim() = "SNA" Or _
                    vLocTrabajador.TipoFactor.Trim() = "SMB") Then
                        .Item("53D").Total = .Item("53").Total * 0.001
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 of zero leaves both 54 and 54A unchanged. A nonzero Cap1 sets both concepts.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocPeriodo As CLS_PERIODO


            vLocConceptos = mCONCEPTOS
            vLocPeriodo = mPERIODO

            With vLocConceptos
                If .Item("54").Capturado = True Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture, 54 and 54A copy the 42 total. For payroll type 6 both are
                    ' then forced to zero.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If vLocPeriodo.TipoNomina = 6 Then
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
    ''' Only a captured Cap1 changes 54D.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocPeriodo As CLS_PERIODO
            Dim vLocTrabajador As CLS_TRABAJADORc

            vLocConceptos = mCONCEPTOS
            vLocPeriodo = mPERIODO
            vLocTrabajador = mTRABAJADOR

            With vLocConceptos
                If .Item("54D").Capturado = True Then .Item("54D").Total = .Item("54D").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' If 55 is not captured, it comes from the shared calculation. That calculation receives the
    ''' PERC total, the sum of 51, 51B and 51C, the 51A and 52 totals, six zero arguments and the
    ''' NOGR total. Concept 52 must therefore hold its final amount before this runs.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLocTrabajador As CLS_TRABAJADORc
            Dim vLocPeriodo As CLS_PERIODO
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vDeducciones As Double
            vLocTrabajador = mTRABAJADOR
            vLocConceptos = mCONCEPTOS
            vLocPeriodo = mPERIODO

            With vLocConceptos
                If .Item("55").Capturado = True Then
                    .Item("55").Total = .Item("55").Cap1
                Else

                    vDeducciones = .Item("51").Total + .Item("51B").Total + .Item("51C").Total ' Toda las deducciones
                    vLocTrabajador.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(vLocTrabajador.ClaveCompania, vLocTrabajador.Clave, vLocPeriodo.TipoNomina, vLocPeriodo.Clave, .Item("PERC").Total, vDeducciones, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 56, a credit deduction for the worker, in this period's collection.
    ''' Captured values win in the order Cap1, Cap2, Cap3. Otherwise the method builds a count of
    ''' days worked and applies the rule for credit types 1 to 4. Any other credit type leaves the
    ''' Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim vLocConcepto As CLS_CONCEPTO
            Dim vLocPeriodo As CLS_PERIODO
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocTrabajador As CLS_TRABAJADORc
            Dim vImporteBase As Double
            Dim vFaltasTrab As Double
            Dim vDiasPeriodo As Double
            Dim dsColl As DataRow()
            Dim vUma As Double


            Dim vDescBimestre As Double = 0
            Dim vSueldoIntegrado As Double
            Dim vImporteFactor As Double
            vLocPeriodo = mPERIODO
            vLocConceptos = mANUALES
            vLocTrabajador = mTRABAJADOR

            ' The period length is 30 days for CategoriaFactor "C". For other workers it is the
            ' actual number of days in the month, for example 28 for a 28-day month.
            vDiasPeriodo = CDbl(IIf(vLocTrabajador.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(vLocPeriodo.FechaInicial.Year, vLocPeriodo.FechaInicial.Month)))
            Dim factor As Integer = 0
            ' The extra-day test matches the one in d_52_Imss but leaves out the operacion check.
            If DateTime.DaysInMonth(vLocPeriodo.FechaInicial.Year, vLocPeriodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And vLocTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                factor = 1
            End If
            vLocConcepto = mCONCEPTOS("56")
            With vLocConcepto
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' A Tipo_mov_infonavit of 1 sets 56 to zero.
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            If mTRABAJADOR.InfonavitProporcional = True Then

                                ' In proportional mode, the method starts from
                                ' DiasCalculoInfonavit. It subtracts one day for each absence row
                                ' of type F, O, P, R or S, and one for each incapacity row of type
                                ' I, M or T, dated from the credit start to the period end. For
                                ' example, 30 days minus 2 absences minus 1 incapacity gives 27,
                                ' and the result is never below 0.
                                vFaltasTrab = mTRABAJADOR.DiasCalculoInfonavit


                                Dim strsql As String
                                Dim dsdatos As DataRow()
                                strsql = "(cve146='" & vLocTrabajador.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                dsdatos = MOD_TABLAS.gdtFALTAS.Select(strsql)
                                Dim num_regs As Integer = dsdatos.Length
                                strsql = "(CLAVE_TRABAJADOR='" & vLocTrabajador.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                dsdatos = MOD_TABLAS.gdtINCAPACIDADES.Select(strsql)
                                num_regs = num_regs + dsdatos.Length
                                vFaltasTrab = vFaltasTrab - num_regs
                                If vFaltasTrab <= 0 Then
                                    vFaltasTrab = 0
                                End If
                            Else
                                ' In non-proportional mode, the days are the sum of the DNOM,
                                ' DVAC, DIASC, DPEND and SEPD totals, plus the month-end extra
                                ' day.
                                vFaltasTrab = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                vFaltasTrab = vFaltasTrab + factor
                            End If
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' For credit types 1 and 4, the percentage comes from a lookup
                                ' table when FechaOtorgamiento is on or before the cutoff shown.
                                ' For later grants, ValorCredito is used directly as the
                                ' percentage.
                                If vLocTrabajador.FechaOtorgamiento <= "30/1/1998" Then ' Deducccion en SMDF
                                    vUma = CDbl(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                    ' The salary is expressed as multiples of the UMA or minimum
                                    ' wage, for example 500 / 100 = 5. The table row whose range
                                    ' has a lower bound below 5 and an upper bound at or above 5
                                    ' is used. A ValorCredito of 20, 25 or 30 selects that column;
                                    ' any other value is used as the percentage itself. If no row
                                    ' matches, the percentage stays 0 and the total is 0.
                                    vSueldoIntegrado = vLocTrabajador.SueldoIntegrado / vUma

                                    dsColl = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & vSueldoIntegrado & " AND Rango_superior >= " & vSueldoIntegrado)
                                    If dsColl.Length > 0 Then
                                        If vLocTrabajador.ValorCredito = 20 Then
                                            vDescBimestre = dsColl(0).Item("20%")
                                        ElseIf vLocTrabajador.ValorCredito = 25 Then
                                            vDescBimestre = dsColl(0).Item("25%")
                                        ElseIf vLocTrabajador.ValorCredito = 30 Then
                                            vDescBimestre = dsColl(0).Item("30%")
                                        Else
                                            vDescBimestre = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    vDescBimestre = mTRABAJADOR.ValorCredito
                                End If

                                ' Total equals percentage times integrated salary times days,
                                ' divided by 100. For example, 20 * (500 * 27) / 100 = 2700.
                                .Total = vDescBimestre * (mTRABAJADOR.SueldoIntegrado * vFaltasTrab) / 100
                                vImporteFactor = mTRABAJADOR.SueldoIntegrado * vDiasPeriodo * (vDescBimestre / 100)

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                ' Credit type 2 treats ValorCredito as a fixed amount per period,
                                ' spread over the period's days. For example, 1500 / 30 * 27 =
                                ' 1350.
                                .Total = mTRABAJADOR.ValorCredito / vDiasPeriodo * vFaltasTrab
                                vImporteFactor = mTRABAJADOR.ValorCredito
                                vImporteFactor = (vImporteFactor / 30) * vDiasPeriodo

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                ' Credit type 3 uses a multiplier: FactorSubcidio when it is
                                ' positive, otherwise the UMA or minimum wage chosen by concept
                                ' 56. The amount is multiplier times ValorCredito times 2, divided
                                ' by Dias_Bim, times the days worked. For example, 100 * 20 * 2 /
                                ' 60 * 30 = 2000.
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    Dim factorSubsidio
                                    factorSubsidio = gPARAMS02.FactorSubcidio
                                    .Total = factorSubsidio * mTRABAJADOR.ValorCredito * 2 / vLocPeriodo.Dias_Bim * vFaltasTrab
                                    vImporteFactor = factorSubsidio * mTRABAJADOR.ValorCredito
                                    vImporteFactor = (vImporteFactor / 30) * vDiasPeriodo
                                Else
                                    Dim vUmai As Double
                                    vUmai = CDbl(IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                    .Total = vUmai * mTRABAJADOR.ValorCredito * 2 / vLocPeriodo.Dias_Bim * vFaltasTrab
                                    vImporteFactor = vUmai * mTRABAJADOR.ValorCredito
                                    vImporteFactor = (vImporteFactor / 30) * vDiasPeriodo
                                End If

                            End If
                        End If
                    Else
                        .Total = 0
                    End If
                End If
            End With

        Catch ex As Exception

            ' On an error the message is shown and concept 56 keeps whatever value was written
            ' before the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 changes 56B.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vLocConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vLocPeriodo As CLS_PERIODO
            Dim vLocTrabajador As CLS_TRABAJADORc

            vLocConceptos = mCONCEPTOS
            vLocPeriodo = mPERIODO
            vLocTrabajador = mTRABAJADOR

            With vLocConceptos
                If .Item("56B").Capturado = True Then .Item("56B").Total = .Item("56B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

End Class
