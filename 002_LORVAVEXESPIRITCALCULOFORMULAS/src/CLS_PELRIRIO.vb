' Computes one worker's payroll amounts for a set of concepts keyed by code, with each method
' reading and writing CLS_CONCEPTO entries in the concept collection the caller passes in. Most
' methods follow one pattern. When the concept is flagged Capturado, Cap1 is a count multiplied by
' the daily salary or a rate, and Cap2 is a direct amount. Otherwise the count is read from a
' companion counter concept or fetched from a calculation. Counters such as DNOM are written by
' one method and added to by another, so p_01_Sueldo must run before p_02_SeptimoDia. Each method
' ends by splitting Total into Exento and Gravado.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms


Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO
    Dim OPERACION As String

    ''' <summary>
    ''' Builds concept 01's Total. A captured Cap1 is a day count: it becomes the DNOM counter and
    ''' is multiplied by SueldoDiario, so 7 days at 300 give 2100. A captured Cap2 is taken as the
    ''' amount itself. Without capture, the day count comes from DVIG. In mode "N", when the
    ''' worker's salary validity check passes, the Total is taken from the worker's
    ''' vig_sueldo_diario instead of days times salary.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object 'Implements I_FORMULARIO.p_01_Sueldo
        Try
            Dim ohTRABAJADOR As CLS_TRABAJADORc
            Dim ohCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ohPERIODO As CLS_PERIODO

            ohTRABAJADOR = mTRABAJADOR
            ohCONCEPTOS = mCONCEPTOS
            ohPERIODO = mPERIODO

            ' Cap1 wins over Cap2 when both are non-zero. With both at zero the concept pays
            ' nothing.
            If ohCONCEPTOS("01").Capturado Then
                If ohCONCEPTOS("01").Cap1 <> 0 Then
                    ' DNOM is assigned here, not added to. p_02_SeptimoDia later adds its captured
                    ' days to it, so running this method after that one would drop those days.
                    ohCONCEPTOS("DNOM").Total = ohCONCEPTOS("01").Cap1
                    ' Example: Cap1 of 15 with SueldoDiario 200 gives a Total of 3000, and DNOM
                    ' holds 15.
                    ohCONCEPTOS("01").Total = ohTRABAJADOR.SueldoDiario * ohCONCEPTOS("01").Cap1
                ElseIf ohCONCEPTOS("01").Cap2 <> 0 Then
                    ' A captured Cap2 is an amount and leaves DNOM untouched.
                    ohCONCEPTOS("01").Total = ohCONCEPTOS("01").Cap2
                Else
                    ohCONCEPTOS("01").Total = 0
                End If
            Else
                ' In the derived path the day count is DVIG's Total, so DVIG must already hold its
                ' value when this method runs.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ohCONCEPTOS("01").Cap1 = ohCONCEPTOS("DVIG").Total
                Else
                    ohCONCEPTOS("01").Cap1 = ohCONCEPTOS("DVIG").Total
                End If
                ' Loads the worker's movement history before the validity check below reads it.
                ohTRABAJADOR.LoadKardexBasico()

                ' And does not short-circuit, so the validity check is evaluated even when modo is
                ' not "N". Only a passing check combined with mode "N" selects the per-validity
                ' salary.
                If ohTRABAJADOR.GetValidaSueldosVigenciaMovimiento(ohTRABAJADOR.ClaveCompania.Trim, ohPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                    ' The call fills vig_sueldo_diario on the worker, and that value is used as
                    ' the whole amount, not multiplied by Cap1.
                    ohTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(ohTRABAJADOR, ohPERIODO.TipoNomina.ToString.Trim)
                    ohCONCEPTOS("01").Total = ohTRABAJADOR.vig_sueldo_diario
                Else

                    ' Example: DVIG Total of 15 at SueldoDiario 200 gives 3000.
                    ohCONCEPTOS("01").Total = ohTRABAJADOR.SueldoDiario * ohCONCEPTOS("01").Cap1

                End If

            End If
            ' Concept 01 is fully taxable: with Exento at zero, Gravado equals Total.
            ohCONCEPTOS("01").Exento = 0
            ohCONCEPTOS("01").Gravado = ohCONCEPTOS("01").Total - ohCONCEPTOS("01").Exento
        Catch ex As Exception
            ' Errors are shown and then swallowed. The concept can be left half updated, for
            ' example with Cap1 already set from DVIG but Total still holding an earlier value.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds concept 02 from days times SueldoDiario. Captured days are added to DNOM and also
    ''' stored as the SEPD total, so 1 day at 300 adds 1 to DNOM and gives 300. Without capture the
    ''' day count comes from SEPD: its Cap1 when PagoVigencia is "NO", its Total otherwise.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02_SeptimoDia
        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02")

            If ohCONCEPTO.Capturado Then
                If ohCONCEPTO.Cap1 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    'aqui agrego los dias del 02 al td DNOM
                    mCONCEPTOS("DNOM").Total += ohCONCEPTO.Cap1
                    ' SEPD is assigned while DNOM is accumulated, so running this method twice
                    ' leaves SEPD the same but adds the days to DNOM a second time.
                    mCONCEPTOS("SEPD").Total = ohCONCEPTO.Cap1
                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ' A captured Cap2 is an amount and changes neither DNOM nor SEPD.
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' With PagoVigencia "NO", SEPD's Cap1 is the source. Otherwise its Total is,
                    ' which a captured run of this method may have set.
                    ohCONCEPTO.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    ohCONCEPTO.Cap1 = mCONCEPTOS("SEPD").Total
                End If
                ' Example: a SEPD count of 1 at SueldoDiario 300 gives a Total of 300.
                ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
            End If

            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns the 02A day count into a deduction. Captured Cap1 days are stored in the DIASF counter
    ''' and charged at minus SueldoDiario each, so 2 days at 250 give -500. Without capture, the
    ''' days are read back from DIASF into Cap1 and priced the same way. A captured Cap2 is an
    ''' amount that is made negative.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02A_FaltaInjust
        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02A")

            If ohCONCEPTO.Capturado Then

                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASF").Total = ohCONCEPTO.Cap1

                    ' Multiplying by -1 makes the day charge a deduction rather than a payment.
                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1


                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If

                ' Forces a positive captured amount negative, so a Cap2 of 150 is stored as -150.
                ' An amount entered already negative is kept as it is.
                If ohCONCEPTO.Total > 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Total * -1
                End If

            Else
                ' DIASF must already hold the day count here, since it is copied to Cap1 and used
                ' for the Total.
                ohCONCEPTO.Cap1 = mCONCEPTOS("DIASF").Total
                ohCONCEPTO.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ' Gravado is negative too, so this concept lowers the taxable sum as well as the pay.
            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A for concept 02B, with DINCAP as the day counter. Captured
    ''' days set DINCAP, while uncaptured runs read DINCAP back into Cap1. The Total is days times
    ''' SueldoDiario with the sign flipped, or a captured amount forced non-positive. Example: 3
    ''' days at 200 give -600.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02B_IncapEG

        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02B")

            If ohCONCEPTO.Capturado Then

                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DINCAP").Total = ohCONCEPTO.Cap1

                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1


                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If

                ' A captured Cap2 of 400 ends as -400. A Cap2 of -400 stays -400.
                If ohCONCEPTO.Total > 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Total * -1
                End If

            Else
                ohCONCEPTO.Cap1 = mCONCEPTOS("DINCAP").Total
                ohCONCEPTO.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction for concept 02C with DIASM as the day counter, following the p_02A pattern.
    ''' Example: 5 captured days at 180 set DIASM to 5 and give -900. A later uncaptured run reads
    ''' those 5 days back and gives -900 again.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02C_IncapMaternidad

        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02C")

            If ohCONCEPTO.Capturado Then

                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = ohCONCEPTO.Cap1

                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1


                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If

                ' Captured amounts are made non-positive, so a positive Cap2 cannot turn this
                ' deduction into a payment.
                If ohCONCEPTO.Total > 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Total * -1
                End If

            Else
                ohCONCEPTO.Cap1 = mCONCEPTOS("DIASM").Total
                ohCONCEPTO.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction for concept 02D with DIAST as the day counter. Captured Cap1 days set DIAST and
    ''' cost minus SueldoDiario each, a captured Cap2 is forced negative, and uncaptured runs price
    ''' DIAST's days the same way.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02D_IncapRT
        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02D")

            If ohCONCEPTO.Capturado Then
                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = ohCONCEPTO.Cap1
                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If
                If ohCONCEPTO.Total > 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Total * -1
                End If
            Else
                ohCONCEPTO.Cap1 = mCONCEPTOS("DIAST").Total
                ' Example: DIAST Total of 4 at SueldoDiario 250 gives -1000.
                ohCONCEPTO.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction for concept 02E with DIASO as the day counter, built exactly like p_02A. Example:
    ''' 1 captured day at 300 gives -300 and sets DIASO to 1.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02E_PermisoSolidario

        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02E")

            If ohCONCEPTO.Capturado Then

                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = ohCONCEPTO.Cap1

                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1


                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If

                ' A positive Cap2 is flipped negative, and a zero Total stays zero.
                If ohCONCEPTO.Total > 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Total * -1
                End If

            Else
                ohCONCEPTO.Cap1 = mCONCEPTOS("DIASO").Total
                ohCONCEPTO.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction for concept 02F with DIASP as the day counter. Captured days set DIASP, uncaptured
    ''' runs read it back into Cap1, and every day costs minus SueldoDiario.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02F_PermisoSSueldo

        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02F")

            If ohCONCEPTO.Capturado Then

                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = ohCONCEPTO.Cap1

                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If

                If ohCONCEPTO.Total > 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Total * -1
                End If

            Else
                ohCONCEPTO.Cap1 = mCONCEPTOS("DIASP").Total
                ' Example: DIASP Total of 2 at SueldoDiario 350 gives -700.
                ohCONCEPTO.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction for concept 02G with DIASR as the counter. Cap1 is priced as whole daily salaries,
    ''' so a count of 1 at 300 gives -300. A captured Cap2 is forced negative.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02G_Retardos
        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02G")

            If ohCONCEPTO.Capturado Then

                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = ohCONCEPTO.Cap1

                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1


                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If

                If ohCONCEPTO.Total > 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Total * -1
                End If


            Else

                ohCONCEPTO.Cap1 = mCONCEPTOS("DIASR").Total
                ' Without capture, DIASR's count is copied into Cap1 and charged at minus
                ' SueldoDiario per unit.
                ohCONCEPTO.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deduction for concept 02H with DIASS as the day counter. Cap1 days give minus days times
    ''' SueldoDiario. No sign forcing follows, so a positive Cap2, or Cap3 when Cap2 is zero, keeps
    ''' the sign it was entered with.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02H_Suspendido
        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02H")

            If ohCONCEPTO.Capturado Then

                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = ohCONCEPTO.Cap1
                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1


                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                ElseIf ohCONCEPTO.Cap3 <> 0 Then
                    ' Cap3 is consulted only in this method, and only when Cap1 and Cap2 are both
                    ' zero.
                    ohCONCEPTO.Total = ohCONCEPTO.Cap3
                Else
                    ohCONCEPTO.Total = 0
                End If


            Else
                ohCONCEPTO.Cap1 = mCONCEPTOS("DIASS").Total
                ' Example: DIASS Total of 3 at SueldoDiario 200 gives -600.
                ohCONCEPTO.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02I with DIASC as the day counter. Captured Cap1 days set DIASC and give minus days
    ''' times SueldoDiario, and a captured Cap2 is forced negative. Without capture, DIASC is copied
    ''' into Cap1 and the Total is DIASC times SueldoDiario.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02I")

            If ohCONCEPTO.Capturado Then

                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DIASC").Total = ohCONCEPTO.Cap1

                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1

                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If

                If ohCONCEPTO.Total > 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Total * -1
                End If


            Else

                ohCONCEPTO.Cap1 = mCONCEPTOS("DIASC").Total
                ' Example: DIASC Total of 2 at SueldoDiario 300 gives 600 here.
                ohCONCEPTO.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario

            End If

            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02P is priced as a payment: days times SueldoDiario with no sign change, DPXP as its
    ''' day counter, and a captured Cap2 used as entered. Example: 5 days at 300 give 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02P_PermisoPaternidad
        Try
            Dim ohCONCEPTO As CLS_CONCEPTO
            ohCONCEPTO = mCONCEPTOS("02P")

            If ohCONCEPTO.Capturado Then
                If ohCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTOS("DPXP").Total = ohCONCEPTO.Cap1

                    ohCONCEPTO.Total = ohCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario

                ElseIf ohCONCEPTO.Cap2 <> 0 Then
                    ohCONCEPTO.Total = ohCONCEPTO.Cap2
                Else
                    ohCONCEPTO.Total = 0
                End If
            Else

                ' Without capture, DPXP's count is copied into Cap1 and multiplied by
                ' SueldoDiario.
                ohCONCEPTO.Cap1 = mCONCEPTOS("DPXP").Total
                ohCONCEPTO.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

            End If

            ohCONCEPTO.Exento = 0
            ohCONCEPTO.Gravado = ohCONCEPTO.Total - ohCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 03 is a plain amount. When captured, Cap1 is the amount itself. When not captured,
    ''' the Total already on the concept is kept and only split into a fully taxable Gravado.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_03_Comisiones

        Try
            With mCONCEPTOS
                If .Item("03").Capturado Then
                    .Item("03").Total = .Item("03").Cap1
                End If
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Builds concept 04 from a unit count. A captured Cap1 is priced at the CuartosExtras
    ''' parameter, and a captured Cap2 is a direct amount. Without capture, both the count and the
    ''' cost come from CLS_CALCULO.CalculoCuartosExtras for the worker and the period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_04_CuartosExtras
        Try
            Dim ohCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ohTRABAJADOR As CLS_TRABAJADORc
            Dim ohPERIODO As CLS_PERIODO
            Dim dt As New DataTable
            ohCONCEPTOS = mCONCEPTOS
            ohTRABAJADOR = mTRABAJADOR
            ohPERIODO = mPERIODO
            Dim dr As DataRow
            Dim Costo_Total As Double = 0.0R
            Dim Total_cuartos As Integer = 0


            With ohCONCEPTOS
                ' Total is reset first. An uncaptured run whose calculation returns Nothing leaves
                ' the concept at zero, not at a previous value, while Cap1 keeps whatever it held.
                .Item("04").Total = 0.0R
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Example: 3 units at a CuartosExtras rate of 120 give 360.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    ElseIf .Item("04").Cap2 <> 0 Then
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If
                Else

                    ' The same CuartosExtras rate is passed to the calculation, along with the
                    ' trimmed company and worker keys and the upper-cased form key.
                    dt = CLS_CALCULO.CalculoCuartosExtras(ohTRABAJADOR.ClaveCompania.Trim, ohTRABAJADOR.Clave.Trim, ohPERIODO.FechaInicial, ohPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If dt IsNot Nothing Then
                        ' Only the first row is read. With no rows, Cap1 and Total both take the
                        ' zero initial values.
                        If dt.Rows.Count > 0 Then
                            dr = dt.Rows(0)
                            ' DBNull columns are read as zero.
                            Costo_Total = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                            Total_cuartos = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                        End If
                        .Item("04").Cap1 = Total_cuartos
                        .Item("04").Total = Costo_Total
                    End If


                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Builds concept 05 from pending days, with DPEND as the day counter. A captured DPEND count
    ''' takes precedence and is priced at SueldoDiario. A direct capture of 05 is taken as the
    ''' amount. Otherwise the days are derived from the worker's last movement in the previous
    ''' period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_05_DiasPendientes
        'se usa despues de 02/01/2013
        Try
            'dias Pendientes
            With mCONCEPTOS
                ' Both totals start at zero, so any path that does not set them yields no payment.
                .Item("DPEND").Total = 0.0R
                .Item("05").Total = 0.0R
                ' A captured DPEND whose Cap1 is zero yields zero, and 05's own capture is then
                ' not looked at.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario 'cargado por Configuracion de Concepto
                    End If
                ' A direct capture of 05 takes Cap1 as the amount and leaves DPEND at zero,
                ' without touching 05's Cap1.
                ElseIf .Item("05").Capturado Then '----captura directa lo pones en el total y se obvia el resto
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' Automatic pending days apply only when the worker had no perceptions in the
                    ' previous period and the last movement is "A" or "R" dated inside that
                    ' period, bounds included.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DateDiff by DayOfYear counts calendar days between the dates. A
                            ' movement on the 10th with the current period starting on the 16th
                            ' gives 6 days, which at 300 make 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            'no registrar dias pendientes negativos
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If


                            ' Cap1 records the day count so the amount can be traced back to it.
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario 'cargado por Configuracion de Concepto
                        End If
                    End If
                End If
                ' All of concept 05 is taxable.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 06 is fully exempt. The captured Cap1, or the Total already present when not
    ''' captured, goes entirely to Exento, and Gravado is zero, the reverse of the other concepts
    ''' here.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_06_RembolsoInfonavit
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

End Class
