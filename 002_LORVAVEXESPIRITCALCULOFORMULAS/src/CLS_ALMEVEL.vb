' Computes payroll concept amounts for one worker and one period, one formula per concept code, by
' reading and writing entries of the shared concept collection passed in. Every formula takes the
' same six arguments and follows one scheme: if the concept is marked Capturado, Cap1 is read as a
' day count to multiply by the daily wage, while Cap2 or Cap3 is taken as a ready amount;
' otherwise the day count is pulled from a counter concept such as DNOM, DVIG or DIASF. Formulas
' also write those counters and add their totals into PGR1, so the calling order matters, and each
' formula must run only once per calculation or PGR1 grows twice. Exento is kept at zero, so
' Gravado equals Total throughout. Each formula catches its own errors and shows them in a message
' box, leaving in place whatever fields were written before the failure.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

    Private OPERACION As String


    ''' <summary>
    ''' Sets concept 01 from the daily wage and the period's day count. When the worker had a
    ''' movement in the period, it splits the pay between the current and the previous wage. Its
    ''' result reaches later formulas through DNOM and PGR1. The function returns no value, so
    ''' callers get Nothing.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
Try
Dim SALARIO_PERIODO_ACTUAL, SALARIO_PERIODO_ANTERIOR As Double
Dim C1 As CLS_TRABAJADORc = mTRABAJADOR
Dim CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
Dim PP As CLS_PERIODO = mPERIODO


' Captured path: a nonzero Cap1 is a day count that also overwrites DNOM.Total, so later formulas
' such as 02 build on it. Otherwise Cap2 is used as a fixed amount, and Cap3 is not read here.
If CC("01").Capturado Then
If CC("01").Cap1 <> 0 Then
CC("DNOM").Total = CC("01").Cap1
CC("01").Total = (C1.SueldoDiario * CC("01").Cap1)
Else
    If CC("01").Cap2 <> 0 Then
        CC("01").Total = CC("01").Cap2
    Else
        CC("01").Total = 0
    End If
End If
Else
' Derived path: the day count comes from DNOM.Total when PagoVigencia is "NO", otherwise from
' DVIG.Total. It is stored in Cap1 and used directly by the no-movement case below.
If gPARAMS02.PagoVigencia = "NO" Then
CC("01").Cap1 = CC("DNOM").Total
Else
CC("01").Cap1 = CC("DVIG").Total
End If
If C1.MovimientoEnPeriodoActual(C1, PP.FechaInicial, PP.FechaFinal) Then
Dim DIAS_CONFIANZA As Integer = 0
' One day is held back when the period category starts with "Q", the period has 16 days,
' CategoriaFactor is "C", PagoConfianza is on and IsMesFin is true. And does not short-circuit, so
' every operand is evaluated.
If Mid(PP.Categoria, 1, 1) = "Q" And PP.Dias = 16 And C1.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And PP.IsMesFin Then
   DIAS_CONFIANZA = 1
End If
'Salario Actual
SALARIO_PERIODO_ACTUAL = C1.SueldoDiario * (C1.DiasMovimiento - DIAS_CONFIANZA)
' Days not paid at the new wage are paid at SalarioAnterior, counted from DVIG regardless of
' PagoVigencia. Example: SueldoDiario 300, SalarioAnterior 250, DVIG 15 and DiasMovimiento 6 give
' 300×6 + 250×9 = 4050. With the held-back day this becomes 300×5 + 250×10 = 4000.
SALARIO_PERIODO_ANTERIOR = C1.SalarioAnterior * (CC("DVIG").Total - (C1.DiasMovimiento - DIAS_CONFIANZA))
CC("01").Total = SALARIO_PERIODO_ACTUAL + SALARIO_PERIODO_ANTERIOR
Else
' With no movement in the period, the whole day count chosen above is paid at the current daily
' wage, e.g. 15 × 300 = 4500.
CC("01").Total = C1.SueldoDiario * CC("01").Cap1
End If

End If
' Para Agregaciones
CC("01").Exento = 0
CC("01").Gravado = CC("01").Total - CC("01").Exento
' PGR1 is added to rather than set, so it keeps whatever value it already held and grows again if
' this formula runs a second time.
CC("PGR1").Total += CC("01").Total


Catch ex As Exception
MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
End Try
End Function


''' <summary>
''' Sets concept 02 as a day count times the daily wage, and keeps the DNOM and SEPD counters in
''' step when the days are captured.
''' </summary>
Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
Try
With mCONCEPTOS("02")
If .Capturado Then
' Captured days are added to DNOM and copied to SEPD.Total. If p_01_Sueldo runs afterwards with a
' captured Cap1, it overwrites DNOM and these days are lost. Example: Cap1 2 at a wage of 300
' gives 600 and raises DNOM by 2.
If .Cap1 <> 0 Then
.Total = .Cap1 * mTRABAJADOR.SueldoDiario
mCONCEPTOS("DNOM").Total += .Cap1
mCONCEPTOS("SEPD").Total = .Cap1
Else
 ' Without days, Cap2 and then Cap3 are taken as a ready amount; the first nonzero one wins, and
 ' if both are zero Total is cleared.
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
' When not captured, SEPD.Cap1 is used if PagoVigencia is "NO", otherwise SEPD.Total. This mirrors
' the DNOM/DVIG choice in p_01_Sueldo.
If gPARAMS02.PagoVigencia = "NO" Then
.Cap1 = mCONCEPTOS("SEPD").Cap1
Else
.Cap1 = mCONCEPTOS("SEPD").Total
End If
.Total = .Cap1 * mTRABAJADOR.SueldoDiario
End If
mCONCEPTOS("02").Exento = 0
mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
End With
Catch ex As Exception
MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
End Try
End Function

''' <summary>
''' Concept 02A is the day count from Cap1 or from the DIASF counter, times the daily wage, made
''' negative. Example: 2 days at 300 gives -600.
''' </summary>
Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
Try
With mCONCEPTOS("02A")
If .Capturado Then
If .Cap1 <> 0 Then
    ' Writing the captured days back to DIASF lets any formula that reads the counter see the
    ' hand-entered figure.
    mCONCEPTOS("DIASF").Total = .Cap1
    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
Else
 ' Amounts from Cap2 or Cap3 are stored as entered, with no sign change, so a positive entry gives
 ' a positive Total.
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
.Cap1 = mCONCEPTOS("DIASF").Total
.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
End If
.Exento = 0
.Gravado = .Total - .Exento
End With
Catch ex As Exception
MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
End Try
End Function

''' <summary>
''' Concept 02B follows the same scheme as p_02A_FaltaInjust, with DINCAP as its day counter; the
''' result is negative whenever it comes from days.
''' </summary>
Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
Try
With mCONCEPTOS("02B")
If .Capturado Then
If .Cap1 <> 0 Then
    mCONCEPTOS("DINCAP").Total = .Cap1
    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
   .Cap1 = mCONCEPTOS("DINCAP").Total
   .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
End If
.Exento = 0
.Gravado = .Total - .Exento
End With
Catch ex As Exception
MessageBox.Show("p_02B_IncapEG : " & ex.Message)
End Try
End Function
    ''' <summary>
    ''' Concept 02C uses the same negative days-times-wage scheme, with DIASM as its counter.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02D uses DIAST as its counter; day counts give a negative amount, while Cap2 or Cap3
    ''' are kept as entered.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02E uses DIASO as its counter: captured days update DIASO, and otherwise DIASO
    ''' supplies both Cap1 and the negative amount.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02F uses DIASP as its counter. Like the other 02-series formulas, it does not add to
    ''' PGR1, so its amount stays out of that aggregate.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02G uses DIASR as its counter; each day is charged at the full daily wage, e.g. 1 ×
    ''' 300 gives -300.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02H uses DIASS as its counter, with the same negative days-times-wage scheme.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02I uses DIASC as its counter; captured days in Cap1 are negated like the other
    ''' 02-series days.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    ' The derived amount is not negated: 2 DIASC days at 300 give +600 here, while
                    ' the same 2 days captured in Cap1 give -600.
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, concept 02P takes Cap1 as a ready amount, with no wage product and no Cap2 or
    ''' Cap3 fallback. Otherwise DPXP days are paid positively at the daily wage, e.g. 3 × 300 =
    ''' 900. DPXP is only read here, never written.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario 
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
''' <summary>
''' Concept 03 takes the first nonzero of Cap1, Cap2 and Cap3 as its amount, without checking
''' Capturado.
''' </summary>
Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
Try
With mCONCEPTOS
If .Item("03").Cap1 <> 0 Then
    .Item("03").Total = .Item("03").Cap1
ElseIf .Item("03").Cap2 <> 0 Then
    .Item("03").Total = .Item("03").Cap2
' When all three are zero, Total is not cleared. It keeps whatever value it held on entry, and
' that value is still added to PGR1.
ElseIf .Item("03").Cap3 <> 0 Then
    .Item("03").Total = .Item("03").Cap3
End If
' Para Agregaciones
.Item("PGR1").Total += .Item("03").Total
.Item("03").Exento = 0
.Item("03").Gravado = .Item("03").Total - .Item("03").Exento
End With
Catch ex As Exception
System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
End Try
End Function

''' <summary>
''' Concept 04 is computed either from captured quantities or from a lookup over the period dates,
''' and its amount is added to PGR1.
''' </summary>
Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
Try
Dim Monto_CuartosExtras As Double
Dim Cantidad_CuartosExtras As Integer
    Dim CC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
    Dim C1 As CLS_TRABAJADORc = mTRABAJADOR
    Dim PP As CLS_PERIODO = mPERIODO
    Dim Row As DataRow
    Dim Tb_cuartos_extras As New DataTable

With CC
Monto_CuartosExtras = 0
Cantidad_CuartosExtras = 0
' Total is reset first, so a lookup that returns Nothing leaves 04 at zero rather than at an
' earlier value.
.Item("04").Total = 0
If .Item("04").Capturado Then
    ' Captured path: Cap1 units at the gPARAMS02.CuartosExtras rate, plus Cap2 as an extra amount.
    ' Example: 3 units at 150 plus 50 gives 500.
    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
    .Item("04").Total += .Item("04").Cap2
Else

' The company and worker keys are trimmed and the form key is uppercased and trimmed before the
' lookup; the same rate is passed along with them.
Tb_cuartos_extras = CLS_CALCULO.CalculoCuartosExtras(C1.ClaveCompania.Trim, C1.Clave.Trim, PP.FechaInicial, PP.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

    ' A Nothing result leaves Cap1 unchanged and Total at zero. A table with no rows sets both
    ' Cap1 and Total to zero.
    If Tb_cuartos_extras IsNot Nothing Then
        'Cuando Tb_cuartos_extras es diferente de nothing es porque hubo una
        'devolucion de conceptos.
        If Tb_cuartos_extras.Rows.Count > 0 Then
            Row = Tb_cuartos_extras.Rows(0)
            ' Only the first row is read. DBNull columns become 0, and COSTO_TOTAL and
            ' TOTAL_CUARTOS are converted implicitly to Double and Integer.
            Monto_CuartosExtras = IIf(Not IsDBNull(Row("COSTO_TOTAL")), Row("COSTO_TOTAL"), 0)
            Cantidad_CuartosExtras = IIf(Not IsDBNull(Row("TOTAL_CUARTOS")), Row("TOTAL_CUARTOS"), 0)
        End If
        .Item("04").Cap1 = Cantidad_CuartosExtras
        .Item("04").Total = Monto_CuartosExtras
    End If
End If
' Para Agregaciones
.Item("PGR1").Total += .Item("04").Total
.Item("04").Exento = 0
.Item("04").Gravado = .Item("04").Total - .Item("04").Exento
End With
Catch ex As Exception
System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
End Try
End Function

''' <summary>
''' Concept 05 pays pending days carried through the DPEND counter, either captured or derived from
''' a last movement that fell in the previous period.
''' </summary>
Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
Try
With mCONCEPTOS
' DPEND is cleared here but 05 is not, so any path below that skips 05 leaves its earlier Total,
' and that value is still added to PGR1.
.Item("DPEND").Total = 0
If .Item("DPEND").Capturado Then
' A captured DPEND with a zero Cap1 sets nothing on concept 05.
If .Item("DPEND").Cap1 <> 0 Then
    .Item("DPEND").Total = .Item("DPEND").Cap1
    .Item("05").Cap1 = .Item("DPEND").Total
    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
End If
Else
' Days are derived only when PercPeriodoAnt is zero, the last movement is "A" or "R", and that
' movement is dated inside the previous period's range.
If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
    ' The count is the days from the movement date to the start of the current period. Example: a
    ' movement on the 10th and a period starting on the 16th give 6 days, and 6 × 300 = 1800.
    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
    .Item("05").Cap1 = .Item("DPEND").Total
    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
    End If
End If
End If
' Para Agregaciones
.Item("PGR1").Total += .Item("05").Total
.Item("05").Exento = 0
.Item("05").Gravado = .Item("05").Total - .Item("05").Exento
End With
Catch ex As Exception
System.Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
End Try
End Function
End Class
