' Computes payroll concepts by reading and writing items of the shared concept collection, each
' keyed by a code such as "01" or "02A"; results reach callers through those items and not through
' return values. Most methods follow one pattern: a captured item takes its inputs from Cap1, Cap2
' or Cap3, and an uncaptured one takes a day count from a companion counter item and multiplies it
' by the worker's SueldoDiario. After the total is set, Exento is zeroed and Gravado is set to the
' full Total. Most of the 02-series methods store negated amounts, and p_01_Sueldo, p_01A, p_01B
' and p_03 add their Total to "PGR1". Some methods write counter items that others also write,
' such as DNOM, so the order of calls matters, and every exception is shown in a message box and
' swallowed.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.LOGICA.CLS_CONCEPTO

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Sets the "01" total from captured days, a captured amount, or the worked days held in
    ''' "DVIG", then adds it to "PGR1". The modo argument matters only when "01" and "DVIG" are both
    ''' uncaptured: with modo "N" and a passing salary-validity check, the total comes from the
    ''' worker's vig_sueldo_diario instead of days times SueldoDiario.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal modo As String) As Object 'Implements I_FORMULARIO.p_01_Sueldo
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xPERIODO As CLS_PERIODO = mPERIODO

            Dim dblMonto, monto As Double
            Dim i As Integer

            If xCONCEPTOS.Item("01").Capturado Then
                If xCONCEPTOS.Item("01").Cap1 <> 0 Then
                    ' DNOM is assigned here rather than added to, so p_02_SeptimoDia's += on DNOM
                    ' survives only if it runs after this method; run before it, its days would be
                    ' overwritten whenever Cap1 here is nonzero.
                    xCONCEPTOS.Item("DNOM").Total = xCONCEPTOS.Item("01").Cap1
                    ' Example: SueldoDiario 350 and Cap1 15 give a Total of 5250.
                    xCONCEPTOS.Item("01").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS.Item("01").Cap1
                ElseIf xCONCEPTOS.Item("01").Cap2 <> 0 Then
                    xCONCEPTOS.Item("01").Total = xCONCEPTOS.Item("01").Cap2
                Else
                    xCONCEPTOS.Item("01").Total = 0
                End If
            Else
                Dim VALIDACION_FECHAS_SD As Boolean
                ' Uncaptured salary always takes its day count from DVIG's Total; the two branches
                ' differ only in whether the salary-validity path may replace the multiplication.
                If xCONCEPTOS.Item("DVIG").Capturado Then
                    ' Example: a DVIG total of 6 with SueldoDiario 300 gives Cap1 6 and a Total of
                    ' 1800.
                    xCONCEPTOS.Item("01").Cap1 = xCONCEPTOS.Item("DVIG").Total
                    xCONCEPTOS.Item("01").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS.Item("01").Cap1
                Else
                    ' Cap1 is set before the validity check so the fallback below still multiplies
                    ' by the DVIG days.
                    xCONCEPTOS.Item("01").Cap1 = xCONCEPTOS.Item("DVIG").Total
                    xTRABAJADOR.LoadKardexBasico()

                    ' The kardex is loaded first, then the check runs with the trimmed company key
                    ' and the period's payroll type as text.
                    VALIDACION_FECHAS_SD = xTRABAJADOR.GetValidaSueldosVigenciaMovimiento(xTRABAJADOR.ClaveCompania.Trim, xPERIODO.TipoNomina.ToString.Trim)

                    If VALIDACION_FECHAS_SD = True And modo = "N" Then
                        ' The worker object is passed to its own method, and its vig_sueldo_diario
                        ' property is then used as the whole Total, without multiplying by Cap1.
                        xTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(xTRABAJADOR, xPERIODO.TipoNomina.ToString.Trim)
                        xCONCEPTOS.Item("01").Total = xTRABAJADOR.vig_sueldo_diario
                    Else
                        ' Reached when the validity check fails or modo is anything other than
                        ' "N".
                        xCONCEPTOS.Item("01").Total = xTRABAJADOR.SueldoDiario * xCONCEPTOS.Item("01").Cap1
                    End If
                End If
            End If
            xCONCEPTOS.Item("01").Exento = 0
            xCONCEPTOS.Item("01").Gravado = xCONCEPTOS.Item("01").Total - xCONCEPTOS.Item("01").Exento
            ' In this class PGR1 is only ever added to, so running this method twice in one
            ' calculation counts the salary twice.
            xCONCEPTOS.Item("PGR1").Total += CDbl(xCONCEPTOS.Item("01").Total)
        Catch ex As Exception
            ' After a failure, execution continues normally: fields set before the error keep
            ' their new values, and PGR1 may be missing this amount.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured item takes Cap1 as a flat amount; otherwise the worker's full SueldoMensual is
    ''' used, with no day count involved. In both cases the amount is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01A_Honorarios
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = xTRABAJADOR.SueldoMensual
                End If
                .Item("PGR1").Total += CDbl(.Item("01A").Total)
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 replaces Total; when the item is not captured, Total keeps whatever
    ''' value it already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01B_HonorariosAsimilables
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += CDbl(.Item("01B").Total)
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "02" as days times SueldoDiario, kept positive and not added to PGR1. Captured days
    ''' are also added to DNOM and written to SEPD. Uncaptured days come from SEPD, taken from
    ''' either its Cap1 or its Total according to gPARAMS02.PagoVigencia.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02_SeptimoDia
        Try
            With mCONCEPTOS.Item("02")
                Dim CapSeptimoDia As Double

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM accumulates on top of what p_01_Sueldo assigned, while SEPD's Total
                        ' is overwritten with the same days, so later readers of SEPD see the
                        ' captured count.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2 and then Cap3 are taken as amounts, in that priority, and change
                    ' neither DNOM nor SEPD.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' Only the exact text "NO" takes the days from SEPD's Cap1; any other setting
                    ' takes them from SEPD's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: SEPD giving 2 days with SueldoDiario 400 yields Cap1 2 and a Total
                    ' of 800.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction for "02A" with DIASF as its day counter. Captured Cap1 days are written to DIASF
    ''' and charged at minus SueldoDiario. Cap2 and then Cap3 are stored as typed, without the -1
    ''' applied to day-based amounts. Uncaptured, the DIASF days are copied into Cap1 and negated in
    ''' the same way.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02A_FaltaInjust
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS.Item("02A")
                Dim ProporcionSueldo As Double

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: 2 days at SueldoDiario 250 give a Total of -500, and DIASF
                        ' becomes 2.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is overwritten from the counter so that Cap1 and Total stay consistent
                    ' with DIASF.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then

                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1

                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1

                    End If

                End If
                ' Because Exento is zero, Gravado equals the negative Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern with DINCAP as the day counter: captured days are written to DINCAP,
    ''' and uncaptured days are read from it and charged at minus SueldoDiario.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02B_IncapEG
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is refreshed from DINCAP before the multiplication, so an earlier
                    ' captured value does not reach the total.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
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
    ''' Same deduction pattern with DIASM as the counter; for example, 4 uncaptured DIASM days at
    ''' SueldoDiario 300 give Cap1 4 and a Total of -1200.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02C_IncapMaternidad
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
    ''' Same deduction pattern with DIAST as the day counter; Cap2 and Cap3 amounts are stored as
    ''' typed and leave DIAST unchanged.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02D_IncapRT
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern with DIASO as the day counter, negating only the day-based totals.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02E_PermisoSolidario
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern with DIASP as the day counter; captured Cap1 days replace DIASP's
    ''' Total before being charged.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02F_PermisoSSueldo
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
    ''' Unlike the other deductions, a captured "02G" sums all three inputs instead of taking the
    ''' first nonzero one: Cap1 at SueldoDiario, Cap2 at SueldoDiario/8 and Cap3 at
    ''' SueldoDiario/480, all negated.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02G_Retardos
        Try
            With mCONCEPTOS.Item("02G") 'RETARDOS
                'RETARDOS
                If .Capturado Then
                    Dim xMonto1, xMonto2, xMonto3 As Double
                    ' DIASR is cleared first, so a capture with Cap1 zero leaves no day count from
                    ' an earlier value.
                    mCONCEPTOS.Item("DIASR").Total = 0
                    xMonto1 = 0
                    xMonto2 = 0
                    xMonto3 = 0
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        xMonto1 = .Cap1 * CDbl(mTRABAJADOR.SueldoDiario) * -1

                    End If
                    If .Cap2 <> 0 Then
                        xMonto2 = .Cap2 * (CDbl(mTRABAJADOR.SueldoDiario) / 8) * -1
                    End If
                    If .Cap3 <> 0 Then
                        xMonto3 = .Cap3 * ((CDbl(mTRABAJADOR.SueldoDiario) / 8) / 60) * -1
                    End If
                    ' Example: SueldoDiario 480 with Cap1 1, Cap2 2 and Cap3 30 gives -480, -120
                    ' and -30, for a Total of -630.
                    .Total = xMonto1 + xMonto2 + xMonto3
                Else
                    ' Uncaptured, only the whole days from DIASR are charged; the fractional rates
                    ' apply only to captured input.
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
    ''' Same deduction pattern with DIASS as the day counter: captured days overwrite DIASS, and
    ''' uncaptured days are read from it and negated.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02H_Suspendido
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
    ''' Same structure as the deduction methods, with DIASC as the counter, but every day-based
    ''' amount stays positive; for example, 3 days at SueldoDiario 200 give 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    ' Captured days go to DIASC and are paid like the calculated ones, since
                    ' c_DVIG takes DIASC out of the worked days, while Cap2 and Cap3 are
                    ' amounts kept as typed.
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
    ''' A captured "02P" takes Cap1 as a ready amount rather than a day count. Uncaptured, the DPXP
    ''' days are copied into Cap1 and paid positively at SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02P_PermisoPaternidad
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    .Total = .Cap1
                Else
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
    ''' Same as p_02P with DMAT as the day source; a captured Cap1 is an amount, and uncaptured DMAT
    ''' days are multiplied by SueldoDiario without negation.
    ''' </summary>
    Public Function p_02Q_PermisoMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02Q_PermisoMatrimonio
        Try
            With mCONCEPTOS.Item("02Q")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DMAT").Total
                    .Total = mCONCEPTOS.Item("DMAT").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02Q_PermisoMatrimonio : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_02P with DDEF as the day source; for example, 2 uncaptured DDEF days at
    ''' SueldoDiario 350 give 700.
    ''' </summary>
    Public Function p_02S_PermisoDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02S_PermisoDefunsion
        Try
            With mCONCEPTOS.Item("02S")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DDEF").Total
                    .Total = mCONCEPTOS.Item("DDEF").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02S_PermisoDefunsion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 units are charged at SueldoDiario/8 and negated; Cap2 and Cap3 are ignored,
    ''' and when the item is not captured, Total keeps its prior value.
    ''' </summary>
    Public Function p_02T_Permiso_Por_Horas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02T_Permiso_Por_Horas
        Try
            With mCONCEPTOS
                Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("02T").Capturado Then
                    ' Example: SueldoDiario 400 with Cap1 3 gives 50 times 3 negated, a Total of
                    ' -150.
                    .Item("02T").Total = xTRABAJADOR.SueldoDiario / 8 * .Item("02T").Cap1 * -1
                End If
                .Item("02T").Exento = 0
                .Item("02T").Gravado = .Item("02T").Total - .Item("02T").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02T_Permiso_Por_Horas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern with DIASX as the day counter: captured Cap1 days overwrite DIASX,
    ''' and uncaptured days are read from it and negated.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02J_DescansoXVac
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
    ''' Capturado is not checked here: the first nonzero of Cap1, Cap2 and Cap3 becomes Total as an
    ''' amount. If all three are zero, Total keeps its prior value, which is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_03_Comisiones
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += CDbl(.Item("03").Total)
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured "04" always ends at zero. A captured item
    ''' charges Cap1 units at SueldoDiario/8 and adds Cap2 as an amount. The result is not added to
    ''' PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_04_CuartosExtras
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    .Item("04").Total = xTRABAJADOR.SueldoDiario / 8 * .Item("04").Cap1
                    ' Example: SueldoDiario 320 with Cap1 4 and Cap2 100 gives 160 plus 100, a
                    ' Total of 260.
                    .Item("04").Total += CDbl(.Item("04").Cap2)
                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
