' Calculates payroll concept amounts for one worker and period by reading and writing entries of
' the shared mCONCEPTOS collection, which are looked up by code strings. Each function handles one
' concept. When the concept is Capturado, Cap1 is taken as a quantity (usually days times
' SueldoDiario) and Cap2 as a direct amount. Otherwise the quantity comes from a companion entry
' such as DVIG, SEPD or DIASF. Because the functions write companion totals (DNOM, SEPD, DIASF and
' others) and some add into them, the order in which a caller runs them affects the results. Each
' function ends by setting Exento and Gravado on its concept, and any exception is shown in a
' message box instead of being passed up.
Imports LORVAVEX.ESPIRIT.CALCULO.ENTIDADES
Imports LORVAVEX.ESPIRIT.CALCULO.ACCESSDATA
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CONVERSION

Imports System.Windows.Forms

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Sets up nothing; every formula gets all of its inputs as parameters and from the global
    ''' gPARAMS02.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "Salario y Fondo de Ahorro"

    ''' <summary>
    ''' Sets concept 01 Total. When captured, Cap1 takes precedence over Cap2. Otherwise the days
    ''' come from DVIG, and the amount is either the vigencia-based salary or SueldoDiario times
    ''' those days. Example: SueldoDiario 300 and Cap1 7 give Total 2100 and DNOM Total 7.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object

        Try

            Dim c As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                Dim dbSueldoDiario As Double
                Dim dbCantPagarDoble As Double
                Dim intOperador As Integer

                With c
                    ' With both Cap1 and Cap2 zero, a captured 01 ends with Total 0 rather than
                    ' falling back to the automatic calculation.
                    If mCONCEPTOS.Item("01").Capturado Then
                        If mCONCEPTOS.Item("01").Cap1 <> 0.0 Then
                            ' DNOM Total is overwritten here, while p_02_SeptimoDia adds to it
                            ' with +=. This function has to run before p_02 so that DNOM ends up
                            ' holding both day counts.
                            mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                            mCONCEPTOS.Item("01").Total = c.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                        ElseIf mCONCEPTOS.Item("01").Cap2 <> 0.0 Then
                            ' Cap2 is used as a ready-made amount, so DNOM is left untouched on
                            ' this path.
                            mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2

                        Else
                            mCONCEPTOS.Item("01").Total = 0.0
                        End If
                    Else

                        ' For either value of PagoVigencia, Cap1 receives DVIG Total, so DVIG must
                        ' already be computed before this runs.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            'Se debe pagar en proporcion dependiendo de la vigencia
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                        Else
                            ' se paga lo completo el sueldo del periodo
                            ' esta instruccion sustituye la información existente mandándole el total de pago del sueldo clave 01
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total

                        End If

                        ' Loads the worker's kardex data on c before the vigencia checks and the
                        ' sueldo recalculation below, which run on the same worker object.
                        c.LoadKardexBasico()
                        ' validar no hay vigencias en periodo actual ()
                        If (c.GetValidaSueldosVigenciaMovimiento(c.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N") Then

                            ' busca última vigencia sueldo y calcula nuevo sueldo 
                            c.MovimientoEnPeriodoActualVigenciasSueldoDiario(c, mPERIODO.TipoNomina.ToString().Trim())
                            ' The Total is copied straight from vig_sueldo_diario, which the
                            ' preceding call sets on c. Cap1 keeps the DVIG days but is not
                            ' multiplied in this path. The path is only taken when modo is "N".
                            mCONCEPTOS.Item("01").Total = c.vig_sueldo_diario

                        Else
                            ' Example: DVIG Total 15 and SueldoDiario 250 give a concept 01 Total
                            ' of 3750.
                            mCONCEPTOS.Item("01").Total = (c.SueldoDiario * mCONCEPTOS.Item("01").Cap1)
                        End If

                    End If

                    ' A zero Exento makes Gravado equal to Total, so the full salary is taxable.
                    mCONCEPTOS.Item("01").Exento = 0.0
                    mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                End With
            End With
        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller continues with whatever
            ' values were already written to the concepts.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "01B-Honorarios asimilables"
    ''' <summary>
    ''' Sets 01B Total from Cap1 only when captured; otherwise it keeps the Total it already had.
    ''' Either way, the amount is added into PGR1 Total.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' The += runs on every call, so PGR1 Total grows by 01B Total each time. Example:
                ' Cap1 5000 raises PGR1 by 5000 per call, and calling this twice for the same
                ' worker adds 10000.
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0.0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Séptimo día"
    ''' <summary>
    ''' Computes concept 02 as days times SueldoDiario. Captured days come from Cap1. Uncaptured
    ''' days come from the SEPD entry, and PagoVigencia decides whether they are read from its Cap1
    ''' or its Total.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        ' Adds the captured days onto DNOM, which p_01_Sueldo set; running this
                        ' before p_01 would lose the addition.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' Records the captured days in SEPD Total, so later readers of SEPD see
                        ' the same count.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                Else

                    ' When the value is "NO", the days come from SEPD Cap1; any other value takes
                    ' SEPD Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        'Si el sistema solo calcula el pago proporcional de los dias laborados en vigencia se  aplica el calculo automatico
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1

                    Else
                        ' si el  sistema calcula la vigencia completa (con la excepcion de las bajas que tienen salida el periodo actual)
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' Example: 1 day at SueldoDiario 300 gives 300.
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                mCONCEPTOS.Item("02").Exento = 0.0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Falta injustificada"

    ''' <summary>
    ''' Deduction formula with DIASF as the companion day count. Captured Cap1 days are written to
    ''' DIASF and priced negative. Cap2 is a direct amount that is forced negative. Uncaptured days
    ''' are read back from DIASF. Example: 2 days at 300 give -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Multiplying by -1 stores the deduction as a negative Total, so it lowers
                        ' Gravado when concepts are summed.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If

                    ' Normalises the sign for any path. A Cap2 entered as 450 becomes -450, while
                    ' one entered as -450 stays unchanged.
                    If .Total > 0.0 Then .Total = (.Total * -1)
                Else
                    ' Cap1 mirrors the DIASF day count, so the concept shows the days it was
                    ' priced on even when not captured.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function
#End Region

#Region "02B-Incapacidad EG"

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DINCAP as the companion day count.
    ''' Example: DINCAP 3 at SueldoDiario 200 gives -600.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                    ' A positive captured Cap2 is flipped, so this concept is always zero or
                    ' negative after this line.
                    If .Total > 0.0 Then .Total = (.Total * -1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function
#End Region

#Region "02C-Incapacidad Maternidad"

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASM as the day count that is written
    ''' when captured and read when not.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                    If .Total > 0.0 Then .Total = (.Total * -1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function
#End Region

#Region "02D-Incapacidad RT"

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIAST as the companion day count.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                    If .Total > 0.0 Then .Total = (.Total * -1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Permiso Solidario"

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASO as the companion day count.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                    If .Total > 0.0 Then .Total = (.Total * -1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Permiso S/Sueldo"

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DIASP as the companion day count.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                    If .Total > 0.0 Then .Total = (.Total * -1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Retardos"

    ''' <summary>
    ''' Applies the same day-based deduction as p_02A_FaltaInjust, using DIASR as the companion
    ''' count. The Cap1 value is multiplied by SueldoDiario like the other day concepts.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                    If .Total > 0.0 Then .Total = (.Total * -1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Días suspendido"

    ''' <summary>
    ''' Deduction for DIASS days that also accepts Cap3 as a direct amount after Cap2. This function
    ''' has no sign normalisation step, so a Cap2 or Cap3 amount keeps the sign it was entered with;
    ''' for example, Cap2 500 stays +500.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0.0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    ' Uncaptured days come from DIASS Total, and the amount is negated like the
                    ' other deduction concepts.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Permiso con sueldo"

    ''' <summary>
    ''' Captured values are negated and sign-normalised like p_02A. The uncaptured path multiplies
    ''' DIASC days by SueldoDiario without -1. Example: DIASC 2 at 300 gives -600 when captured
    ''' through Cap1 but +600 when uncaptured.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                    If .Total > 0.0 Then .Total = (.Total * -1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Permiso Paternidad"

    ''' <summary>
    ''' Pays DPXP days at SueldoDiario as a positive amount in both paths, with no sign change.
    ''' Captured Cap1 is written to DPXP, and uncaptured days are read from it. Example: 5 days at
    ''' 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0.0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0.0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Comisiones"

    ''' <summary>
    ''' When captured, Total is taken from Cap1. Otherwise it keeps the Total it already had, and
    ''' all of it is treated as taxable.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1
                End If
                .Item("03").Exento = 0.0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Cuartos extras"

    ''' <summary>
    ''' Computes concept 04. When captured, it is Cap1 units times gPARAMS02.CuartosExtras, or a
    ''' direct Cap2 amount. Otherwise CLS_CALCULO.CalculoCuartosExtras is queried for the worker and
    ''' period. Example: Cap1 3 with CuartosExtras 150 gives 450.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim dtTmp As DataTable = New DataTable

        Try

            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim t As CLS_TRABAJADORc = mTRABAJADOR
            Dim pr As CLS_PERIODO = mPERIODO

            Dim row As DataRow

            Dim dblValor As Double = 0.0
            Dim nCantidad As Integer = 0

            ' The reset keeps an earlier Total from surviving when the query below returns
            ' Nothing.
            c.Item("04").Total = 0.0

            If c.Item("04").Capturado Then
                If c.Item("04").Cap1 <> 0.0 Then
                    c.Item("04").Total = (c.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                ElseIf c.Item("04").Cap2 <> 0.0 Then
                    c.Item("04").Total = c.Item("04").Cap2
                Else
                    c.Item("04").Total = 0.0
                End If
            Else
                ' Passes the trimmed company and worker keys, the period's start and end dates,
                ' the per-unit value and the upper-cased form key.
                dtTmp = CLS_CALCULO.CalculoCuartosExtras(t.ClaveCompania.Trim, t.Clave.Trim, pr.FechaInicial, pr.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                ' When the table is Nothing, Cap1 keeps its old value and Total stays at the 0 set
                ' above. An empty table sets both Cap1 and Total to 0.
                If Not (dtTmp Is Nothing) Then
                    If dtTmp.Rows.Count > 0 Then
                        ' Only the first row is read; any further rows are ignored.
                        row = dtTmp.Rows(0)
                        ' DBNull in COSTO_TOTAL or TOTAL_CUARTOS is treated as 0.
                        dblValor = IIf(Not IsDBNull(row.Item("COSTO_TOTAL")), row.Item("COSTO_TOTAL"), 0)
                        nCantidad = IIf(Not IsDBNull(row.Item("TOTAL_CUARTOS")), row.Item("TOTAL_CUARTOS"), 0)
                    End If
                    c.Item("04").Cap1 = nCantidad
                    c.Item("04").Total = dblValor
                End If

            End If

            c.Item("04").Exento = 0.0
            c.Item("04").Gravado = c.Item("04").Total - c.Item("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Días pendientes"

    ''' <summary>
    ''' Pays pending days as days times SueldoDiario. Captured DPEND Cap1 takes precedence, then a
    ''' captured 05 Cap1 as a direct amount. Otherwise the days are derived from the worker's last
    ''' movement before this period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                ' Both totals start at 0, so any path that assigns nothing leaves the concept
                ' empty. This includes captured entries whose Cap1 is 0.
                .Item("DPEND").Total = 0.0
                .Item("05").Total = 0.0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0.0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                    End If
                Else
                    ' When 05 is captured, Cap1 is an amount rather than days, and DPEND stays at
                    ' 0.
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0.0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        'Buscando los faltantes
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                            ' The automatic path needs three things: no perceptions in the
                            ' previous period, a last movement of "A" or "R", and a movement date
                            ' inside the previous period's start and end dates.
                            If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                                ' Counts the days from the last movement to this period's start.
                                ' Example: a movement on the 10th with a period starting on the
                                ' 16th gives 6 days, and at SueldoDiario 300 that pays 1800.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' Clamps a negative day count to 0, so the day count and the
                                ' payment are never negative.
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                            End If
                        End If
                    End If
                End If
                ' A zero Exento leaves the whole pending-days payment taxable.
                .Item("05").Exento = 0.0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "Rembolso infonavit"

    ''' <summary>
    ''' Works like p_03 for Total, but marks the whole amount as Exento with Gravado 0. Example:
    ''' Cap1 800 gives Exento 800 and Gravado 0.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0.0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function
#End Region

End Class
