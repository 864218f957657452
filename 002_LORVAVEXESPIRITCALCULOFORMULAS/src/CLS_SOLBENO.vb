' Computes the pay concepts stored in the integrated salary: base pay, seventh day, day-based
' deductions for absences, incapacities, permissions, late arrivals and suspensions, paid leaves,
' commissions, extra rooms, pending days and a reimbursement. Every function works on one shared
' concept collection keyed by code, reading and writing the CLS_CONCEPTO objects in place. A
' captured concept takes manual input, with Cap1 as days or a quantity and Cap2 (sometimes Cap3)
' as a direct amount. An uncaptured concept is derived from day counters such as DVIG, SEPD or
' DIASF, so those counters must be filled before these functions run. p_01 sets DNOM and p_02 then
' adds to it, so the two must run in that order.
Imports Procesos.ProcesosCalculo
Imports Procesos.ProcesosCalculo.ProcesosCLS
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.INTERFASE.V01
Imports Nomina
Imports LORVAVEX.SEGURIDAD.V01

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO


    Dim OPERACION As String

    Sub New()

    End Sub

#Region "PRESTACIONES QUE SE ALMACENAN EN EL SALARIO INTEGRADO"


    ''' <summary>
    ''' Base salary (concept 01). When 01 is captured, the manual days win over the vigencia days.
    ''' The modo argument matters only when nothing is captured: only "N" lets the kardex vigencia
    ''' calculation replace the plain days × daily salary product. No function here sets a return
    ''' value, so each returns Nothing, and callers read the results from the collection.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                            ByVal modo As String) As Object


        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            'Sueldo Diario
            If CONCEPTOS("01").Capturado Then

                ' Cap1 is a day count. It overwrites DNOM's total, and p_02 later adds to it
                ' rather than resetting it. Example: SueldoDiario 300 and Cap1 7 give Total 2100
                ' and DNOM 7.
                If Not CONCEPTOS("01").Cap1 = 0 Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("01").Cap1
                    CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1
                ElseIf Not CONCEPTOS("01").Cap2 = 0 Then
                    ' Cap2 is taken as a ready amount. DNOM is not touched on this path, so it
                    ' keeps whatever value it already had.
                    CONCEPTOS("01").Total = CONCEPTOS("01").Cap2
                Else
                    CONCEPTOS("01").Total = 0
                End If

            Else
                'modificamos Julio 11 del 2018
                If CONCEPTOS("DVIG").Capturado Then

                    ' With DVIG captured, its total is the number of days paid, and the daily
                    ' salary is applied directly, with no kardex lookup.
                    CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total

                    CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1

                Else
                    ' Cap1 is filled from DVIG on this path too, so the day count is still
                    ' recorded when the total later comes from the vigencia calculation instead of
                    ' Cap1.
                    CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total

                    'recuperamos los datos del kardex del basico en base a la fecha de inicio del periodo mandando el metodo a llamar
                    TRABAJADOR.LoadKardexBasico()
                    ' The vigencia path needs both the company/payroll-type check to pass and modo
                    ' = "N". In any other mode it falls back to days × daily salary, the same
                    ' result as the DVIG-captured branch.
                    If TRABAJADOR.GetValidaSueldosVigenciaMovimiento(TRABAJADOR.ClaveCompania.Trim, PERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                        TRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TRABAJADOR, PERIODO.TipoNomina.ToString.Trim)
                        ' Here the total is the vig_sueldo_diario value left on the worker by the
                        ' call above. It is not multiplied by Cap1 in this method.
                        CONCEPTOS("01").Total = TRABAJADOR.vig_sueldo_diario
                    Else
                        CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1
                    End If
                End If

            End If
            ' Base salary has no exempt part, so the whole total is taxable. Every function in
            ' this file ends by setting Exento and then Gravado = Total − Exento.
            CONCEPTOS("01").Exento = 0
            CONCEPTOS("01").Gravado = CONCEPTOS("01").Total - CONCEPTOS("01").Exento

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown. Any concept fields already assigned
            ' before the failure keep their new values, and the payroll run continues.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay (concept 02). Its captured days are added to DNOM and recorded in SEPD. If
    ''' nothing is captured, the days come from SEPD, and which SEPD field is used depends on the
    ''' PagoVigencia setting.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ' This relies on p_01 having already written DNOM. Example: 6 days from p_01
                    ' plus Cap1 1 leaves DNOM at 7. If it ran first, the value would pile up on a
                    ' stale total.
                    mCONCEPTOS("DNOM").Total += CONCEPTO.Cap1
                    ' Stores the captured seventh days in SEPD's total, which is the same field
                    ' the uncaptured branch reads when PagoVigencia is not "NO".
                    mCONCEPTOS("SEPD").Total = CONCEPTO.Cap1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' This is an exact, case-sensitive string comparison. Any value other than "NO"
                ' takes the SEPD total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    CONCEPTO.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    CONCEPTO.Cap1 = mCONCEPTOS("SEPD").Total
                End If
                'calculamos en base a la vigencia
                CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified absence deduction (02A). Captured days are copied to the DIASF counter.
    ''' Uncaptured runs rebuild the amount from DIASF. Either way the result is a negative amount.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02A")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DIASF").Total = CONCEPTO.Cap1
                    ' The −1 turns days × daily salary into a deduction. Example: 2 days at 300
                    ' gives −600.
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

                'importe debe ser un numero negativo
                If CONCEPTO.Total > 0 Then
                    CONCEPTO.Total = CONCEPTO.Total * -1
                End If

            Else
                ' Cap1 is refreshed from the counter so the day count shown matches the amount
                ' computed below.
                CONCEPTO.Cap1 = mCONCEPTOS("DIASF").Total
                CONCEPTO.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sickness incapacity deduction (02B). It follows the same rules as 02A, but uses the DINCAP
    ''' counter for the days.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02B")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DINCAP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

                'importe debe ser un numero negativo
                If CONCEPTO.Total > 0 Then
                    CONCEPTO.Total = CONCEPTO.Total * -1
                End If

            Else

                CONCEPTO.Cap1 = mCONCEPTOS("DINCAP").Total
                CONCEPTO.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity incapacity deduction (02C). It follows the same pattern as 02A, with the DIASM day
    ''' counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02C")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DIASM").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

                'importe debe ser un numero negativo
                If CONCEPTO.Total > 0 Then
                    CONCEPTO.Total = CONCEPTO.Total * -1
                End If

            Else

                ' When uncaptured, the days come only from DIASM, so DIASM must already be set for
                ' this run. A zero counter yields a zero deduction.
                CONCEPTO.Cap1 = mCONCEPTOS("DIASM").Total
                CONCEPTO.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Work-risk incapacity deduction (02D). It follows the 02A pattern, with the DIAST day
    ''' counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02D")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DIAST").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

                'importe debe ser un numero negativo
                If CONCEPTO.Total > 0 Then
                    CONCEPTO.Total = CONCEPTO.Total * -1
                End If

            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIAST").Total
                CONCEPTO.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Solidarity permission deduction (02E). It follows the 02A pattern, with the DIASO day
    ''' counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02E")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DIASO").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

                'importe debe ser un numero negativo
                If CONCEPTO.Total > 0 Then
                    CONCEPTO.Total = CONCEPTO.Total * -1
                End If

            Else

                CONCEPTO.Cap1 = mCONCEPTOS("DIASO").Total
                CONCEPTO.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unpaid permission deduction (02F). It follows the 02A pattern, with the DIASP day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02F")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DIASP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

                'importe debe ser un numero negativo
                If CONCEPTO.Total > 0 Then
                    CONCEPTO.Total = CONCEPTO.Total * -1
                End If

            Else
                ' The uncaptured amount is DIASP days × daily salary × −1. Example: 1 day at 300
                ' gives −300.
                CONCEPTO.Cap1 = mCONCEPTOS("DIASP").Total
                CONCEPTO.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Late-arrival deduction (02G). It follows the 02A pattern, with the DIASR counter, and Cap1
    ''' is multiplied by the daily salary like a number of days.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02G")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DIASR").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

                'importe debe ser un numero negativo
                If CONCEPTO.Total > 0 Then
                    CONCEPTO.Total = CONCEPTO.Total * -1
                End If

            Else
                CONCEPTO.Cap1 = mCONCEPTOS("DIASR").Total
                CONCEPTO.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Suspension deduction (02H), with the DIASS counter. Unlike the other deductions it also
    ''' accepts Cap3 as an amount, and it has no sign correction. A positive Cap2 or Cap3 therefore
    ''' stays positive, and only the Cap1 and uncaptured paths are made negative by the −1 factor.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02H")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DIASS").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf Not CONCEPTO.Cap3 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If

            Else
                ' When uncaptured, the days come from DIASS, and the −1 factor makes them a
                ' deduction. Example: 3 days at 300 gives −900.
                CONCEPTO.Cap1 = mCONCEPTOS("DIASS").Total
                CONCEPTO.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paid leave (02I), using the day counter DIASC. The days are paid, not deducted, since
    ''' c_DVIG_DiasTrabajados takes DIASC out of the worked days.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02I")

            ' Unlike the deduction concepts, the total here is positive. There is no sign rule
            ' either, so a negative Cap2 would pass through unchanged.
            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DIASC").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

            Else
                ' When uncaptured, the days come from the DIASC counter. Example: 2 days at 300
                ' gives 600.
                CONCEPTO.Cap1 = mCONCEPTOS("DIASC").Total
                CONCEPTO.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity leave (02P). It is paid as a positive amount, like 02I, and uses the DPXP counter.
    ''' Captured days are copied to DPXP, and uncaptured runs rebuild the amount from it.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim CONCEPTO As CLS_CONCEPTO = mCONCEPTOS("02P")

            If CONCEPTO.Capturado Then
                If Not CONCEPTO.Cap1 = 0 Then
                    mCONCEPTOS("DPXP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Not CONCEPTO.Cap2 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                Else
                    CONCEPTO.Total = 0
                End If

            Else
                ' Cap1 is refreshed from DPXP so the day count matches the amount derived from it.
                CONCEPTO.Cap1 = mCONCEPTOS("DPXP").Total
                CONCEPTO.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Commissions (03). A captured Cap1 is taken as the amount. When not captured, Total is left
    ''' as it already was, because it is not reset here. The full amount is taxable.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1
                End If

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extra rooms (04). Captured input is either a room count (Cap1) times the configured per-room
    ''' rate, or an amount (Cap2). Otherwise the count and cost come from
    ''' CLS_CALCULO.CalculoCuartosExtras for the worker and the period dates.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Dim ds As New DataTable

        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim dr As DataRow
                Dim val As Double = 0
                Dim Cap1 As Integer = 0

                ' The total is reset first, so a failed or empty lookup cannot leave an amount
                ' from an earlier run.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    If Not .Item("04").Cap1 = 0 Then
                        ' Cap1 is a number of rooms. Example: 3 rooms at a rate of 150 in
                        ' gPARAMS02.CuartosExtras gives 450.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    ElseIf Not .Item("04").Cap2 = 0 Then
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If
                Else
                    ' The query is given the company, the worker, the period start and end dates,
                    ' the per-room rate and the form key in upper case. Only the first row
                    ' returned is used.
                    ds = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim, _
                                                       TRABAJADOR.Clave.Trim, _
                                                       PERIODO.FechaInicial, _
                                                       PERIODO.FechaFinal, _
                                                       gPARAMS02.CuartosExtras, _
                                                       gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    ' If the query returns Nothing, Cap1 keeps its previous value and Total stays
                    ' at the 0 set above.
                    If Not ds Is Nothing Then
                        If ds.Rows.Count > 0 Then

                            dr = ds.Rows(0)

                            ' A null COSTO_TOTAL or TOTAL_CUARTOS is read as 0. The count is
                            ' stored in an Integer local.
                            val = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                            Cap1 = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)

                        End If

                        ' These assignments run even when the table has no rows, which resets Cap1
                        ' and Total to 0.
                        .Item("04").Cap1 = Cap1
                        .Item("04").Total = val
                    End If


                End If

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pending days (05), with the DPEND counter. The priority order is: captured DPEND days, then
    ''' a captured 05 amount, then an automatic count of days between the last hire or rehire
    ''' movement and the start of the current period.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try


            With mCONCEPTOS

                ' Both totals start at zero. Any path that assigns nothing, such as a captured
                ' DPEND with Cap1 = 0, therefore leaves both totals at zero.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                If .Item("DPEND").Capturado Then

                    'los dias pendientes MANUALMENTE
                    If Not .Item("DPEND").Cap1 = 0 Then

                        ' DPEND's Cap1 is in days. It is copied to the counter and to 05's Cap1,
                        ' and then priced at the daily salary. Example: 4 days at 300 gives 1200.
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If

                ElseIf .Item("05").Capturado Then

                    'los dias pendientes MANUALMENTE
                    If Not .Item("05").Cap1 = 0 Then

                        ' For a captured 05, Cap1 is read as an amount, not days, so it is not
                        ' multiplied by the salary.
                        .Item("05").Total = .Item("05").Cap1

                    End If

                    'solo si el trabajador no tuvo dias pendientes en el periodo anterior
                    'calculamos los dias pendientes en base a la fecha de su ultimo movimiento
                Else

                    ' The automatic count applies only when the worker had no perceptions in the
                    ' previous period and the last movement code is "A" or "R".
                    If mTRABAJADOR.PercPeriodoAnt = 0 And _
                        (mTRABAJADOR.UltimoMovimiento = "A" Or _
                         mTRABAJADOR.UltimoMovimiento = "R") Then

                        ' The movement date must fall inside the previous period's date range,
                        ' which is inclusive at both ends. Any other date means no pending days
                        ' are added.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                                mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' DateDiff with DayOfYear gives the difference in days. Example: a
                            ' movement on the 10th and a period starting on the 16th gives 6 days,
                            ' which at 300 a day is 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                            'verificamos que si la cantidad es negativa se asigne cero
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If

                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                End If

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reimbursement (06). A captured Cap1 is the amount. Uncaptured runs keep the existing total.
    ''' The full amount is exempt, and none of it is taxable.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " + ex.Message)
        End Try

    End Function


#End Region


End Class
