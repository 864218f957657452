Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL


Namespace Global.LORVAVEX.ZALBENO.CALCULO.FORMULAS
Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Computes concept 01 (base salary). Captured values take priority: Cap1 is a day count, Cap2
    ''' a ready amount. Without a capture, the days come from DNOM or DVIG, depending on
    ''' gPARAMS02.PagoVigencia.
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
            If CONCEPTOS.Col("01").Capturado = True Then
                If CONCEPTOS.Col("01").Cap1 <> 0 Then
                    ' DNOM is assigned here, and p_02_SeptimoDia adds its captured days to it, so
                    ' this must run before p_02 or the seventh days are lost.
                    CONCEPTOS.Col("DNOM").Total = CONCEPTOS.Col("01").Cap1 ''Dias Nominales trabajador
                    CONCEPTOS.Col("01").Total = obj.SueldoDiario * CONCEPTOS.Col("01").Cap1 ''Dias Nominales trabajador * sueldo diario
                ElseIf CONCEPTOS.Col("01").Cap2 <> 0 Then
                    CONCEPTOS.Col("01").Total = CONCEPTOS.Col("01").Cap2
                Else
                    CONCEPTOS.Col("01").Total = 0
                End If
            Else
                If gPARAMS02.PagoVigencia = "NO" Then 'Se normaliza
                    ' With PagoVigencia "NO", the nominal days are used; any other value uses the
                    ' days the worker was in force (DVIG).
                    CONCEPTOS.Col("01").Cap1 = CONCEPTOS.Col("DNOM").Total 'Dias Nominales trabajador
                Else
                    CONCEPTOS.Col("01").Cap1 = CONCEPTOS.Col("DVIG").Total 'Dias de vigencia de trabajador
                End If
                Dim PERC_CC As Double
                Dim PERC_SC As Double
                Dim LIQ_POR_AJUSTE_DIAS_MES As Integer : LIQ_POR_AJUSTE_DIAS_MES = 0
                ' If the worker has a movement inside this period, the days before and after it
                ' are paid at different rates instead of paying every day at SueldoDiario.
                If obj.MovimientoEnPeriodoActual(obj, PERIODO.FechaInicial, PERIODO.FechaFinal) = True Then
                    ' On a 16-day fortnight that closes the month, for category "C" workers with
                    ' PagoConfianza on, one day is taken off the movement days so the month still
                    ' pays as 15 days.
                    If PERIODO.Categoria = "QUINCENAL" And PERIODO.Dias = 16 And obj.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And PERIODO.IsMesFin Then
                        LIQ_POR_AJUSTE_DIAS_MES = 1
                    End If

                    ' Example: SueldoDiario 200, SalarioAnterior 180, DVIG 15, DiasMovimiento 6,
                    ' no adjustment: PERC_CC = 200 * 6 = 1200, PERC_SC = 180 * (15 - 6) = 1620,
                    ' total 2820.
                    PERC_CC = obj.SueldoDiario * (obj.DiasMovimiento - LIQ_POR_AJUSTE_DIAS_MES)
                    ' With the one-day adjustment and DVIG 16, DiasMovimiento 6 becomes 5: 200 * 5
                    ' = 1000 and 180 * (16 - 5) = 1980, so the old-salary part absorbs the removed
                    ' day.
                    PERC_SC = obj.SalarioAnterior * (CONCEPTOS.Col("DVIG").Total - (obj.DiasMovimiento - LIQ_POR_AJUSTE_DIAS_MES))
                    CONCEPTOS.Col("01").Total = PERC_CC + PERC_SC
                Else
                    CONCEPTOS.Col("01").Total = obj.SueldoDiario * CONCEPTOS.Col("01").Cap1 'Sueldo Diario * Dias Capturados
                End If
            End If
            CONCEPTOS.Col("01").Exento = 0
            CONCEPTOS.Col("01").Gravado = CONCEPTOS.Col("01").Total - CONCEPTOS.Col("01").Exento

            ' PGR1 is only ever added to, so it must be zeroed before each worker's run; calling
            ' this twice counts the salary twice.
            CONCEPTOS.Col("PGR1").Total += CONCEPTOS.Col("01").Total 'PERCEPCIONES GRAVADAS

        Catch ex As Exception
            ' Errors are only shown, and the run continues with whatever values were already
            ' written to the concepts.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02 (seventh day). Cap1 is a day count, Cap2 a captured total, and Cap3 a
    ''' fixed amount, checked in that order. Unlike 01, this total is not added to PGR1 here.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oCONCEPTO As CLS_CONCEPTO : oCONCEPTO = mCONCEPTOS.Col("02")
            If oCONCEPTO.Capturado = True Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario  'Total = dias aplicados x Sueldo Diario
                    ' The captured seventh days are folded into DNOM, which p_01 has already
                    ' assigned, and SEPD.Total keeps the bare count.
                    mCONCEPTOS.Col("DNOM").Total += oCONCEPTO.Cap1 'Dias a pagar nominales(Sin incluir los 7mos dias ) 
                    mCONCEPTOS.Col("SEPD").Total = oCONCEPTO.Cap1 'Dias de 7mo dia (Solo el numero)
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2  'Total = total capturado
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3 'Total = Cantidad fija
                Else
                    oCONCEPTO.Total = 0 'Total = 0
                End If
            Else
                If gPARAMS02.PagoVigencia = "NO" Then 'Se normaliza
                    ' When PagoVigencia is "NO", the day count is read from SEPD.Cap1; otherwise
                    ' it is read from SEPD.Total.
                    oCONCEPTO.Cap1 = mCONCEPTOS.Col("SEPD").Cap1 'Dias de 7mo dia (Solo el numero)
                Else
                    oCONCEPTO.Cap1 = mCONCEPTOS.Col("SEPD").Total  'Dias de 7mo dia (Solo el numero)
                End If
                oCONCEPTO.Total = oCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario 'Total = Dias de 7mo dia(Que encontro) x Sueldo diario
            End If
            mCONCEPTOS.Col("02").Exento = 0 'Monto exento es 0
            mCONCEPTOS.Col("02").Gravado = mCONCEPTOS.Col("02").Total - mCONCEPTOS.Col("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified absences (02A). Cap1 days are stored in DIASF and turned into a negative amount,
    ''' so the concept subtracts from pay.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02A")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIASF").Total = CONCEPTO.Cap1
                    ' Example: 2 days at SueldoDiario 200 gives -400.
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    ' Cap2 and Cap3 are used as entered, without the sign change applied to Cap1,
                    ' so an amount captured for a deduction needs its own minus sign.
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' Without a capture, the days come from DIASF as filled elsewhere. A zero there
                ' yields a zero deduction.
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIASF").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' Deductions have no exempt part, so Gravado always equals Total, negative sign
            ' included.
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sick-leave deduction (02B). It follows the 02A pattern, with its day count kept in DINCAP.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02B")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DINCAP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DINCAP").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity deduction (02C). It follows the 02A pattern, with its day count kept in DIASM.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02C")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIASM").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIASM").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-accident deduction (02D). It follows the 02A pattern, with its day count kept in DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02D")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIAST").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIAST").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 02E. It follows the 02A pattern, with its day count kept in DIASO.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02E")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIASO").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIASO").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unpaid-leave deduction (02F). It follows the 02A pattern, with its day count kept in DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02F")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIASP").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIASP").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Lateness deduction (02G). It follows the 02A pattern; the captured count in DIASR is priced
    ''' at a full SueldoDiario each.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02G")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIASR").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIASR").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Suspension deduction (02H). It follows the 02A pattern, with its day count kept in DIASS.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02H")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIASS").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIASS").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02I. Its captured Cap1 days are kept in DIASC and priced negative; the automatic
    ''' branch multiplies DIASC by SueldoDiario without the -1.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02I")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIASC").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIASC").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02P. A captured Cap1 is taken directly as the amount, not as days. Without a
    ''' capture, the DPXP day count is priced at SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02P")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DPXP").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation rest deduction (02J). It follows the 02A pattern, with its day count kept in DIASX.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO As CLS_CONCEPTO : CONCEPTO = mCONCEPTOS.Col("02J")
            If CONCEPTO.Capturado = True Then
                If CONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS.Col("DIASX").Total = CONCEPTO.Cap1
                    CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Cap1 = mCONCEPTOS.Col("DIASX").Total
                CONCEPTO.Total = mCONCEPTOS.Col("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Commissions (03). The first non-zero of Cap1, Cap2 and Cap3 becomes the total; Capturado is
    ''' not checked.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' When all three captures are zero, Total keeps whatever value it already had, and
                ' that value still goes into PGR1.
                If .Col("03").Cap1 <> 0 Then
                    .Col("03").Total = .Col("03").Cap1
                ElseIf .Col("03").Cap2 <> 0 Then
                    .Col("03").Total = .Col("03").Cap2
                ElseIf .Col("03").Cap3 <> 0 Then
                    .Col("03").Total = .Col("03").Cap3
                End If

                .Col("PGR1").Total += .Col("03").Total 'PERCEPCIONES GRAVADAS

                .Col("03").Exento = 0
                .Col("03").Gravado = .Col("03").Total - .Col("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Extra rooms (04). Cap1 is a number of rooms priced at gPARAMS02.CuartosExtras, and Cap2 is
    ''' an amount added on top.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Col("04").Capturado = True Then
                    If .Col("04").Cap1 <> 0 Then
                        ' Example: 3 rooms at a rate of 50 plus Cap2 20 gives 150 + 20 = 170.
                        .Col("04").Total = .Col("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' With Cap1 zero, Cap2 is added to whatever Total already holds rather than to
                    ' zero.
                    .Col("04").Total += .Col("04").Cap2
                End If
                .Col("PGR1").Total += .Col("04").Total 'PERCEPCIONES GRAVADAS

                .Col("04").Exento = 0
                .Col("04").Gravado = .Col("04").Total - .Col("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pending days (05). These are days between the worker's last movement and the start of this
    ''' period that no earlier payroll covered.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS


                ' DPEND is cleared first so a value left from an earlier calculation is not reused
                ' when neither branch below sets it.
                .Col("DPEND").Total = 0

                If .Col("DPEND").Capturado = True Then
                    If .Col("DPEND").Cap1 <> 0 Then
                        .Col("DPEND").Total = .Col("DPEND").Cap1
                        .Col("05").Cap1 = .Col("DPEND").Total
                        .Col("05").Total = .Col("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else  '----> Se calcula automaticamente
                    ' The automatic count only applies when the previous period paid nothing and
                    ' the last movement was "A" or "R".
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        ' The movement must fall inside the previous period's dates; otherwise no
                        ' pending days are paid.
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts whole days, crossing year ends
                            ' correctly. Example: movement on the 10th, period starting the 16th:
                            ' 6 days, which at SueldoDiario 200 gives 1200.
                            .Col("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Col("05").Cap1 = .Col("DPEND").Total
                            .Col("05").Total = .Col("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If


                ' Concept 05 is added to PGR1 even when no branch above set it, so it must start
                ' each run at zero.
                .Col("PGR1").Total += .Col("05").Total 'PERCEPCIONES GRAVADAS

                .Col("05").Exento = 0
                .Col("05").Gravado = .Col("05").Total - .Col("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Piecework (06). It uses the same first-non-zero capture rule as commissions, and a total
    ''' with all captures at zero is kept as it was.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Col("06").Cap1 <> 0 Then
                    .Col("06").Total = .Col("06").Cap1
                ElseIf .Col("06").Cap2 <> 0 Then
                    .Col("06").Total = .Col("06").Cap2
                ElseIf .Col("06").Cap3 <> 0 Then
                    .Col("06").Total = .Col("06").Cap3
                End If

                .Col("PGR1").Total += .Col("06").Total 'PERCEPCIONES GRAVADAS

                .Col("06").Exento = 0
                .Col("06").Gravado = .Col("06").Total - .Col("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try

    End Function

End Class
End Namespace
