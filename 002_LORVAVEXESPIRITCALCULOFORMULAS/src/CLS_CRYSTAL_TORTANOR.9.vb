' Payroll formula routines for one worker and period that read and write totals in a shared
' concept collection keyed by short codes. The provision routines for AGUI, PVAC and PROPV take
' day counts from a seniority row in dbTIPOSINTEGRACION and scale them by the days paid. SAR is
' derived from the integrated salary. Summary routines total perceptions and deductions, and the
' net routine reads those totals to set the overdraft and payment-method amounts, so PERC and DEDU
' must be computed before c_CHEQ_NOMINA_ELECTRONICA2_. Helper subs fill perceptions and deductions
' from captured values or balances, and fnUltimoAniversario finds the latest hire-date
' anniversary. Each routine except fnUltimoAniversario catches its own exceptions and shows them
' in a message box instead of passing them on.
Option Strict Off
Option Explicit On

Imports MinetraLogic
Partial Public Class CLS_CRYSTAL_TORTANOR : Implements I_FORMULARIO

    ''' <summary>
    ''' Writes AGUI as dias_aguinaldo / 365 × days paid × SueldoDiario, where days paid is DNOM +
    ''' SEPD + DPEND plus the extra day set below. For 15 bonus days, 15 days paid and a daily wage
    ''' of 300, that is 15 / 365 × 15 × 300 = 184.93. The result is written into the collection, not
    ''' returned.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Propiedades 
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vTrabajador As CLS_TRABAJADORc
            Dim vPeriodo As CLS_PERIODO

            'Auxiliares
            Dim FactorMes As Integer
            Dim DiasMes As Integer
            Dim aFactor As DataRow()
            Dim vDiasAguinaldo As Integer
            Dim vDiasAntiguedad As Integer
            Dim vAguinaldo As Double

            vConceptos = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            vPeriodo = mPERIODO
            FactorMes = IIf(Mid(vPeriodo.Categoria, 1, 1) = "S", 1, 0)
            ' Days in the month that contains the period start, used only in the extra-day test
            ' below.
            DiasMes = DateTime.DaysInMonth(Year(vPeriodo.FechaInicial), Month(vPeriodo.FechaInicial))
            Dim iFACTOR_MES_31_CONF As Integer = 0
            ' One extra paid day is added only when that month has 31 days, the category starts
            ' with Q, the period closes the month, the worker type starts with C and PagoConfianza
            ' is set. With 16 days instead of 15, the example above becomes 197.26.
            If DiasMes = 31 And Mid(vPeriodo.Categoria, 1, 1) = "Q" And vPeriodo.IsMesFin And Mid(vTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then iFACTOR_MES_31_CONF = 1

            ' Completed years plus one, so the lookup uses the seniority row for the year being
            ' worked. A hire in December with a period ending the next January gives 0 + 1 = 1.
            vDiasAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' DataTable.Select filter on worker type and seniority year; single quotes in the type
            ' are doubled so they stay inside the filter's string literal.
            aFactor = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vDiasAntiguedad & "'")
            If aFactor.Length > 0 Then
                vDiasAguinaldo = aFactor(0).Item("dias_aguinaldo")
                vAguinaldo = (vDiasAguinaldo / 365) * (vConceptos("DNOM").Total + vConceptos("SEPD").Total + vConceptos("DPEND").Total + iFACTOR_MES_31_CONF) * vTrabajador.SueldoDiario
            End If
            vConceptos("AGUI").Total = vAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula and extra-day rule as the AGUI provision, but reads dias_vacaciones and writes
    ''' PVAC; vDiasAguinaldo here holds vacation days, and no matching row writes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Propiedades 
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vTrabajador As CLS_TRABAJADORc
            Dim vPeriodo As CLS_PERIODO

            'Auxiliares
            Dim FactorMes As Integer
            Dim DiasMes As Integer
            Dim aFactor As DataRow()
            Dim vDiasAguinaldo As Integer
            Dim vDiasAntiguedad As Integer
            Dim vVacaciones As Double

            vConceptos = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            vPeriodo = mPERIODO
            FactorMes = IIf(Mid(vPeriodo.Categoria, 1, 1) = "S", 1, 0)
            DiasMes = DateTime.DaysInMonth(Year(vPeriodo.FechaInicial), Month(vPeriodo.FechaInicial))
            Dim iFACTOR_MES_31_CONF As Integer = 0
            If DiasMes = 31 And Mid(vPeriodo.Categoria, 1, 1) = "Q" And vPeriodo.IsMesFin And Mid(vTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then iFACTOR_MES_31_CONF = 1

            vDiasAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            aFactor = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vDiasAntiguedad & "'")
            If aFactor.Length > 0 Then
                vDiasAguinaldo = aFactor(0).Item("dias_vacaciones")
                vVacaciones = (vDiasAguinaldo / 365) * (vConceptos("DNOM").Total + vConceptos("SEPD").Total + vConceptos("DPEND").Total + iFACTOR_MES_31_CONF) * vTrabajador.SueldoDiario
            End If
            vConceptos("PVAC").Total = vVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes SAR as 2% of SueldoIntegrado times the period's days, plus the same extra day, minus
    ''' DAUS days. With an integrated wage of 400, 15 days and 2 DAUS days that is 400 × 13 × 0.02 =
    ''' 104; if DAUS exceeds the days, the result is negative.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Propiedades 
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vTrabajador As CLS_TRABAJADORc
            Dim vPeriodo As CLS_PERIODO

            'Auxiliares
            Dim vSAR As Double
            Dim DiasMes As Integer
            Dim iFACTOR_MES_31_CONF As Integer

            Dim cDAUS As Integer

            vConceptos = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            vPeriodo = mPERIODO

            DiasMes = DateTime.DaysInMonth(Year(vPeriodo.FechaInicial), Month(vPeriodo.FechaInicial))
            iFACTOR_MES_31_CONF = 0
            If DiasMes = 31 And Mid(vPeriodo.Categoria, 1, 1) = "Q" And vPeriodo.IsMesFin And Mid(vTrabajador.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then iFACTOR_MES_31_CONF = 1

            ' Assigned to an Integer, so a fractional DAUS total is rounded to whole days before
            ' use.
            cDAUS = vConceptos("DAUS").Total
            vSAR = vTrabajador.SueldoIntegrado * (vPeriodo.Dias + iFACTOR_MES_31_CONF - cDAUS) * (2 / 100)
            vConceptos("SAR").Total = vSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like the PVAC provision but without the extra day and scaled by porcentaje_prima / 100. For
    ''' 12 vacation days, 15 days paid, a daily wage of 300 and 25, that gives 12 / 365 × 15 × 300 ×
    ''' 0.25 = 36.99. No matching row writes 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Propiedades 
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS

            'Auxiliares
            Dim aFactor As DataRow()
            Dim FactorMes As Integer
            Dim vDiasAguinaldo As Integer
            Dim vPorcentajeVacaciones As Double
            Dim vAntiguedad As Integer
            Dim vPropv As Double

            vConceptos = mCONCEPTOS
            FactorMes = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            vAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            aFactor = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vAntiguedad & "'")
            If aFactor.Length > 0 Then
                vDiasAguinaldo = aFactor(0).Item("dias_vacaciones")
                vPorcentajeVacaciones = aFactor(0).Item("porcentaje_prima")
                vPropv = (vDiasAguinaldo / 365) * (vConceptos("DNOM").Total + vConceptos("SEPD").Total + vConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vPorcentajeVacaciones / 100)
            End If
            vConceptos("PROPV").Total = vPropv
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds three accumulators in one pass over the collection. B2%N sums the listed
    ''' perceptions, 2%SN sums each of them times _2PorcientoSobreNomina, and BIETU sums every
    ''' concept listed in ConceptosIETU, of any type. Spaces are stripped from both lists before
    ''' matching.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Propiedades 
            Dim vConcepto As CLS_CONCEPTO

            'Auxiliares
            Dim gConceptoCiclo As String

            ' Reset first because the loop only adds; without it a second call would add onto the
            ' previous results.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each vConcepto In mCONCEPTOS
                ' The key and the list are both bounded by commas, so only a whole listed key
                ' matches, the last one included.
                gConceptoCiclo = vConcepto.Clave.Trim & ","
                ' InStr gives a position, nonzero when found, and under Option Strict Off it is
                ' combined bitwise with the Boolean tests, so a nonzero position passes only with
                ' every other test True. With a list of "SUEL, HEX" and a rate of 0.02, a SUEL
                ' total of 1000 adds 1000 to B2%N and 20 to 2%SN; a zero total or Totaliza False
                ' skips it.
                If ((InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & gConceptoCiclo)) And (vConcepto.TipoConcepto.Trim = "P") And (vConcepto.Total <> 0) And (vConcepto.Totaliza)) Then
                    mCONCEPTOS("2%SN").Total += (vConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += vConcepto.Total
                End If

                ' Keys are matched whole between commas, so the last entry in ConceptosIETU
                ' needs no trailing comma.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & vConcepto.Clave.Trim & ",") Then
                    ' Unlike the 2% test, this one checks neither the type, a zero total nor
                    ' Totaliza.
                    mCONCEPTOS("BIETU").Total += vConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums into PERC every perception with Totaliza set. It sums into NOGR every perception whose
    ''' ClaseCon is AJUSTE, whatever Totaliza says, so an AJUSTE perception with Totaliza set counts
    ''' in both. Both totals are zeroed first so repeated calls start fresh.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Propiedades 
            Dim vConcepto As CLS_CONCEPTO
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each vConcepto In mCONCEPTOS
                If (vConcepto.TipoConcepto.Trim = "P") And (vConcepto.Totaliza) Then
                    mCONCEPTOS("PERC").Total += vConcepto.Total
                End If
                If (vConcepto.TipoConcepto.Trim = "P") And (vConcepto.ClaseCon.Trim = "AJUSTE") Then
                    mCONCEPTOS("NOGR").Total += vConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DEDU is zeroed first and then receives every deduction with Totaliza set;
    ''' c_CHEQ_NOMINA_ELECTRONICA2_ reads the result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Propiedades 
            Dim vConcepto As CLS_CONCEPTO

            mCONCEPTOS("DEDU").Total = 0
            For Each vConcepto In mCONCEPTOS
                If (vConcepto.TipoConcepto.Trim = "D") And (vConcepto.Totaliza) Then
                    mCONCEPTOS("DEDU").Total += vConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both summary routines must already have run on this
    ''' collection.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Propiedades 
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vTrabajador As CLS_TRABAJADORc
            Dim vPeriodo As CLS_PERIODO

            'Auxiliar
            Dim vTotalNeto As Double
            Dim rValorSobreSui As Double

            vConceptos = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            vPeriodo = mPERIODO
            vTotalNeto = (vConceptos("PERC").Total) - (vConceptos("DEDU").Total)
            ' Only when there are deductions is CLS_CONCEPTO.CreaSobreGiro called with the worker,
            ' current sequence, net and period keys, and SGIRO recomputed. With PERC 800 and DEDU
            ' 1000 the net is -200 and SGIRO becomes 200, while a non-negative net sets it to 0.
            ' With DEDU 0, SGIRO keeps its prior value.
            If (vConceptos("DEDU").Total <> 0) Then

                Dim iSec As Integer = CLS_CONCEPTO.CreaSobreGiro(vTrabajador.Clave.Trim, vPeriodo.SecuenciaActual, vTotalNeto, vPeriodo.Clave.Trim)
                If vTotalNeto < 0 Then
                    rValorSobreSui = vTotalNeto * -1
                    vConceptos("SGIRO").Total = rValorSobreSui
                Else
                    vConceptos("SGIRO").Total = 0
                End If
            End If

            ' A captured SGIRO overrides the computed one with Cap1; the net itself is not
            ' adjusted by SGIRO.
            If vConceptos("SGIRO").Capturado Then vConceptos("SGIRO").Total = vConceptos("SGIRO").Cap1
            ' All three payment totals are cleared so that at most one ends up set. A TipoPago
            ' other than the three names, compared case-insensitively after trimming, leaves all
            ' three at 0. A negative net is written as is.
            vConceptos("CHEQ").Total = 0
            vConceptos("TOTA").Total = 0
            vConceptos("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                vConceptos("TARJ").Total = vTotalNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                vConceptos("CHEQ").Total = vTotalNeto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                vConceptos("TOTA").Total = vTotalNeto
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears the three payment totals without computing anything else, so no payment amount is
    ''' left for the period.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the taxed part of one concept, Total minus Exento, into PGR1, PGR2 or PGR3 for
    ''' Reglamento 80, 86 or 79; any other value adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills perceptions whose total is still 0. A captured one takes the first nonzero of Cap1,
    ''' Cap2 and Cap3, so Cap1 0 and Cap2 150 give 150; an uncaptured one stays 0. Perceptions with
    ''' a nonzero total are left untouched, including their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim vConcepto As CLS_CONCEPTO

        Try
            For Each vConcepto In mCONCEPTOS
                If (vConcepto.TipoConcepto.Trim.ToUpper = "P" And vConcepto.Total = 0) Then
                    If vConcepto.Capturado Then
                        If vConcepto.Cap1 <> 0 Then
                            vConcepto.Total = vConcepto.Cap1
                        ElseIf vConcepto.Cap2 <> 0 Then
                            vConcepto.Total = vConcepto.Cap2
                        ElseIf vConcepto.Cap3 <> 0 Then
                            vConcepto.Total = vConcepto.Cap3
                        Else
                            vConcepto.Total = 0
                        End If
                    End If
                    vConcepto.Exento = 0
                    ' Gravado takes the whole total only when ClaseCon is exactly NORMAL, compared
                    ' without trimming or case folding; every other class ends up neither taxed
                    ' nor exempt here.
                    vConcepto.Gravado = IIf(vConcepto.ClaseCon = "NORMAL", vConcepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current total. A captured
    ''' value always replaces it, and a captured one with all three Cap fields at 0 is reset to 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim vConcepto As CLS_CONCEPTO

        Try

            For Each vConcepto In mCONCEPTOS
                If vConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If vConcepto.Capturado Then
                        If vConcepto.Cap1 <> 0 Then
                            vConcepto.Total = vConcepto.Cap1
                        ElseIf vConcepto.Cap2 <> 0 Then
                            vConcepto.Total = vConcepto.Cap2
                        ElseIf vConcepto.Cap3 <> 0 Then
                            vConcepto.Total = vConcepto.Cap3
                        Else
                            vConcepto.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions are recalculated from balances only when
                        ' AplicaSaldos is set and the concept manages a balance; otherwise they
                        ' keep their total.
                        If AplicaSaldos Then
                            If vConcepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(vConcepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions carry no exempt or taxed split here, so both are zeroed.
                    vConcepto.Exento = 0
                    vConcepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds this year's anniversary of the hire date and returns it, or the previous year's one,
    ''' as a date at midnight. A 29 February hire maps to 28 February in any year that is not a leap
    ''' year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim iDias As Integer
        Dim uAniversario As Date
        Dim vFecha As String
        Dim vMes As Integer = FechaIngreso.Month
        Dim vDia As Integer = FechaIngreso.Day

        If vMes = 2 And vDia = 29 AndAlso DateTime.IsLeapYear(DateTime.Now.Year) = False Then
            ' The string is built day first and parsed as day/month/year whatever the current
            ' culture.
            vFecha = CStr(vDia - 1) & "/" & vMes & "/" & DateTime.Now.Year.ToString()
        Else
            vFecha = vDia & "/" & vMes & "/" & DateTime.Now.Year.ToString()
        End If

        uAniversario = Date.ParseExact(vFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Counts days from this year's anniversary to now; only a positive count keeps this year's
        ' date, so an anniversary still ahead falls back one year.
        iDias = CInt(DateDiff(DateInterval.Day, uAniversario, DateTime.Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        'VALIDA AÑO BISIESTO

        If iDias > 0 Then
            Return uAniversario
        Else
            If vMes = 2 And vDia = 29 AndAlso DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                ' Subtraction binds tighter than &, so the year is decremented before it is
                ' appended; the leap test above is for that previous year.
                vFecha = CStr(vDia - 1) & "/" & vMes & "/" & DateTime.Now.Year - 1
            Else
                vFecha = vDia & "/" & vMes & "/" & DateTime.Now.Year - 1
            End If

            Return Date.ParseExact(vFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function


End Class
