' Computes payroll deduction amounts for one worker in one period, one method per concept key, by
' writing each result into the Total (and for loans also Saldo) of that key's item in the shared
' concepts collection. Every method first honours values captured by hand (Cap1, Cap2, Cap3, often
' gated by the Capturado flag) and only otherwise applies a rule built from worker data, the
' global gPARAMS02 parameters or loan balance records. Several rules read totals of other keys
' (PERC, 45, DPEND, DVIG, DVAC) and the Capturado flag of key 50, so those must be filled before
' these methods run. None of the functions sets a return value; results reach later steps only
' through the collection items. Errors are caught and shown in a message box, and the item keeps
' whatever Total it had when the failure happened.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms


Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO

#Region "Formulas: Estandar"
    '------------------------------------------------------------------
    '   57  : DESCUENTO FONACOT
    '------------------------------------------------------------------
    Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' FONACOT deduction. If the concept was captured, Total takes the first non-zero of Cap1,
        ' Cap2, Cap3, checked in that order; if all three are zero, Total is left as it was and
        ' not reset. If it was not captured, the amount comes from the loan balance records for
        ' key 57.
        Try
            Dim mvarConceptos As CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection
            Dim mvarSaldo As Double
            Dim mSaldo As CLS_SALDOS

            mvarConceptos = mCONCEPTOS
            With mvarConceptos
                ' The captured branch wins even when the worker also has loan balances, so a
                ' hand-entered amount replaces the automatic loan installment for this period.
                If .Item("57").Capturado = True Then
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' Total is reset before the loop because the loop adds with +=; without this,
                    ' a second run for the same worker would add onto the previous run's amount.
                    .Item("57").Total = 0
                    'PRESTAMO
                    If Not mSALDOS Is Nothing Then
                        ' When mSALDOS is Nothing, or holds no record with key 57, Total stays at
                        ' 0.
                        For Each mSaldo In mSALDOS
                            If mSaldo.ClaveConcepto = "57" Then
                                ' Remaining balance after this period's installment. For example,
                                ' Saldo 500 with Descuento 200 gives 300; Saldo 150 with Descuento
                                ' 200 gives -50.
                                mvarSaldo = mSaldo.Saldo - mSaldo.Descuento
                                ' When the remaining balance is positive, the full installment is
                                ' charged (500/200 adds 200). Otherwise only the balance left is
                                ' charged (150/200 adds 150), so the deduction never takes more
                                ' than is owed. A remaining balance of exactly 0 also takes the
                                ' Saldo branch, which equals the installment in that case. IIf
                                ' returns Object, and assigning it to a numeric property depends
                                ' on Option Strict Off.
                                .Item("57").Total += IIf(mvarSaldo > 0, mSaldo.Descuento, mSaldo.Saldo)
                                ' The new balance is 300 in the first example and 0 in the second,
                                ' never negative. With several matching records, Total adds up all
                                ' of them, but Saldo keeps only the last record's remaining
                                ' balance.
                                .Item("57").Saldo = IIf(mvarSaldo > 0, mvarSaldo, 0)
                            End If
                        Next
                    End If
                End If
            End With

        Catch ex As Exception
            ' The error text starts with the method name so the user can tell which concept
            ' failed; the method then returns normally and the payroll run goes on.
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   58  : CUOTA SINDICAL
    '------------------------------------------------------------------
    Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Union dues. A captured concept uses Cap1, or 0 when Cap1 is zero; Cap2 and Cap3 are
        ' ignored. Otherwise, workers whose trimmed TipoTrabajador is "SA" or "SB" are charged the
        ' fixed amount from gPARAMS02. Other types keep their existing Total, because this branch
        ' has no reset.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos
                If .Item("58").Capturado = True Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                ElseIf _
                        mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    ' The charge is a flat amount per period and does not depend on days worked.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                ' This runs after both branches, so it overrides even a captured amount. If
                ' perceptions (PERC) minus concept 45 come to zero, for example 1200 - 1200, no
                ' dues are taken. PERC and 45 must already be computed when this method runs.
                If .Item("PERC").Total - .Item("45").Total = 0 Then .Item("58").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   58A  : CUOTA INSCRIPCION
    '------------------------------------------------------------------
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Union registration fee. A captured value uses Cap1, or 0. Otherwise the fee is charged
        ' only when all three conditions hold: the last movement is "A" (compared in upper case
        ' and guarded against Nothing by AndAlso); the worker type is "SA" or "SB"; and either the
        ' movement date falls inside the period (both FechaInicial and FechaFinal are inclusive)
        ' or DPEND has a positive total.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection
            Dim mvarANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            mvarANUALES = mANUALES
            With mvarConceptos
                If .Item("58A").Capturado = True Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                ElseIf (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And _
                        (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                        ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or .Item("DPEND").Total > 0) Then
                    ' Example: a worker registered on the 5th of a period running from the 1st to
                    ' the 15th meets the date test. A worker registered earlier meets it only when
                    ' DPEND is positive. When any condition fails, Total is left untouched.
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   59  : ALIMENTOS
    '------------------------------------------------------------------
    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                         ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Meal deduction. This is charged automatically only to workers whose daily salary is
        ' above a threshold derived from the base wage, and only when the DescuentoComedor
        ' parameter is on.
        Try


            Dim vDias, vDiasFaltosAsistencia As Double
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection
            Dim mvarTrabajador As CLS_TRABAJADORc
            Dim mvarPeriodo As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim vSueldoMinimo As Double
            Dim vSueldoMaxCF20 As Double
            Dim vBaseCf20 As Double

            mvarConceptos = mCONCEPTOS
            mvarTrabajador = mTRABAJADOR
            mvarPeriodo = mPERIODO
            With mvarConceptos
                ' The day count depends on key 50's Capturado flag, not key 59's. If 50 was
                ' captured, the days are the worker's DiasTrabajados minus the vacation days in
                ' DVAC. Otherwise they are the DVIG total.
                If mvarConceptos.Item("50").Capturado = True Then
                    vDias = mvarTrabajador.DiasTrabajados - mvarConceptos.Item("DVAC").Total
                Else
                    vDias = mvarConceptos.Item("DVIG").Total
                End If
                vDiasFaltosAsistencia = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mvarTrabajador.Clave, mvarPeriodo.FechaCorteInicial, mvarPeriodo.FechaCorteFinal)
                vBaseCf20 = vDiasFaltosAsistencia * 0.1666
                ' The base wage is the daily UMA when the worker's Aplica_Uma is exactly "SI", and
                ' the minimum wage otherwise. Any other text, including lower case "si", selects
                ' the minimum wage.
                vSueldoMinimo = IIf(mvarTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Salary threshold. For example, a base of 100 gives 100 * 0.2 = 20, then 20 /
                ' 8.33 ≈ 2.401, then * 100 ≈ 240.10. Only a SueldoDiario above that value triggers
                ' the automatic charge.
                vSueldoMaxCF20 = vSueldoMinimo * 0.2 / 8.33 * 100

                ' A captured value uses Cap1, or 0, and skips the threshold test entirely.
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' When the salary is at or below the threshold, or the parameter is off, Total
                    ' is not reset and keeps its previous value.
                    If mvarTrabajador.SueldoDiario > vSueldoMaxCF20 AndAlso gPARAMS02.DescuentoComedor Then
                        Dim vTotal As Double
                        ' Pending days (DPEND) are charged on top of the period's days.
                        vTotal = (vDias + .Item("DPEND").Total)
                        ' The charge is 20% of the base wage per day. For example, a base of 100
                        ' with 15 days and 0 DPEND gives 100 * 0.2 * 15 = 300.
                        .Item("59").Total = vSueldoMinimo * 0.2 * vTotal
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   60  : SEGURO DE VIDA (C.R.O.C.)
    '------------------------------------------------------------------
    Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                 ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Union life insurance. A captured concept takes the first non-zero of Cap1, Cap2, Cap3 in
        ' that order, and leaves Total unchanged if all are zero. An uncaptured concept charges
        ' the gPARAMS02 amount to "SA" and "SB" workers and 0 to every other type.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                
            Dim mvarTrabajador As CLS_TRABAJADORc

            mvarConceptos = mCONCEPTOS
            mvarTrabajador = mTRABAJADOR
            With mvarConceptos
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                Else
                    If _
                     mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        .Item("60").Total = 0
                    End If
                End If
                ' As with union dues, this applies after capture too: when PERC minus 45 is zero,
                ' the insurance is dropped, so PERC and 45 must be computed beforehand.
                If .Item("PERC").Total - .Item("45").Total = 0 Then .Item("60").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------   
    '   60A  : SEGURO DE VIDA CONFIANZA
    '------------------------------------------------------------------
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' The Capturado flag is not checked. Total is the first non-zero of Cap1, Cap2, Cap3, and
        ' when all three are zero the previous Total remains.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos


                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   60B  : DEDUCCION DE COMPACTOS PARA PTU
    '------------------------------------------------------------------
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Same fallback as 60A, with no flag check and no automatic rule. A Total from an earlier
        ' run survives when all three captured values are zero.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos


                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   61  : PAGO POR CHEQUE
    '------------------------------------------------------------------
    Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                 ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Same first-non-zero choice among Cap1, Cap2, Cap3, with no automatic amount. Worker data
        ' is not used in the result.
        Try


            Dim vTipo As String


            Dim mvarTrabajador As CLS_TRABAJADORc
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection


            mvarTrabajador = mTRABAJADOR
            mvarConceptos = mCONCEPTOS


            With mvarConceptos


                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   62  : DESCUENTO DEL PRESTAMO DEL FONDO DE AHORRO (UMDAT)
    '------------------------------------------------------------------
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Only Cap1 counts, whether or not the concept is flagged as captured. Total is Cap1 when
        ' it is non-zero and 0 otherwise, so Cap2 and Cap3 have no effect here, and loan balances
        ' are not consulted.
        Try
            Dim mvarSaldo As Double
            Dim mSaldo As CLS_SALDOS

            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1

            Else
                mCONCEPTOS.Item("62").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   63  : PRESTAMO DE CAJA DE AHORRO
    '------------------------------------------------------------------
    Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Savings-fund loan. This follows the same balance logic as FONACOT (57), but the captured
        ' branch uses only Cap1 and resets to 0 when Cap1 is zero, instead of falling back to Cap2
        ' or Cap3.
        Try
            Dim mvarSaldo As Double
            Dim mSaldo As CLS_SALDOS


            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                Else
                    ' The reset is needed because the loop below accumulates with +=.
                    .Item("63").Total = 0

                    'PRESTAMO
                    If Not mSALDOS Is Nothing Then
                        For Each mSaldo In mSALDOS
                            If mSaldo.ClaveConcepto = "63" Then
                                ' Example: Saldo 80 with Descuento 100 leaves -20, so only 80 is
                                ' deducted and Saldo becomes 0. Saldo 300 with Descuento 100
                                ' deducts 100 and leaves 200.
                                mvarSaldo = mSaldo.Saldo - mSaldo.Descuento
                                .Item("63").Total += IIf(mvarSaldo > 0, mSaldo.Descuento, mSaldo.Saldo)
                                .Item("63").Saldo = IIf(mvarSaldo > 0, mvarSaldo, 0)
                            End If
                        Next
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   64  : CAJA DE AHORRO
    '------------------------------------------------------------------
    Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Savings contribution. This is set only when the concept is captured (Cap1, or 0). An
        ' uncaptured concept keeps whatever Total it already had, because no automatic rule or
        ' reset exists here.
        Try
            If mCONCEPTOS.Item("64").Capturado = True Then
                If mCONCEPTOS.Item("64").Cap1 <> 0 Then
                    mCONCEPTOS.Item("64").Total = mCONCEPTOS.Item("64").Cap1
                Else
                    mCONCEPTOS.Item("64").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   64A  : CAJA DE AHORRO DICIEMBRE
    '------------------------------------------------------------------
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                       ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' December savings. This uses the same capture-only rule as 64: Cap1 or 0 when captured,
        ' and no change otherwise.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos
                If .Item("64A").Capturado = True Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65  : HABITACION
    '------------------------------------------------------------------
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                              ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Housing deduction. A captured Cap1 is a daily rate, while Cap2 and Cap3 are flat
        ' amounts. If all are zero, Total is 0.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                
            Dim mvarTrabajador As CLS_TRABAJADORc
            Dim mvarPeriodo As LORVAVEX.ESPIRIT.CLS_PERIODO
            Dim vSalarioMinimoDf As Double


            mvarConceptos = mCONCEPTOS
            mvarTrabajador = mTRABAJADOR
            mvarPeriodo = mPERIODO
            With mvarConceptos
                If .Item("65").Capturado = True Then
                    If .Item("65").Cap1 <> 0 Then
                        ' Example: Cap1 of 50 with a DVIG total of 14 gives 700. The DVIG total
                        ' must be current before this runs.
                        .Item("65").Total = .Item("65").Cap1 * .Item("DVIG").Total
                    ElseIf .Item("65").Cap2 <> 0 Then
                        .Item("65").Total = .Item("65").Cap2
                    ElseIf .Item("65").Cap3 <> 0 Then
                        .Item("65").Total = .Item("65").Cap3
                    Else
                        .Item("65").Total = 0
                    End If
                Else

                    ' Unlike the meal rule in 59, this always uses the minimum wage and never the
                    ' UMA.
                    vSalarioMinimoDf = gPARAMS02.SalarioMinimoDf

                    ' Only workers with a non-blank Referencia are charged automatically. A blank
                    ' one leaves Total unchanged.
                    If mvarTrabajador.Referencia.Trim <> "" Then
                        ' The charge is 20% of the minimum wage for every day of the period, not
                        ' just the days worked. For example, 100 * 0.2 * 15 = 300.
                        .Item("65").Total = vSalarioMinimoDf * 0.2 * mvarPeriodo.Dias
                    End If
                End If 'Capturado
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65A  : CxC EMPELADOS
    '------------------------------------------------------------------
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Employee receivables. Total is set only when the concept is captured (Cap1, or 0);
        ' otherwise it is left as it is.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos
                If .Item("65A").Capturado = True Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65B  : GAFETES
    '------------------------------------------------------------------
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' The Capturado flag is ignored. Total is the first non-zero captured value, and all-zero
        ' captures leave it unchanged.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos


                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65C  : Dias pagados Examen (NO Constancia)
    '------------------------------------------------------------------
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                     ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Cap1 counts days and is priced at the worker's daily salary. For example, 2 days at 350
        ' gives 700. Cap2 and Cap3 are taken as ready amounts. With all three at zero, Total is
        ' not touched.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                
            Dim mvarTrabajador As CLS_TRABAJADORc


            mvarConceptos = mCONCEPTOS
            mvarTrabajador = mTRABAJADOR

            With mvarConceptos
                If .Item("65C").Cap1 <> 0 Then
                    ' The current SueldoDiario is used, so a salary change before this runs
                    ' changes the result.
                    .Item("65C").Total = .Item("65C").Cap1 * mvarTrabajador.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3


                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65D  : LIBROS de Ingles
    '------------------------------------------------------------------
    Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Total is the first non-zero of Cap1, Cap2, Cap3, whatever the Capturado flag says. All
        ' zero leaves Total unchanged.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65E  : OTRAS DEDUCCIONES
    '------------------------------------------------------------------
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                      ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' This uses the same rule as the other manual-only concepts: the first non-zero captured
        ' value wins, and there is no automatic amount.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos


                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3


                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65F  : TARJETA DE SALUD
    '------------------------------------------------------------------
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Total is the first non-zero captured value, regardless of the flag. All-zero captures
        ' keep the previous Total.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos


                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3


                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65G  : UNIFORMES
    '------------------------------------------------------------------
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                              ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' Total is the first non-zero of Cap1, Cap2, Cap3. There is no flag check and no reset
        ' when all three are zero.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos


                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65H  : POBLADO APOYO
    '------------------------------------------------------------------
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)

        ' This uses the same first-non-zero rule among the three captured values, and worker and
        ' period data are not used.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos


                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3


                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65I  : CxC HERRAMIENTAS TRAB
    '------------------------------------------------------------------
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                          ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Tool receivables. Total is written only when the concept is captured (Cap1, or 0). An
        ' uncaptured concept keeps its previous Total, and loan balances are not read.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos
                If .Item("65I").Capturado = True Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------
    '   65J  : CxC TURIBONOS
    '------------------------------------------------------------------
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, _
                                  ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' This uses the same capture-only rule as 65I: Cap1 or 0 when captured, and no change
        ' otherwise.
        Try
            Dim mvarConceptos As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS 'Variable local para hacer mas rapido el acceso para mCONCEPTOS collection                

            mvarConceptos = mCONCEPTOS
            With mvarConceptos
                If .Item("65J").Capturado = True Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
