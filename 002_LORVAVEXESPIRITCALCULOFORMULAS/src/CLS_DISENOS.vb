' Computes one worker's payroll concept amounts for a period. Each public function looks up one
' concept entry by key in the shared concepts collection. It sets Total from the captured values
' (Cap1, Cap2, Cap3) when Capturado is true, and otherwise from a counter entry such as DVIG, SEPD
' or DIASF. Every function ends by setting Exento to 0 and Gravado to Total minus Exento. The
' functions talk to each other only through these mutable entries, so call order matters. For
' example, p_01_Sueldo assigns DNOM.Total and p_02_SeptimoDia adds to it. Each function catches
' its own exceptions and shows them in a message box, so a failure leaves that concept only partly
' updated.
#Region "   IMPORTACIONES"
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region

#Region "   Formulas"
Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO
#Region "       Variables"
    Dim OPERACION As String
#End Region

#Region "       Sueldo REgular"
    ''' <summary>
    ''' Computes concept 01 from a day count times SueldoDiario. When captured, Cap1 is read as days
    ''' and Cap2 as a flat amount. When not captured, the day count comes from the DVIG counter, and
    ''' it is split between the current and previous daily salary if the worker had a movement
    ''' inside the period.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                If mCONCEPTOS.Item("01").Capturado Then

                    ' Cap1 wins over Cap2. With SueldoDiario 300 and Cap1 15, Total is 4500 and
                    ' DNOM.Total becomes 15. A Cap2 of 4200 is used only when Cap1 is 0, and it is
                    ' taken as the finished amount.
                    If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                        ' DNOM.Total is assigned, not accumulated. p_02_SeptimoDia adds its
                        ' captured days onto it with +=, so this function must run before that one
                        ' or those days are lost.
                        mCONCEPTOS.Item("DNOM").Total = CDbl(mCONCEPTOS.Item("01").Cap1)
                        mCONCEPTOS.Item("01").Total = (.SueldoDiario * mCONCEPTOS.Item("01").Cap1)
                    Else
                        If mCONCEPTOS.Item("01").Cap2 <> 0 Then
                            mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                        Else
                            mCONCEPTOS.Item("01").Total = 0
                        End If
                    End If
                Else
                    ' Cap1 receives the DVIG day count on either branch. That value becomes the
                    ' day multiplier on the no-movement path and stays visible as the concept's
                    ' captured days.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                    Else
                        mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                    End If

                    ' When a movement falls between FechaInicial and FechaFinal, the DVIG days are
                    ' divided into two parts. DiasMovimiento days are paid at SueldoDiario and the
                    ' rest at SalarioAnterior.
                    If .MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                        Dim total1 As Double
                        Dim total2 As Double
                        Dim ajusteDiaPagoConfianzaIFACTOR As Integer = 0
                        ' All five conditions must hold for the one-day adjustment: Categoria
                        ' starts with "Q", Dias is 16, CategoriaFactor is "C", PagoConfianza is
                        ' set, and IsMesFin is true. The operator is And, not AndAlso, so every
                        ' operand is evaluated.
                        If (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (mPERIODO.Dias = 16) And (mTRABAJADOR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza) And (mPERIODO.IsMesFin) Then
                            ajusteDiaPagoConfianzaIFACTOR = 1
                        End If
                        ' The adjustment moves one day from the new rate to the old rate without
                        ' changing the total day count. With DVIG 16, DiasMovimiento 6 and the
                        ' adjustment on, 5 days are paid at SueldoDiario and 11 at
                        ' SalarioAnterior.
                        total1 = .SueldoDiario * (.DiasMovimiento - ajusteDiaPagoConfianzaIFACTOR)
                        total2 = .SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - (.DiasMovimiento - ajusteDiaPagoConfianzaIFACTOR))
                        ' Example without adjustment: DVIG 15, DiasMovimiento 6, SueldoDiario 400,
                        ' SalarioAnterior 350 gives 2400 + 9 × 350 = 5550.
                        mCONCEPTOS.Item("01").Total = total1 + total2
                    Else
                        ' With no movement, all DVIG days (now held in Cap1) are paid at the
                        ' current daily salary. For example, 15 × 400 = 6000.
                        mCONCEPTOS.Item("01").Total = (.SueldoDiario * mCONCEPTOS.Item("01").Cap1)
                    End If
                End If
                ' No part of this concept is exempt, so Gravado always ends equal to Total.
                mCONCEPTOS.Item("01").Exento = 0.0
                mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
            End With
        Catch ex As Exception
            ' Any exception, such as a missing key in the collection, is only displayed. Values
            ' assigned before the failure remain on the entries.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       Sueldo Obtenido"
    ''' <summary>
    ''' Computes concept 02 as days times SueldoDiario. Captured days are also written into DNOM and
    ''' SEPD. When not captured, the days are read back from SEPD, using Cap1 or Total depending on
    ''' PagoVigencia.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO

        Try
            mconcepto = mCONCEPTOS.Item("02")

            If mconcepto.Capturado Then
                ' Captured Cap1 takes precedence over Cap2. With Cap1 2 and SueldoDiario 300,
                ' Total is 600, DNOM.Total grows by 2 and SEPD.Total becomes 2.
                If mconcepto.Cap1 <> 0 Then
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario)
                    ' This accumulates onto the day count that p_01_Sueldo assigned earlier in the
                    ' same run, so the call order of the two functions matters.
                    mCONCEPTOS.Item("DNOM").Total += mconcepto.Cap1
                    mCONCEPTOS.Item("SEPD").Total = mconcepto.Cap1
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
            Else
                ' When PagoVigencia is exactly "NO", the day count is SEPD's captured Cap1. Any
                ' other value uses SEPD's computed Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    mconcepto.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                Else
                    mconcepto.Cap1 = mCONCEPTOS.Item("SEPD").Total
                End If
                ' A zero SEPD value yields a zero Total. There is no flat-amount fallback on this
                ' path.
                mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario)
            End If
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       Faltas Injustificadas"
    ''' <summary>
    ''' Computes concept 02A as a deduction: days times SueldoDiario, made negative. Captured days
    ''' are stored in the DIASF counter. Uncaptured runs read the days back from DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02A")
            If mconcepto.Capturado Then
                ' With Cap1 2 and SueldoDiario 300, DIASF.Total becomes 2 and Total becomes -600.
                ' Cap2 is used as a flat amount only when Cap1 is 0.
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASF").Total = mconcepto.Cap1
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
                ' This normalizes the sign so a positive captured Cap2 is still a deduction. A
                ' Cap2 of 500 becomes -500. A negative or zero value is left as it is.
                If mconcepto.Total > 0 Then mconcepto.Total = (mconcepto.Total * (-1))
            Else
                ' Cap1 is mirrored from the counter so the concept shows the days it was charged
                ' for, and the counter alone drives the amount.
                mconcepto.Cap1 = mCONCEPTOS.Item("DIASF").Total
                mconcepto.Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * (-1)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function
#End Region

#Region "       Incapacidad Generales"
    ''' <summary>
    ''' Computes concept 02B with the same deduction pattern as 02A, using DINCAP as the shared day
    ''' counter. Captured days are written to DINCAP. Uncaptured runs charge DINCAP.Total ×
    ''' SueldoDiario as a negative amount.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02B")
            If mconcepto.Capturado Then
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DINCAP").Total = mconcepto.Cap1
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
                ' A positive captured flat amount is flipped to negative. With Cap1 3 and
                ' SueldoDiario 250, the result is -750 either way.
                If mconcepto.Total > 0 Then mconcepto.Total = (mconcepto.Total * (-1))
            Else
                mconcepto.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                mconcepto.Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * (-1)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function
#End Region

#Region "       Incapacidades por Maternidad"
    ''' <summary>
    ''' Computes concept 02C as a negative day-based amount, with DIASM as its counter. The captured
    ''' Cap1 fills DIASM, and the uncaptured path reads DIASM back into Cap1 and Total.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02C")
            If mconcepto.Capturado Then
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASM").Total = mconcepto.Cap1
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
                ' This guarantees a non-positive Total for captured input, including a positive
                ' Cap2 flat amount.
                If mconcepto.Total > 0 Then mconcepto.Total = (mconcepto.Total * (-1))
            Else
                mconcepto.Cap1 = mCONCEPTOS.Item("DIASM").Total
                mconcepto.Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * (-1)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       Incapacidad RT"
    ''' <summary>
    ''' Computes concept 02D as a negative day-based amount, with DIAST as its counter. It follows
    ''' the same Cap1, then Cap2, then zero precedence as the other deduction concepts.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02D")
            If mconcepto.Capturado Then
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = mconcepto.Cap1
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
                ' A positive captured result is flipped to negative. Cap2 800 becomes -800.
                If mconcepto.Total > 0 Then mconcepto.Total = (mconcepto.Total * (-1))
            Else
                mconcepto.Cap1 = mCONCEPTOS.Item("DIAST").Total
                mconcepto.Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * (-1)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       Permiso Sindical Sin Sueldo"
    ''' <summary>
    ''' Computes concept 02E as a negative day-based amount, with DIASO as the day counter. Captured
    ''' Cap1 writes DIASO, and the uncaptured path reads it back.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02E")
            If mconcepto.Capturado Then
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASO").Total = mconcepto.Cap1
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
                ' Captured amounts above zero are made negative, so the concept always lowers pay
                ' for positive input.
                If mconcepto.Total > 0 Then mconcepto.Total = (mconcepto.Total * (-1))
            Else
                mconcepto.Cap1 = mCONCEPTOS.Item("DIASO").Total
                mconcepto.Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * (-1)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function
#End Region

#Region "       Permiso Sindical Con Sueldo"
    ''' <summary>
    ''' Computes concept 02F as a negative day-based amount, with DIASP as the shared counter.
    ''' Captured Cap1 sets DIASP. Otherwise DIASP.Total × SueldoDiario is charged as a negative
    ''' amount.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try

            mconcepto = mCONCEPTOS.Item("02F")
            If mconcepto.Capturado Then
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = mconcepto.Cap1
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
                ' This sign normalization covers the flat Cap2 path. Without it, a positive Cap2
                ' would add pay.
                If mconcepto.Total > 0 Then mconcepto.Total = (mconcepto.Total * (-1))
            Else
                mconcepto.Cap1 = mCONCEPTOS.Item("DIASP").Total
                mconcepto.Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * (-1)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       Retardos"
    ''' <summary>
    ''' Computes concept 02G from up to three captured parts, days, hours and minutes, priced on an
    ''' 8-hour day. Uncaptured runs charge the DIASR day counter at the full daily salary.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mconcepto = mCONCEPTOS.Item("02G")

            If mconcepto.Capturado Then
                ' Capturing resets the DIASR counter to 0, so the captured parts replace any count
                ' collected from elsewhere.
                mCONCEPTOS.Item("DIASR").Total = 0
                Dim tDias As Double = 0
                Dim tHoras As Double = 0
                Dim tMinutos As Double = 0
                ' Each part is computed only when its input is nonzero, and each is multiplied by
                ' -1. Positive inputs therefore yield a deduction, and no further sign correction
                ' happens afterward.
                If mconcepto.Cap1 <> 0 Then tDias = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                If mconcepto.Cap2 <> 0 Then tHoras = (mconcepto.Cap2 * (mTRABAJADOR.SueldoDiario / 8)) * (-1)
                If mconcepto.Cap3 <> 0 Then tMinutos = (mconcepto.Cap3 * ((mTRABAJADOR.SueldoDiario / 8) / 60)) * (-1)
                ' Example with SueldoDiario 480: Cap1 1 gives -480, Cap2 2 gives 2 × 60 = -120,
                ' and Cap3 30 gives 30 × 1 = -30, for a Total of -630.
                mconcepto.Total = tDias + tHoras + tMinutos
            Else
                mconcepto.Cap1 = mCONCEPTOS.Item("DIASR").Total
                ' The uncaptured path uses whole days only. Hours and minutes are not derived from
                ' the counter.
                mconcepto.Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * (-1)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       Suspendido"
    ''' <summary>
    ''' Computes concept 02H as a negative day-based amount with DIASS as the counter. It has a
    ''' third fallback: Cap3 is used as a flat amount when both Cap1 and Cap2 are 0.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02H")
            If mconcepto.Capturado Then
                ' Only the Cap1 path multiplies by -1. Flat amounts from Cap2 or Cap3 are stored
                ' with the sign they were entered with.
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = mconcepto.Cap1
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        If mconcepto.Cap3 <> 0 Then
                            mconcepto.Total = mconcepto.Cap3
                        Else
                            mconcepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' Uncaptured runs take the day count from DIASS. With 2 days and SueldoDiario 300,
                ' Total is -600.
                mconcepto.Cap1 = mCONCEPTOS.Item("DIASS").Total
                mconcepto.Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * (-1)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function
#End Region

#Region "       Permiso Sin Sueldo"
    ''' <summary>
    ''' Concept 02I uses DIASC as the day counter. The leave is paid, so the total stays positive.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02I")
            ' Captured Cap1 days are written into DIASC and priced at SueldoDiario. Cap2 is used
            ' as a flat amount only when Cap1 is 0.
            If mconcepto.Capturado Then
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASC").Total = mconcepto.Cap1
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
            Else
                ' Without capture, the DIASC counter supplies both the displayed days and the
                ' amount. For example, 3 × 300 = 900.
                mconcepto.Cap1 = mCONCEPTOS.Item("DIASC").Total
                mconcepto.Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       Permiso Paternidad"
    ''' <summary>
    ''' Computes concept 02P as a positive day-based amount, using DPXP as the day counter. The
    ''' captured Cap1 fills DPXP, and uncaptured runs read DPXP back.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02P")
            If mconcepto.Capturado Then
                If mconcepto.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DPXP").Total = mconcepto.Cap1
                    ' With Cap1 5 and SueldoDiario 300, DPXP.Total becomes 5 and Total becomes
                    ' 1500.
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
            Else
                mconcepto.Cap1 = mCONCEPTOS.Item("DPXP").Total
                mconcepto.Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       AJUSTE Horas Marcadas Pendientes de Pagar"
    ''' <summary>
    ''' Computes concept 02Q only when it is captured. Cap1 is added as a money amount rather than
    ''' as days, while Cap2 hours and Cap3 minutes are priced on an 8-hour day.
    ''' </summary>
    Public Function p_02Q_Ajuste_Horas_Pendiente_Pago(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mconcepto = mCONCEPTOS.Item("02Q")

            ' When the concept is not captured, Total is left with whatever value it already
            ' holds, and Gravado simply follows it.
            If mconcepto.Capturado Then
                Dim tDias As Double = 0
                Dim tHoras As Double = 0
                Dim tMinutos As Double = 0
                If mconcepto.Cap1 <> 0 Then tDias = mconcepto.Cap1
                If mconcepto.Cap2 <> 0 Then tHoras = mconcepto.Cap2 * (mTRABAJADOR.SueldoDiario / 8)
                If mconcepto.Cap3 <> 0 Then tMinutos = mconcepto.Cap3 * ((mTRABAJADOR.SueldoDiario / 8) / 60)
                ' Example with SueldoDiario 400: Cap1 100 gives 100, Cap2 2 gives 2 × 50 = 100,
                ' and Cap3 15 gives 15 × 50 / 60 = 12.5, for a Total of 212.5.
                mconcepto.Total = tDias + tHoras + tMinutos
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento

        Catch ex As Exception
            MessageBox.Show("p_02Q_Ajuste_Horas_Pendiente_Pago : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       AJUSTE FALTAS"
    ''' <summary>
    ''' Computes concept 02R from captured input only, as positive days times SueldoDiario or a flat
    ''' Cap2. It reads and writes no day counter.
    ''' </summary>
    Public Function p_02R_Ajuste_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mconcepto As CLS_CONCEPTO
        Try
            mconcepto = mCONCEPTOS.Item("02R")
            ' When the concept is not captured, Total is left untouched and only Exento and
            ' Gravado are refreshed.
            If mconcepto.Capturado Then
                If mconcepto.Cap1 <> 0 Then
                    mconcepto.Total = (mconcepto.Cap1 * mTRABAJADOR.SueldoDiario)
                Else
                    If mconcepto.Cap2 <> 0 Then
                        mconcepto.Total = mconcepto.Cap2
                    Else
                        mconcepto.Total = 0
                    End If
                End If
            End If
            mconcepto.Exento = 0
            mconcepto.Gravado = mconcepto.Total - mconcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02R_Ajuste_Faltas : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       COMISIONES"
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured Cap1 is converted with CDbl and used as the amount. Without capture,
                ' the existing Total is kept.
                If .Item("03").Capturado Then .Item("03").Total = CDbl(.Item("03").Cap1)
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "       P_04_CUARTOS_EXTRAS"

    ''' <summary>
    ''' Computes concept 04 from a count times the gPARAMS02.CuartosExtras rate. When captured, Cap1
    ''' supplies the count and Cap2 a flat amount. When not captured, the cost and count are fetched
    ''' from CLS_CALCULO.CalculoCuartosExtras for the period.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tDataTableST As New DataTable
        Dim mRow As DataRow
        Dim TotTiempos As Double = 0
        Dim TotCuartos As Integer = 0

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Inside these nested With blocks, bare members such as .FechaInicial refer to
                    ' the innermost object, mPERIODO. That is why the concept and worker objects
                    ' are referenced by name.
                    With mPERIODO
                        TotTiempos = 0
                        TotCuartos = 0
                        ' Total is cleared first, so a Nothing result from the calculation, or a
                        ' captured entry with no values, ends with a zero amount.
                        mCONCEPTOS.Item("04").Total = 0
                        If mCONCEPTOS.Item("04").Capturado Then
                            If mCONCEPTOS.Item("04").Cap1 <> 0 Then
                                ' With Cap1 3 and a CuartosExtras rate of 150, Total is 450. Cap2
                                ' is used as a flat amount only when Cap1 is 0.
                                mCONCEPTOS.Item("04").Total = (mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                            Else
                                If mCONCEPTOS.Item("04").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap2
                                Else
                                    mCONCEPTOS.Item("04").Total = 0
                                End If
                            End If
                        Else
                            ' The company and worker keys are trimmed, the form key is trimmed and
                            ' upper-cased, and the rate is passed along with the period dates.
                            tDataTableST = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If Not tDataTableST Is Nothing Then
                                ' Only the first row is read. An empty table leaves both totals at
                                ' 0, which are then written to Cap1 and Total.
                                If tDataTableST.Rows.Count > 0 Then
                                    mRow = tDataTableST.Rows(0)
                                    ' DBNull columns fall back to 0. The non-null values are
                                    ' converted implicitly to Double and Integer, so a fractional
                                    ' TOTAL_CUARTOS is rounded when stored.
                                    TotTiempos = IIf(Not IsDBNull(mRow("COSTO_TOTAL")), mRow("COSTO_TOTAL"), 0)
                                    TotCuartos = IIf(Not IsDBNull(mRow("TOTAL_CUARTOS")), mRow("TOTAL_CUARTOS"), 0)
                                End If
                                ' When the returned table is Nothing, this block is skipped. Cap1
                                ' then keeps its previous value while Total stays at the 0 set
                                ' above.
                                mCONCEPTOS.Item("04").Cap1 = TotCuartos
                                mCONCEPTOS.Item("04").Total = TotTiempos
                            End If
                        End If
                        ' Exento is fixed at 0, so the whole extra amount is taxable (Gravado
                        ' equals Total).
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
#End Region
