' Computes payroll amounts for one worker in one period. Each method fills the Total, Exento and
' Gravado of one entry in the shared concepts collection, which is keyed by concept code. When an
' entry was captured, Cap1 is read as days (multiplied by SueldoDiario or by a rate) and takes
' precedence over Cap2, which is read as a direct amount. When it was not captured, the value
' comes from companion counter entries such as DNOM, DVIG, SEPD, DIASF or DPEND, or from a query,
' and the captured paths write those same counters back. Because p_01 assigns DNOM and p_02 adds
' to it, call order matters. Any exception is shown in a message box and swallowed, so an entry
' may be left partly updated and the function returns Nothing.
Imports Espirit.Constantes
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports System.Data.OleDb
Imports Procesos.ProcesosDB
Imports ESPIRIT.CALCULO.FORMULAS.CRYSTAL
Imports ESPIRIT.CALCULO.PRESTACIONES.INDEMNIZACION1997

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    Private OPERACION As String

#Region "PARTIDAS PERIODICAS"

    ''' <summary>
    ''' Computes the salary concept "01". Captured days give SueldoDiario times days, for example 7
    ''' days at 300 gives 2100, and those days are also written to DNOM. A captured amount is used
    ''' as is. When nothing was captured, the days come from DVIG.Total. Only the path where DVIG is
    ''' not captured, vigencias validate and modo is "N" takes the total from the worker's
    ''' vig_sueldo_diario instead of days times wage.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) 'Implements I_FORMULARIO.p_01_Sueldo
        Try
            With mTRABAJADOR

                Dim miTrabajador = mTRABAJADOR
                Dim mis_Conceptos = mCONCEPTOS
                Dim miPeriodo = mPERIODO

                If mis_Conceptos.Item("01").Capturado Then
                    If mis_Conceptos.Item("01").Cap1 <> 0 Then      'DIAS
                        ' DNOM is assigned here rather than added to, while p_02_SeptimoDia adds
                        ' its days with +=. This call must run first, or it would overwrite the
                        ' seventh-day days.
                        mis_Conceptos.Item("DNOM").Total = mis_Conceptos.Item("01").Cap1
                        mis_Conceptos.Item("01").Total = miTrabajador.SueldoDiario * mis_Conceptos.Item("01").Cap1
                    ElseIf mis_Conceptos.Item("01").Cap2 <> 0 Then 'IMPORTE
                        mis_Conceptos.Item("01").Total = mis_Conceptos.Item("01").Cap2
                    Else
                        mis_Conceptos.Item("01").Total = 0
                    End If
                Else 'NO SE CAPTURO EL CONCEPTO 01 POR LO QUE SE TOMA EL ULTIMO DE VIGENCIAS

                    ' Whether DVIG was captured or not, Cap1 receives DVIG.Total. The branches
                    ' differ only in how the total is then priced.
                    If mis_Conceptos.Item("DVIG").Capturado Then
                        mis_Conceptos.Item("01").Cap1 = mis_Conceptos.Item("DVIG").Total
                        mis_Conceptos.Item("01").Total = miTrabajador.SueldoDiario * mis_Conceptos.Item("01").Cap1
                    Else

                        mis_Conceptos.Item("01").Cap1 = mis_Conceptos.Item("DVIG").Total

                        ' The kardex is loaded before the vigencia check, which runs on the same
                        ' worker object.
                        miTrabajador.LoadKardexBasico()
                        ' And does not short-circuit, so GetValidaSueldosVigenciaMovimiento is
                        ' called even when modo is not "N".
                        If miTrabajador.GetValidaSueldosVigenciaMovimiento(miTrabajador.ClaveCompania.Trim, miPeriodo.TipoNomina.ToString.Trim) And modo = "N" Then
                            miTrabajador.MovimientoEnPeriodoActualVigenciasSueldoDiario(miTrabajador, miPeriodo.TipoNomina.ToString.Trim)
                            ' In this branch the total is read from vig_sueldo_diario after the
                            ' call, and Cap1 is not multiplied by it as in the other branches.
                            mis_Conceptos.Item("01").Total = miTrabajador.vig_sueldo_diario
                        Else
                            mis_Conceptos.Item("01").Total = miTrabajador.SueldoDiario * mis_Conceptos.Item("01").Cap1
                        End If
                    End If
                End If
                ' With Exento fixed at 0, the whole salary total is Gravado.
                mis_Conceptos.Item("01").Exento = 0
                mis_Conceptos.Item("01").Gravado = mis_Conceptos.Item("01").Total - mis_Conceptos.Item("01").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the seventh-day concept "02". Captured days price at SueldoDiario, add to DNOM and
    ''' set SEPD.Total, so 1 day at 300 gives 300 and DNOM grows by 1. When nothing was captured,
    ''' the days come from SEPD, and gPARAMS02.PagoVigencia chooses which SEPD field is used.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02_SeptimoDia
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' The comparison is exact and case-sensitive. Only the literal "NO" uses
                    ' SEPD.Cap1; any other value, including an empty one, uses SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

#End Region


#Region "PARTIDAS DOBLES"
    ''' <summary>
    ''' Unjustified absence "02A" is a deduction kept negative. Captured days record DIASF and price
    ''' at minus SueldoDiario, so 2 days at 300 gives -600. Otherwise the days are read back from
    ''' DIASF. Methods 02B to 02G follow the same pattern, each with its own day counter.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02A_FaltaInjust
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A captured Cap2 amount entered as positive is flipped here, so 500 becomes
                    ' -500. Negative or zero totals are left unchanged.
                    If .Total > 0 Then .Total *= -1
                Else 'no capturado
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' General illness incapacity "02B" uses DINCAP as its day counter. It follows the same
    ''' negative-deduction rules as 02A, with a positive Cap2 forced to negative.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02B_IncapEG
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total *= -1
                Else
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
    ''' Maternity incapacity "02C" uses DIASM as its day counter. It has the same sign handling as
    ''' 02A, so both captured and derived totals end up zero or negative.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02C_IncapMaternidad
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then  'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total *= -1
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
    ''' Work-risk incapacity "02D" uses DIAST as its day counter. A captured day count overwrites
    ''' DIAST, so whatever was in the counter before is replaced.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02D_IncapRT
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total *= -1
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
    ''' Concept "02E" uses DIASO as its day counter. It follows the same rules as 02A: days times
    ''' wage negated, or a Cap2 amount forced negative.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02E_PermisoSolidario
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total *= -1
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
    ''' Unpaid leave "02F" uses DIASP as its day counter. Without a capture, the deduction is
    ''' DIASP.Total times SueldoDiario, negated.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02F_PermisoSSueldo
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total *= -1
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
    ''' Late arrivals "02G" use DIASR. Cap1 is still priced as whole days of SueldoDiario, so 1 unit
    ''' at 300 deducts 300.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02G_Retardos
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total *= -1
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
    ''' Suspension "02H" differs from the other deductions. It accepts a third captured field, Cap3,
    ''' and has no sign-forcing step, so a positive Cap2 or Cap3 stays positive. Only the Cap1 and
    ''' counter paths are negated.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02H_Suspendido
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then 'IMPORTE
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
    ''' Paid leave "02I" is a positive perception. Days from Cap1 or from DIASC are priced at
    ''' SueldoDiario with no negation, so 3 days at 300 gives 900.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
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
    ''' Paternity leave "02P" uses DPXP as its day counter and, like 02I, produces a positive
    ''' amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02P_PermisoPaternidad
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then      'DIAS
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then 'IMPORTE
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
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

#End Region

#Region "ASIMILABLE"
    'Percepciones
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_03_Comisiones
        Try
            With mCONCEPTOS
                ' Only a captured entry replaces Total with Cap1. Otherwise the Total already on
                ' the entry is kept and marked fully taxable.
                If .Item("03").Capturado Then .Item("03").Total = .Item("03").Cap1
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_04_CuartosExtras

        ' The DataTable created here is replaced by the query result in the non-captured path.
        Dim dt_cuartosExtras As New DataTable
        Try

            Dim miListaConceptos = mCONCEPTOS
            Dim miTrabajador = mTRABAJADOR
            Dim miPeriodo = mPERIODO

            Dim dr_cuartosExtras As DataRow
            Dim costo_Total As Double = 0.0R
            Dim cantidadTotalCuartosExtras As Integer = 0

            'VALORES POR DEFAULT
            miListaConceptos.Item("04").Total = 0.0R

            ' Total was reset to 0 just above, so every branch that skips an assignment leaves the
            ' concept at zero.
            If miListaConceptos.Item("04").Capturado Then
                If miListaConceptos.Item("04").Cap1 <> 0 Then 'DIAS
                    ' Cap1 is a count of extra rooms priced at the rate gPARAMS02.CuartosExtras.
                    ' For example, 3 rooms at 150 gives 450.
                    miListaConceptos.Item("04").Total = miListaConceptos.Item("04").Cap1 * gPARAMS02.CuartosExtras
                ElseIf miListaConceptos.Item("04").Cap2 <> 0 Then 'IMPORTE
                    miListaConceptos.Item("04").Total = miListaConceptos.Item("04").Cap2
                Else
                    miListaConceptos.Item("04").Total = 0
                End If
            Else

                ' Without a capture, the rooms and cost are computed for the worker's company and
                ' key over the period's start and end dates. The room rate and form key from
                ' gPARAMS02 are also passed.
                dt_cuartosExtras = ESPIRIT.CALCULO.CLS_CALCULO.CalculoCuartosExtras(miTrabajador.ClaveCompania.Trim,
                                                                        miTrabajador.Clave.Trim,
                                                                        miPeriodo.FechaInicial,
                                                                        miPeriodo.FechaFinal, gPARAMS02.CuartosExtras,
                                                                        gPARAMS02.ClaveFormulario.ToUpper().Trim)

                ' If the query returns Nothing, Cap1 keeps its previous value and Total stays at
                ' the 0 reset.
                If Not dt_cuartosExtras Is Nothing Then

                    ' Only the first row is read. An empty table still writes 0 to both Cap1 and
                    ' Total through the defaults declared above.
                    If dt_cuartosExtras.Rows.Count > 0 Then
                        dr_cuartosExtras = dt_cuartosExtras.Rows(0)

                        ' A DBNull column falls back to 0. The Object result of IIf is converted
                        ' implicitly, so a fractional TOTAL_CUARTOS is rounded when stored in the
                        ' Integer count.
                        costo_Total = IIf(Not IsDBNull(dr_cuartosExtras("COSTO_TOTAL")), dr_cuartosExtras("COSTO_TOTAL"), 0)
                        cantidadTotalCuartosExtras = IIf(Not IsDBNull(dr_cuartosExtras("TOTAL_CUARTOS")), dr_cuartosExtras("TOTAL_CUARTOS"), 0)

                    End If
                    miListaConceptos.Item("04").Cap1 = cantidadTotalCuartosExtras
                    miListaConceptos.Item("04").Total = costo_Total
                End If

            End If

            miListaConceptos.Item("04").Exento = 0
            miListaConceptos.Item("04").Gravado = miListaConceptos.Item("04").Total - miListaConceptos.Item("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes pending days "05" and its counter DPEND, and resets both totals first. A captured
    ''' DPEND Cap1 wins and is priced at SueldoDiario. A captured 05 Cap1 is taken as the amount
    ''' itself. Otherwise days are only derived in operation "N", for workers with no perceptions in
    ''' the previous period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) 'Implements I_FORMULARIO.p_05_DiasPendientes
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' A captured DPEND with Cap1 equal to 0 leaves both totals at the zero reset and
                ' does not fall through to the other branches.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then            'DIAS
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If
                Else
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then           'DIAS
                            ' Unlike the DPEND branch, the captured 05 Cap1 becomes the total
                            ' directly, without multiplying by SueldoDiario.
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        If Operacion.Trim = "N" Then
                            ' This covers a last movement of "A" or "R" that falls inside the
                            ' previous period. Those values are compared untrimmed, while the hire
                            ' branch below trims UltimoMovimiento.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                                If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' The days count from the movement date to the current period
                                    ' start. For example, a movement on the 12th with a period
                                    ' starting the 16th gives 4 days, which at 300 is 1200.
                                    ' DayOfYear in DateDiff counts days like Day.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                    ' If the date falls after the period start, the negative
                                    ' difference is clamped to 0 days.
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then  'ALTAS
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    ' The same day count as above, measured from FechaIngreso when
                                    ' the worker has no recorded movement.
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If
                    End If
                End If
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_06_RembolsoInfonavit
        Try
            With mCONCEPTOS
                ' A non-captured entry keeps its existing Total.
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                ' The whole reimbursement is exempt, so Gravado is always 0 here.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


#End Region

End Class
