' Computes the earnings concepts of a payroll run for one worker and one period by writing into
' the shared concept collection, whose items are keyed by codes such as "01", "02A" or "PGR1".
' Each method checks whether its concept was entered by hand (Capturado); if so, it uses the
' entered Cap1/Cap2/Cap3 values. Otherwise it derives the amount from a day counter held in
' another concept, multiplied by the worker's SueldoDiario. Absence-type concepts store that
' product negated so it reduces pay. The salary, fees, commission and extra-quarters methods add
' their Total into the PGR1 accumulator, while the 02 family leaves PGR1 untouched. Call order
' matters: p_01_Sueldo assigns DNOM and p_02_SeptimoDia adds to it, and every day counter must
' already be filled before a non-captured branch reads it; any exception is shown in a message box
' and swallowed, leaving whatever was written before it.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    Private OPERACION As String

#Region "Percepciones"

#Region "01Sueldos"

    ''' <summary>
    ''' Fills concept 01 (salary). When captured, a nonzero Cap1 is a day count multiplied by
    ''' SueldoDiario, and it also becomes DNOM; a nonzero Cap2 is taken as a ready amount. When not
    ''' captured, the day count is copied from DVIG.Total, whichever way DVIG.Capturado is set.
    ''' Example: Cap1 = 7 and SueldoDiario = 300 give DNOM.Total = 7 and Total = 2100.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) 'Implements I_FORMULARIO.p_01_Sueldo
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim uDiasTrab As Double
                    Dim uDiasHistorial As Double
                    Dim uDiasPeriodo As Integer
                    ' Cap1 wins over Cap2, so an entered amount in Cap2 is ignored whenever a day
                    ' count is also present; with both zero the salary is 0.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here rather than added to, so any earlier DNOM
                            ' value is discarded; p_02_SeptimoDia later adds its days with +=,
                            ' which is why this method has to run first.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Both branches read DVIG.Total, so a day count held in DVIG feeds the
                        ' salary even when DVIG itself was not entered by hand.
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If

                    ' No exempt part is computed, so Gravado always equals Total and the whole
                    ' salary counts as taxable.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 only grows here and is never reset by this method, so running it twice
                    ' on the same collection counts the salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 01A (fees). When captured, Cap1 is used as the amount itself, not as days;
    ''' otherwise the whole SueldoMensual is paid. Example: not captured with SueldoMensual = 9000
    ''' gives Total = 9000, which is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_01A_Honorarios
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01A").Capturado = True Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' Only Total feeds PGR1, so adding it before Exento/Gravado are set does not
                    ' change the sum.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                End With

                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 01B. When it is not captured, Total is left as it already was in the
    ''' collection, and that existing value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_01B_HonorariosAsimilables
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += .Item("01B").Total

                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

#End Region

#Region "02Faltas"

    ''' <summary>
    ''' Procedimiento para calcular la percepcion 02 SEPTIMO DIA.
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto con la informacion del trabajador.</param>
    ''' <param name="mPERIODO">Objeto con la informacion del periodo.</param>
    ''' <param name="mCONCEPTOS">Collecion de conceptos. </param>
    ''' <param name="mANUALES">Collecion de conceptos anuales. </param>
    ''' <param name="mSALDOS">Collecion de saldos.</param>
    ''' <param name="mTIEMPoEXTRA">Collecion de tiempos extras.</param>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02_SeptimoDia
        ' Fills concept 02 with a positive amount. When captured, a nonzero Cap1 is a day count
        ' multiplied by SueldoDiario; it also adds to DNOM and overwrites SEPD.Total. Otherwise a
        ' nonzero Cap2, then Cap3, is used as a direct amount. When not captured, the day count
        ' comes from SEPD, and gPARAMS02.PagoVigencia decides whether SEPD.Cap1 or SEPD.Total is
        ' read. The result is not added to PGR1.
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        '- Calculo Sep dia por Faltas 
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to the DNOM total set by p_01_Sueldo, so DNOM ends up as salary
                        ' days plus these days. Example: 7 + 1 = 8.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1

                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Only the exact text "NO" selects SEPD.Cap1; any other value, including
                    ' empty, reads SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' Example: Cap1 = 1 with SueldoDiario = 300 gives Total = 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 02A as a deduction. A captured Cap1 is stored into DIASF.Total, and Total =
    ''' -Cap1 × SueldoDiario. Example: 2 days at 300 give -600. Captured Cap2 or Cap3 are copied
    ''' without the -1, so their sign is whatever was entered. When not captured, DIASF.Total
    ''' supplies the days.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02A_FaltaInjust
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' The day count is mirrored into Cap1 so the concept shows the days it was
                    ' charged for, the same way the captured branch keeps them in Cap1.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If

                ' Gravado equals the negative Total, so the deduction also lowers the taxable sum
                ' wherever Gravado is added up.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust for concept 02B, using DINCAP as the day counter. Captured
    ''' Cap1 overwrites DINCAP.Total; otherwise DINCAP.Total × SueldoDiario is stored negated.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02B_IncapEG
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' DINCAP must be filled before this runs; if it is 0, both Cap1 and Total
                    ' become 0.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02C, with DIASM holding the days. A negative Total, for example 5
    ''' days at 300 = -1500, reduces pay.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02C_IncapMaternidad
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Cap1 and Total both follow DIASM.Total, so changing the counter after this
                    ' method runs does not update the concept.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02D, with DIAST as the day counter. Cap1 overwrites DIAST.Total
    ''' when captured, and its product with SueldoDiario is stored negated.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02D_IncapRT
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If

                Else
                    ' Reads DIAST.Total as already set by earlier steps; a value of 0 yields a 0
                    ' deduction.
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02E, using DIASO. The days times SueldoDiario are stored as a
    ''' negative Total.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02E_PermisoSolidario
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Copies DIASO.Total into Cap1 and multiplies it by the daily salary; this
                    ' branch has no lower or upper bound on the days.
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02F, using DIASP. The deduction is -days × SueldoDiario; Cap2 and
    ''' Cap3 are direct amounts kept with their entered sign.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02F_PermisoSSueldo
        Try

            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' DIASP.Total is read here; when captured, Cap1 was written back into
                    ' DIASP.Total instead.
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02G, using DIASR as the count multiplied by SueldoDiario and
    ''' negated. Example: 0.5 at 300 gives -150.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02G_Retardos
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Fractional counts pass straight through, because the product is taken on the
                    ' values as stored.
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 02H, with DIASS as the day counter and a negated product stored as
    ''' Total.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02H_Suspendido
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' With DIASS.Total = 3 and SueldoDiario = 300, Cap1 becomes 3 and Total
                    ' becomes -900.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure for concept 02I, with DIASC as the counter, but the product is not negated,
    ''' so these days add to pay. Example: 2 days at 300 give +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Positive result: DIASC.Total × SueldoDiario with no sign change.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 02P. When captured, Cap1 is taken as the amount itself (Cap2/Cap3 are not
    ''' consulted, and a zero Cap1 gives 0). When not captured, DPXP.Total days × SueldoDiario are
    ''' paid as a positive amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02P_PermisoPaternidad
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Unlike the other 02 methods, the captured branch never writes Cap1 back into
                    ' DPXP.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the other deductions for concept 02J, with DIASX as the counter. Captured
    ''' Cap1 updates DIASX.Total, and the days × SueldoDiario are stored negated.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_02J_DescansoXVac
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            'calcular por dias trabajados 
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                'calculado por faltas 
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Example: DIASX.Total = 4 at 300 gives Cap1 = 4 and Total = -1200.
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

#End Region

#Region "03Comisiones"

    ''' <summary>
    ''' Fills concept 03 without checking Capturado: the first nonzero of Cap1, Cap2, Cap3 becomes
    ''' Total. When all three are zero, Total keeps its existing value, and that value is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_03_Comisiones
        Try

            '--- Comisiones ----
            With mCONCEPTOS
                ' Priority order: Cap1 = 0, Cap2 = 500, Cap3 = 800 gives Total = 500.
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

            '--- Comisiones ----
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "04Horas Extra"
    ''' <summary>
    ''' Procedimiento para calcular los Cuartos Extras
    ''' </summary>
    ''' <param name="mTRABAJADOR">Objeto del trabajador</param>
    ''' <param name="mPERIODO">Objeto con la informacion del periodo</param>
    ''' <param name="mCONCEPTOS">Collecion de conceptos</param>
    ''' <param name="mANUALES">Collecion de conceptos anuales</param>
    ''' <param name="mSALDOS">Collecion de saldos</param>
    ''' <param name="mTIEMPoEXTRA">Collecion de tiempos extras</param>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'Implements I_FORMULARIO.p_04_CuartosExtras
        ' Fills concept 04. When captured, Total = Cap1 × gPARAMS02.CuartosExtras + Cap2.
        ' Otherwise it asks CLS_CALCULO.CalculoCuartosExtras for the period's extra quarters and
        ' takes the cost and count from the first returned row. The result is added to PGR1 with
        ' Exento 0.
        Dim dtCuartosExtras As DataTable = New DataTable

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        'calculo cuartos extras
                        Dim drCuartosExtras As DataRow
                        Dim nCosto As Double = 0
                        Dim nCantCuartosExtras As Integer = 0
                        ' Resetting Total first means a Nothing result from the query leaves
                        ' concept 04 at 0 instead of a stale amount.
                        mCONCEPTOS.Item("04").Total = 0

                        '/*********** tipo de calculo ************************/
                        If mCONCEPTOS.Item("04").Capturado = True Then
                            ' Example: Cap1 = 3 quarters, CuartosExtras = 50 and Cap2 = 20 give
                            ' Total = 3 × 50 + 20 = 170.
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else

                            ' Keys are trimmed and the form key is upper-cased before the call, so
                            ' stray spaces or lower case in the stored values do not change the
                            ' lookup.
                            dtCuartosExtras = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(),
                                                                               mTRABAJADOR.Clave.Trim(),
                                                                               .FechaInicial,
                                                                               .FechaFinal,
                                                                               gPARAMS02.CuartosExtras,
                                                                               gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            '--- Calculo cuartos extras Costo

                            If Not (dtCuartosExtras Is Nothing) Then

                                ' With an empty table nCosto and nCantCuartosExtras keep their
                                ' initial 0, so Cap1 and Total are still written, both as 0.
                                If dtCuartosExtras.Rows.Count > 0 Then

                                    ' Only the first row is read; any further rows are ignored.
                                    drCuartosExtras = dtCuartosExtras.Rows(0)

                                    ' IIf evaluates both arguments, but CDbl is applied only to
                                    ' the chosen one, so a DBNull cost turns into 0 instead of
                                    ' failing the conversion.
                                    nCosto = CDbl(IIf(Not IsDBNull(drCuartosExtras.Item("COSTO_TOTAL")),
                                           drCuartosExtras.Item("COSTO_TOTAL"),
                                           0))

                                    ' CInt rounds a fractional quarter count to the nearest whole
                                    ' number, with halves going to the even value.
                                    nCantCuartosExtras = CInt(IIf(Not IsDBNull(drCuartosExtras.Item("TOTAL_CUARTOS")),
                                                        drCuartosExtras.Item("TOTAL_CUARTOS"),
                                                        0))
                                End If

                                ' Cap1 is overwritten with the counted quarters so the concept
                                ' shows the quantity behind the cost.
                                mCONCEPTOS.Item("04").Cap1 = nCantCuartosExtras

                                mCONCEPTOS.Item("04").Total = nCosto

                            End If

                            '--- Calculo cuartos extras Costo
                        End If

                        'La verdad no enitendo a que se refieren estos sumados

                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        ' Gravado equals the full extra-quarters cost because Exento is fixed at
                        ' 0.
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento

                        'calculo cuartos extras

                    End With
                End With

            End With

        Catch ex As Exception
            ' The message names the method; the error is swallowed, so PGR1 may or may not already
            ' include this concept, depending on where the failure happened.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

End Class
