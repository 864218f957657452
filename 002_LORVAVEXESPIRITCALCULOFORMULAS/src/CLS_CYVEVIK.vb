' Payroll formulas that work out single concepts of one worker's pay for a period, each found in
' mCONCEPTOS by a key such as "01" for salary or "02A" to "02H" for day-based deductions. Most
' methods use the same flow: a captured value (Capturado with Cap1, Cap2 or Cap3) takes priority,
' and otherwise the amount is derived from SueldoDiario, from day-count concepts such as DVIG,
' SEPD or DIASF, or from a database query. Results are written into the concept objects (Cap1,
' Total, Exento, Gravado) and not returned. Because methods read and write shared day concepts and
' the global gPARAMS02 settings, the order in which they run changes the totals.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

#Region "  CONCEPTOS COMUNES  "
    Private OPERACION As String


    ''' <summary>
    ''' Computes concept 01. A captured Cap1 is a day count that is copied to DNOM and paid at
    ''' SueldoDiario, and a captured Cap2 is taken as the amount. Otherwise the days come from DVIG.
    ''' When the worker had a movement in the period, those days are split between the current rate
    ''' and SalarioAnterior.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("01").Capturado Then
                    If .Item("01").Cap1 <> 0 Then
                        ' DNOM is assigned here, not added to. p_02_SeptimoDia adds its captured
                        ' days with +=, so it must run after this method for DNOM to hold both
                        ' counts.
                        .Item("DNOM").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        ' A captured Cap2 is a fixed amount and leaves DNOM untouched.
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Uncaptured days are read from DVIG.Total, so DVIG must already be filled
                        ' when this runs.
                        .Item("01").Cap1 = .Item("DVIG").Total
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                    End If

                    ' When MovimientoEnPeriodoActual finds a movement between the period dates,
                    ' DiasMovimiento days are paid at the current SueldoDiario and the remaining
                    ' DVIG days at SalarioAnterior.
                    If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                        Dim fResta As Integer = 0

                        ' One day is moved from the new rate to the old rate only when all five
                        ' conditions hold: a period category starting with Q, a 16-day period,
                        ' worker CategoriaFactor "C", PagoConfianza set, and a period that closes
                        ' the month. VB's And evaluates every operand and does not stop at the
                        ' first False.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                            fResta = 1
                        End If

                        ' Example: with SueldoDiario 300, SalarioAnterior 250, DiasMovimiento 5,
                        ' DVIG 16 and fResta 1, the new part is 300*4 = 1200 and the old part is
                        ' 250*(16-4) = 3000, 4200 in total. With fResta 0 it would be 1500 + 2750
                        ' = 4250.
                        Dim fSalNuevo As Double = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - fResta)
                        Dim fSalViejo As Double = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - fResta))

                        .Item("01").Total = fSalNuevo + fSalViejo

                    Else
                        ' With no movement, every DVIG day is paid at the current SueldoDiario.
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If
                End If

                ' Nothing is exempt, so Gravado equals Total. The same closing pair of lines
                ' appears in most concepts in this class.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
            End With
        Catch ex As System.Exception
            ' Errors are shown to the user and swallowed, so the caller goes on with whatever
            ' values were already written to the concepts.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02 from days held in SEPD. Captured Cap1 days are paid at SueldoDiario and
    ''' are also added to the DNOM count that p_01_Sueldo wrote.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total receives the captured days. The uncaptured branch reads that
                        ' total when PagoVigencia is not "NO".
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' With PagoVigencia "NO" the days come from SEPD.Cap1, otherwise from
                    ' SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: 2 days at SueldoDiario 300 give 600.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction pattern shared by 02A to 02H. Captured Cap1 is a day count, which is written back
    ''' to its day concept and multiplied by SueldoDiario as a negative amount. Captured Cap2 is a
    ''' direct amount. Uncaptured lines take their days from the day concept. Paid leave 02I follows
    ''' the same pattern with a positive amount.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Writes the captured days back to DIASF, so any later reader of the day
                        ' concept sees the captured count.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Makes the sign negative whatever was captured. A Cap2 of 500 becomes -500,
                    ' -500 stays as it is, and zero is unchanged.
                    If .Total > 0 Then .Total *= -1
                Else
                    ' When nothing is captured, the days come from DIASF and Cap1 records them.
                    ' For example, 2 days at SueldoDiario 300 give -600.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days for this concept are kept in DINCAP.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount is turned negative, as in 02A.
                    If .Total > 0 Then .Total *= -1
                Else
                    ' DINCAP must already hold the day count when this concept is computed without
                    ' capture.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days for this concept are kept in DIASM.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount is turned negative, for example 1200 becomes
                    ' -1200.
                    If .Total > 0 Then .Total *= -1
                Else
                    ' When nothing is captured, the deduction depends on DIASM having been filled
                    ' earlier in the run.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days for this concept are kept in DIAST.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' The sign is forced negative so that a Cap2 entered as a positive number
                    ' still deducts.
                    If .Total > 0 Then .Total *= -1
                Else
                    ' When nothing is captured, the days come from DIAST, for example 3 days at
                    ' 300 give -900.
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days for this concept are kept in DIASO.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount is turned negative.
                    If .Total > 0 Then .Total *= -1
                Else
                    ' DIASO must already hold the day count when this concept is computed without
                    ' capture.
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days for this concept are kept in DIASP.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount is turned negative.
                    If .Total > 0 Then .Total *= -1
                Else
                    ' When nothing is captured, the days come from DIASP and are charged at the
                    ' full SueldoDiario.
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days for this concept are kept in DIASR.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A positive captured amount is turned negative.
                    If .Total > 0 Then .Total *= -1
                Else
                    ' When nothing is captured, the count comes from DIASR and is multiplied by
                    ' SueldoDiario like whole days.
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ' Unlike 02A to 02G, captured Cap2 or Cap3 amounts here keep the sign they
                    ' were entered with. Cap3 is used only when Cap1 and Cap2 are both zero.
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DIASS supplies the days when nothing is captured, and the result is
                    ' negative.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' These days add pay instead of deducting it, and the captured count is
                        ' kept in DIASC.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' When nothing is captured, the amount is DIASC days times SueldoDiario, for
                    ' example 2 * 300 = 600.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 02P with the same positive day pattern as 02I, keeping the days in DPXP.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' When nothing is captured, the amount is DPXP.Total days times SueldoDiario,
                    ' with no sign change.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region 'CONCEPTOS COMUNES

#Region "  INGRESOS FIJOS  "
    '//   [ 01 ]  SUELDO
    '//   [ 02 ]  SEPTIMO DIA

#End Region 'INGRESOS FIJOS


#Region "  INGRESOS VARIABLES  "
    '//   [ 03 ]  COMISIONES

    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Only a captured concept sets Total from Cap1. Otherwise Total keeps whatever
                ' value it already held, and Exento and Gravado are still recomputed from it.
                If .Item("03").Capturado Then .Item("03").Total = .Item("03").Cap1
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try

    End Function

    '//   [ 04 ]  CUARTOS EXTRAS

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                Dim TB As New DataTable
                Dim RS As DataRow

                Dim TOTAL As Double = 0 '//MONTO DEL CONCEPTO ESPECÍFICO
                Dim CANTIDAD As Integer = 0 '//VALOR DE TRABAJADOR PARA DEFINIR LA CANTIDAD DE LA VARIABLE
                ' Total is reset first, so a query that returns Nothing leaves the concept at
                ' zero. Cap1 is not reset here.
                .Item("04").Total = 0

                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' A captured Cap1 is a room count priced at gPARAMS02.CuartosExtras each,
                        ' so 3 rooms at 50 give 150. A captured Cap2 is the amount itself.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    ElseIf .Item("04").Cap2 <> 0 Then
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If
                Else
                    ' Otherwise CLS_CALCULO.CalculoCuartosExtras is asked for the worker's rooms
                    ' between the period dates, using the company key, worker key, rate and form
                    ' key. Only the first returned row is read.
                    TB = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If TB IsNot Nothing Then
                        If TB.Rows.Count > 0 Then
                            RS = TB.Rows(0)
                            ' DBNull columns fall back to 0. The chosen value is converted
                            ' implicitly to Double for TOTAL and to Integer for CANTIDAD.
                            TOTAL = IIf(Not IsDBNull(RS("COSTO_TOTAL")), RS("COSTO_TOTAL"), 0)
                            CANTIDAD = IIf(Not IsDBNull(RS("TOTAL_CUARTOS")), RS("TOTAL_CUARTOS"), 0)
                        End If
                        ' A table with no rows sets both Cap1 and Total to 0. When TB is Nothing
                        ' neither line runs, so Total stays at the reset 0 and Cap1 keeps its
                        ' earlier value.
                        .Item("04").Cap1 = CANTIDAD
                        .Item("04").Total = TOTAL
                    End If
                End If

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    '//   [ 05 ]  DIAS PENDIENTES
    '//   [ 06 ]  REMBOLSO INFONAVIT

    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Both totals are cleared first, so each branch below only sets them when it
                ' applies.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' The order of priority is captured DPEND days, then a captured 05 amount, then
                ' the automatic count. A captured DPEND whose Cap1 is zero leaves both totals at
                ' zero and skips the other branches.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' Here Cap1 is taken as the amount itself, not as days.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' The movement date must fall within the previous period's start and end
                    ' dates, both included.
                    If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                        ' Counts the days from the movement date to the current period start. For
                        ' example, a movement on the 10th and a period starting on the 16th give 6
                        ' days, which at SueldoDiario 300 pay 1800.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' Clamped at zero for the case where the movement date lies after the
                        ' current period start.
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If


                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1
                ' The whole amount is exempt and Gravado is zero, the reverse of the other
                ' concepts here. When nothing is captured, Total keeps its earlier value.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region 'INGRESOS VARIABLES

End Class
