' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' the shared concept collection, keyed by concept codes such as "01", "02A" or "04". Each public
' function handles one concept. A manual capture takes precedence, where Cap1 usually means days
' times the worker's daily salary and Cap2 or Cap3 mean fixed amounts. Without a capture, the
' value comes from counter concepts such as DVIG, SEPD or DIASF, which must already hold the
' period's figures. Earnings 01, 01A, 01B, 03 and 04 add into PGR1, so each should run once per
' worker, and errors are only shown in a message box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.Procesos
Imports LORVAVEX.Calculo.Conceptos.Sicose
Imports LORVAVEX.Calculo.Conceptos
Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO
    Private OPERACION As String

    '!SUELDO
    Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        ' Works out the base salary for concept 01 and adds it into PGR1. With a manual capture, a
        ' nonzero Cap1 is a day count: for example, 7 days at a daily salary of 300 gives 2100,
        ' and DNOM is set to 7. Without a capture, the day count is copied from DVIG.Total into
        ' Cap1. Like every function here, it assigns no return value, so Option Strict Off makes
        ' it return Nothing, and callers read the results from the collection.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO


                        'verificamos si el concepto esta capturado como manual
                        If (mCONCEPTOS.Item("01").Capturado = True) Then

                            'entonces preguntamos si cap1 o cap2 son diferentes de cero
                            If (mCONCEPTOS.Item("01").Cap1 <> 0) Then
                                ' DNOM is assigned here, not added to, so anything already in it
                                ' is replaced; p_02_SeptimoDia later adds its own days with +=.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                'obtenemos el total del sueldo
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1

                            ElseIf (mCONCEPTOS.Item("01").Cap2 <> 0) Then
                                ' Cap2 is taken as a ready amount, and DNOM is left untouched on
                                ' this path.
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                ' When the concept is captured but every capture field is zero,
                                ' the salary is forced to zero rather than derived from the period
                                ' days.
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else
                            'verificamos si el concepto ha sido capturado como grupo
                            'si es asi preguntamos si la vigencia fue capturada
                            If mCONCEPTOS.Item("DVIG").Capturado = True Then

                                'entonces en cap1 grabamos el total de la vigencia
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total

                                'obtenemos el total del sueldo
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            Else
                                'de lo contrario copiamos en cap1 el vigencia.total
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total

                                'cargamos las clases de kardex
                                mTRABAJADOR.LoadKardexBasico()


                                'verificamos el sueldo con vigencias de sueldos por movimiento.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                    'si el valor es verdadero entonces validamos si el trabajadores tiene movimiento en el periodo
                                    'que se esta calculando de los conceptos configurados en la vigencias de sueldos.
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    ' This path uses vig_sueldo_diario as the full total without
                                    ' multiplying by Cap1, so that value must already be the
                                    ' amount for the period. It only runs when modo is "N" and the
                                    ' company and payroll type have movement-based salary terms.
                                    ' The condition uses And, not AndAlso, so
                                    ' GetValidaSueldosVigenciaMovimiento runs even when modo is
                                    ' not "N".
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    'normal.
                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                                End If


                            End If
                        End If
                        ' Exempt is fixed at zero, so the whole salary is taxable and Gravado
                        ' always equals Total.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                        ' This is an accumulation into PGR1, not an assignment. Running this
                        ' function twice for the same worker adds the salary twice, and nothing
                        ' here resets PGR1.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets fee income for concept 01A, either from the captured Cap1 amount or, without a capture,
    ''' from the worker's full monthly salary, with no proration by days.
    ''' </summary>
    Public Function p_01A_Honorarios(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Here Cap1 is taken as a money amount, not a day count, and Cap2 and Cap3 are
                    ' ignored.
                    If mCONCEPTOS.Item("01A").Capturado = True Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' PGR1 is increased before Exento and Gravado are set; only Total matters to
                    ' the accumulation.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles concept 01B, which has no derived value: without a capture, Total keeps whatever the
    ''' collection already held, and that value is still added into PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' If 01B was not captured and Total holds an earlier run's amount, that amount is
                ' counted again here.
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seventh-day pay for concept 02 in days times daily salary. It does not add into
    ''' PGR1, unlike the 01 family.
    ''' </summary>
    Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    ' Cap1 is a day count. It is added into DNOM, so DNOM ends up as salary days
                    ' plus seventh days when 01 ran first with a captured Cap1. It is also written
                    ' into SEPD.Total.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2 and Cap3 are fixed amounts tried in that order, and the first nonzero
                    ' one wins.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    'VERIFICAMOS SI LA CIA QUIERE PAGAR LA VIGENCIA O GRUPO 

                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' For example, SEPD giving 1 day at a daily salary of 300 yields Cap1 = 1 and
                    ' Total = 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02A from days held in DIASF. The total is stored as a
    ''' negative amount, for example 2 days at 300 gives -600, and it is not added into PGR1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    ' A captured day count is written back into DIASF, so later readers of DIASF
                    ' see the captured days.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' The Cap2 and Cap3 amounts are used exactly as captured, with no sign change,
                    ' so they must be entered negative if a deduction is meant.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, Cap1 mirrors DIASF.Total so the day count is kept on the
                    ' concept itself.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02B in the same pattern as 02A, using DINCAP as the day
    ''' counter. A captured Cap1 overwrites DINCAP, and a derived total is DINCAP days times daily
    ''' salary, negated.
    ''' </summary>
    Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        ' The negative sign makes the days reduce pay; 3 days at 250 gives -750.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DINCAP must already hold this period's days before this call; a zero counter
                    ' gives a zero total.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02C from the DIASM day counter, with the same capture
    ''' rules as 02A: Cap1 days negated, Cap2 or Cap3 taken as they are, and otherwise DIASM days
    ''' times daily salary, negated.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured days replace DIASM.Total instead of adding to it.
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
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02D from the DIAST day counter, in the same pattern. A
    ''' captured Cap1 is written back into DIAST, and the derived total is negative.
    ''' </summary>
    Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DIAST is overwritten with the captured days, so any value derived
                        ' earlier for it is lost.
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
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02E from the DIASO day counter. Captured days go back
    ''' into DIASO, and a derived total is DIASO days times daily salary, negated.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Only the Cap1 path updates the counter; a Cap2 or Cap3 capture leaves
                        ' DIASO as it was.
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
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02F from the DIASP day counter, using the same capture
    ''' order (Cap1 days, then Cap2, then Cap3) and a negative derived total.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Writing the captured days into DIASP keeps the counter consistent with
                        ' the amount charged.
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
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02G from the DIASR counter. DIASR is treated as whole
    ''' days at the daily salary, so 1 gives minus one day's pay.
    ''' </summary>
    Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured Cap1 replaces DIASR.Total and is charged at the full daily
                        ' salary, negated.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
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
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02H from the DIASS day counter, in the same negative
    ''' days-times-salary pattern as the other absence concepts.
    ''' </summary>
    Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Captured days are pushed back into DIASS so that the counter and the
                        ' concept agree.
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
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02I from the DIASC day counter. Unlike the concepts before it, the total is
    ''' positive, so these days are paid, for example 2 days at 300 gives 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASC, and the amount is kept positive.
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
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02P. A captured Cap1 is taken as a ready amount, not as days, and Cap2 and
    ''' Cap3 are never read. Without a capture, DPXP days times daily salary give a positive total.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' DPXP.Total is copied into Cap1 so the day count shows on the concept, even
                    ' though a captured Cap1 means money on the other branch.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the deduction for concept 02J from the DIASX day counter: captured days are written
    ''' back, and a derived total is days times daily salary, negated.
    ''' </summary>
    Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Cap1 overwrites DIASX.Total, so later reads of DIASX see the captured
                        ' days.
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
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets commissions for concept 03 from the first nonzero of Cap1, Cap2 and Cap3, without
    ''' checking Capturado. When all three are zero, Total is not reset and keeps its earlier value,
    ''' which is then added into PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' The commission total is accumulated into PGR1 together with the other earnings
                ' computed in this class.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function

    '!REVISADO
    Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The table holds the result of the calculation query. It is replaced by the returned
        ' table, which may be Nothing.
        Dim oTable As DataTable = New DataTable

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        Dim row As DataRow
                        Dim costo_total As Double = 0
                        Dim incidencias As Integer = 0

                        ' Total is cleared first, so a query that returns Nothing leaves the
                        ' concept at zero instead of a stale amount.
                        mCONCEPTOS.Item("04").Total = 0
                        If mCONCEPTOS.Item("04").Capturado = True Then
                            ' Captured Cap1 is a count multiplied by the CuartosExtras rate, and
                            ' Cap2 is added on top. For example, 3 at a rate of 50 plus a Cap2 of
                            ' 20 gives 170.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else
                            ' The query receives the company, the worker key, the period dates,
                            ' the rate and the form key, upper-cased and trimmed, and returns the
                            ' cost and count already computed.
                            oTable = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim())
                            If oTable IsNot Nothing Then
                                If oTable.Rows.Count > 0 Then
                                    ' Only the first row is read; any further rows are ignored.
                                    row = oTable.Rows(0)
                                    ' DBNull columns become 0. IIf evaluates both branches, but
                                    ' reading the column does not fail on DBNull, so only the
                                    ' chosen value is converted.
                                    costo_total = CDbl(IIf(Not IsDBNull(row.Item("COSTO_TOTAL")), row.Item("COSTO_TOTAL"), 0))
                                    incidencias = CInt(IIf(Not IsDBNull(row.Item("TOTAL_CUARTOS")), row.Item("TOTAL_CUARTOS"), 0))
                                End If
                                ' If the table came back empty, Cap1 and Total are set to zero
                                ' here. If it was Nothing, Cap1 keeps its previous value.
                                mCONCEPTOS.Item("04").Cap1 = incidencias
                                mCONCEPTOS.Item("04").Total = costo_total
                            End If
                        End If
                        ' The cost for concept 04 is added into PGR1 after its Total is final, so
                        ' a Nothing result adds zero.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

End Class
