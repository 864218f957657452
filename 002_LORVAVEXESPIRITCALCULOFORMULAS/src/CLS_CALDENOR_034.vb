' Computes one worker's payroll concepts for one period. Each public function fills Total, Exento
' and Gravado on its own entry in a shared concept collection keyed by concept code. Most
' functions use one pattern. When the concept was captured by hand, nonzero Cap1 days are paid at
' the worker's daily salary. Failing that, a nonzero Cap2 or Cap3 is taken as the amount, and
' otherwise the result is zero. When the concept was not captured, the days come from a counter
' concept such as DVIG, SEPD or one of the DIAS entries. Functions also write to shared entries:
' PGR1 accumulates salary, fees, commissions and extra rooms, and DNOM, SEPD and the day counters
' get captured days, so the caller's order of calls matters. Exento ends at zero, so Gravado
' equals Total, and any exception is shown in a message box and swallowed.
Imports LORVAVEX.ESPIRIT.MOD_REPORTES
Imports LORVAVEX.ESPIRIT
Imports System
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO


Partial Public Class CLS_CALDENOR_034
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Sets concept 01. When captured, a nonzero Cap1 is a day count: it is copied into DNOM and
    ''' paid at the daily salary, so 7 days at 300 give 2100. Otherwise a nonzero Cap2 is taken as
    ''' the amount, else zero. When not captured, the days come from DVIG's Total. In mode "N", a
    ''' salary movement inside the period replaces that product with the worker's vig_sueldo_diario.
    ''' The result is added to PGR1, so PGR1 must start the calculation cleared and this function
    ''' must run once.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_01_Sueldo
        '--> Sueldo 
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim Sueldo_Devengado As Double
            Dim SueldoDiarioIntegrado As Double
            Dim Dias As Integer
            ' Capturado decides whether Cap1..Cap2 are taken as entered or whether Cap1 is
            ' refilled from DVIG and the amount recomputed.
            If (oCONCEPTOS("01").Capturado = True) Then
                If oCONCEPTOS("01").Cap1 <> 0 Then
                    ' Assigns rather than adds to DNOM, so this must run before p_02_SeptimoDia,
                    ' which adds its own captured days to DNOM afterwards.
                    oCONCEPTOS("DNOM").Total = oCONCEPTOS("01").Cap1
                    oCONCEPTOS("01").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("01").Cap1
                ElseIf Not (oCONCEPTOS("01").Cap2 = 0) Then
                    ' Cap2 is a flat amount used as entered, and on this branch DNOM is left
                    ' untouched.
                    oCONCEPTOS("01").Total = oCONCEPTOS("01").Cap2
                Else
                    oCONCEPTOS("01").Total = 0
                End If
            Else
                ' Both branches copy DVIG's Total into Cap1. They differ only in whether the
                ' worker's salary movements within the period are examined.
                If oCONCEPTOS("DVIG").Capturado = True Then
                    oCONCEPTOS("01").Cap1 = oCONCEPTOS("DVIG").Total
                    oCONCEPTOS("01").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("01").Cap1
                Else
                    oCONCEPTOS("01").Cap1 = oCONCEPTOS("DVIG").Total
                    ' Runs ahead of the movement check, which works on the same worker object
                    ' using the trimmed company key and the trimmed payroll type of the period.
                    oTRABAJADOR.LoadKardexBasico()
                    Dim esMovimientoEnPeriodoActual As Boolean = oTRABAJADOR.GetValidaSueldosVigenciaMovimiento(oTRABAJADOR.ClaveCompania.Trim, oPeriodo.TipoNomina.ToString.Trim)

                    ' The non-short-circuit And evaluates both sides. The vigencia path is taken
                    ' only in mode "N" with a movement found; any other mode falls back to days
                    ' times daily salary.
                    If (esMovimientoEnPeriodoActual And modo = "N") Then
                        oTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(oTRABAJADOR, oPeriodo.TipoNomina.ToString.Trim)
                        ' Total takes vig_sueldo_diario exactly as the previous call leaves it,
                        ' without multiplying by Cap1.
                        oCONCEPTOS("01").Total = oTRABAJADOR.vig_sueldo_diario
                    Else
                        oCONCEPTOS("01").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("01").Cap1
                    End If
                End If


            End If
            oCONCEPTOS("01").Exento = 0
            oCONCEPTOS("01").Gravado = oCONCEPTOS("01").Total - oCONCEPTOS("01").Exento
            ' PGR1 grows with +=, so a second call in the same calculation would add the salary
            ' twice.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("01").Total
        Catch ex As Exception
            ' After the message the calculation continues: fields assigned before the exception
            ' keep their new values and nothing after the failing line runs.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 01A. A captured Cap1 is the amount itself. Otherwise the worker's whole monthly
    ''' salary is used, with no proration by days. The amount is added to PGR1 before Exento and
    ''' Gravado are set.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_01A_Honorarios
        '--> Honorarios 
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If oCONCEPTOS("01A").Capturado = True Then
                oCONCEPTOS("01A").Total = oCONCEPTOS("01A").Cap1
            Else
                oCONCEPTOS("01A").Total = oTRABAJADOR.SueldoMensual
            End If
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("01A").Total
            oCONCEPTOS("01A").Exento = 0
            oCONCEPTOS("01A").Gravado = oCONCEPTOS("01A").Total - oCONCEPTOS("01A").Exento
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 01B. Only a captured Cap1 replaces Total; when not captured, Total keeps whatever
    ''' value it arrived with. Unlike 01 and 01A, nothing is added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_01B_HonorariosAsimilables
        '--> Honorarios Asimilables 
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("01B").Capturado = True Then
                oCONCEPTOS("01B").Total = oCONCEPTOS("01B").Cap1
            End If
            oCONCEPTOS("01B").Exento = 0
            oCONCEPTOS("01B").Gravado = oCONCEPTOS("01B").Total - oCONCEPTOS("01B").Exento
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02. Captured Cap1 days are paid at the daily salary, added to DNOM and written to
    ''' SEPD, so p_01_Sueldo must already have set DNOM. When not captured, the days come from SEPD:
    ''' its Cap1 when gPARAMS02.PagoVigencia is "NO", its Total otherwise. For example, SEPD.Total
    ''' of 1 at 300 gives 300.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02_SeptimoDia
        '-->Septimo_Dia
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("DNOM").Total += oCONCEPTO.Cap1
                    ' Assigned rather than added, so SEPD holds only this concept's captured days.
                    mCONCEPTOS("SEPD").Total = oCONCEPTO.Cap1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    ' Cap2 and Cap3 are amounts, not days, so they update neither DNOM nor SEPD.
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                'Se agrego esta condicion debido a que en la formula 001 nos e le resta la subsidio 
                ' ya que no se recupera esta diferencia.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The string comparison is exact: only "NO" selects SEPD.Cap1, and any other
                    ' value, including "no", uses SEPD.Total.
                    oCONCEPTO.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    oCONCEPTO.Cap1 = mCONCEPTOS("SEPD").Total
                End If
                oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02A is a deduction: days times daily salary times -1, so 2 days at 300 give -600.
    ''' Captured Cap1 days are also published to DIASF. When not captured, DIASF's Total supplies
    ''' the days and is echoed into Cap1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02A_FaltaInjust
        '--> Faltas Injustificadas 
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02A")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    ' Cap2 and Cap3 are stored with the sign they were captured with; only the
                    ' Cap1 day path forces the amount negative.
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                ' Cap1 mirrors the counter so the concept shows the days behind the computed
                ' amount.
                oCONCEPTO.Cap1 = mCONCEPTOS("DIASF").Total
                If mCONCEPTOS("DIASF").Total >= 15 Then
                    oCONCEPTO.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    oCONCEPTO.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02B is deducted the same way as 02A but uses DINCAP as its day counter: captured
    ''' Cap1 days are written there, uncaptured days are read back from it, and both are charged at
    ''' minus the daily salary.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02B_IncapEG
        '--> Incapacidad por Enfermedad General 
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02B")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DINCAP").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DINCAP").Total
                oCONCEPTO.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02C follows the same deduction pattern with DIASM as its day counter; 3 uncaptured
    ''' days at 300 give -900.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02C_IncapMaternidad
        '--> Incapacidad de Maternidad
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02C")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DIASM").Total
                oCONCEPTO.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02D follows the same deduction pattern with DIAST as its day counter. Cap2 and Cap3
    ''' are again taken without a sign change.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02D_IncapRT
        '--> Incapacidad por Riesgos de Trabajo 
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02D")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DIAST").Total
                oCONCEPTO.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02E follows the same deduction pattern with DIASO as its day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02E_PermisoSolidario
        '--> Permiso Solidario    
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02E")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DIASO").Total
                oCONCEPTO.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02F follows the same deduction pattern with DIASP as its day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02F_PermisoSSueldo
        '--> Permiso Sin Sueldo
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02F")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DIASP").Total
                oCONCEPTO.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02G counts Cap1 or DIASR in whole days, so each unit is charged a full day's salary:
    ''' 2 units at 300 give -600.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02G_Retardos
        '--> Retardos
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02G")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DIASR").Total
                oCONCEPTO.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02H follows the same deduction pattern with DIASS as its day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02H_Suspendido
        '--> Suspendido
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02H")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DIASS").Total
                oCONCEPTO.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid medical leave for concept 02I. Captured Cap1 days and days taken from DIASC are
    ''' both paid positive (DIASC is taken out of the worked days), so 2 days at 300 give +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02I_PermisoCSueldo
        '--> Permiso Medico con Sueldo
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02I")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASC").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                ' Cap1 mirrors DIASC so the paid days stay visible next to the computed amount.
                oCONCEPTO.Cap1 = mCONCEPTOS("DIASC").Total
                oCONCEPTO.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02P. Here a captured Cap1 is an amount rather than days, and Cap2 and Cap3 are
    ''' ignored. When not captured, DPXP's Total days are paid positive at the daily salary, so 5
    ''' days at 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02P_PermisoPaternidad
        '--> Permiso Especial paternidad
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02P")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DPXP").Total
                oCONCEPTO.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02J follows the deduction pattern with DIASX as its day counter, so vacation rest
    ''' days reduce pay by days times daily salary.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_02J_DescansoXVac
        '--> Descanso por Vacaciones
        Try
            Dim oCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02J")
            If (oCONCEPTO.Capturado = True) Then
                If oCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = oCONCEPTO.Cap1
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not (oCONCEPTO.Cap2 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf Not (oCONCEPTO.Cap3 = 0) Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                oCONCEPTO.Cap1 = mCONCEPTOS("DIASX").Total
                oCONCEPTO.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            oCONCEPTO.Exento = 0
            oCONCEPTO.Gravado = oCONCEPTO.Total - oCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 03 ignores Capturado: the first nonzero of Cap1, Cap2 and Cap3 becomes Total. When
    ''' all three are zero, Total keeps its incoming value.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_03_Comisiones
        '--> Comisiones 
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("03").Cap1 <> 0 Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap1
            ElseIf Not (oCONCEPTOS("03").Cap2 = 0) Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap2
            ElseIf Not (oCONCEPTOS("03").Cap3 = 0) Then
                oCONCEPTOS("03").Total = oCONCEPTOS("03").Cap3
            End If
            ' Added even when no capture applied, in which case whatever Total held beforehand is
            ' accumulated into PGR1.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("03").Total
            oCONCEPTOS("03").Exento = 0
            oCONCEPTOS("03").Gravado = oCONCEPTOS("03").Total - oCONCEPTOS("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 04 (extra rooms). When captured, Cap1 rooms are charged at the rate
    ''' gPARAMS02.CuartosExtras and Cap2 is added as an extra amount, so 3 rooms at 150 plus 50 give
    ''' 500. Otherwise CLS_CALCULO.CalculoCuartosExtras is queried for the period, and its first row
    ''' supplies the cost and the room count.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements LORVAVEX.ESPIRIT.I_FORMULARIO.p_04_CuartosExtras
        '>> Cuartos Extras
        Dim tblCuartosExtras As New DataTable
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim row As DataRow
            Dim costo_cuarto_extra As Double = 0
            Dim total_cuartos_extras As Integer = 0
            ' Cleared before either path, so a query that returns Nothing leaves Total at 0 rather
            ' than a stale value.
            oCONCEPTOS("04").Total = 0
            If (oCONCEPTOS("04").Capturado = True) Then
                oCONCEPTOS("04").Total = oCONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                oCONCEPTOS("04").Total += oCONCEPTOS("04").Cap2
            Else
                ' Passes the trimmed company and worker keys, the period start and end dates, the
                ' per-room rate and the trimmed, upper-cased form key; only row 0 of the result is
                ' read.
                tblCuartosExtras = CLS_CALCULO.CalculoCuartosExtras(oTRABAJADOR.ClaveCompania.Trim, oTRABAJADOR.Clave.Trim, oPeriodo.FechaInicial, oPeriodo.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                If Not IsNothing(tblCuartosExtras) Then
                    If tblCuartosExtras.Rows.Count > 0 Then
                        row = tblCuartosExtras.Rows(0)
                        ' A DBNull column falls back to 0. The value read is converted into the
                        ' Double and Integer locals.
                        costo_cuarto_extra = IIf(Not IsDBNull(row.Item("COSTO_TOTAL")), row.Item("COSTO_TOTAL"), 0)
                        total_cuartos_extras = IIf(Not IsDBNull(row.Item("TOTAL_CUARTOS")), row.Item("TOTAL_CUARTOS"), 0)
                    End If
                    ' Also runs when the table is empty, which sets Cap1 and Total to 0. A Nothing
                    ' result skips this block, leaving Cap1 as it was.
                    oCONCEPTOS("04").Cap1 = total_cuartos_extras
                    oCONCEPTOS("04").Total = costo_cuarto_extra
                End If
            End If
            ' PGR1 receives the Total from whichever path ran, so a zero result adds nothing.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("04").Total
            oCONCEPTOS("04").Exento = 0
            oCONCEPTOS("04").Gravado = oCONCEPTOS("04").Total - oCONCEPTOS("04").Exento
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function


End Class
