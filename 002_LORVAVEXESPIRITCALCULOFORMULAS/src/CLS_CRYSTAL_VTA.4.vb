' Computes a worker's payroll concepts for one period. Each public function reads and writes
' entries of the concept collection, which is keyed by code strings. The shared pattern is that a
' captured concept takes its amount from Cap1, or from the first nonzero of Cap1, Cap2 and Cap3.
' Otherwise the amount is derived from other concepts' totals, worker attributes, the period and
' global parameters, and Exento and Gravado are then set so that Gravado equals Total minus
' Exento. Many functions add their amount into "PGR1" with +=, so the caller controls order and
' resets. Any exception is shown in a message box, and changes already made stay in place.
Imports System.Math
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.COMUN
Imports MINETRA.FUNCIONES
Imports MINETRA
Imports MINETRA.MOD_DATOS

Imports BITACORA = MINETRA.MOD_PRINCIPAL
Imports proc = MINETRA.CLS_CONEXIONS

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO
#Region "p_41B_ASISTENCIA_PERFECTA_"
    ''' <summary>
    ''' Concept "41B" is fully taxable. If it was captured, Cap1 is used. If not, only company "005"
    ''' with branch "005" receives the captured Cap1 of "40B", and every other worker keeps whatever
    ''' Total "41B" already held.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS : Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If
                End If

                ' This is an accumulation rather than an assignment, so running the function twice
                ' without resetting "PGR1" adds "41B" twice.
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_41C_PREMIO_ASISTENCIA_CC_"
    ''' <summary>
    ''' If "41C" was captured, Cap1 is a day count multiplied by the daily salary: Cap1 2 and
    ''' SueldoDiario 300 give 600. The same amount is mirrored into "40B" as fully taxable. If it
    ''' was not captured, only one narrow group of workers receives one day's salary, and everyone
    ''' else keeps the existing "41C" Total.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS : Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then
                    .Item("41C").Total = (.Item("41C").Cap1 * mTRAB.SueldoDiario)
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else

                    Dim DIF_DIAS As Double

                    ' All conditions must hold: company "002", CategoriaFactor "S", type SNA or
                    ' SPA, and department 304 or 1022. CategoriaFactor is compared without Trim,
                    ' so a value with padding does not match.
                    If mTRAB.ClaveCompania.Trim = "002" And mTRAB.CategoriaFactor = "S" And (mTRAB.TipoTrabajador.Trim = "SNA" Or mTRAB.TipoTrabajador.Trim = "SPA") And (mTRAB.ClaveDepartamento.Trim = "304" Or mTRAB.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRAB.SueldoDiario
                        ' The bonus is cancelled when DAUS and DIASO differ or DIASR is nonzero.
                        ' For example, DAUS 5, DIASO 5 and DIASR 0 keep the day's salary, while
                        ' DAUS 6 with DIASO 5 sets it to 0.
                        DIF_DIAS = .Item("DAUS").Total - .Item("DIASO").Total

                        If DIF_DIAS <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If

                        ' "40B" is mirrored only inside the qualifying branch. For other
                        ' uncaptured workers, "40B" is left untouched.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If
                End If
                ' This runs for every worker, so a non-qualifying worker still adds whatever Total
                ' "41C" held before the call.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_41D_PREMIO_PRODUCTIVIDAD_"
    ''' <summary>
    ''' If "41D" was captured, Total is Cap1. Otherwise the prior Total is kept. In both cases the
    ''' amount is added to "PGR1" and treated as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_41E_PRODUCTIVIDAD_VENTAS_"
    ''' <summary>
    ''' This follows the same rule as "41D", applied to "41E": Cap1 when captured, otherwise the
    ''' existing Total, added to "PGR1" and fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_42_FondoAhorro"
    ''' <summary>
    ''' Computes the "42" contribution as daily salary times eligible days times a percentage,
    ''' capped by a prorated ceiling based on the minimum wage. The result is recorded as fully
    ''' exempt and mirrored into "EX42", which is then added to "EXEN". MOD_CALCULO "F" drops
    ''' vacation days from the count and, for concepts not flagged IsFiniquito, clears "42"
    ''' entirely.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim DIAS_FA As Double = 0, DIFERENCIA_FINIQUITO As Double = 0
        Try
            Dim mPER As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS : Dim FONDO_AHORRO As Double
                Dim DFA As Double
                Dim TREC As String
                Dim SM_DF As Double = gPARAMS02.SalarioMinimoZona
                Dim tF_AUTORIZADO As Double

                ' Vacation days ("DVAC") count toward both the ceiling and the eligible days,
                ' except when MOD_CALCULO is "F".
                tF_AUTORIZADO = .Item("DVAC").Total

                If MOD_CALCULO = "F" Then
                    tF_AUTORIZADO = 0
                End If

                ' The base is the minimum wage times 30 times 10 times 0.13, which is 39 times the
                ' wage. A wage of 200 gives 7800.
                Dim TOPE_MENSUAL As Double = SM_DF * 30 * 10 * 0.13

                ' The ceiling is prorated per day and multiplied by the period's day counts. For
                ' example, 7800 / 30 = 260 per day, and over 15 days that gives 3900.
                TOPE_MENSUAL = ((TOPE_MENSUAL / 30) * (.Item("DNOM").Total + tF_AUTORIZADO + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total))

                Dim DIASP As Integer = mPER.Dias

                ' Captured path: a nonzero Cap1 becomes the amount. The ceiling computed above is
                ' applied only in the uncaptured path.
                If mCONCEPTOS("42").Capturado Then

                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        FONDO_AHORRO = mCONCEPTOS("42").Total
                    Else
                        FONDO_AHORRO = 0
                        mCONCEPTOS("42").Total = FONDO_AHORRO

                    End If

                    ' When this condition holds, every captured value is wiped and Capturado is
                    ' cleared, so a later run takes the computed path instead.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then 'SI ES EXTRA PERIODO NOMINAL NO SE DEBE CALCULAR
                        FONDO_AHORRO = 0
                        mCONCEPTOS("42").Cap1 = FONDO_AHORRO
                        mCONCEPTOS("42").Cap2 = FONDO_AHORRO
                        mCONCEPTOS("42").Cap3 = FONDO_AHORRO
                        mCONCEPTOS("42").Total = FONDO_AHORRO
                        mCONCEPTOS("42").Capturado = False
                    End If

                    ' Exento equals the amount, so a captured "42" ends with Gravado 0 once the
                    ' common block below runs.
                    .Item("42").Exento = FONDO_AHORRO
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento


                Else

                    ' The parameter must list keys wrapped in commas, such as ",304,1022,",
                    ' because the key is searched with commas on both sides. A nonzero InStr
                    ' position counts as True. Exiting here skips all remaining steps, including
                    ' "EX42", "EXEN", the type-6 reset and the adjustment to "13".
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," + TRAB.ClaveDepartamento.Trim + ",") Then
                        Exit Function
                    End If

                    ' Excluded positions are matched the same comma-delimited way and also leave
                    ' the function before anything is written.
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," + TRAB.ClavePuesto.Trim + ",") Then
                        Exit Function
                    End If

                    DFA = .Item("DVIG").Total + (tF_AUTORIZADO) + .Item("SEPD").Total + .Item("DPEND").Total

                    ' Eligible extra days are vacation (unless "F"), "DIASC", "DPEND" and "SEPD".
                    DIAS_FA = tF_AUTORIZADO + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                    DIFERENCIA_FINIQUITO = .Item("DAUS").Total - .Item("DIASO").Total

                    ' The DAUS minus DIASO difference is subtracted from the total. For example,
                    ' DVIG 15, no extra days, DAUS 2 and DIASO 0 give DFA 13.
                    DFA = (.Item("DVIG").Total + DIAS_FA) - DIFERENCIA_FINIQUITO


                    ' A negative day count, possible when the absence difference exceeds the
                    ' worked days, is clamped so the amount never goes below zero.
                    If DFA <= 0 Then
                        DFA = 0
                    End If

                    Dim PORC As Double

                    ' The percentage is chosen by the first character of the trimmed worker type:
                    ' "S" selects FondoAhorroSp, and any other letter selects FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then

                        PORC = gPARAMS02.FondoAhorroSp

                    Else

                        PORC = gPARAMS02.FondoAhorroCp

                    End If

                    ' For example, SueldoDiario 300 times DFA 13 times a PORC of 0.1 gives 390.
                    FONDO_AHORRO = TRAB.SueldoDiario * DFA * PORC


                    ' Cap1 records the day count used, and Total holds the uncapped amount until
                    ' the assignment after the ceiling check overwrites it.
                    .Item("42").Cap1 = DFA
                    .Item("42").Total = FONDO_AHORRO

                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then 'SI ES EXTRA PERIODO NOMINAL NO SE DEBE CALCULAR
                        FONDO_AHORRO = 0
                        mCONCEPTOS("42").Cap1 = FONDO_AHORRO
                        mCONCEPTOS("42").Cap2 = FONDO_AHORRO
                        mCONCEPTOS("42").Cap3 = FONDO_AHORRO
                        mCONCEPTOS("42").Total = FONDO_AHORRO
                        mCONCEPTOS("42").Capturado = False
                    End If

                    ' The capped value is what reaches "42" and "EX42". With the figures above,
                    ' 390 stays below a 3900 ceiling and is unchanged.
                    If FONDO_AHORRO > TOPE_MENSUAL Then
                        FONDO_AHORRO = TOPE_MENSUAL
                    End If


                End If
                ' Both paths converge here. The whole amount is exempt, so Gravado is always 0 at
                ' this point, and "EXEN" grows by the same amount.
                .Item("42").Total = FONDO_AHORRO
                .Item("EX42").Total = FONDO_AHORRO
                .Item("EXEN").Total += .Item("EX42").Total

                .Item("42").Exento = FONDO_AHORRO
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                ' Payroll type 6 zeroes "42" and "EX42" after the accumulation into "EXEN" has
                ' already happened.
                If mPER.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If

                If TRAB.ClaveCompania.Trim = "001" Then
                    ' Quotes in the worker key are doubled so the DataTable filter expression
                    ' stays valid. Only the first matching row is read.
                    Dim DR() As DataRow = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRAB.Clave.Trim().Replace("'", "''") & "'")
                    Dim boolCE As Boolean = False
                    If DR.Length > 0 Then
                        ' A DBNull COMP_EJECUTIVA is treated as False, as is a worker with no
                        ' matching row.
                        boolCE = CBool(IIf(Not IsDBNull(DR(0).Item("COMP_EJECUTIVA")), DR(0).Item("COMP_EJECUTIVA"), False))
                    End If

                    If boolCE Then
                        ' For flagged company "001" workers, the final "42" amount is subtracted
                        ' from a positive "13", and "13" becomes fully taxable. If "42" is larger
                        ' than "13", the result can go negative.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_42A_InteresesFondoAhorro"
    ''' <summary>
    ''' A captured "42A" takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all three are zero.
    ''' An uncaptured one keeps its prior Total. Both Exento and Gravado are always set to 0.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("42A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_43_ValesGasolina_"
    ''' <summary>
    ''' Takes only the worker, period and concepts. Concept "43" uses Cap1 when captured, otherwise
    ''' keeps its Total, and is added to "PGR1" as fully taxable. "43" is also written by
    ''' p_43_LiquidacionFondoAhorroTrabajador, so the result depends on which of the two runs last.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_44_DevolucionFondoAhorroTrabajador"
    ''' <summary>
    ''' Only the inner With block is in effect for the dotted members below; the outer blocks over
    ''' mANUALES and mTRABAJADOR supply none of them. When captured, the first nonzero capture
    ''' becomes Total, and Exento, Gravado and "EX44" are left as they were.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES : With mTRABAJADOR
                    With mCONCEPTOS.Item("44")
                        If .Capturado Then
                            If Not .Cap1 = 0 Then
                                .Total = .Cap1
                            Else
                                If Not .Cap2 = 0 Then
                                    .Total = .Cap2
                                Else
                                    If Not .Cap3 = 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            ' When not captured, the amount comes from GetFAEspecial with the "T"
                            ' selector. It is fully exempt and accumulated into "EX44".
                            Dim FA_T As Double = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "T")
                            .Total = FA_T
                            .Exento = FA_T
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += FA_T

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_44A_DevolucionFondoAhorroEmpresa"

    ''' <summary>
    ''' Mirrors the "44" logic for "44A", using the "E" selector. Both functions add into the same
    ''' "EX44", so running both sums their exempt amounts there.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mANUALES : With mTRABAJADOR
                    With mCONCEPTOS.Item("44A")
                        If .Capturado Then
                            If Not .Cap1 = 0 Then
                                .Total = .Cap1
                            Else
                                If Not .Cap2 = 0 Then
                                    .Total = .Cap2
                                Else
                                    If Not .Cap3 = 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            Dim FA_E As Double = CLS_TRABAJADORc.GetFAEspecial(mTRABAJADOR.Clave.Trim, mTRABAJADOR.ClaveTipoNomina.Trim, "E")
                            .Total = FA_E
                            .Exento = FA_E
                            .Gravado = 0

                            mCONCEPTOS.Item("EX44").Total += FA_E

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' When "43" is not captured, its Total becomes the annual accumulation of "54" minus half of
    ''' the current "71". For example, 10000 and 1000 give 9500. Exento and Gravado are not set
    ''' here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")

                If .Capturado Then

                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If


                Else
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula as the "43" liquidation but writes to "43A". Both therefore yield
    ''' equal amounts when neither is captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("43A")

                If .Capturado Then

                    If Not .Cap1 = 0 Then
                        .Total = .Cap1
                    Else
                        If Not .Cap2 = 0 Then
                            .Total = .Cap2
                        Else
                            If Not .Cap3 = 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If


                Else
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2))
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Merges "44", "44A" and "28" into "44Z" and then zeroes their totals, so it must run after
    ''' the functions that fill them. For example, 5000 + 5000 + 200 gives 10200. A captured "44Z"
    ''' with all three captures at zero keeps its prior Total.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If Not .Item("44Z").Cap1 = 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    Else
                        If Not .Item("44Z").Cap2 = 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        Else
                            If Not .Item("44Z").Cap3 = 0 Then
                                .Item("44Z").Total = .Item("44Z").Cap3
                            End If
                        End If
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' Zeroing the source totals keeps the amounts from being reported both in the
                ' sources and in "44Z".
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' "44Z" is marked as neither exempt nor taxable.
                .Item("44Z").Exento = 0 : .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
#Region "p_45_ValesDespensa"
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mPER As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO : Dim SueldoDiario As Double
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS : Dim NOMa As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim DIAS As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total
                DIAS -= .Item("DAUS").Total - .Item("DIASO").Total

                If TRAB.FechaIngreso >= mPER.FechaInicial And TRAB.FechaIngreso <= mPER.FechaFinal Then
                    DIAS = DateDiff(DateInterval.Day, TRAB.FechaIngreso, mPER.FechaFinal) + 1
                End If

                Dim DIAS_a As Double = NOMa.Item("DVIG").AcumuladoMensual + NOMa.Item("DVAC").AcumuladoMensual + NOMa.Item("SEPD").AcumuladoMensual + NOMa.Item("DPEND").AcumuladoMensual + NOMa.Item("DIASO").AcumuladoMensual
                DIAS_a -= NOMa.Item("DAUS").AcumuladoMensual - NOMa.Item("DIASO").AcumuladoMensual

                Dim DTOT As Double = DIAS + DIAS_a

                Dim PERIODOS As Integer = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

                ' The daily base is the UMA when Aplica_Uma is exactly "SI", and otherwise the
                ' minimum wage.
                Dim SA As Double = CDbl(IIf(TRAB.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                ' The voucher limit is the base times 15 days plus "DPEND". For example, 100 times
                ' 15 gives 1500.
                Dim VALES As Double = SA * (15 + .Item("DPEND").Total) : Dim POR_DIAS As Double = 0

                ' Only a captured nonzero Cap1 produces an amount. POR_DIAS starts at 0, so every
                ' uncaptured case ends at 0.
                If .Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then
                        POR_DIAS = .Item("45").Cap1
                    Else
                        POR_DIAS = 0
                    End If
                Else
                    If TRAB.CategoriaFactor.Trim = "S" Then
                        If mPER.IsMesFin = True Then
                            POR_DIAS = 0
                        End If
                    End If
                End If

                ' The amount is clamped to the limit, so a Cap1 of 2000 against a limit of 1500
                ' becomes 1500.
                If POR_DIAS > VALES Then
                    POR_DIAS = VALES
                End If

                ' After the clamp, the exempt value always equals the "45" Total. "49" therefore
                ' carries the whole amount as exempt, and the "45" Gravado is 0.
                .Item("45").Total = POR_DIAS : Dim EXENTASC As Double = CDbl(IIf(.Item("45").Total <= VALES, .Item("45").Total, VALES))

                .Item("49").Total = EXENTASC : .Item("49").Exento = EXENTASC : .Item("45").Gravado = .Item("45").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            ' The message includes the trimmed worker key so the failing worker can be identified.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_45A_ComplementoVales"
    ''' <summary>
    ''' "45A" is reset to 0 before anything else, so an uncaptured concept always yields 0. When it
    ''' is captured, Cap1 is treated as a 30-day amount and prorated over the period's net days. The
    ''' result is added to "PGR1" as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS : Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR : Dim NOMa As CLS_COLLECTION_CONCEPTOS = mANUALES : Dim N_PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0 : Dim DIAS As Double, DIAS_a As Double, DTOT As Double : TRAB.LoadKardexBasico()
                Dim PERIODOS As Integer = DateTime.DaysInMonth(Year(N_PERIODO.FechaInicial), Month(N_PERIODO.FechaInicial))
                ' Net days are DVIG + DVAC + SEPD + DPEND minus DAUS plus DIASO. For example, 15
                ' minus 1 plus 0 gives 14.
                DIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total : DIAS -= .Item("DAUS").Total : DIAS += .Item("DIASO").Total
                DIAS_a = NOMa.Item("DVIG").AcumuladoMensual + NOMa.Item("DVAC").AcumuladoMensual + NOMa.Item("SEPD").AcumuladoMensual + NOMa.Item("DPEND").AcumuladoMensual : DIAS_a -= NOMa.Item("DAUS").AcumuladoMensual : DIAS_a += NOMa.Item("DIASO").AcumuladoMensual
                DTOT = (DIAS + DIAS_a)

                Dim SM As Double = MOD_FUNCIONES.GetSalarioMinimo_(TRAB, N_PERIODO), PV As Double = SM * DIAS
                PV = Math.Round(PV, 0)

                If .Item("45A").Capturado Then

                    If TRAB.CategoriaFactor.Trim = "C" Then
                        ' Cap1 900 over 15 net days gives 900 / 30 * 15 = 450.
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * DIAS
                    Else
                        .Item("45A").Total = .Item("45A").Cap1 / 30 * DIAS
                    End If
                End If

                ' Like the other bonuses, this adds into "PGR1" cumulatively, so repeated calls
                ' add the amount again.
                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
#End Region
End Class
