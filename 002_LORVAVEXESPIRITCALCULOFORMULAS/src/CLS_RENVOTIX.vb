' Works out one worker's payroll concepts for one period by reading and writing entries of a
' shared concept collection keyed by short codes. Most methods follow one pattern: a captured
' entry takes its total from Cap1 as days times the daily wage, or from Cap2 or Cap3 as a direct
' amount; an uncaptured entry rebuilds Cap1 from a day counter held in another concept and
' multiplies it by the daily wage. Absence concepts store negative totals, and the earnings
' concepts 01, 01A, 01B, 03 and 04 add their total to PGR1 with +=, so each should run once per
' calculation. Counters such as DVIG, SEPD or DIASF must already hold their values before the
' methods that read them. Errors are caught and shown in a message box, and because no method
' assigns a return value, each function returns Nothing.
Option Strict Off
Option Explicit On
Imports System.Data
Imports LORVAVEX.ESPIRIT


Imports LORVAVEX.ESPIRIT.ENTIDADES.c_entidad
Partial Public Class CLS_RENVOTIX : Implements I_FORMULARIO
Dim OPERACION As String

''' <summary>
''' Base salary (concept 01). A captured Cap1 is a day count: it is also written to DNOM, and the
''' total is the daily wage times the days, so 7 days at 300 gives 2100. A captured Cap2 is a direct
''' amount. If the concept is not captured, the days come from the DVIG total, and in normal mode a
''' salary movement in the period can replace the computed total.
''' </summary>
Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object 'Implements I_FORMULARIO.p_01_Sueldo

    Try

        With mTRABAJADOR
            With mPERIODO
                ' The innermost With wins, so every bare .Item in this block refers to the concept
                ' collection; the worker and the period are always reached through their full
                ' names.
                With mCONCEPTOS

                    ' Para el calculo de sueldos solo tomamos en cuenta si viene de una nueva vigencia de sueldos...

                    If .Item("01").Capturado = True Then
                        ' Cap1 takes precedence: when both Cap1 and Cap2 are filled in, Cap2 is
                        ' ignored.
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is overwritten here, while p_02_SeptimoDia adds to it with +=,
                            ' so this method has to run first for DNOM to end up holding both day
                            ' counts.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            ' Captured with both fields at zero means the salary is explicitly
                            ' zero, not derived.
                            .Item("01").Total = 0
                        End If
                    Else

                        ' When DVIG was captured, its total is trusted as the day count and no
                        ' salary-movement lookup is done.
                        If .Item("DVIG").Capturado = True Then

                            .Item("01").Cap1 = .Item("DVIG").Total
                            'Antes se hacia cuando el sueldo diario era diferente a la diferencia de dias de vigencias lo importante es que tenga un movimiento de sueldos p_01 
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        Else

                            ' Cap1 gets the DVIG day count in both sub-branches below, even when
                            ' the total ends up coming from vig_sueldo_diario instead of days
                            ' times wage.
                            .Item("01").Cap1 = .Item("DVIG").Total

                            ' Loads the worker's basic kardex ahead of the validation and movement
                            ' calls that follow.
                            mTRABAJADOR.LoadKardexBasico()
                            'valida que si no hay movimientos de sueldos en KSUE, entonces se muestra mensaje y detiene el proceso
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                ' Runs only when the validation returns True and modo is "N".
                                ' Because And does not short-circuit, the validation call runs for
                                ' every modo. In this case the total is vig_sueldo_diario as set
                                ' by the movement call, not SueldoDiario times Cap1.
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                'proceso normal
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If

                    ' Salary is fully taxable: Exento is forced to 0, so Gravado always equals
                    ' Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' Accumulates into PGR1 rather than assigning, so a second call in the same
                    ' run would count the salary twice.
                    .Item("PGR1").Total += .Item("01").Total

                End With
            End With
        End With

    Catch ex As Exception
        ' On any error, fields already updated above keep their new values; nothing is rolled
        ' back.
        MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Fee income (01A): a captured Cap1 is the amount paid as is, otherwise the worker's full
    ''' monthly salary is used; Cap2 and Cap3 are not consulted.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01A_Honorarios
    Try

        'revisamos si se captura el concepto
        With mCONCEPTOS
            ' The worker With is nested inside the concepts With, so a bare dot here means the
            ' worker; that is why the concept items are written out in full.
            With mTRABAJADOR
                If mCONCEPTOS.Item("01A").Capturado = True Then
                    mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1

                Else
                    ' Taken straight from SueldoMensual, with no proration by the period's days.
                    mCONCEPTOS.Item("01A").Total = .SueldoMensual
                End If
                ' PGR1 is updated before Exento and Gravado are set, which makes no difference
                ' here since Exento is always 0.
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total

            End With
            ' Outside the worker block, the bare dot refers to the concept collection again.
            .Item("01A").Exento = 0
            .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_01A_Honorarios : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Assimilated fees (01B): only a captured Cap1 changes the total.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01B_HonorariosAsimilables
    Try
        With mCONCEPTOS

            'revisamos si se captura el concepto
            If .Item("01B").Capturado = True Then
                ' When the concept is not captured, Total keeps whatever value it already had, and
                ' that value is still added to PGR1 below.
                .Item("01B").Total = .Item("01B").Cap1
            End If

            .Item("PGR1").Total += .Item("01B").Total

            .Item("01B").Exento = 0
            .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Seventh-day pay (02), a positive earning. Captured Cap1 days are priced at the daily wage
    ''' and also recorded in DNOM and SEPD; if not captured, the days come from SEPD, read from Cap1
    ''' or Total depending on the global PagoVigencia setting.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02_SeptimoDia

    Try
        With mCONCEPTOS.Item("02")

            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ' Adds to the DNOM value that p_01_Sueldo assigned, e.g. 6 salary days plus 1
                    ' seventh day gives DNOM = 7.
                    mCONCEPTOS.Item("DNOM").Total += .Cap1
                    mCONCEPTOS.Item("SEPD").Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                'se agrego para ajustar el setimo dia cuando ya hay movimiento de sueldos en un trabajador
                If gPARAMS02.PagoVigencia = "NO" Then
                    .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("SEPD").Total
                End If

                ' For example, 1 seventh day at a daily wage of 300 gives 300.
                .Total = .Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The same "02" item as the With target, reached through the collection by its full
            ' name.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        End With

    Catch ex As Exception
        MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Unjustified absences (02A), stored as a negative amount: days times the daily wage times -1.
    ''' Captured Cap1 days are also written to DIASF so later steps see the same count; Cap2 and
    ''' Cap3 are used as signed amounts exactly as entered.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02A_FaltaInjust

    Try
        With mCONCEPTOS.Item("02A")

            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASF").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    ' Cap2 and Cap3 are not negated, so whoever captures them must enter the sign.
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                ' Uncaptured path: the day count is copied into Cap1 so it shows up with the
                ' concept.
                .Cap1 = mCONCEPTOS.Item("DIASF").Total
                ' Both branches produce the same result, e.g. 3 days at 250 gives -750 whether or
                ' not the count reaches 15.
                If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                    .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                Else
                    .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Sickness incapacity (02B), same pattern as 02A, with DINCAP as the day counter; for example,
    ''' 2 days at 300 gives -600.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02B_IncapEG

    Try
        With mCONCEPTOS.Item("02B")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DINCAP").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                ' No rounding is applied; the product keeps whatever precision the daily wage has.
                .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02B_IncapEG : " & ex.Message)
    End Try
End Function

    ''' <summary>
    ''' Maternity incapacity (02C), with DIASM as the day counter; the total is negative, e.g. 10
    ''' days at 200 gives -2000.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02C_IncapMaternidad

    Try
        With mCONCEPTOS.Item("02C")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASM").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                .Cap1 = mCONCEPTOS.Item("DIASM").Total
                .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
    End Try
End Function

    ''' <summary>
    ''' Work-risk incapacity (02D), with DIAST as the day counter; the result is a negative
    ''' deduction computed the same way as the other incapacities.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02D_IncapRT

    Try
        With mCONCEPTOS.Item("02D")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                .Cap1 = mCONCEPTOS.Item("DIAST").Total
                .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

                'incapacidad en riesgo de trabajo
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02D_IncapRT : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Solidarity leave (02E), with DIASO as the day counter; the days are entered unpriced and
    ''' multiplied by the daily wage here, producing a negative total.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02E_PermisoSolidario

    Try
        With mCONCEPTOS.Item("02E")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASO").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                .Cap1 = mCONCEPTOS.Item("DIASO").Total
                .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                ' se esta capturando tal cual y durante el proceso debe de multiplicar
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Unpaid leave (02F), with DIASP as the day counter; for example, 1 day at 400 gives -400.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02F_PermisoSSueldo

    Try
        With mCONCEPTOS.Item("02F")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                .Cap1 = mCONCEPTOS.Item("DIASP").Total
                .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Late arrivals (02G), with DIASR as the counter; each unit counts as a full daily wage, so 2
    ''' at 300 gives -600.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02G_Retardos

    Try
        With mCONCEPTOS.Item("02G")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASR").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                .Cap1 = mCONCEPTOS.Item("DIASR").Total
                .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02G_Retardos : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Suspension (02H), with DIASS as the day counter and a negative total of days times the daily
    ''' wage.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02H_Suspendido

    Try
        With mCONCEPTOS.Item("02H")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                .Cap1 = mCONCEPTOS.Item("DIASS").Total
                .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02H_Suspendido : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Paid leave (02I), with DIASC as the day counter. Unlike the other absences the total is not
    ''' negated, so 2 days at 300 gives +300 each, 600 in all.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
    Try
        With mCONCEPTOS.Item("02I")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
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
                .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Paternity leave (02P). A captured Cap1 is taken as the amount itself, Cap2 and Cap3 are
    ''' ignored, and DPXP is not written back. If not captured, DPXP days times the daily wage gives
    ''' a positive total.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02P_PermisoPaternidad

    Try
        With mCONCEPTOS.Item("02P")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    .Total = (.Cap1)
                Else
                    .Total = 0
                End If
            Else
                ' DPXP has to be filled by an earlier step; if it is zero, the concept becomes 0.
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

    ''' <summary>
    ''' Vacation rest days (02J), with DIASX as the day counter; the amount is negative, e.g. 5 days
    ''' at 300 gives -1500.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02J_DescansoXVac

    Try
        With mCONCEPTOS.Item("02J")
            If .Capturado = True Then
                If .Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASX").Total = .Cap1
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                Else
                    .Total = 0
                End If
            Else
                .Cap1 = mCONCEPTOS.Item("DIASX").Total
                .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            .Exento = 0
            .Gravado = .Total - .Exento
        End With

    Catch ex As Exception
        MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Commissions (03): the Capturado flag is not checked; the first nonzero of Cap1, Cap2 and
    ''' Cap3 becomes the total.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_03_Comisiones
    Try
        With mCONCEPTOS

            'validamos si fue capurado 
            'captura = 0 captura 1,2 o 3
            If .Item("03").Cap1 <> 0 Then
                .Item("03").Total = .Item("03").Cap1
            ElseIf .Item("03").Cap2 <> 0 Then
                .Item("03").Total = .Item("03").Cap2
            ElseIf .Item("03").Cap3 <> 0 Then
                ' If all three are zero, Total keeps its previous value, which is still added to
                ' PGR1 below.
                .Item("03").Total = .Item("03").Cap3
            End If

            .Item("PGR1").Total += .Item("03").Total
            .Item("03").Exento = 0

            .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
        End With
    Catch ex As Exception
        MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
    End Try

End Function

    ''' <summary>
    ''' Extra rooms (04): either the captured count times the configured rate plus a captured extra
    ''' amount, or a count and cost produced by CLS_CALCULO for the period's dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_04_CuartosExtras

    ' This instance is replaced by the result of CalculoCuartosExtras whenever the uncaptured path
    ' runs.
    Dim mTABLA_CALCULO As DataTable = New DataTable

    Try

        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Dim Row As DataRow
                    Dim Costo As Double = 0
                    Dim Cuartos As Integer = 0

                    ' preparamos la captura
                    .Item("04").Total = 0

                    If .Item("04").Capturado = True Then 'Aqui solo toma los ingresos 

                        'realizamos la multiplicacion por el monto de los cuartos extra

                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                        ' For example, Cap1 = 3 rooms at a rate of 50 plus Cap2 = 20 gives 170.
                        .Item("04").Total += .Item("04").Cap2

                    Else

                        'EN CASO CONTRARIO

                        mTABLA_CALCULO = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                        ' A Nothing result leaves the total at the 0 set above and Cap1 unchanged.
                        If mTABLA_CALCULO IsNot Nothing Then

                            ' An empty result still runs the two assignments below, so Cap1 and
                            ' Total both become 0.
                            If mTABLA_CALCULO.Rows.Count > 0 Then

                                ' Only the first row is read; any further rows are ignored.
                                Row = mTABLA_CALCULO.Rows(0)

                                ' A DBNull column becomes 0. IIf returns Object, and Option Strict
                                ' Off lets it convert implicitly to Double and Integer.
                                Costo = IIf(Not IsDBNull(Row.Item("COSTO_TOTAL")), Row.Item("COSTO_TOTAL"), 0)
                                Cuartos = IIf(Not IsDBNull(Row.Item("TOTAL_CUARTOS")), Row.Item("TOTAL_CUARTOS"), 0)
                            End If

                            .Item("04").Cap1 = Cuartos
                            .Item("04").Total = Costo
                        End If
                    End If

                    '// Actualizamos la captura

                    .Item("PGR1").Total += .Item("04").Total

                    ' Extra rooms are treated as fully taxable, so Gravado equals Total.
                    .Item("04").Exento = 0
                    .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

                End With
            End With
        End With

    Catch ex As Exception
        ' The caught error is only shown to the user; processing of the caller continues with
        ' whatever was updated before it.
        MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
    End Try

End Function

End Class
