' Computes the amounts of one worker's numbered concepts for a period by reading and writing
' entries of a shared concept collection, looked up by code. Each method handles one code. If the
' entry is flagged Capturado, it takes the entered Cap1 (usually a day count multiplied by
' SueldoDiario) or falls back to the amounts in Cap2/Cap3. Otherwise it reads the day count from a
' counter entry such as DVIG, SEPD or DIASF. Methods also write shared entries: p_01 assigns DNOM
' and p_02 adds to it, so p_01 must run first, and codes 01, 01A, 03 and 04 accumulate into PGR1.
' Every method sets Exento to 0 so Gravado equals Total, and shows any exception in a message box
' instead of raising it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CalculoExcepciones
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_LABORAL

Imports Espirit.Consultas
Imports Ndt3.Cargas

Partial Public Class CLS_CALDENOR2_029
    Implements I_FORMULARIO
    Dim OPERACION As String      '"SELECT", "UPDATE"

    '>------------------------------------------------------------------------<'
    '>                                                                        <'
    '>   INCLUIR ARMA DE CODIGO 01                                            <'
    '>------------------------------------------------------------------------<'
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal modo As String
                                )
        ' Gets the 01 amount in one of three ways: entered days, an entered amount, or days taken
        ' from DVIG. It then adds the amount into the running PGR1 total.
        Try

            ' These locals are shorter names for the parameters. Every write through mCol lands in
            ' the collection the caller passed in, which is how results reach later methods.
            Dim mEmp As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO

            '-------------------------------------------------------------------------------
            '-------------------------------------------------------------------------------
            'Cpto. 01 SUELDOS
            '-------------------------------------------------------------------------------
            '-------------------------------------------------------------------------------

            If mCol("01").Capturado = True Then
                ' Entered days win. DNOM is assigned (not added to) the day count, and Total is
                ' days times daily salary. For example, 15 days at a SueldoDiario of 300 gives a
                ' Total of 4500 and a DNOM of 15.
                If mCol("01").Cap1 <> 0 Then
                    mCol("DNOM").Total = mCol("01").Cap1                'ASIGNAR A DNOM
                    mCol("01").Total = CDbl(mEmp.SueldoDiario) * mCol("01").Cap1
                Else
                    ' With no days entered, Cap2 is used as a ready amount with no multiplication,
                    ' and DNOM is left as it was. If both Cap1 and Cap2 are zero, the result is 0.
                    If mCol("01").Cap2 <> 0 Then
                        mCol("01").Total = mCol("01").Cap2
                    Else
                        mCol("01").Total = 0
                    End If
                End If
            Else
                ' Both branches take the days from DVIG.Total and compute the same product, so
                ' whether DVIG was captured does not change the result. In this path DNOM is not
                ' written.
                If mCol("DVIG").Capturado = True Then
                    mCol("01").Cap1 = mCol("DVIG").Total
                    mCol("01").Total = CDbl(mEmp.SueldoDiario) * mCol("01").Cap1
                Else
                    mCol("01").Cap1 = mCol("DVIG").Total
                    mCol("01").Total = CDbl(mEmp.SueldoDiario) * mCol("01").Cap1

                End If

            End If

            ' Exento is fixed at 0 here, so the whole Total is reported as Gravado.
            mCol("01").Exento = 0
            mCol("01").Gravado = mCol("01").Total - mCol("01").Exento

            ' PGR1 is accumulated with +=. It must hold its starting value before the calls, and
            ' running this method twice for the same worker adds the amount twice.
            mCol("PGR1").Total += mCol("01").Total

        Catch mEX As Exception
            ' The exception is only displayed. Entries written before the failure keep their new
            ' values (for example DNOM may already be set while Total is not), and the caller
            ' continues.
            MessageBox.Show("p_01_SUELDO_ : " & mEX.Message)
        End Try

    End Function

    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                      )

        ' Unlike p_01, the 01 captured Cap1 here is taken as a final amount, not as days. Without
        ' a capture, the worker's SueldoMensual is used as the whole amount.
        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mEmp As CLS_TRABAJADORc = mTRABAJADOR
            If mCol("01A").Capturado Then
                mCol("01A").Total = mCol("01A").Cap1
            Else
                mCol("01A").Total = mEmp.SueldoMensual

            End If
            ' The amount joins PGR1 together with codes 01, 03 and 04. Exento and Gravado are set
            ' afterwards, but they do not feed PGR1, so this order does not affect the sum.
            mCol("PGR1").Total += mCol("01A").Total

            mCol("01A").Exento = 0
            mCol("01A").Gravado = mCol("01A").Total - mCol("01A").Exento


        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)

        End Try

    End Function

    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                      )

        Try
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Total is only set when the entry was captured. Otherwise it keeps whatever value it
            ' already held. Unlike 01A, this amount is not added into PGR1.
            If mCol("01B").Capturado Then
                mCol("01B").Total = mCol("01B").Cap1
            End If
            mCol("01B").Exento = 0
            mCol("01B").Gravado = mCol("01B").Total - mCol("01B").Exento

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)

        End Try

    End Function

    '>------------------------------------------------------------------------<'
    '>                                                                        <'
    '>   INCLUIR ARMA DE CODIGO 02                                            <'
    '>------------------------------------------------------------------------<'
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                     )
        Try
            ' Works on entry 02 inside the With block. The Exento and Gravado lines after the
            ' block look the entry up again by its code.
            With mCONCEPTOS("02")

                If .Capturado Then
                    ' Entered days are priced at SueldoDiario. They are added onto DNOM, which
                    ' only stacks correctly if p_01 ran first, because p_01 assigns DNOM. The same
                    ' day count is also stored as SEPD.Total.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    Else
                        ' With no days, the first nonzero of Cap2 then Cap3 becomes the amount as
                        ' entered. If both are zero, the amount is 0.
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else

                    ' Without a capture, the days come from SEPD. The check is an exact match on
                    ' "NO", which reads SEPD.Cap1. Any other value, including lowercase "no",
                    ' reads SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' For example, 1 day at a SueldoDiario of 300 gives a Total of 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

            End With
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)

        End Try
    End Function

    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Entry 02A follows a pattern shared by codes 02B through 02H and 02J. Entered days
            ' are written to the code's own counter entry and priced as a negative amount. Without
            ' a capture, the days are read back from that same counter.
            With mCONCEPTOS("02A")

                If .Capturado Then
                    ' The day count goes into DIASF. The product is negated with a Decimal -1, so
                    ' 2 days at 300 gives -600.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        ' Amounts entered in Cap2 or Cap3 are copied with the sign they were
                        ' entered with, not negated. A positive Cap2 therefore stays positive,
                        ' unlike the days path.
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    ' Without a capture, Cap1 is refreshed from DIASF.Total so the entry shows the
                    ' days it was priced on.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    ' Both branches compute the same negative product, so the 15-day threshold
                    ' does not change the result.
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1D
                    End If
                End If
                ' This method and the others in the block-style group set Exento and Gravado
                ' inside the With, after either branch.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Same pattern as 02A, with DINCAP as the day counter. Entered days are stored there
            ' and priced negative. Without a capture, the days are read from DINCAP.Total.
            With mCONCEPTOS("02B")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1D
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Same pattern as 02A, with DIASM as the day counter. For example, 3 days at 300 gives
            ' -900.
            With mCONCEPTOS("02C")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1D
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Same pattern as 02A, with DIAST as the day counter for both the captured and
            ' uncaptured paths.
            With mCONCEPTOS("02D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1D
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Same pattern as 02A, with DIASO as the day counter. The resulting amount is negative
            ' whenever it comes from days.
            With mCONCEPTOS("02E")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1D
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Same pattern as 02A, with DIASP as the day counter. Cap2 and Cap3 amounts keep their
            ' entered sign.
            With mCONCEPTOS("02F")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1D
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Same pattern as 02A, with DIASR as the day counter. Entered days overwrite
            ' DIASR.Total rather than adding to it.
            With mCONCEPTOS("02G")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1D
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Same pattern as 02A, with DIASS as the day counter for both paths.
            With mCONCEPTOS("02H")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1D
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Follows the 02A shape with DIASC as the day counter, but there is no -1 factor, so 2
            ' days at 300 gives +600 instead of a deduction.
            With mCONCEPTOS("02I")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Differs from the other 02 codes in two ways. A captured Cap1 is used directly as the
            ' amount, with no Cap2/Cap3 fallback and no counter written. Without a capture, the
            ' days come from DPXP.Total and are priced positive at SueldoDiario.
            With mCONCEPTOS("02P")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                   )

        Try
            ' Same pattern as 02A, with DIASX as the day counter. Amounts from days are negated.
            With mCONCEPTOS("02J")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1D
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1D
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

    '>------------------------------------------------------------------------<'
    '>                                                                        <'
    '>   INCLUIR ARMA DE CODIGO 03                                            <'
    '>------------------------------------------------------------------------<'
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Capturado is not checked here. The first nonzero of Cap1, Cap2, Cap3 becomes the
            ' amount.
            With mCONCEPTOS

                ' If all three are zero, no branch runs. Total keeps its previous value, and that
                ' value is still added to PGR1 and reported as Gravado.
                If .Item("03").Cap1 <> 0 Then
                    mCONCEPTOS("03").Total = mCONCEPTOS("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    mCONCEPTOS("03").Total = mCONCEPTOS("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    mCONCEPTOS("03").Total = mCONCEPTOS("03").Cap3
                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("03").Total

                mCONCEPTOS("03").Exento = 0
                mCONCEPTOS("03").Gravado = mCONCEPTOS("03").Total - mCONCEPTOS("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function
    '>------------------------------------------------------------------------<'
    '>                                                                        <'
    '>   INCLUIR ARMA DE CODIGO 04                                            <'
    '>------------------------------------------------------------------------<'
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCOL As CLS_COLLECTION_CONCEPTOS, mEmp As CLS_TRABAJADORc, mPer As CLS_PERIODO
        ' This empty table is replaced by the query result in the uncaptured path. It is only read
        ' after that assignment.
        Dim Data As New DataTable
        Try

            mCOL = mCONCEPTOS
            mEmp = mTRABAJADOR
            mPer = mPERIODO

            Dim row As System.Data.DataRow
            Dim nTotal As Double = 0
            Dim nCuartos As Integer = 0

            ' Total is zeroed first, so a missing or empty query result below leaves the amount at
            ' 0 rather than at a stale value.
            mCOL.Item("04").Total = 0

            If mCOL.Item("04").Capturado Then
                ' Entered quarters in Cap1 are priced at the gPARAMS02.CuartosExtras rate, and
                ' Cap2 is added as an extra amount. For example, 3 quarters at 150 plus 100 gives
                ' 550.
                mCOL.Item("04").Total = mCOL.Item("04").Cap1 * gPARAMS02.CuartosExtras
                mCOL.Item("04").Total += mCOL.Item("04").Cap2
            Else
                ' Without a capture, a cost total and a quarter count are read from
                ' CLS_CALCULO.CalculoCuartosExtras. The call passes the trimmed company and worker
                ' keys, the period dates, the same rate, and the form key upper-cased and trimmed.
                Data = CLS_CALCULO.CalculoCuartosExtras(mEmp.ClaveCompania.Trim, mEmp.Clave.Trim, mPer.FechaInicial, mPer.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                If Not Data Is Nothing Then
                    ' When the table has no rows, nCuartos and nTotal stay 0 and are still written
                    ' below. This overwrites Cap1 with 0.
                    If Data.Rows.Count > 0 Then
                        row = Data.Rows(0)

                        ' A DBNull column is read as 0. Only the first row is used, so any further
                        ' rows in the result are ignored.
                        nTotal = IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0)
                        nCuartos = IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0)
                    End If

                    ' The quarter count is stored back in Cap1 so the entry shows what was priced.
                    ' The query's cost total is used as it comes, without applying the rate again.
                    mCOL.Item("04").Cap1 = nCuartos
                    mCOL.Item("04").Total = nTotal
                End If
            End If
            ' The 04 amount, whether entered or queried, joins PGR1 together with codes 01, 01A
            ' and 03.
            mCOL.Item("PGR1").Total += mCOL.Item("04").Total

            mCOL.Item("04").Exento = 0
            mCOL.Item("04").Gravado = mCOL.Item("04").Total - mCOL.Item("04").Exento

        Catch mEx As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & mEx.Message)
        End Try

    End Function

End Class
