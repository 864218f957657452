' Computes payroll concepts for one worker in one period. Each public function fills the Total,
' Exento and Gravado of one concept in the shared concept collection, either from captured values
' (Cap1, Cap2, Cap3) or from day counters kept in other entries of the same collection, such as
' DVIG, SEPD, DIASF or DPXP. Several functions also write to shared entries: DNOM gets day counts
' and PGR1 gets running sums. The result therefore depends on the order in which the caller runs
' them and on what earlier steps left in those entries. Every function catches its own exception
' and shows it in a message box, so a failure leaves the collection partly updated and the next
' formula still runs.
Imports System.Windows.Forms
Imports Consoft_Logic
Imports Consoft

Partial Public Class CLS_CRYSTAL_SYMERIO
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Salary concept 01. When captured, Cap1 is a day count priced at the daily salary, and Cap2
    ''' is a fixed amount used only when Cap1 is zero. When not captured, the day count comes from
    ''' DVIG. If the worker had a movement inside the period, those days are split between the
    ''' current and the previous salary.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO


            'se utilizara tambien en la formula detaller
            If CPTS.Item("01").Capturado Then
                'Calculando con Dias
                If CPTS.Item("01").Cap1 <> 0 Then
                    ' DNOM is overwritten here, while the seventh-day formula adds to it with +=.
                    ' If this runs first, DNOM ends as salary days plus seventh days.
                    CPTS.Item("DNOM").Total = CPTS.Item("01").Cap1
                    CPTS.Item("01").Total = TRA.SueldoDiario * CPTS.Item("01").Cap1
                ElseIf CPTS.Item("01").Cap2 <> 0 Then
                    CPTS.Item("01").Total = CPTS.Item("01").Cap2
                Else
                    CPTS.Item("01").Total = 0
                End If
            Else

                ' Cap1 takes the DVIG total under either PagoVigencia setting. This stored day
                ' count is what the no-movement branch multiplies below.
                If gPARAMS02.PagoVigencia = "NO" Then
                    CPTS.Item("01").Cap1 = CPTS.Item("DVIG").Total
                Else
                    CPTS.Item("01").Cap1 = CPTS.Item("DVIG").Total
                End If

                ' The split uses TRA.DiasMovimiento as the days at the new salary. The rest of
                ' DVIG is paid at SalarioAnterior.
                If TRA.MovimientoEnPeriodoActual(TRA, PER.FechaInicial, PER.FechaFinal) Then
                    Dim Descuento As Integer = 0
                    ' And does not short-circuit, so every operand is evaluated. The discount
                    ' applies only to a period whose category starts with Q and that has 16 days,
                    ' for category C workers, with PagoConfianza on, at month end.
                    Dim PagoQuincenaConfianza As Boolean = Mid(PER.Categoria, 1, 1) = "Q" And PER.Dias = 16 And TRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And PER.IsMesFin
                    If PagoQuincenaConfianza Then Descuento = 1
                    'nuevo sueldo
                    Dim SueldoActual As Double = TRA.SueldoDiario * (TRA.DiasMovimiento - Descuento)
                    'sueldo anterior
                    Dim SueldoAnterior As Double = TRA.SalarioAnterior * (CPTS.Item("DVIG").Total - (TRA.DiasMovimiento - Descuento))
                    ' Example: DVIG 15, DiasMovimiento 5, no discount, new daily 200, previous 180
                    ' gives 200*5 + 180*10 = 2800. With the discount of 1 it gives 200*4 + 180*11
                    ' = 2780, so one day moves to the previous salary.
                    CPTS.Item("01").Total = SueldoActual + SueldoAnterior
                Else
                    'Ninguno de los dos sueldos es nuevo
                    CPTS.Item("01").Total = TRA.SueldoDiario * CPTS.Item("01").Cap1
                End If
            End If
            ' Nothing is exempt, so Gravado equals Total.
            CPTS.Item("01").Exento = 0
            CPTS.Item("01").Gravado = CPTS.Item("01").Total - CPTS.Item("01").Exento
            ' PGR1 is only ever increased in this file, by concepts 01, 01A, 01B, 03 and 04.
            ' Running a formula twice without resetting PGR1 adds its Total twice.
            CPTS.Item("PGR1").Total += CPTS.Item("01").Total
        Catch ex As Exception
            ' An exception here skips the PGR1 update, so PGR1 lacks this concept.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fee concept 01A. A captured Cap1 is taken as the amount; otherwise the worker's monthly
    ''' salary is used, with no proration by days.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            If CPTS.Item("01A").Capturado Then
                CPTS.Item("01A").Total = CPTS.Item("01A").Cap1
            Else
                CPTS.Item("01A").Total = TRA.SueldoMensual
            End If
            ' This is added before Exento and Gravado are set; neither step reads the other, so
            ' the order here does not change the result.
            CPTS.Item("PGR1").Total += CPTS.Item("01A").Total
            CPTS.Item("01A").Exento = 0
            CPTS.Item("01A").Gravado = CPTS.Item("01A").Total - CPTS.Item("01A").Exento
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 01B. Only a captured Cap1 sets Total. When it is not captured, Total keeps whatever
    ''' value it already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CPTS.Item("01B").Capturado Then
                CPTS.Item("01B").Total = CPTS.Item("01B").Cap1
            End If
            CPTS.Item("PGR1").Total += CPTS.Item("01B").Total
            CPTS.Item("01B").Exento = 0
            CPTS.Item("01B").Gravado = CPTS.Item("01B").Total - CPTS.Item("01B").Exento
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day concept 02. Captured Cap1 is days, Cap2 and Cap3 are fixed amounts, and the
    ''' first non-zero one wins. When not captured, the days come from SEPD. This concept is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ' This adds to the days the salary formula wrote into DNOM. Example: 15 salary
                    ' days and Cap1 2 leave DNOM at 17.
                    mCONCEPTOS.Item("DNOM").Total += CPTO.Cap1
                    '20070921 se esta utilizando en OBRA para hacer distribuciones
                    'el PROCESO SE AGREGO: Antes de p_02_SeptimoDia de formulas
                    mCONCEPTOS.Item("SEPD").Total = CPTO.Cap1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                ' With PagoVigencia "NO" the days come from SEPD.Cap1; any other value uses
                ' SEPD.Total. Example: SEPD.Total 2 at daily 200 gives 400.
                If gPARAMS02.PagoVigencia = "NO" Then
                    CPTO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                Else
                    CPTO.Cap1 = mCONCEPTOS.Item("SEPD").Total
                End If
                CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absence concept 02A. Day counts are turned into a negative amount so the concept
    ''' reduces pay. Example: Cap1 2 at daily 200 gives -400, and DIASF becomes 2.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02A")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASF").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    ' Cap2 and Cap3 are copied as entered with no sign change, so their sign
                    ' decides whether they reduce pay.
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIASF").Total
                ' Both sides of the 15-day test compute the same value, DIASF days times daily
                ' salary times -1.
                If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                    CPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                Else
                    CPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sick leave concept 02B, same scheme as 02A with DINCAP as the day counter. Captured days are
    ''' written into DINCAP; when not captured, DINCAP is read back and priced negatively.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02B")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DINCAP").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                ' Example: DINCAP 3 at daily 150 gives -450. Zero days give 0.
                CPTO.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity leave concept 02C, same scheme with DIASM as the day counter. Days become a
    ''' negative amount, while Cap2 or Cap3 amounts keep their sign.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02C")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASM").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIASM").Total
                CPTO.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk leave concept 02D, same scheme with DIAST as the day counter. Captured Cap1 is
    ''' stored in DIAST, and the uncaptured path reads it back.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02D")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIAST").Total
                CPTO.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02E, same scheme with DIASO as the day counter. Days are priced at the daily salary
    ''' and negated.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02E")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASO").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIASO").Total
                CPTO.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid leave concept 02F, same scheme with DIASP as the day counter. A captured Cap1 of 4 at
    ''' daily 100 gives -400 and sets DIASP to 4.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02F")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIASP").Total
                CPTO.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Late arrivals concept 02G, same scheme with DIASR as the day counter. Late arrivals are
    ''' counted in the same units as the other day counters and priced at the full daily salary.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02G")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASR").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIASR").Total
                CPTO.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension concept 02H, same scheme with DIASS as the day counter. Days become a negative
    ''' amount.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02H")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIASS").Total
                CPTO.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid leave concept 02I with DIASC as the day counter. Captured Cap1 days give a negative
    ''' amount. The uncaptured path below multiplies without -1, so positive DIASC days give a
    ''' positive amount.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02I")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASC").Total = CPTO.Cap1
                    CPTO.Total = CPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIASC").Total
                ' Example: DIASC 2 at daily 200 gives +400 here, while capturing Cap1 2 gives
                ' -400.
                CPTO.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave concept 02P. A captured Cap1 is an amount, not days, and no day counter is
    ''' written. When not captured, the DPXP days are priced at the daily salary with a positive
    ''' sign.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02P")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    CPTO.Total = CPTO.Cap1
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total
                ' Example: DPXP 5 at daily 200 gives 1000.
                CPTO.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-for-vacation concept 02J, same scheme with DIASX as the day counter. Captured days are
    ''' stored in DIASX and priced negatively.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02J")
            If CPTO.Capturado Then
                If CPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASX").Total = CPTO.Cap1
                    CPTO.Total = (CPTO.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                ElseIf CPTO.Cap2 <> 0 Then
                    CPTO.Total = CPTO.Cap2
                ElseIf CPTO.Cap3 <> 0 Then
                    CPTO.Total = CPTO.Cap3
                Else
                    CPTO.Total = 0
                End If
            Else
                CPTO.Cap1 = mCONCEPTOS.Item("DIASX").Total
                CPTO.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CPTO.Exento = 0
            CPTO.Gravado = CPTO.Total - CPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions concept 03. The captured flag is not checked; the first non-zero of Cap1, Cap2,
    ''' Cap3 becomes Total. Example: Cap1 0 and Cap2 500 give 500. If all three are zero, Total
    ''' keeps its previous value and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CPTOS.Item("03").Cap1 <> 0 Then
                CPTOS.Item("03").Total = CPTOS.Item("03").Cap1
            ElseIf CPTOS.Item("03").Cap2 <> 0 Then
                CPTOS.Item("03").Total = CPTOS.Item("03").Cap2
            ElseIf CPTOS.Item("03").Cap3 <> 0 Then
                CPTOS.Item("03").Total = CPTOS.Item("03").Cap3
            End If
            CPTOS.Item("PGR1").Total += CPTOS.Item("03").Total
            CPTOS.Item("03").Exento = 0
            CPTOS.Item("03").Gravado = CPTOS.Item("03").Total - CPTOS.Item("03").Exento
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Extra rooms concept 04. Captured input is a room count priced at gPARAMS02.CuartosExtras
    ''' plus an extra amount in Cap2. Otherwise the count and cost come from
    ''' CLS_CALCULO.CalculoCuartosExtras for the worker's company, key and period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tbCUARTO_EXTRA As New DataTable
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim PER As CLS_PERIODO = mPERIODO
            Dim rowCUARTO_EXTRA As DataRow
            Dim costoCuartoExtra As Double = 0
            Dim totalCuartosExtra As Integer = 0

            ' Total is reset first, so a null result from the lookup leaves 0 rather than a value
            ' from an earlier run.
            CPTOS.Item("04").Total = 0
            If CPTOS.Item("04").Capturado Then
                ' Example: Cap1 3 rooms at a CuartosExtras value of 50 plus Cap2 20 gives 170.
                CPTOS.Item("04").Total = CPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                CPTOS.Item("04").Total += CPTOS.Item("04").Cap2
            Else
                tbCUARTO_EXTRA = CLS_CALCULO.CalculoCuartosExtras(TRA.ClaveCompania.Trim, TRA.Clave.Trim, PER.FechaInicial, PER.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                ' When the lookup returns Nothing, Cap1 is left untouched and Total stays at 0.
                If Not tbCUARTO_EXTRA Is Nothing Then

                    If tbCUARTO_EXTRA.Rows.Count > 0 Then
                        ' Only the first row is read; any further rows are ignored.
                        rowCUARTO_EXTRA = tbCUARTO_EXTRA.Rows(0)
                        ' IIf evaluates both branches before choosing. A DBNull column becomes 0,
                        ' and the chosen value is converted implicitly to the Double or Integer
                        ' local.
                        costoCuartoExtra = IIf(IsDBNull(rowCUARTO_EXTRA.Item("COSTO_TOTAL")) = False, rowCUARTO_EXTRA.Item("COSTO_TOTAL"), 0)
                        totalCuartosExtra = IIf(IsDBNull(rowCUARTO_EXTRA.Item("TOTAL_CUARTOS")) = False, rowCUARTO_EXTRA.Item("TOTAL_CUARTOS"), 0)
                    End If

                    ' An empty table still reaches here with both locals at 0, so Cap1 and Total
                    ' are both set to 0.
                    CPTOS.Item("04").Cap1 = totalCuartosExtra
                    CPTOS.Item("04").Total = costoCuartoExtra
                End If

            End If
            ' The extra-room amount joins the PGR1 sum like salary, fees and commissions.
            CPTOS.Item("PGR1").Total += CPTOS.Item("04").Total
            CPTOS.Item("04").Exento = 0
            CPTOS.Item("04").Gravado = CPTOS.Item("04").Total - CPTOS.Item("04").Exento
        Catch ex As Exception
            ' On failure the message names the concept. Depending on where it failed, Cap1, Total
            ' and PGR1 may be left in any state reached before the error.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
