' Computes payroll concepts for one worker in one period. Every function reads and writes entries
' of the shared concept collection, looked up by code: the concept's own entry (Cap1/Cap2/Cap3 as
' captured input, plus Total, Exento and Gravado) and helper entries holding day counts such as
' DNOM, DVIG and SEPD. The earning functions 01, 03, 04, 05 and 06 also add their total to PGR1.
' Because functions share these day-count entries, call order matters: p_02_SeptimoDia adds to
' DNOM, which p_01_Sueldo reads when not captured, and each absence function publishes its
' captured days for later runs. None returns a value. Exceptions are shown in a message box and
' swallowed, so the collection may be left half-updated.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Computes concept "01" from the daily wage. When captured, Cap1 is days times SueldoDiario,
    ''' Cap2 is a fixed total, otherwise zero. When not captured, days come from DNOM or DVIG. If
    ''' the worker had a movement in the period, pay is split between the current and the previous
    ''' wage. The mANUALES, mSALDOS and mTIEMPoEXTRA arguments are not read here.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim obj As CLS_TRABAJADORc : obj = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS : CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO : PERIODO = mPERIODO
            ' Captured input wins over automatic calculation. Within it, the first nonzero of Cap1
            ' or Cap2 decides the branch.
            If CONCEPTOS.Item("01").Capturado = True Then
                If CONCEPTOS.Item("01").Cap1 <> 0 Then
                    ' DNOM is overwritten, not accumulated, with the captured days.
                    ' p_02_SeptimoDia may later add seventh-day days on top of this.
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1 ''Dias Nominales trabajador
                    ' Example: Cap1 15 and SueldoDiario 300 give Total 4500.
                    CONCEPTOS.Item("01").Total = obj.SueldoDiario * CONCEPTOS.Item("01").Cap1 ''Dias Nominales trabajador * sueldo diario
                ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                    CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                Else
                    CONCEPTOS.Item("01").Total = 0
                End If
            Else
                ' Exact string comparison: only the value "NO" uses nominal days; any other value,
                ' including empty, uses days of vigency.
                If gPARAMS02.PagoVigencia = "NO" Then 'Se normaliza
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DNOM").Total 'Dias Nominales trabajador
                Else
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total 'Dias de vigencia de trabajador
                End If
                Dim PERC_CC As Double
                Dim PERC_SC As Double
                ' Reset on every call so the one-day adjustment only applies when the condition
                ' below holds for this period.
                Dim LIQ_POR_AJUSTE_DIAS_MES As Integer : LIQ_POR_AJUSTE_DIAS_MES = 0
                If obj.MovimientoEnPeriodoActual(obj, PERIODO.FechaInicial, PERIODO.FechaFinal) = True Then
                    ' VB And evaluates all five operands. The day is trimmed only for a 16-day
                    ' fortnight that closes a month, for a worker with CategoriaFactor "C" when
                    ' gPARAMS02.PagoConfianza is on.
                    If PERIODO.Categoria = "QUINCENAL" And PERIODO.Dias = 16 And obj.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And PERIODO.IsMesFin Then
                        LIQ_POR_AJUSTE_DIAS_MES = 1
                    End If

                    ' Days after the movement are paid at the current wage. Example: SueldoDiario
                    ' 300, DiasMovimiento 5, adjustment 0 gives 1500. With adjustment 1 the same
                    ' worker gets 300 × 4 = 1200.
                    PERC_CC = obj.SueldoDiario * (obj.DiasMovimiento - LIQ_POR_AJUSTE_DIAS_MES)
                    ' The remaining days of vigency are paid at the prior wage. This always uses
                    ' DVIG, whatever PagoVigencia says. Example: SalarioAnterior 250, DVIG 15,
                    ' DiasMovimiento 5 gives 250 × 10 = 2500, so Total becomes 4000.
                    PERC_SC = obj.SalarioAnterior * (CONCEPTOS.Item("DVIG").Total - (obj.DiasMovimiento - LIQ_POR_AJUSTE_DIAS_MES))
                    CONCEPTOS.Item("01").Total = PERC_CC + PERC_SC
                Else
                    ' Uses the Cap1 just filled from DNOM or DVIG, so a zero day count yields a
                    ' zero total.
                    CONCEPTOS.Item("01").Total = obj.SueldoDiario * CONCEPTOS.Item("01").Cap1 'Sueldo Diario * Dias Capturados
                End If
            End If
            ' With Exento fixed at zero, Gravado always equals Total.
            CONCEPTOS.Item("01").Exento = 0
            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento

            ' PGR1 is accumulated with +=. Nothing here clears it, so a second call on the same
            ' collection adds the wage twice.
            CONCEPTOS.Item("PGR1").Total += CONCEPTOS.Item("01").Total 'PERCEPCIONES GRAVADAS

        Catch ex As Exception
            ' The message prefix identifies the failing concept. Any step already assigned keeps
            ' its new value.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seventh-day concept "02". Captured Cap1 is a day count paid at SueldoDiario,
    ''' and it also feeds DNOM and SEPD. Cap2 and Cap3 are taken as totals. When not captured, days
    ''' come from SEPD. Unlike p_01_Sueldo, the result is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO : oCONCEPTO = mCONCEPTOS.Item("02")
            If oCONCEPTO.Capturado = True Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario  'Total = dias aplicados x Sueldo Diario
                    ' DNOM is incremented here, so whether p_01_Sueldo sees these days depends on
                    ' which function runs first.
                    mCONCEPTOS.Item("DNOM").Total += oCONCEPTO.Cap1 'Dias a pagar nominales(Sin incluir los 7mos dias ) 
                    ' SEPD keeps only the count of seventh days, separate from DNOM.
                    mCONCEPTOS.Item("SEPD").Total = oCONCEPTO.Cap1 'Dias de 7mo dia (Solo el numero)
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2  'Total = total capturado
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3 'Total = Cantidad fija
                Else
                    oCONCEPTO.Total = 0 'Total = 0
                End If
            Else
                If gPARAMS02.PagoVigencia = "NO" Then 'Se normaliza
                    ' With PagoVigencia "NO" the day count is read from SEPD.Cap1. Otherwise it is
                    ' read from SEPD.Total, the same entry the captured branch fills.
                    oCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1 'Dias de 7mo dia (Solo el numero)
                Else
                    oCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Total  'Dias de 7mo dia (Solo el numero)
                End If
                ' Example: 2 seventh days at SueldoDiario 300 give Total 600.
                oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario 'Total = Dias de 7mo dia(Que encontro) x Sueldo diario
            End If
            mCONCEPTOS.Item("02").Exento = 0 'Monto exento es 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Absence concept "02A". In the captured branch, Cap1 days are stored in DIASF and charged as
    ''' a negative amount; Cap2 or Cap3 are used as entered, with no sign change. When not captured,
    ''' the day count is read back from DIASF. Example: 2 days at SueldoDiario 300 give Total -600,
    ''' and Gravado is also -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02A")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' Stores the captured days so a later uncaptured run can rebuild the amount
                    ' from DIASF.
                    mCONCEPTOS.Item("DIASF").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' Cap1 is refreshed from DIASF so the concept shows the days it was charged for.
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASF").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust, for concept "02B" with its day count kept in DINCAP. The
    ''' negative total reduces pay by the days times SueldoDiario.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02B")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' DINCAP is overwritten with the captured days, not added to.
                    mCONCEPTOS.Item("DINCAP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' With no capture, a zero or missing-days DINCAP entry gives a zero total.
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "02C", following the same day-count pattern with DIASM as the shared counter.
    ''' Captured days are negated and priced at the daily wage; captured amounts keep their sign.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02C")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' Publishes the captured days in DIASM for the uncaptured path of later runs.
                    mCONCEPTOS.Item("DIASM").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASM").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02D", same pattern with DIAST as the day counter. Example: 3 captured days at
    ''' SueldoDiario 250 give Total -750.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02D")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' DIAST receives the captured days before the amount is derived.
                    mCONCEPTOS.Item("DIAST").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIAST").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02E", same pattern with DIASO holding the days. Only Cap1 is treated as days; Cap2
    ''' and Cap3 are totals.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02E")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' Keeps the day count in DIASO so it survives into the uncaptured branch.
                    mCONCEPTOS.Item("DIASO").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASO").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "02F", same pattern with DIASP as the counter entry. The total is negative whenever
    ''' it comes from days.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02F")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' DIASP is set from the captured days, replacing any earlier value.
                    mCONCEPTOS.Item("DIASP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASP").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "02G", same pattern with DIASR holding the count. Cap1 is multiplied by the full
    ''' daily wage, so fractional values give proportional amounts.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02G")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' DIASR stores the captured count for the uncaptured path.
                    mCONCEPTOS.Item("DIASR").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASR").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "02H", same pattern with DIASS as the day counter. Captured days produce a negative
    ''' total; a captured Cap2 or Cap3 is copied as is.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02H")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' DIASS is overwritten with the captured days.
                    mCONCEPTOS.Item("DIASS").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASS").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "02I", using DIASC as the day counter. Captured Cap1 days are negated and priced at
    ''' SueldoDiario; Cap2 and Cap3 are copied as totals.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02I")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' DIASC receives the captured days.
                    mCONCEPTOS.Item("DIASC").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASC").Total
                ' Here the days in DIASC are multiplied by SueldoDiario without a sign change, so
                ' Total takes the sign of the stored day count.
                CONCEPTO.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "02P". When captured, Cap1 is taken directly as the total amount, not as days, and
    ''' Cap2 and Cap3 are ignored. When not captured, DPXP days are paid at SueldoDiario as a
    ''' positive amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02P")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DPXP").Total
                ' Example: 5 days in DPXP at SueldoDiario 300 give Total 1500.
                CONCEPTO.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "02J", same negative day pattern with DIASX as the shared counter. Example: 4 days
    ''' at SueldoDiario 200 give Total -800.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Item("02J")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    ' DIASX stores the captured days before pricing them.
                    mCONCEPTOS.Item("DIASX").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Item("DIASX").Total
                CONCEPTO.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Commission concept "03". There is no Capturado check: the first nonzero of Cap1, Cap2 or
    ''' Cap3 becomes Total. If all three are zero, Total keeps whatever value it already had, and
    ''' that value still reaches PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' Added to the running taxable earnings before Gravado is set; Gravado equals
                ' Total anyway.
                .Item("PGR1").Total += .Item("03").Total 'PERCEPCIONES GRAVADAS

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept "04". When captured, Cap1 is a quantity priced at gPARAMS02.CuartosExtras, and Cap2
    ''' is an extra amount added on top. Example: Cap1 3, price 50 and Cap2 20 give Total 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Only assigned when Cap1 is nonzero. Otherwise Total keeps its previous
                        ' value, and the next line adds Cap2 to it.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' Runs whether or not the concept was captured, so an uncaptured concept
                ' contributes its existing Total.
                .Item("PGR1").Total += .Item("04").Total 'PERCEPCIONES GRAVADAS

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept "05" for pending days. DPEND holds the day count and "05" holds the days paid at
    ''' SueldoDiario. Days come from capture or, automatically, from the gap between the worker's
    ''' last movement and the start of this period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                ' Cleared first, so DPEND ends at zero unless one of the branches below sets it.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado = True Then
                    ' A captured DPEND with Cap1 zero leaves "05" untouched.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else  '----> Se calcula automaticamente
                    ' Automatic days apply only when the worker had no earnings in the previous
                    ' period and the last movement code is "A" or "R".
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement date must fall inside the previous period, inclusive at
                        ' both ends.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts days between the two dates. Example: a
                            ' movement on the 10th and a period starting on the 16th give 6 days;
                            ' at SueldoDiario 300 that is 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If


                ' When neither branch assigns "05", its prior Total is still added to PGR1.
                .Item("PGR1").Total += .Item("05").Total 'PERCEPCIONES GRAVADAS

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept "06", same rule as p_03_Comisiones: no capture check, and the first nonzero capture
    ''' field becomes Total. When all are zero, the earlier Total is kept and added to PGR1.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                ' Accumulates into PGR1 on every call, so repeated calls add the amount again.
                .Item("PGR1").Total += .Item("06").Total 'PERCEPCIONES GRAVADAS

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try

    End Function

End Class
End Namespace
