' Calculates payroll concept amounts for one worker in one period. Every method reads and writes
' entries of a shared concept collection keyed by code strings such as "01", "DNOM" or "PGR1", so
' one method's output becomes another's input. A captured concept takes its values from Cap1, Cap2
' or Cap3. Otherwise it is derived from a day-counter concept filled elsewhere and multiplied by
' the worker's daily wage. Salary, commissions, extra rooms, pending days and piecework add their
' totals into PGR1 with +=, so running one of them twice counts it twice. Any exception is shown
' in a message box and the calculation continues, leaving the values written so far in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.PROCNASA.CLASES.GLOBALES
Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Computes the salary concept "01". Days come either from the captured Cap1 or from the
    ''' period's day counters. When the worker had a movement inside the period, the days are split
    ''' between the current and the previous daily wage. The result is then added into PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'PERCEPCIONES  ASIMILADOS INDUSTRIAL DOMESTICO AGRICOLA MARITIMO 
        Try
            With mTRABAJADOR
                Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim mDias As Integer
                Dim mSueldo, mSalvo As Double
                ' Captured Cap1 is a number of days. It overwrites DNOM's total, so later concepts
                ' that read DNOM see the captured days, for example Cap1 15 at SueldoDiario 300
                ' gives 4500 and DNOM 15.
                If oCONCEPTOS("01").Capturado Then
                    If oCONCEPTOS("01").Cap1 <> 0 Then
                        oCONCEPTOS("DNOM").Total = oCONCEPTOS("01").Cap1
                        oCONCEPTOS("01").Total = .SueldoDiario * oCONCEPTOS("01").Cap1
                    ElseIf oCONCEPTOS("01").Cap2 <> 0 Then
                        oCONCEPTOS("01").Total = oCONCEPTOS("01").Cap2
                    Else
                        oCONCEPTOS("01").Total = 0
                    End If
                Else
                    ' Without a capture, the exact string "NO" selects DNOM's total as the day
                    ' count; any other value, including a different case, selects DVIG's total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        oCONCEPTOS("01").Cap1 = oCONCEPTOS("DNOM").Total
                    Else
                        oCONCEPTOS("01").Cap1 = oCONCEPTOS("DVIG").Total
                    End If
                    ' The split below always uses DVIG's total for the previous-wage days, even
                    ' when Cap1 was taken from DNOM above.
                    If .MovimientoEnPeriodoActual(mTRABAJADOR, oPERIODO.FechaInicial, oPERIODO.FechaFinal) Then
                        mDias = 0
                        ' One day is held back only for a 16-day biweekly period that ends the
                        ' month, for a worker whose factor category is "C", and only when the
                        ' PagoConfianza flag is on. VB's And evaluates every operand, with no
                        ' short-circuit.
                        If oPERIODO.Categoria = "QUINCENAL" And oPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And oPERIODO.IsMesFin Then
                            mDias = 1
                        End If
                        mSueldo = .SueldoDiario * (.DiasMovimiento - mDias)
                        ' The held-back day moves to the previous-wage part; it is not dropped.
                        ' For example, with DVIG 16, DiasMovimiento 10, mDias 1, SueldoDiario 400
                        ' and SalarioAnterior 350, the result is 400*9 = 3600 plus 350*(16-9) =
                        ' 2450, giving 6050.
                        mSalvo = .SalarioAnterior * (oCONCEPTOS("DVIG").Total - (.DiasMovimiento - mDias))
                        oCONCEPTOS("01").Total = mSueldo + mSalvo
                    Else
                        oCONCEPTOS("01").Total = .SueldoDiario * oCONCEPTOS("01").Cap1
                    End If
                End If
                ' There is no exemption cap, so the whole total is taxable. PGR1 is incremented
                ' rather than assigned, so it holds the sum of every concept added so far.
                oCONCEPTOS("01").Exento = 0
                oCONCEPTOS("01").Gravado = oCONCEPTOS("01").Total - oCONCEPTOS("01").Exento
                oCONCEPTOS("PGR1").Total += oCONCEPTOS("01").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seventh-day concept "02". It feeds the DNOM and SEPD counters when captured in
    ''' Cap1 and reads SEPD when not captured. Its total is not added to PGR1 here.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '7 dia 'es independiente de Cuartos extras
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured Cap1 days add onto DNOM instead of replacing it. If p_01_Sueldo
                        ' already ran with a capture, DNOM ends as both captures summed. Running
                        ' order therefore changes DNOM.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario 'OJO que son horas!
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ' Cap2 and Cap3 are taken as amounts as entered, and neither touches DNOM or
                    ' SEPD.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2                'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then            'EN DIAS?
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Mirrors p_01_Sueldo's switch, but the "NO" case reads SEPD's Cap1, not its
                    ' Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0 'sin Tope
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified-absence deduction "02A". Days times daily wage are stored as a negative total,
    ''' for example 2 days at 250 gives -500.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                      , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                      , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Descuento ***
        Try
            With mCONCEPTOS("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASF is kept in step with the captured days so that other calculations
                        ' reading DIASF see the same count.
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Cap2 and Cap3 are stored without the -1 factor, so their sign is whatever
                    ' was entered.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2          'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? si es INCAP ?
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the day count comes from DIASF and is copied back into
                    ' Cap1, so the concept shows the days used.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0 'sin tope
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' General-illness incapacity "02B" follows the same captured/derived pattern as 02A, using the
    ''' DINCAP counter and a negative total.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Incap.Enfermedad General ***
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DINCAP, linking this concept and the counter in
                        ' both directions.
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2         'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? 
                    Else
                        .Total = 0
                    End If
                Else
                    ' A zero DINCAP yields a zero total; nothing guards against a missing key
                    ' beyond the surrounding Try.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0 'Sin tope
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity "02C" uses the DIASM counter and stores days times daily wage as a
    ''' negative amount.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Incap.Enfermedad Maternidad ***
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured Cap1 overwrites DIASM, so a later derived run of this method
                        ' reuses the same days.
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2         'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? 
                    Else
                        .Total = 0
                    End If
                Else
                    ' Derived path: for example, DIASM 7 at SueldoDiario 300 gives Cap1 7 and
                    ' Total -2100.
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
    ''' Work-risk incapacity "02D" uses the DIAST counter with the same negative days-times-wage
    ''' rule.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Incap.Riesgo de Trabajo ***
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Only a nonzero Cap1 writes the counter; captures through Cap2 or Cap3
                        ' leave DIAST unchanged.
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2         'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? 
                    Else
                        .Total = 0
                    End If
                Else
                    ' The counter value is written into Cap1 before the total is computed from
                    ' that same counter.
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
    ''' Solidarity leave "02E" uses the DIASO counter and is deducted as a negative amount.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Permiso Solidario ***
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days replace DIASO's total rather than adding to it.
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2         'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? 
                    Else
                        .Total = 0
                    End If
                Else
                    ' Derived path: the total is DIASO times daily wage, negated, for example 3
                    ' days at 200 gives -600.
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
    ''' Unpaid leave "02F" uses the DIASP counter and deducts days times daily wage.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Permiso sin Sueldo ***
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Writing DIASP here keeps the counter equal to the captured day count.
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2         'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? 
                    Else
                        .Total = 0
                    End If
                Else
                    ' Both Cap1 and Total are taken from DIASP, so with a zero counter the concept
                    ' becomes zero.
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
    ''' Lateness "02G" uses the DIASR counter. Cap1 is multiplied by the daily wage, so it is
    ''' treated as a count of days.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                   , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Retardos ***
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured Cap1 becomes DIASR's total.
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2         'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? 
                    Else
                        .Total = 0
                    End If
                Else
                    ' Derived path: DIASR times daily wage, negated, the same as the other
                    ' deductions.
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
    ''' Suspension "02H" uses the DIASS counter and stores a negative days-times-wage amount.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Suspendido ***
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASS.
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2         'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? 
                    Else
                        .Total = 0
                    End If
                Else
                    ' The counter is copied into Cap1, then negated into the total.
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
    ''' Paid leave "02I" uses the same pattern with the DIASC counter, but its amounts stay positive
    ''' because no -1 factor is applied.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Permiso con Sueldo ***
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASC, for example 2 days at 300 gives DIASC 2
                        ' and Total 600.
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Derived path: DIASC times daily wage, positive.
                    .Cap1 = mCONCEPTOS("DIASC").Total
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
    ''' Paternity leave "02P". Unlike the others, a captured Cap1 is an amount, not days, and Cap2
    ''' and Cap3 are ignored.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Permiso por Paternidad ***
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured Cap1 goes to Total unchanged, with no daily-wage factor,
                        ' and no counter is written.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, Cap1 becomes DPXP's day count and the total is those days
                    ' times daily wage, positive.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0 'sin tope
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation rest "02J" uses the DIASX counter with a negative days-times-wage total.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' *** Descanso por Vacaciones ***
        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DIASX.
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2         'y si NO se pone en horas ?
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3            'EN HORAS? 
                    Else
                        .Total = 0
                    End If
                Else
                    ' Derived path: DIASX is copied into Cap1 and negated into the total.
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
    ''' Commissions "03" do not check Capturado; any nonzero Cap1, Cap2 or Cap3 is taken, in that
    ''' order of priority, as the amount.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                    , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                    , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When all three are zero, Total keeps whatever value it already had, and that
                ' value is still added to PGR1.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                'EXENTO
                .Item("03").Exento = 0 'Sin Tope
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms "04": Cap1 is a count priced by the CuartosExtras parameter, and Cap2 is an
    ''' amount added on top, for example 3 rooms at 50 plus Cap2 20 gives 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ''CUARTOS EXTRAS
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    ' When Cap1 is zero, Total is not reset, so Cap2 is added onto the value Total
                    ' already holds.
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' A concept that is not captured keeps its existing total, which is still added
                ' into PGR1.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0 'Sin parametro
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days "05" pays days between a recent hire or rehire ("A"/"R") in the previous period
    ''' and the start of this one. Days come either from the DPEND capture or from dates.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                        , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DPEND is zeroed on every run, but "05" is not, so a run that meets no condition
                ' adds 05's prior total to PGR1.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' Applies only when nothing was paid in the previous period and the last
                    ' movement code is exactly "A" or "R".
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff with DayOfYear counts calendar days from the movement date
                            ' to the period start, for example a movement on the 10th with a start
                            ' on the 16th gives 6 days, which at 300 pays 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Piecework "06" has the same rules as commissions "03": no Capturado check, the first nonzero
    ''' Cap wins, and Total is left as it was when all Caps are zero.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                  , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                ' Added to PGR1 before the exempt and taxable split is set; the order does not
                ' matter because PGR1 uses only Total.
                .Item("PGR1").Total += .Item("06").Total
                'EXENTO
                .Item("06").Exento = 0 'Sin Tope
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

End Class
