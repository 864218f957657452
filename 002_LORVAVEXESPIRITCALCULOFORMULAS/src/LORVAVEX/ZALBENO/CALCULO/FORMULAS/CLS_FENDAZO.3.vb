' Fills in the Total of one pay concept per method, picking the entry from the concept collection
' by its key and writing the result back into that entry. Most methods copy a value entered by
' hand from Cap1, Cap2 or Cap3, where the first non-zero one wins. A few work the amount out from
' the worker, the period and the global parameters in gPARAMS02: the union enrolment fee, the meal
' discount, housing, paid days and unworked hours. d_AJUS_AJUSTES_ reads and rewrites the TOTA or
' CHEQ net and the DEDU total, so it needs those totals to be final before it runs. Every method
' catches its own exceptions, shows them in a message box and leaves any Total it had not yet
' written as it was.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the 58A Total. A hand-entered Cap1 takes priority; otherwise the fee comes from
    ''' gPARAMS02.InscripcionSindical when the worker qualifies.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mANUAL As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS
            mANUAL = mANUALES

            ' When the concept was captured, the entered Cap1 is used as it stands, and a Cap1 of
            ' zero clears the Total to 0 instead of falling through to the computed fee.
            If mCONCEPTO.Item("58A").Capturado = True Then
                If mCONCEPTO.Item("58A").Cap1 <> 0 Then
                    mCONCEPTO.Item("58A").Total = mCONCEPTO.Item("58A").Cap1
                Else
                    mCONCEPTO.Item("58A").Total = 0
                End If
            Else

                ' Because And binds tighter than Or, the bracketed test means "last movement date
                ' inside the period, or DPEND Total above zero". AndAlso checks UltimoMovimiento
                ' against Nothing before ToUpper, and ToUpper makes "a" match "A". The type is
                ' matched only as exactly "SA" or "SB" after trimming.
                If mTRABAJADOR.UltimoMovimiento Is vbNullString = False AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                            And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or mCONCEPTO.Item("DPEND").Total > 0) Then
                    ' If the conditions fail, nothing is written, so the 58A Total keeps whatever
                    ' value it had before this call.
                    mCONCEPTO.Item("58A").Total = gPARAMS02.InscripcionSindical

                End If
            End If

        Catch ex As Exception
            ' Any exception, for example a key missing from the collection, is shown to the user
            ' and not passed on to the caller.
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the 59 Total from a captured Cap1, or charges a daily amount when the daily salary is
    ''' above a cap based on the minimum wage and gPARAMS02.DescuentoComedor is on.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim mSALARIO_MINIMO As Double
        Dim mTOPE As Double
        Try

            mCONCEPTO = mCONCEPTOS
            mSALARIO_MINIMO = gPARAMS02.SalarioMinimoDf
            ' The cap is the minimum wage × 2 × 1.2. With a minimum of 100, the cap is 240.
            mTOPE = mSALARIO_MINIMO * 2 * 1.2
            ' A captured concept with Cap1 = 0 is set to 0, and the computed branch is skipped.
            If mCONCEPTO.Item("59").Capturado = True Then
                If mCONCEPTO.Item("59").Cap1 <> 0 Then
                    mCONCEPTO.Item("59").Total = mCONCEPTO.Item("59").Cap1
                Else
                    mCONCEPTO.Item("59").Total = 0
                End If
            Else
                ' The test is strictly greater: a salary equal to the cap gets no charge. When the
                ' test fails the Total is not reset, so an earlier value stays.
                If mTRABAJADOR.SueldoDiario > mTOPE AndAlso gPARAMS02.DescuentoComedor = True Then
                    ' The days charged are the DVIG and DPEND Totals added together, so both
                    ' entries must already be computed for this worker.
                    mDIAS = mCONCEPTO.Item("DVIG").Total + mCONCEPTO.Item("DPEND").Total
                    ' 20% of the minimum wage for each day. With a minimum of 100 and 15 days, the
                    ' charge is 20 × 15 = 300.
                    mCONCEPTO.Item("59").Total = (mSALARIO_MINIMO * 0.2) * mDIAS
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)


        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 60A Total. With Cap1 = 0, Cap2 = 150 and Cap3 =
    ''' 80, the Total is 150.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            ' Negative captures count as non-zero and are copied as they are. When all three are
            ' zero the Total is left unchanged and not cleared.
            If mCONCEPTO.Item("60A").Cap1 <> 0 Then
                mCONCEPTO.Item("60A").Total = mCONCEPTO.Item("60A").Cap1
            ElseIf mCONCEPTO.Item("60A").Cap2 <> 0 Then
                mCONCEPTO.Item("60A").Total = mCONCEPTO.Item("60A").Cap2
            ElseIf mCONCEPTO.Item("60A").Cap3 <> 0 Then
                mCONCEPTO.Item("60A").Total = mCONCEPTO.Item("60A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same Cap1, Cap2, Cap3 order as 60A. Nothing here checks Capturado, so any leftover
    ''' capture value is used.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("60B").Cap1 <> 0 Then
                mCONCEPTO.Item("60B").Total = mCONCEPTO.Item("60B").Cap1
            ElseIf mCONCEPTO.Item("60B").Cap2 <> 0 Then
                mCONCEPTO.Item("60B").Total = mCONCEPTO.Item("60B").Cap2
            ElseIf mCONCEPTO.Item("60B").Cap3 <> 0 Then
                mCONCEPTO.Item("60B").Total = mCONCEPTO.Item("60B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 61 Total. When none is set, the Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mForma As String

        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO.Item("61").Cap1 <> 0 Then
                mCONCEPTO.Item("61").Total = mCONCEPTO.Item("61").Cap1
            ElseIf mCONCEPTO.Item("61").Cap2 <> 0 Then
                mCONCEPTO.Item("61").Total = mCONCEPTO.Item("61").Cap2

            ElseIf mCONCEPTO.Item("61").Cap3 <> 0 Then
                mCONCEPTO.Item("61").Total = mCONCEPTO.Item("61").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 is read. Unlike the cascade methods, a zero Cap1 always clears the 62 Total to 0,
    ''' whether or not the concept was captured.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mPORCENTAJe_62 As Double
        Dim mSALDO As CLS_SALDOS
        Try

            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 64A is marked as captured: Cap1 becomes the Total and a zero Cap1 clears it.
    ''' An uncaptured concept is left untouched.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            ' Cap2 and Cap3 are ignored for this concept.
            If mCONCEPTO.Item("64A").Capturado = True Then
                If mCONCEPTO.Item("64A").Cap1 <> 0 Then
                    mCONCEPTO.Item("64A").Total = mCONCEPTO.Item("64A").Cap1
                Else
                    mCONCEPTO.Item("64A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the 65 Total from a captured Cap1, or otherwise charges 20% of the minimum wage for
    ''' each day of the period to workers that have a Referencia.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mSB_mes As Double
        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO.Item("65").Capturado = True Then

                If mCONCEPTO.Item("65").Cap1 <> 0 Then
                    mCONCEPTO.Item("65").Total = mCONCEPTO.Item("65").Cap1
                Else
                    mCONCEPTO.Item("65").Total = 0
                End If

            Else
                ' The base is gPARAMS02.SalarioMinimoDf, the same minimum-wage parameter used by
                ' the 59 formula.
                mSB_mes = gPARAMS02.SalarioMinimoDf

                ' A Referencia that is blank or only spaces means no charge, and the Total is left
                ' as it was.
                If mTRABAJADOR.Referencia.Trim <> "" Then
                    ' Uses mPERIODO.Dias, not the worker's own day counts. With a minimum of 100
                    ' and a 7-day period, the charge is 20 × 7 = 140.
                    mCONCEPTO.Item("65").Total = ((mSB_mes * 0.2) * mPERIODO.Dias)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 65A is captured: Cap1 becomes the Total and a zero Cap1 clears it. mSALDOS is
    ''' accepted but not read here.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("65A").Capturado = True Then
                If mCONCEPTO.Item("65A").Cap1 <> 0 Then
                    mCONCEPTO.Item("65A").Total = mCONCEPTO.Item("65A").Cap1

                Else
                    mCONCEPTO.Item("65A").Total = 0

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero of Cap1, Cap2 and Cap3 into the 65B Total, and leaves it unchanged
    ''' when all are zero.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO.Item("65B").Cap1 <> 0 Then
                mCONCEPTO.Item("65B").Total = mCONCEPTO.Item("65B").Cap1
            ElseIf mCONCEPTO.Item("65B").Cap2 <> 0 Then
                mCONCEPTO.Item("65B").Total = mCONCEPTO.Item("65B").Cap2

            ElseIf mCONCEPTO.Item("65B").Cap3 <> 0 Then
                mCONCEPTO.Item("65B").Total = mCONCEPTO.Item("65B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is read as a number of days and is valued at the worker's daily salary. Cap2 and Cap3
    ''' are taken as amounts.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("65C").Cap1 <> 0 Then
                ' For example, Cap1 = 3 days with SueldoDiario = 500 gives a Total of 1500.
                mCONCEPTO.Item("65C").Total = mCONCEPTO.Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
            ElseIf mCONCEPTO.Item("65C").Cap2 <> 0 Then
                mCONCEPTO.Item("65C").Total = mCONCEPTO.Item("65C").Cap2

            ElseIf mCONCEPTO.Item("65C").Cap3 <> 0 Then
                mCONCEPTO.Item("65C").Total = mCONCEPTO.Item("65C").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 65D Total. A zero in all three keeps any earlier
    ''' Total.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO.Item("65D").Cap1 <> 0 Then
                mCONCEPTO.Item("65D").Total = mCONCEPTO.Item("65D").Cap1
            ElseIf mCONCEPTO.Item("65D").Cap2 <> 0 Then
                mCONCEPTO.Item("65D").Total = mCONCEPTO.Item("65D").Cap2

            ElseIf mCONCEPTO.Item("65D").Cap3 <> 0 Then
                mCONCEPTO.Item("65D").Total = mCONCEPTO.Item("65D").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 65E Total, checking Cap1, then Cap2, then Cap3.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("65E").Cap1 <> 0 Then
                mCONCEPTO.Item("65E").Total = mCONCEPTO.Item("65E").Cap1
            ElseIf mCONCEPTO.Item("65E").Cap2 <> 0 Then
                mCONCEPTO.Item("65E").Total = mCONCEPTO.Item("65E").Cap2

            ElseIf mCONCEPTO.Item("65E").Cap3 <> 0 Then
                mCONCEPTO.Item("65E").Total = mCONCEPTO.Item("65E").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 65F Total. Capturado is not consulted.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO.Item("65F").Cap1 <> 0 Then
                mCONCEPTO.Item("65F").Total = mCONCEPTO.Item("65F").Cap1
            ElseIf mCONCEPTO.Item("65F").Cap2 <> 0 Then
                mCONCEPTO.Item("65F").Total = mCONCEPTO.Item("65F").Cap2

            ElseIf mCONCEPTO.Item("65F").Cap3 <> 0 Then
                mCONCEPTO.Item("65F").Total = mCONCEPTO.Item("65F").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 65G Total. If every capture is zero, nothing is
    ''' written.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS


            If mCONCEPTO.Item("65G").Cap1 <> 0 Then
                mCONCEPTO.Item("65G").Total = mCONCEPTO.Item("65G").Cap1
            ElseIf mCONCEPTO.Item("65G").Cap2 <> 0 Then
                mCONCEPTO.Item("65G").Total = mCONCEPTO.Item("65G").Cap2

            ElseIf mCONCEPTO.Item("65G").Cap3 <> 0 Then
                mCONCEPTO.Item("65G").Total = mCONCEPTO.Item("65G").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 65H Total, with the same priority order as the
    ''' other cascade methods.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO.Item("65H").Cap1 <> 0 Then
                mCONCEPTO.Item("65H").Total = mCONCEPTO.Item("65H").Cap1
            ElseIf mCONCEPTO.Item("65H").Cap2 <> 0 Then
                mCONCEPTO.Item("65H").Total = mCONCEPTO.Item("65H").Cap2

            ElseIf mCONCEPTO.Item("65H").Cap3 <> 0 Then
                mCONCEPTO.Item("65H").Total = mCONCEPTO.Item("65H").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 65I is captured, taking Cap1 or clearing the Total to 0 when Cap1 is zero.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("65I").Capturado = True Then
                If mCONCEPTO.Item("65I").Cap1 <> 0 Then
                    mCONCEPTO.Item("65I").Total = mCONCEPTO.Item("65I").Cap1
                Else
                    mCONCEPTO.Item("65I").Total = 0

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 65J is captured, taking Cap1 or clearing the Total to 0 when Cap1 is zero. An
    ''' uncaptured concept keeps its Total.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO.Item("65J").Capturado = True Then
                If mCONCEPTO.Item("65J").Cap1 <> 0 Then
                    mCONCEPTO.Item("65J").Total = mCONCEPTO.Item("65J").Cap1
                Else
                    mCONCEPTO.Item("65J").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 66A Total.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS


            If mCONCEPTO.Item("66A").Cap1 <> 0 Then
                mCONCEPTO.Item("66A").Total = mCONCEPTO.Item("66A").Cap1
            ElseIf mCONCEPTO.Item("66A").Cap2 <> 0 Then
                mCONCEPTO.Item("66A").Total = mCONCEPTO.Item("66A").Cap2
            ElseIf mCONCEPTO.Item("66A").Cap3 <> 0 Then
                mCONCEPTO.Item("66A").Total = mCONCEPTO.Item("66A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 66B Total. When all captures are zero, any
    ''' earlier Total survives.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS


            If mCONCEPTO.Item("66B").Cap1 <> 0 Then
                mCONCEPTO.Item("66B").Total = mCONCEPTO.Item("66B").Cap1
            ElseIf mCONCEPTO.Item("66B").Cap2 <> 0 Then
                mCONCEPTO.Item("66B").Total = mCONCEPTO.Item("66B").Cap2

            ElseIf mCONCEPTO.Item("66B").Cap3 <> 0 Then
                mCONCEPTO.Item("66B").Total = mCONCEPTO.Item("66B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 66C Total.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS


            If mCONCEPTO.Item("66C").Cap1 <> 0 Then
                mCONCEPTO.Item("66C").Total = mCONCEPTO.Item("66C").Cap1
            ElseIf mCONCEPTO.Item("66C").Cap2 <> 0 Then
                mCONCEPTO.Item("66C").Total = mCONCEPTO.Item("66C").Cap2
            ElseIf mCONCEPTO.Item("66C").Cap3 <> 0 Then
                mCONCEPTO.Item("66C").Total = mCONCEPTO.Item("66C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 67 Total. The extra mSALDOS parameter is not
    ''' read.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTO = mCONCEPTOS

            If mCONCEPTO.Item("67").Cap1 <> 0 Then
                mCONCEPTO.Item("67").Total = mCONCEPTO.Item("67").Cap1
            ElseIf mCONCEPTO.Item("67").Cap2 <> 0 Then
                mCONCEPTO.Item("67").Total = mCONCEPTO.Item("67").Cap2
            ElseIf mCONCEPTO.Item("67").Cap3 <> 0 Then
                mCONCEPTO.Item("67").Total = mCONCEPTO.Item("67").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 68 Total, with Cap1 taking priority over Cap2 and
    ''' Cap3.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS
            If mCONCEPTO.Item("68").Cap1 <> 0 Then
                mCONCEPTO.Item("68").Total = mCONCEPTO.Item("68").Cap1
            ElseIf mCONCEPTO.Item("68").Cap2 <> 0 Then
                mCONCEPTO.Item("68").Total = mCONCEPTO.Item("68").Cap2

            ElseIf mCONCEPTO.Item("68").Cap3 <> 0 Then
                mCONCEPTO.Item("68").Total = mCONCEPTO.Item("68").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first non-zero capture into the 69 Total. When no capture is set, the Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTO = mCONCEPTOS


            If mCONCEPTO.Item("69").Cap1 <> 0 Then
                mCONCEPTO.Item("69").Total = mCONCEPTO.Item("69").Cap1
            ElseIf mCONCEPTO.Item("69").Cap2 <> 0 Then
                mCONCEPTO.Item("69").Total = mCONCEPTO.Item("69").Cap2

            ElseIf mCONCEPTO.Item("69").Cap3 <> 0 Then
                mCONCEPTO.Item("69").Total = mCONCEPTO.Item("69").Cap3

            End If

        Catch ex As Exception

            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Values the hours in Cap1 at an hourly rate of one eighth of the daily salary. A non-zero
    ''' Cap2 is instead taken as an amount. This applies only when 79 is captured.
    ''' </summary>
    Public Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.Item("79")

            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    ' For example, SueldoDiario = 400 gives 50 per hour, so Cap1 = 4 hours gives a
                    ' Total of 200.
                    mCONCEPTO.Total = (mTRABAJADOR.SueldoDiario / 8) * mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then  'POR VARIABLE

                    ' Cap2 is used only when Cap1 is zero. When both are zero, the Total is
                    ' cleared to 0.
                    mCONCEPTO.Total = mCONCEPTO.Cap2

                Else
                    mCONCEPTO.Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the net pay plus the worker's AJUSTE_anterior into a whole amount kept as the net and
    ''' a fractional remainder stored in AJUS. The remainder is also added to DEDU.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim mTOTAL_REDONDEADO As Integer
        Try
            mCONCEPTO = mCONCEPTOS

            ' The match is case-insensitive after trimming: "efectivo" adjusts TOTA, and any other
            ' payment type adjusts CHEQ.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Decimal.Truncate cuts toward zero, so 1234.86 becomes 1234 and −10.4 becomes
                ' −10. Convert.ToInt32 throws for sums beyond the Int32 range, and that exception
                ' is handled by the catch below.
                mTOTAL_REDONDEADO = Convert.ToInt32(Decimal.Truncate(CDec(mCONCEPTO.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                ' The remainder is computed from TOTA before it is overwritten. For example, TOTA
                ' = 1234.56 and AJUSTE_anterior = 0.30 give AJUS = 0.86 and a TOTA of 1234.
                mCONCEPTO.Item("AJUS").Total = mCONCEPTO.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - mTOTAL_REDONDEADO
                mCONCEPTO.Item("TOTA").Total = mTOTAL_REDONDEADO
                ' DEDU grows by the same fraction taken off the net. Calling this method a second
                ' time would add AJUSTE_anterior and move a fraction again.
                mCONCEPTO.Item("DEDU").Total += mCONCEPTO.Item("AJUS").Total

            Else
                ' The same split is applied to CHEQ: the whole part becomes the new CHEQ, the
                ' remainder goes to AJUS and is added to DEDU.
                mTOTAL_REDONDEADO = Convert.ToInt32(Decimal.Truncate(CDec(mCONCEPTO.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                mCONCEPTO.Item("AJUS").Total = mCONCEPTO.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - mTOTAL_REDONDEADO
                mCONCEPTO.Item("CHEQ").Total = mTOTAL_REDONDEADO
                mCONCEPTO.Item("DEDU").Total += mCONCEPTO.Item("AJUS").Total


            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
