' Computes payroll concept amounts for one worker and one period. It reads and writes entries of a
' shared concept collection keyed by short codes. Each method chooses between captured values,
' tried as Cap1, then Cap2, then Cap3, and day counters held in other entries, and then sets the
' Total, and usually the Exento and Gravado, of its own concept. Several methods also write
' counters such as DNOM or add into PGR1, so the collection carries state from one call to the
' next and the caller's order matters. For example, p_02_SeptimoDia reads the total of 01 and adds
' to DNOM after p_01_Sueldo has set it. Every method reports errors in a message box and returns
' Nothing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data.Odbc
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA


Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO
    Private OPERACION As String

#Region "DECLARACION CONCEPTO 01 SUELDO DIARIO"
    'Pago del salario dependiendo del tipo de nomina
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        ' Works out the salary total of concept 01 from captured values, from the DVIG or DNOM day
        ' counters, or from a validity-period salary. The captured branch ignores modo, which
        ' matters only on the uncaptured path without a DVIG capture.
        Try
            Dim trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConce As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodo As CLS_PERIODO = mPERIODO
            Dim vDiasDelMes, vSueldoDiario As Double
            Dim cnt As Integer
            ' Only Cap1 updates DNOM. A captured Cap2 or a zero capture leaves DNOM as it was.
            If mConce.Item("01").Capturado Then
                ' Cap1 wins whenever it is nonzero, even if Cap2 was also captured.
                If mConce.Item("01").Cap1 <> 0 Then
                    ' Writing the captured days into DNOM lets later concepts that read DNOM see
                    ' them. Example: Cap1 = 5 and a daily salary of 200 give DNOM = 5 and a total
                    ' of 1000.
                    mConce.Item("DNOM").Total = mConce.Item("01").Cap1
                    mConce.Item("01").Total = trabajador.SueldoDiario * mConce.Item("01").Cap1
                ElseIf mConce.Item("01").Cap2 <> 0 Then
                    ' Cap2 is taken as a finished amount, with no salary multiplication and no
                    ' change to DNOM.
                    mConce.Item("01").Total = mConce.Item("01").Cap2
                Else
                    ' A capture with Cap1 and Cap2 both zero gives a zero salary for the period.
                    mConce.Item("01").Total = 0
                End If
            Else
                ' A DVIG capture bypasses both the PagoVigencia setting and the validity check.
                ' Example: DVIG total 7 and a daily salary of 150 give Cap1 = 7 and a total of
                ' 1050. DNOM is not touched here.
                If mConce.Item("DVIG").Capturado Then
                    mConce.Item("01").Cap1 = mConce.Item("DVIG").Total
                    mConce.Item("01").Total = trabajador.SueldoDiario * mConce.Item("01").Cap1
                Else
                    ' Any value other than "NO" takes the day count from DVIG instead of DNOM.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mConce.Item("01").Cap1 = mConce.Item("DNOM").Total
                    Else
                        mConce.Item("01").Cap1 = mConce.Item("DVIG").Total
                    End If
                    'PAGO SUELDO PERIODO VIGENTE POR CAMBIO SALARIAL
                    trabajador.LoadKardexBasico()
                    ' And, not AndAlso, so GetValidaSueldosVigenciaMovimiento runs even when modo
                    ' is not "N". Only when both hold is the total taken from vig_sueldo_diario,
                    ' and then Cap1, though already set above, does not enter the total.
                    If trabajador.GetValidaSueldosVigenciaMovimiento(trabajador.ClaveCompania.Trim, periodo.TipoNomina.ToString.Trim) And modo = "N" Then
                        ' This call must come before the next line, because the total takes
                        ' whatever vig_sueldo_diario holds once the call returns.
                        trabajador.MovimientoEnPeriodoActualVigenciasSueldoDiario(trabajador, periodo.TipoNomina.ToString.Trim)
                        mConce.Item("01").Total = trabajador.vig_sueldo_diario
                    Else
                        ' Example: with PagoVigencia "NO", DNOM at 15 and a daily salary of 120,
                        ' Cap1 = 15 and the total is 1800.
                        mConce.Item("01").Total = trabajador.SueldoDiario * mConce.Item("01").Cap1
                    End If
                End If
            End If
            ' Exento is forced to zero, so Gravado always equals the total. A total of 1800 gives
            ' Gravado 1800.
            mConce.Item("01").Exento = 0
            mConce.Item("01").Gravado = mConce.Item("01").Total - mConce.Item("01").Exento
            'PERCEPCIONES GRAVADAS
            mConce.Item("PGR1").Total += mConce.Item("01").Total
        Catch ex As Exception
            ' Errors are only shown, never rethrown. Totals written before the failure stay, and
            ' the function returns Nothing in every case.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02 DIAS DEL 7 DIA"
    ''' <summary>
    ''' Works out the seventh-day concept 02, and only for periods whose category begins with "S".
    ''' Captured values take priority over the computed formula.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim periodo As CLS_PERIODO = mPERIODO
            With mCONCEPTOS.Item("02")
                ' Reset first, so any period whose category does not start with "S" leaves this
                ' concept at zero. Exento and Gravado are only written for such weekly periods, so
                ' other periods keep whatever values they held before.
                .Total = 0
                ' Only the first character is compared, case-sensitive. A category such as "SEM"
                ' qualifies, while "sem" or "QUI" does not.
                If Mid(periodo.Categoria, 1, 1) = "S" Then
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' A captured Cap1 is a day count paid at the daily salary. Example:
                            ' Cap1 = 1 at 300 gives 300.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            'DIAS PAGADOS
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                            ' Writes SEPD's Total, while the uncaptured branch below reads SEPD's
                            ' Cap1 when PagoVigencia is "NO".
                            mCONCEPTOS.Item("SEPD").Total = .Cap1
                        ' Cap2, then Cap3, are finished amounts. Neither updates DNOM or SEPD.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        'CALCULO SEPTIMO DIA
                        'Se calcula siempre y cuando la Categoria del Periodo sea semanal.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The SEPD field read here depends on the PagoVigencia setting: Cap1
                            ' for "NO", Total for any other value.
                            .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS.Item("SEPD").Total
                        End If

                        'PAGA SEPTIMO DIA PERIODO VIGENTE POR CAMBIO DE SALARIO
                        mTRABAJADOR.LoadKardexBasico()
                        ' This branch reads the total of concept 01, so p_01_Sueldo must run
                        ' before this method. Example: with 01 at 1800 the result is 1800 * 0.1666
                        ' = 299.88, while the other branch for a daily salary of 300 and 6 days in
                        ' DVIG gives 300 / 6 * 6 = 300.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, periodo.TipoNomina.ToString.Trim) = True Then
                            'CALCULO SEPTIMO DIA PERIODO VIGENTE
                            .Total = mCONCEPTOS.Item("01").Total * 0.1666
                        Else
                            ' The Cap1 chosen above enters neither formula. This branch uses
                            ' DVIG's total whatever PagoVigencia says, so Cap1 is only recorded.
                            .Total = mTRABAJADOR.SueldoDiario / 6 * mCONCEPTOS.Item("DVIG").Total
                        End If
                    End If
                    ' These lines address the same item as the With block by key, and they run
                    ' only inside the weekly-category test.
                    mCONCEPTOS.Item("02").Exento = 0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02A FALTAS INJUSTIFICADAS"
    ''' <summary>
    ''' This and the following absence concepts share one rule. A captured Cap1 is a day count: it
    ''' is copied into the concept's day counter and paid at the daily salary with a negative sign.
    ''' Cap2, then Cap3, are amounts kept exactly as captured, with no sign change. When not
    ''' captured, the days are read back from the counter into Cap1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Every later read and write in this block goes to the 02A entry, except the DIASF
            ' counter.
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Overwrites the DIASF counter, so any days written there earlier by other
                        ' code are replaced by the capture.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: 2 days at a daily salary of 250 give -500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ' A captured amount keeps its own sign, so a deduction must be entered as a
                    ' negative value.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ' Cap3 is used only when both Cap1 and Cap2 are zero.
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        ' A capture with all three fields zero gives no deduction at all.
                        .Total = 0
                    End If
                Else
                    ' Copies the counter into Cap1, so the stored record shows the days behind the
                    ' amount.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Example: DIASF at 3 and a daily salary of 200 give -600. A zero counter
                    ' gives zero.
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                ' Exento is always zero here, so the whole amount is taxable.
                .Exento = 0
                ' Gravado equals the total, so a deduction gives a negative taxable amount.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02B INCAPACIDAD ENFERMEDAD GENERAL"
    ''' <summary>
    ''' Concept 02B follows the absence rule with the DINCAP counter. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A captured Cap1 replaces the DINCAP counter before it is priced.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        ' Example: 4 days at 180 give -720.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days come from DINCAP and are shown back in Cap1.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02C INCAPACIDAD POR MATERNIDAD"
    ''' <summary>
    ''' Concept 02C follows the same deduction pattern with the DIASM counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASM.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' Example: DIASM at 10 and a daily salary of 220 give -2200.
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                ' Fully taxable: Gravado equals the negative total.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02D INCAPACIDAD POR RIESGO TRABAJO"
    ''' <summary>
    ''' Concept 02D follows the deduction pattern with the DIAST counter.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIAST.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    ' Example: DIAST at 2 and a daily salary of 350 give -700.
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02E PERMISO CON GOCE DE SUELDO SOLIDARIO"
    ''' <summary>
    ''' Concept 02E follows the deduction pattern with the DIASO counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASO.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    ' Example: DIASO at 1 and a daily salary of 400 give -400.
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02F PERMISO CON GOCE DE SUELDO SIN DESCUENTO"
    ''' <summary>
    ''' Concept 02F follows the deduction pattern with the DIASP counter and, like the others,
    ''' applies the negative sign to day counts.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASP.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    ' Example: DIASP at 2 and a daily salary of 260 give -520.
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02G PERMISO RETARDOS"
    ''' <summary>
    ''' Concept 02G follows the deduction pattern with the DIASR counter. Cap1 is priced as whole
    ''' daily salaries.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASR.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    ' Example: DIASR at 0.5 and a daily salary of 300 give -150, since the counter
                    ' may hold fractions of a day.
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02H SUSPENDIDOS"
    ''' <summary>
    ''' Concept 02H follows the deduction pattern with the DIASS counter.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASS.
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    ' Example: DIASS at 3 and a daily salary of 210 give -630.
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02I PERMISO CAPACITACION"
    ''' <summary>
    ''' The same pattern as the absence concepts, but the day count is paid positively, not
    ''' deducted.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Unlike the absences, this concept adds pay, and it still writes neither PGR1 nor DNOM.
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite the DIASC counter.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    ' Example: DIASC at 2 and a daily salary of 275 give +550.
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02J DESCANSO POR VACACIONES "
    ''' <summary>
    ''' Here Cap1 counts days. In p_02J_DESCANSO_X_VAC, a captured Cap1 is the amount itself.
    ''' </summary>
    Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Concept 02J takes days from DIASX, positive in both the captured and uncaptured paths.
        ' PGR1 is not changed here.
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASX, which p_02J_DESCANSO_X_VAC also reads.
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    ' Example: DIASX at 5 and a daily salary of 300 give 1500.
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Descanso por vacaciones"
    ''' <summary>
    ''' Writes the same concept 02J as p_02J_DescansoXVac. Whichever runs last decides its total,
    ''' and only this version adds it to PGR1.
    ''' </summary>
    Public Function p_02J_DESCANSO_X_VAC(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' A local alias used only for the daily salary below.
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("02J").Capturado Then
                    ' Captured Cap1 is taken as a ready amount, not multiplied by the salary.
                    .Item("02J").Total = .Item("02J").Cap1
                Else
                    ' Same uncaptured formula as p_02J_DescansoXVac. Example: DIASX at 5 and 300
                    ' give 1500 added to PGR1.
                    .Item("02J").Cap1 = .Item("DIASX").Total
                    .Item("02J").Total = .Item("DIASX").Total * mTRAB.SueldoDiario
                End If
                'PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("02J").Total
                .Item("02J").Exento = 0
                .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02K PERMISOS DE LACTANCIA AL 50 "
    ''' <summary>
    ''' When not captured the total is left as it was, yet it is still added to PGR1 and marked
    ''' fully taxable.
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("02K").Capturado Then
                    ' Only Cap1 is read; Cap2 and Cap3 are ignored, and a captured Cap1 of zero
                    ' sets the total to zero.
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                'PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02L FALTAS JUSTIFICADAS"
    ''' <summary>
    ''' Concept 02L follows the deduction pattern but uses two different counters, DIASL and DIASJ.
    ''' </summary>
    Public Function p_02L_FaltaJust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02L")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: Cap1 = 2 at 190 sets DIASL to 2 and the total to -380, leaving
                        ' DIASJ untouched.
                        mCONCEPTOS.Item("DIASL").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the day count comes from DIASJ, while a captured Cap1 is
                    ' written to DIASL.
                    .Cap1 = mCONCEPTOS.Item("DIASJ").Total
                    ' Example: DIASJ at 1 and a daily salary of 240 give -240.
                    .Total = mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02U PERMISO SIN GOCE DE SUELDO APOYO PADRES"
    ''' <summary>
    ''' Concept 02U follows the deduction pattern with the DIASU counter.
    ''' </summary>
    Public Function p_02U_PermisoSinGoceApoyo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02U")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASU.
                        mCONCEPTOS.Item("DIASU").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASU").Total
                    ' Example: DIASU at 4 and a daily salary of 150 give -600.
                    .Total = mCONCEPTOS.Item("DIASU").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02U_PermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02Z PERMISO CON GOCE DE SUELDO CONTINGENCIA"
    ''' <summary>
    ''' Paid positively, like 02I and 02J.
    ''' </summary>
    Public Function p_02Z_PermisoConGoceContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Concept 02Z uses the DIASZ counter and, as with 02I, pays the days positively.
        Try
            With mCONCEPTOS.Item("02Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASZ.
                        mCONCEPTOS.Item("DIASZ").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASZ").Total
                    ' Example: DIASZ at 3 and a daily salary of 320 give +960.
                    .Total = mCONCEPTOS.Item("DIASZ").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02Z_PermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02M DIAS PAGADOS DE MAS AJUSTE AL SUELDO SUMAR"
    ''' <summary>
    ''' There is no uncaptured branch, so the total stays whatever it already held. A captured Cap1
    ''' counts days to subtract, and Cap2 is an amount kept as captured.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' No counter is written or read, and Cap3 is ignored.
        Try
            With mCONCEPTOS.Item("02M")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: Cap1 = 2 at 250 gives -500, while Cap2 keeps its own sign.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If
                ' Gravado is recomputed even when nothing was captured, so it follows whatever
                ' total the concept already held.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DECLARACION CONCEPTO 02P PERMISO PATERNIDAD CON GOCE DE SUELDO"
    ''' <summary>
    ''' A captured Cap1 is an amount used directly, not a day count. Only the uncaptured path
    ''' multiplies days from DPXP by the daily salary.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The capture reads only Cap1, so Cap2 or Cap3 alone give a zero total.
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Example: DPXP at 5 and a daily salary of 280 give Cap1 = 5 and a total of
                    ' 1400, added as pay, with no PGR1 update.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region


End Class
