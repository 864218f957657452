' Computes the salary and commission concepts of one worker's payroll for one period. Each
' function fills the Total, Exento and Gravado of one item in the shared concept collection, keyed
' by code. In most functions, an item marked as captured takes its first filled capture field
' instead of the formula; otherwise a day count is read from a counter item such as DNOM, DVIG or
' DIASF and multiplied by the worker's daily salary. Several functions also write those counters
' and add their totals into the PGR1 accumulator, so call order matters: p_02_SeptimoDia can read
' the 01 total that p_01_Sueldo produces. Each function catches its own errors and shows them in a
' message box, leaving the collection as it stood at the failing step.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.cFORMULA
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.CLS_SQL_DB.cSQL_DB
Imports LORVAVEX.PROCNASA.CLS_VISUAL_WINDOWS.cALERT_BOX

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

#Region " VARIABLES PUBLICAS "
    Private OPERACION As String
#End Region

#Region " SUELDO Y COMISIONES "

#Region " SUELDO "

    ''' <summary>
    ''' Computes concept 01 (salary) and adds it to PGR1. When captured, Cap1 is a day count: Cap1 =
    ''' 7 with SueldoDiario = 300 gives Total 2100 and sets DNOM.Total to 7. Cap2 is taken as a
    ''' ready amount. When not captured, the days come from DNOM or DVIG, unless the vigencia check
    ''' below makes vig_sueldo_diario the whole total.
    ''' </summary>
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                ' With Option Strict Off, comparing a field to Nothing treats a numeric zero as
                ' empty, so a captured Cap1 of 0 falls through to Cap2 and then to a total of 0.
                If .Item("01").Capturado Then
                    'Si lleva captura
                    If .Item("01").Cap1 <> Nothing Then
                        'Primer campo de captura
                        .Item("DNOM").Total = .Item("01").Cap1
                        ' DNOM.Total, written just above, is replaced rather than added to.
                        ' p_02_SeptimoDia later adds its own captured days on top of this count.
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        ' Cap2 is an amount and is used without the daily salary.
                        If .Item("01").Cap2 <> Nothing Then
                            'Segundo campo de captura
                            .Item("01").Total = .Item("01").Cap2

                        Else

                            'No lleva nada
                            .Item("01").Total = 0

                        End If
                    End If

                Else
                    'No lleva captura
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' PagoVigencia "NO" takes the day count from DNOM, and any other value
                        ' uses DVIG. The chosen count is stored in Cap1 so the multiplication
                        ' further down uses the same days the item shows.
                        .Item("01").Cap1 = .Item("DNOM").Total
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                    End If

                    ' The basic kardex is loaded before the validation and the period-movement
                    ' call that follow, and this happens on every uncaptured call.
                    mTRABAJADOR.LoadKardexBasico()
                    ' When the check is true, MovimientoEnPeriodoActualVigenciasSueldoDiario is
                    ' given the worker itself and the trimmed payroll type. The worker's
                    ' vig_sueldo_diario then becomes the whole total, so the Cap1 days are not
                    ' applied on this path.
                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then
                        mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                        .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                    Else
                        ' Example: Cap1 = 15 days taken from DNOM with SueldoDiario = 250 gives
                        ' Total 3750.
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If
                End If


                ' Exento is forced to 0 on every path, so Gravado always equals Total for salary.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                ' PGR1 is only added to and never reset here, so calling this function twice in
                ' one calculation counts the salary twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("01").Total
            End With

        Catch ex As Exception
            ' After any exception the message is shown and the function returns normally.
            ' Assignments made before the failure, such as DNOM.Total or the 01 Total, stay in
            ' place.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02 (seventh day) only for periods whose Categoria starts with "S". For any
    ''' other category the item ends with Total 0, and its Exento and Gravado are not touched.
    ''' Unlike p_01_Sueldo, it does not add to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc _
                                    , mPERIODO As CLS_PERIODO _
                                    , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , mSALDOS As CLS_SALDOS_COLLECTION _
                                    , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            ' The With block targets item 02 itself, while the counters DNOM, SEPD, DVIG and item
            ' 01 are reached through mCONCEPTOS explicitly.
            With mCONCEPTOS.Item("02")
                ' Resetting Total first means a non-"S" period ends with 02 at zero even if an
                ' earlier pass had set it.
                .Total = 0
                ' Mid(..., 1, 1) takes only the first character of Categoria.
                If Mid(mPERIODO.Categoria, 1, 1) = "S" Then

                    If .Capturado Then
                        'Si lleva captura
                        If .Cap1 <> Nothing Then
                            'Primer campo de captura
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            ' Captured days are added to DNOM.Total, which p_01_Sueldo may already
                            ' have set from its own Cap1. The same days are also copied into
                            ' SEPD.Total. Example: Cap1 = 1 with SueldoDiario 300 gives Total 300
                            ' and raises DNOM by 1.
                            mCONCEPTOS.Item("DNOM").Total += .Cap1
                            mCONCEPTOS.Item("SEPD").Total = .Cap1
                        Else
                            'Segundo campo de captura
                            If .Cap2 <> Nothing Then
                                ' Cap2 and Cap3 are amounts taken as typed, with no daily-salary
                                ' pricing.
                                .Total = .Cap2
                            Else
                                'Tercer campo de captura
                                If .Cap3 <> Nothing Then
                                    .Total = .Cap3
                                Else
                                    'No lleva nada
                                    .Total = 0
                                End If
                            End If
                        End If

                    Else
                        'No lleva captura
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' With PagoVigencia "NO", Cap1 records SEPD's own Cap1; otherwise it
                            ' records SEPD's Total. Neither total formula below reads Cap1, so
                            ' this value only shows the days on the item.
                            .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS.Item("SEPD").Total
                        End If
                        ' As in p_01_Sueldo, the kardex is loaded before the validation decides
                        ' which formula prices the day.
                        mTRABAJADOR.LoadKardexBasico()
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then
                            ' This reads the 01 total, so p_01_Sueldo must already have run in
                            ' this calculation. 0.1666 is close to one sixth: a 01 Total of 2100
                            ' gives 349.86.
                            .Total = mCONCEPTOS.Item("01").Total * 0.1666
                        Else
                            ' Example: SueldoDiario 300 / 6 = 50, times a DVIG.Total of 6 days,
                            ' gives 300.
                            .Total = (mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS.Item("DVIG").Total
                        End If

                    End If

                    ' These lines sit inside the Categoria check, so they run for every "S"
                    ' period, whether captured or not.
                    mCONCEPTOS.Item("02").Exento = 0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

#Region " CONCEPTOS SOBRE SUELDO "

    ''' <summary>
    ''' Computes concept 02A as a deduction priced at the daily salary. Days come from Cap1 when
    ''' captured, and are then written back to DIASF; otherwise they come from DIASF. Example: 2
    ''' days with SueldoDiario 300 gives Total -600 and Gravado -600. The same flow repeats in 02B
    ''' through 02H and 02L, each with its own counter.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' The -1 makes the day-priced total negative. Cap2 and Cap3 below are used
                        ' as typed, so they carry whatever sign was entered.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Cap1 is filled from DIASF so the item shows the days it was priced on. A
                    ' DIASF.Total of 0 yields a total of 0.
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ' Exento is fixed at 0, so Gravado carries the same negative amount as Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_02A_FaltaInjust for concept 02B, with DINCAP as the day counter. Captured
    ''' days overwrite DINCAP.Total. Example: 3 days at 200 gives -600.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' When not captured, the DINCAP days are multiplied by the daily salary and
                    ' negated, and the count is mirrored into Cap1 on the line above.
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
    ''' Same negative day-priced flow for concept 02C, using DIASM as the counter. Captured Cap1
    ''' days overwrite DIASM.Total before pricing.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' Example: DIASM.Total 4 with SueldoDiario 250 gives Total -1000.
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
    ''' Same negative day-priced flow for concept 02D, with DIAST as the counter that captured days
    ''' overwrite.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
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
    ''' Same negative day-priced flow for concept 02E, using the DIASO counter. Cap2 and Cap3 bypass
    ''' both the pricing and the sign change.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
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
    ''' Same negative day-priced flow for concept 02F, with DIASP as the counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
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
    ''' Same negative flow for concept 02G, using DIASR. Each unit in DIASR is priced at a full
    ''' SueldoDiario, so 1 unit at 300 gives -300.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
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
    ''' Same negative day-priced flow for concept 02H, with DIASS as the counter that captured Cap1
    ''' overwrites.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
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
    ''' Unlike the concepts above, 02I has no -1, so days from Cap1 or DIASC are paid as a positive
    ''' amount. Example: 2 days at 300 gives +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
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
    ''' Computes the positive concept 02J from Cap1 or DIASX days. It writes the same 02J item as
    ''' p_02J_DESCANSO_X_VAC but does not add to PGR1. Whichever of the two runs last decides the
    ''' 02J values.
    ''' </summary>
    Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc _
                                , mPERIODO As CLS_PERIODO _
                                , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , mSALDOS As CLS_SALDOS_COLLECTION _
                                , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02J")
                ' When captured, Cap1 here counts days and is written to DIASX before pricing.
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Also writes concept 02J, but a captured Cap1 is taken directly as the amount rather than as
    ''' days. Cap1 = 600 gives Total 600 here, against 600 × SueldoDiario in p_02J_DescansoXVac.
    ''' Only Cap1 is consulted, never Cap2 or Cap3.
    ''' </summary>
    Function p_02J_DESCANSO_X_VAC(mTRABAJADOR As CLS_TRABAJADORc _
                                  , mPERIODO As CLS_PERIODO _
                                  , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , mANUALES As CLS_COLLECTION_CONCEPTOS _
                                  , mSALDOS As CLS_SALDOS_COLLECTION _
                                  , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                ' When not captured, the DIASX days are priced at SueldoDiario and recorded in
                ' Cap1, matching the other variant.
                If .Item("02J").Capturado Then
                    .Item("02J").Total = .Item("02J").Cap1
                Else
                    .Item("02J").Cap1 = .Item("DIASX").Total
                    .Item("02J").Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If

                ' Only Total feeds PGR1, and Exento and Gravado do not affect it, so adding before
                ' setting them changes nothing.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("02J").Total
                .Item("02J").Exento = 0
                .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 02K has no formula. When captured, Total becomes Cap1; otherwise Total keeps
    ''' whatever value the item already holds, and that value is still added to PGR1.
    ''' </summary>
    Function P_02K_PERMISOS_AL_50(mTRABAJADOR As CLS_TRABAJADORc _
                                  , mPERIODO As CLS_PERIODO _
                                  , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , mANUALES As CLS_COLLECTION_CONCEPTOS _
                                  , mSALDOS As CLS_SALDOS_COLLECTION _
                                  , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("02K").Capturado Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If

                ' Without capture, this adds the item's existing Total, which may be 0 or a value
                ' set before this call.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento

            End With

        Catch ex As Exception

            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same negative day-priced flow for concept 02L, using DIASJ as the counter that captured days
    ''' overwrite.
    ''' </summary>
    Public Function p_02L_FaltaJust(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02L")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        mCONCEPTOS.Item("DIASJ").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'Tercer campo de captura
                            If .Cap3 <> Nothing Then
                                .Total = .Cap3
                            Else
                                'No lleva nada
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    'No lleva captura
                    .Cap1 = mCONCEPTOS.Item("DIASJ").Total
                    ' Example: DIASJ.Total 1 with SueldoDiario 300 gives Total -300.
                    .Total = mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For concept 02M, only captured values change Total. Cap1 counts days priced negatively (1
    ''' day at 300 gives -300), and Cap2 is an amount. No day counter is read or written.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02M")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        'Segundo campo de captura
                        If .Cap2 <> Nothing Then
                            .Total = .Cap2
                        Else
                            'No lleva nada
                            .Total = 0
                        End If
                    End If

                End If

                ' These lines run on both paths, so an uncaptured 02M still gets Exento 0 and a
                ' Gravado equal to its prior Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the positive concept 02P. When captured, Cap1 is the amount itself rather than
    ''' days, and Cap2 and Cap3 are ignored. Otherwise the days come from DPXP: 5 days at 300 gives
    ''' 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc _
                               , mPERIODO As CLS_PERIODO _
                               , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               , mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , mSALDOS As CLS_SALDOS_COLLECTION _
                               , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    'Si lleva captura
                    If .Cap1 <> Nothing Then
                        'Primer campo de captura
                        .Total = .Cap1

                    Else
                        'No lleva nada
                        .Total = 0
                    End If

                Else
                    'No lleva captura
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

#End Region

#Region " COMISIONES "

    ''' <summary>
    ''' Unlike the other concepts, commissions ignore the Capturado flag, so the first non-empty of
    ''' Cap1, Cap2 and Cap3 sets Total. If all three are empty, Total keeps its previous value,
    ''' which is then added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc _
                                    , mPERIODO As CLS_PERIODO _
                                    , mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , mANUALES As CLS_COLLECTION_CONCEPTOS _
                                    , mSALDOS As CLS_SALDOS_COLLECTION _
                                    , mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> Nothing Then
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> Nothing Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        If .Item("03").Cap3 <> Nothing Then
                            .Item("03").Total = .Item("03").Cap3
                        End If
                    End If
                End If

                ' Example: PGR1 at 3750 from salary plus a commission Cap1 of 500 gives PGR1 4250,
                ' provided p_01_Sueldo ran first.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            ' If an error occurs after the PGR1 line, the accumulator already includes the
            ' commission while Exento and Gravado may keep earlier values.
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function


#End Region

#End Region

End Class
