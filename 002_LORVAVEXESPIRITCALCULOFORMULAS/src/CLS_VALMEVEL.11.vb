' Computes one worker's payroll concepts for a period and writes each result into the shared
' concept collection instead of returning it. Each method follows the same pattern. If the concept
' was captured by hand, the first nonzero capture field wins: Cap1 is a day or unit count, and
' Cap2 or Cap3 is a fixed amount. Otherwise a day count is read back from a counter concept and
' priced at the worker's daily wage. Counter concepts such as DNOM, SEPD, DVIG and the DIAS*
' entries are shared state: captured counts are written into them and uncaptured paths read them.
' Methods 01, 03, 04, 05, 06 and 07 add their Total to the PGR1 accumulator, while the 02 family
' does not. Each method catches its own exceptions and shows them in a message box, so values set
' before a failure remain.
Imports System.Windows.Forms

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO
    Dim OPERACION As String

#Region " ===== PRESTACIONES ====="
    ''' <summary>
    ''' Computes base salary concept 01 and adds it to PGR1. A captured Cap1 is a day count priced
    ''' at SueldoDiario and also becomes the DNOM total. Otherwise a nonzero Cap2 is taken as a
    ''' fixed amount. When the concept is not captured, days come from DNOM or DVIG, and a wage
    ''' change inside the period splits them between the new and previous daily rate.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' Only Cap1 and then Cap2 are consulted for this concept; Cap3 is never read here.
            If CONCEPTOS.Item("01").Capturado Then
                If CONCEPTOS.Item("01").Cap1 <> 0 Then
                    ' p_02_SeptimoDia adds its captured days onto DNOM, so if that method runs
                    ' before this one, its days are replaced by this assignment.
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                    ' Example: Cap1 of 15 days at SueldoDiario 300 gives Total 4500.
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                    ' A nonzero Cap2 is the amount itself, and no day count is written to DNOM on
                    ' this path.
                    CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                Else
                    CONCEPTOS.Item("01").Total = 0
                End If
            Else
                ' PagoVigencia "NO" selects the DNOM day count; any other value selects DVIG. The
                ' chosen count is stored in Cap1 so the concept records the days it was priced
                ' from.
                If gPARAMS02.PagoVigencia = "NO" Then
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DNOM").Total
                Else
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                End If

                ' With a movement inside the period, DiasMovimiento days are paid at the current
                ' SueldoDiario and the rest of DVIG at SalarioAnterior. This branch ignores Cap1
                ' and uses DVIG even when PagoVigencia is "NO".
                If TRABAJADOR.MovimientoEnPeriodoActual(TRABAJADOR, PERIODO.FechaInicial, PERIODO.FechaFinal) Then
                    Dim DiasBaja As Integer = 0
                    ' One day is removed from the new-wage days in one case only. The period must
                    ' be a 16-day QUINCENAL that ends the month, the worker's CategoriaFactor must
                    ' be "C", and PagoConfianza must be on.
                    If PERIODO.Categoria = "QUINCENAL" And PERIODO.Dias = 16 And _
                     TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And _
                     PERIODO.IsMesFin Then DiasBaja = 1

                    ' Example: SueldoDiario 300, DiasMovimiento 6, SalarioAnterior 250, DVIG 15
                    ' and DiasBaja 0 give 300*6 + 250*(15-6) = 1800 + 2250 = 4050. With DiasBaja 1
                    ' and DVIG 16 the result is 300*5 + 250*(16-5) = 1500 + 2750 = 4250.
                    Dim SueldoActual As Double = TRABAJADOR.SueldoDiario * (TRABAJADOR.DiasMovimiento - DiasBaja)
                    ' If DiasMovimiento minus DiasBaja is larger than DVIG, this previous-wage
                    ' part comes out negative and lowers the total.
                    Dim SueldoAnterior As Double = TRABAJADOR.SalarioAnterior * (CONCEPTOS.Item("DVIG").Total - (TRABAJADOR.DiasMovimiento - DiasBaja))
                    CONCEPTOS.Item("01").Total = SueldoActual + SueldoAnterior
                Else
                    ' Without a movement, all days chosen above are priced at the current daily
                    ' wage.
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                End If
            End If

            ' No part of the salary is exempt, so Gravado always equals Total.
            CONCEPTOS.Item("01").Exento = 0
            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento

            ' This method only adds to PGR1 and never resets it, so running it twice for the same
            ' worker without clearing PGR1 counts the salary twice.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01").Total
        Catch ex As Exception
            ' The exception is shown and swallowed, so assignments made before it stay in the
            ' collection and the caller is not told of the failure.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 02 from captured days or from the SEPD counter, priced at SueldoDiario.
    ''' Unlike 01, its result is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim psCONC As CLS_CONCEPTO
            psCONC = mCONCEPTOS.Item("02")

            If psCONC.Capturado Then
                If psCONC.Cap1 <> 0 Then
                    ' Captured days are added onto DNOM, the day count p_01_Sueldo reads when its
                    ' own concept is not captured, and SEPD is set to the same count.
                    psCONC.Total = (psCONC.Cap1 * mTRABAJADOR.SueldoDiario)
                    mCONCEPTOS.Item("DNOM").Total += psCONC.Cap1
                    mCONCEPTOS.Item("SEPD").Total = psCONC.Cap1
                ElseIf psCONC.Cap2 <> 0 Then
                    ' Cap2 and then Cap3 are fixed amounts, checked only when Cap1 is zero.
                    psCONC.Total = psCONC.Cap2
                ElseIf psCONC.Cap3 <> 0 Then
                    psCONC.Total = psCONC.Cap3
                Else
                    psCONC.Total = 0
                End If
            Else
                ' With PagoVigencia "NO" the count is SEPD's Cap1; otherwise it is SEPD's Total.
                ' Example: 1 day at SueldoDiario 300 gives 300.
                If gPARAMS02.PagoVigencia = "NO" Then
                    psCONC.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    psCONC.Cap1 = mCONCEPTOS("SEPD").Total
                End If

                psCONC.Total = (psCONC.Cap1 * mTRABAJADOR.SueldoDiario)
            End If

            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02A is a deduction for DIASF days. Captured Cap1 days are written into DIASF, and
    ''' the uncaptured path reads DIASF back, so one counter feeds both paths.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02A")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASF").Total = CONC.Cap1
                    ' Multiplying by -1 makes the days a deduction: 2 days at SueldoDiario 300
                    ' gives -600.
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    ' Cap2 or Cap3 amounts are stored as entered without the sign flip, so the
                    ' typed sign is what ends up in Total.
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                ' Cap1 is refreshed from DIASF so the concept records its days. A DIASF of 0
                ' simply gives a Total of 0.
                CONC.Cap1 = mCONCEPTOS("DIASF").Total
                CONC.Total = (mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            ' Exento stays 0, so the whole deduction is Gravado. As in every 02 method, nothing is
            ' added to PGR1.
            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02B follows the same captured and uncaptured pattern as 02A, using the DINCAP
    ''' counter.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02B")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DINCAP").Total = CONC.Cap1
                    ' Example: 3 days at SueldoDiario 250 gives -750.
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                ' DINCAP is where a captured Cap1 for this concept is stored, so this path prices
                ' that same count when the concept is not captured.
                CONC.Cap1 = mCONCEPTOS("DINCAP").Total
                CONC.Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02C follows the 02A pattern with the DIASM counter, so Total is the negated product
    ''' of days and SueldoDiario.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02C")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASM").Total = CONC.Cap1
                    ' Example: 7 days at SueldoDiario 200 gives -1400.
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                CONC.Cap1 = mCONCEPTOS("DIASM").Total
                ' A DIASM of 0 yields a Total of 0 rather than an error.
                CONC.Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02D uses the DIAST counter the same way: Cap1 days take precedence over Cap2, which
    ''' takes precedence over Cap3.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02D")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = CONC.Cap1
                    ' Example: 4 days at SueldoDiario 300 gives -1200.
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                CONC.Cap1 = mCONCEPTOS("DIAST").Total
                CONC.Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02E uses the DIASO counter with the same negative day pricing.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02E")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASO").Total = CONC.Cap1
                    ' Example: 1 day at SueldoDiario 300 gives -300.
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                CONC.Cap1 = mCONCEPTOS("DIASO").Total
                CONC.Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02F uses the DIASP counter with the same negative day pricing.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02F")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = CONC.Cap1
                    ' Example: 2 days at SueldoDiario 180 gives -360.
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                CONC.Cap1 = mCONCEPTOS("DIASP").Total
                CONC.Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02G uses the DIASR counter, priced like the other 02 deductions at the daily wage.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02G")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASR").Total = CONC.Cap1
                    ' Example: 1 day at SueldoDiario 320 gives -320.
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                CONC.Cap1 = mCONCEPTOS("DIASR").Total
                CONC.Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02H uses the DIASS counter with the same negative day pricing.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02H")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = CONC.Cap1
                    ' Example: 5 days at SueldoDiario 200 gives -1000.
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                CONC.Cap1 = mCONCEPTOS("DIASS").Total
                CONC.Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02I uses the DIASC counter. Unlike the other 02 methods, it produces a positive
    ''' amount on both paths.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02I")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    ' The captured day count goes to DIASC and is paid as a positive amount at
                    ' the current daily wage, as on the uncaptured path.
                    mCONCEPTOS.Item("DIASC").Total = CONC.Cap1
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                CONC.Cap1 = mCONCEPTOS("DIASC").Total
                ' Example: a DIASC of 2 days at SueldoDiario 300 gives +600.
                CONC.Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02J uses the DIASX counter with the same negative day pricing as 02A.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONC As CLS_CONCEPTO
            CONC = mCONCEPTOS.Item("02J")

            If CONC.Capturado Then
                If CONC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASX").Total = CONC.Cap1
                    CONC.Total = (CONC.Cap1 * mTRABAJADOR.SueldoDiario * -1)
                ElseIf CONC.Cap2 <> 0 Then
                    CONC.Total = CONC.Cap2
                ElseIf CONC.Cap3 <> 0 Then
                    CONC.Total = CONC.Cap3
                Else
                    CONC.Total = 0
                End If
            Else
                CONC.Cap1 = mCONCEPTOS("DIASX").Total
                ' Example: 3 days at SueldoDiario 300 gives -900.
                CONC.Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1)
            End If

            CONC.Exento = 0
            CONC.Gravado = CONC.Total - CONC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 03 takes the first nonzero of Cap1, Cap2 and Cap3 as its amount and adds it to PGR1.
    ''' It does not check Capturado.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' If all three fields are zero, Total keeps whatever value it already had, and
                ' that value is still added to PGR1 below.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 04 prices Cap1 units at gPARAMS02.CuartosExtras and adds Cap2 as an extra amount,
    ''' but only when the concept is captured.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    ' Example: Cap1 3 with CuartosExtras 50 gives 150, and Cap2 20 then makes 170.
                    ' If Cap1 is 0, Total is not overwritten, so Cap2 is added onto the existing
                    ' Total.
                    If .Item("04").Cap1 <> 0 Then .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                End If

                ' An uncaptured concept keeps its existing Total, which is still added to PGR1.
                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 05 pays pending days, priced at SueldoDiario and added to PGR1. The days are either
    ''' captured in DPEND.Cap1 or derived from the worker's last movement date. Derivation needs
    ''' PercPeriodoAnt 0, a last movement of "A" or "R", and a movement date inside the previous
    ''' period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' DPEND is cleared first, so a count from an earlier run does not remain when
                ' neither branch below sets it.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then
                    ' A captured DPEND with Cap1 0 leaves DPEND at 0 and concept 05 unchanged.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf (mTRABAJADOR.PercPeriodoAnt = 0) And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' The derived branch runs only when DPEND is not captured, and both date
                    ' bounds of the previous period are inclusive.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts calendar days between the two dates.
                        ' Example: a last movement on the 10th and a period start on the 16th give
                        ' 6 days, which is 1800 at SueldoDiario 300.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                ' When no branch sets concept 05, its existing Total is still added to PGR1.
                .Item("PGR1").Total += .Item("05").Total

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 06 works like 03: the first nonzero of Cap1, Cap2 and Cap3 becomes Total. There is
    ''' no Capturado check and no reset when all three are zero.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                ' The amount is added to PGR1 whether or not any capture field was set.
                .Item("PGR1").Total += .Item("06").Total

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 07 prices Cap1 days at SueldoDiario plus the fixed Cap2 amount, only when captured,
    ''' and adds the result to PGR1.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Example: Cap1 2 at SueldoDiario 300 plus Cap2 100 gives 700. When the concept is
                ' not captured, Total keeps its previous value and that value is added to PGR1.
                If .Item("07").Capturado Then _
                 .Item("07").Total = (.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2
                .Item("PGR1").Total += .Item("07").Total

                ' As in every method here, Exento is fixed at 0, so Gravado equals Total.
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " + ex.Message)
        End Try
    End Function
#End Region
End Class
