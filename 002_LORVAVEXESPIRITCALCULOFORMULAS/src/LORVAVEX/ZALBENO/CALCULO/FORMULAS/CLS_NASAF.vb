' Computes payroll concept amounts for one worker and period. Each method reads and writes entries
' of the shared CLS_COLLECTION_CONCEPTOS, keyed by concept code, and reads the daily salary from
' the worker. A captured concept uses its Cap1 (days, or quantity for concept 04), Cap2 or Cap3
' values, and an uncaptured one takes its days from a companion counter concept such as DVIG, SEPD
' or DIASF. Methods share results through that collection, so call order matters: p_01 assigns
' DNOM and p_02 adds to it, and p_03 and p_05 add into PGR1. Every method ends by splitting its
' Total into Exento and Gravado and shows any exception in a message box instead of rethrowing it.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports System.Convert
Imports System.Math
Imports System.Windows.Forms



Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_NASAF : Implements I_FORMULARIO

    ''' <summary>
    ''' Operation mode label for this instance; p_01 sets it to "RAZONADA" on each call.
    ''' </summary>
    Dim OPERACION As String
#Region "FORMULARIOS"

    ''' <summary>
    ''' Base salary, concept 01. A captured Cap1 is a day count paid at the daily salary, and Cap2
    ''' is a fixed amount. Otherwise the days come from DVIG, and on the kardex path the total may
    ''' come from the worker's salary-validity figure. The modo argument enables that path only when
    ''' it equals "N".
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)

        Try
            Me.OPERACION = "RAZONADA"
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO


            ' Captured values take precedence over any derived day count, and the first non-zero
            ' of Cap1 or Cap2 decides the case.
            If CONCEPTOS("01").Capturado = True Then

                ' Cap1 is read as days: 15 days at a daily salary of 300 gives a Total of 4500.
                If CONCEPTOS("01").Cap1 <> 0 Then

                    ' DNOM is assigned here, not added to, so p_01 has to run before p_02; if p_02
                    ' ran first, its += on DNOM would be lost on this path.
                    CONCEPTOS("DNOM").Total = CONCEPTOS("01").Cap1
                    CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1

                ElseIf CONCEPTOS("01").Cap2 <> 0 Then

                    ' Cap2 is taken as a ready amount and is not multiplied by the daily salary.
                    CONCEPTOS("01").Total = CONCEPTOS("01").Cap2

                Else

                    ' With both captures at zero the concept pays nothing, even though it is
                    ' marked as captured.
                    CONCEPTOS("01").Total = 0

                End If


            Else
                'VALIDACION PARA INGRESO ES ENTRE FECHAS PERIODO
                If CONCEPTOS("DVIG").Capturado = True Then

                    ' The DVIG total is copied into Cap1 so the day count stays with the concept
                    ' for later reads.
                    CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total

                    CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1

                Else

                    'Estos cambios en la captura SOLO SE EJECUTAN EN EL MODO RAZONADA
                    'ya que no hay vigencias en esta nomina  24/01/2010
                    Dim dias_vigencias As Integer
                    ' Both branches of the DVIG check copy DVIG into Cap1, so this path also
                    ' starts from the DVIG days.
                    CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total

                    ' The basic kardex has to be loaded before the salary-validity checks below
                    ' read the worker's movements.
                    TRABAJADOR.LoadKardexBasico()

                    '22-06-2012: Vigencia de Sueldo Diario
                    If TRABAJADOR.GetValidaSueldosVigenciaMovimiento(TRABAJADOR.ClaveCompania.Trim(), PERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then

                        ' Fills vig_sueldo_diario for movements in the current period, and that
                        ' value becomes the whole Total instead of days times daily salary. It is
                        ' used only when the company and payroll-type validation passes and modo
                        ' is "N".
                        TRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TRABAJADOR, PERIODO.TipoNomina.ToString().Trim())
                        CONCEPTOS("01").Total = TRABAJADOR.vig_sueldo_diario
                    Else
                        ' Fallback: DVIG days times the current daily salary, for example 7 × 250
                        ' = 1750.
                        CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1
                    End If

                    ' SUNE receives the monthly salary, but only on this uncaptured, kardex path.
                    CONCEPTOS("SUNE").Total = TRABAJADOR.SueldoMensual

                    ' Concept 50 is cleared on every capture field and on its Total whenever this
                    ' path runs.
                    CONCEPTOS("50").Cap1 = 0
                    CONCEPTOS("50").Cap2 = 0
                    CONCEPTOS("50").Cap3 = 0
                    CONCEPTOS("50").Total = 0


                End If

            End If


            ' The whole amount is taxable: with Exento at zero, Gravado equals Total.
            CONCEPTOS("01").Exento = 0
            CONCEPTOS("01").Gravado = CONCEPTOS("01").Total - CONCEPTOS("01").Exento

            ' When the operation mode begins with "E", both tax splits are zeroed while Total is
            ' kept.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "E" Then
                CONCEPTOS("01").Exento = 0
                CONCEPTOS("01").Gravado = 0
            End If

        Catch excep As Exception
            ' The exception is only shown, so any concepts written before the failure keep their
            ' new values.
            MessageBox.Show("p_01_SUELDO_ : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day pay, concept 02. A captured Cap1 is days paid at the daily salary and is added
    ''' to DNOM and copied to SEPD. Cap2 or Cap3 are used as direct amounts, in that priority.
    ''' Without a capture, the days come from SEPD.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim c_DIA_20 As CLS_CONCEPTO = mCONCEPTOS("02")

            If c_DIA_20.Capturado = True Then
                ' For example, Cap1 = 1 with a daily salary of 250 gives a Total of 250 and adds 1
                ' to DNOM.
                If c_DIA_20.Cap1 <> 0 Then
                    ' Es el séptimo dia calculado por el sistema
                    c_DIA_20.Total = c_DIA_20.Cap1 * mTRABAJADOR.SueldoDiario
                    ' This is an addition on top of what p_01 assigned to DNOM.
                    mCONCEPTOS("DNOM").Total += c_DIA_20.Cap1
                    mCONCEPTOS("SEPD").Total = c_DIA_20.Cap1

                ElseIf c_DIA_20.Cap2 <> 0 Then

                    ' Es el séptimo dia OTRO
                    c_DIA_20.Total = c_DIA_20.Cap2

                ElseIf c_DIA_20.Cap3 <> 0 Then

                    c_DIA_20.Total = c_DIA_20.Cap3

                Else

                    c_DIA_20.Total = 0

                End If
            Else


                ' PagoVigencia decides which SEPD field supplies the days: "NO" takes its Cap1,
                ' and any other value takes its Total.
                If gPARAMS02.PagoVigencia = "NO" Then

                    c_DIA_20.Cap1 = mCONCEPTOS("SEPD").Cap1

                Else
                    c_DIA_20.Cap1 = mCONCEPTOS("SEPD").Total

                End If

                ' The days from either source are always paid at the current daily salary.
                c_DIA_20.Total = c_DIA_20.Cap1 * mTRABAJADOR.SueldoDiario

            End If

            ' Gravado ends up equal to Total, since nothing is exempt.
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch excep As Exception
            MessageBox.Show("p_02_SeptimoDia : " & excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences, concept 02A, a deduction. Cap1 days become a negative Total and are
    ''' recorded in DIASF. Cap2 and Cap3 amounts are copied unchanged, so their sign is whatever was
    ''' captured.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02A")

            If C_FALTAS.Capturado = True Then

                ' For example, 2 days at a daily salary of 300 gives −600, and DIASF.Total becomes
                ' 2.
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DIASF").Total = C_FALTAS.Cap1
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If

            Else

                ' Without a capture, DIASF supplies the days and Cap1 keeps a copy of them.
                C_FALTAS.Cap1 = mCONCEPTOS("DIASF").Total
                C_FALTAS.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            C_FALTAS.Exento = 0
            ' With Exento at zero, Gravado carries the same negative amount as Total.
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sickness incapacity, concept 02B. It follows the 02A pattern with DINCAP as the day counter:
    ''' captured Cap1 days are deducted at the daily salary, and Cap2 or Cap3 are used as given.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02B")

            If C_FALTAS.Capturado = True Then
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DINCAP").Total = C_FALTAS.Cap1
                    ' The sign is flipped so the result is a deduction; 3 days at 200 gives −600.
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If
            Else
                ' Uncaptured days come from DINCAP.Total, which the captured path above also
                ' writes.
                C_FALTAS.Cap1 = mCONCEPTOS("DINCAP").Total
                C_FALTAS.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02B_IncapEG : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity incapacity, concept 02C, with DIASM as the day counter. The rules are the same as
    ''' 02A: Cap1 days are deducted at the daily salary, and Cap2 or Cap3 are used as given.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02C")

            If C_FALTAS.Capturado = True Then
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DIASM").Total = C_FALTAS.Cap1
                    ' Cap1 days times the daily salary, negated.
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If
            Else
                ' Without a capture, the DIASM days are copied back into Cap1 before pricing them.
                C_FALTAS.Cap1 = mCONCEPTOS("DIASM").Total
                C_FALTAS.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Work-risk incapacity, concept 02D, with DIAST as the day counter. Captured Cap1 days are
    ''' negated at the daily salary, and Cap2 or Cap3 amounts are copied unchanged.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02D")

            If C_FALTAS.Capturado = True Then
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DIAST").Total = C_FALTAS.Cap1
                    ' For example, 4 days at 250 gives −1000 and DIAST.Total becomes 4.
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If
            Else
                ' The uncaptured path reads DIAST, so any earlier value in that counter drives
                ' this deduction.
                C_FALTAS.Cap1 = mCONCEPTOS("DIAST").Total
                C_FALTAS.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02D_IncapRT : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Solidarity leave, concept 02E, with DIASO as the day counter. It uses the same deduction
    ''' pattern as 02A.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02E")

            If C_FALTAS.Capturado = True Then
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DIASO").Total = C_FALTAS.Cap1
                    ' Deducted days are priced at the current daily salary.
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If
            Else
                ' DIASO.Total supplies the days when nothing was captured.
                C_FALTAS.Cap1 = mCONCEPTOS("DIASO").Total
                C_FALTAS.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & excep.Message)
        End Try

    End Function
    ''' <summary>
    ''' Unpaid leave, concept 02F, with DIASP as the day counter. Cap1 days are deducted at the
    ''' daily salary, and Cap2 or Cap3 are used as given.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02F")

            If C_FALTAS.Capturado = True Then
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DIASP").Total = C_FALTAS.Cap1
                    ' For example, 1 day at 320 gives −320.
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If
            Else
                ' When nothing was captured, the days are taken from DIASP.
                C_FALTAS.Cap1 = mCONCEPTOS("DIASP").Total
                C_FALTAS.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Late arrivals, concept 02G, with DIASR as the counter. A captured Cap1 value is priced as
    ''' whole days at the daily salary and negated.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02G")

            If C_FALTAS.Capturado = True Then
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DIASR").Total = C_FALTAS.Cap1
                    ' For example, Cap1 = 0.5 at a daily salary of 300 gives −150, because the
                    ' value is multiplied without rounding.
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If
            Else
                ' Uncaptured days come from DIASR.Total.
                C_FALTAS.Cap1 = mCONCEPTOS("DIASR").Total
                C_FALTAS.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02G_Retardos : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Suspension, concept 02H, with DIASS as the day counter. It uses the same deduction pattern
    ''' as 02A.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02H")

            If C_FALTAS.Capturado = True Then
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DIASS").Total = C_FALTAS.Cap1
                    ' For example, 3 days at 280 gives −840 and DIASS.Total becomes 3.
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If
            Else
                ' DIASS.Total supplies the days when nothing was captured.
                C_FALTAS.Cap1 = mCONCEPTOS("DIASS").Total
                C_FALTAS.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02H_Suspendido : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured Cap1 days are paid at the daily salary, like days not captured, which are read
    ''' from DIASC.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02I")

            If C_FALTAS.Capturado = True Then
                ' Unlike 02A–02H, the sign is not flipped, so the amount is a payment; Cap2 and
                ' Cap3 still take priority in that order when Cap1 is zero.
                If C_FALTAS.Cap1 <> 0 Then

                    mCONCEPTOS("DIASC").Total = C_FALTAS.Cap1
                    C_FALTAS.Total = C_FALTAS.Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf C_FALTAS.Cap2 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap2

                ElseIf C_FALTAS.Cap3 <> 0 Then

                    C_FALTAS.Total = C_FALTAS.Cap3

                Else

                    C_FALTAS.Total = 0

                End If
            Else
                C_FALTAS.Cap1 = mCONCEPTOS("DIASC").Total
                C_FALTAS.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity leave, concept 02P. A captured Cap1 is used directly as the Total amount with no
    ''' salary multiplication, and Cap2 and Cap3 are ignored. Without a capture, DPXP supplies days
    ''' priced at the daily salary.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim C_FALTAS As CLS_CONCEPTO = mCONCEPTOS("02P")

            If C_FALTAS.Capturado = True Then
                If C_FALTAS.Cap1 <> 0 Then

                    ' For example, a captured Cap1 of 900 becomes a Total of 900, not 900 days.
                    C_FALTAS.Total = C_FALTAS.Cap1
                Else

                    C_FALTAS.Total = 0

                End If
            Else

                ' For example, 5 DPXP days at 300 gives a Total of 1500.
                C_FALTAS.Cap1 = mCONCEPTOS("DPXP").Total
                C_FALTAS.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

            End If

            C_FALTAS.Exento = 0
            C_FALTAS.Gravado = C_FALTAS.Total - C_FALTAS.Exento

        Catch excep As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Commissions, concept 03. The Capturado flag is not checked, and the Total is the first
    ''' non-zero of Cap1, Cap2 or Cap3.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ' If all three captures are zero, Total is not reset and keeps whatever value it
                ' already held.
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' The amount is added to PGR1, so each call adds again; running this twice adds
                ' the commission to PGR1 twice.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch excep As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra quarter-shifts, concept 04: a captured count is priced at a rate from the global
    ''' parameters, plus an optional fixed amount.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                ' Resetting Total first means an uncaptured concept always ends at zero.
                .Item("04").Total = 0

                If .Item("04").Capturado = True Then
                    ' Cap1 is a count times the gPARAMS02.CuartosExtras rate, and Cap2 is added on
                    ' top: 3 × 50 + 20 = 170.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                End If

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch excep As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pending days, concept 05, with the day count kept in DPEND. The days are either captured, or
    ''' derived for a worker who had no pay in the previous period and whose last movement (A or R)
    ''' fell inside that period. The amount paid is added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' DPEND is cleared up front, so when no rule below applies it ends at zero.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado = True Then

                    If .Item("DPEND").Cap1 <> 0 Then

                        ' If DPEND is captured but Cap1 is zero, neither DPEND nor concept 05 is
                        ' written here, and 05 keeps its prior Total.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If

                Else

                    ' The derived path needs zero previous-period pay and a last movement code of
                    ' "A" or "R".
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                        If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then

                            'Encontro una fecha en el limite de fechas
                            'Entonces la dif de dias debe ser:
                            'fecha_fin_periodo_anterior - dia_anterior_a_fecha_de_reingreso

                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                            ' The count is the gap from the last movement date to the current
                            ' period start, with negatives clamped to zero. For example, a
                            ' movement on the 10th and a period starting on the 16th gives 6 days.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If

                            .Item("05").Cap1 = .Item("DPEND").Total
                            ' For example, 6 days at a daily salary of 300 gives a Total of 1800.
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                        End If

                    End If

                End If

                ' The add to PGR1 runs on every path, including when 05 was left unchanged above.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch excep As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Infonavit refund, concept 06, paid as a fully exempt amount.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("06").Capturado = True Then
                    ' Only a captured concept takes Cap1; otherwise Total keeps the value it
                    ' already had.
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' The whole amount is exempt and nothing is taxable, the reverse of the other
                ' concepts here.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch excep As Exception
            ' As in the other methods, the error is shown and the concept keeps any values written
            ' before it.
            MessageBox.Show("p_06_RembolsoInfonavit : " & excep.Message)
        End Try

    End Function

#End Region

End Class

End Namespace
