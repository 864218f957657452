' Computes the income concepts of one worker's payroll run, one method per concept key in the
' concept collection. Most methods follow the same steps: take the captured amount (first nonzero
' of Cap1, Cap2, Cap3) or derive one from salary, days, balances or other concepts, write it to
' Total, then split Total into Exento and Gravado. Several methods also add to the shared
' accumulator concepts "PGR1" and "EXEN" with +=, so each may run only once per worker and run.
' Some read totals written by other concepts ("DVIG", "DVAC", "14", "44", "44A", "28", "54",
' "71"), so those must already be filled. Errors are caught and shown in a message box, which can
' leave a concept half updated.
Imports System.Windows.Forms

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

#Region "EGRESOS"

    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCPTO As CLS_CONCEPTO

        Try
            Dim dSalarioMin, dSalarioMinCurrent As Double
            dSalarioMin = gPARAMS02.SalarioMinimoDf


            ' Concept "40" gets the first nonzero captured value. When nothing was captured, only
            ' branch "003" with position "005" copies Cap1; other workers keep whatever Total the
            ' concept already held.
            oCPTO = mCONCEPTOS.ITEM("40")
            With oCPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' VB's And does not short-circuit, so both keys are trimmed and compared even
                    ' when the first test fails.
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If
                ' The whole amount is taxable: Exento is forced to zero, so Gravado equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' A captured "40A" takes Cap1 only; Cap2 and Cap3 are ignored. Otherwise the existing
            ' Total is kept.
            With mCONCEPTOS
                If .ITEM("40A").Capturado Then
                    .ITEM("40A").Total = .ITEM("40A").Cap1
                End If
                ' Adds this amount to the "PGR1" accumulator. The add happens whether or not the
                ' value was captured, so a second call would count it twice.
                .ITEM("PGR1").Total += .ITEM("40A").Total
                .ITEM("40A").Exento = 0
                .ITEM("40A").Gravado = .ITEM("40A").Total - .ITEM("40A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCPTO As CLS_CONCEPTO

        Try
            Dim dSalarioMin, dSalarioMinCurrent As Double
            dSalarioMin = gPARAMS02.SalarioMinimoDf
            ' Uses the same selection as concept "40": the first nonzero captured value, or Cap1
            ' for branch "003" with position "005" when nothing was captured. The result is fully
            ' taxable.
            oCPTO = mCONCEPTOS.ITEM("41")
            With oCPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Dim dRetencion, dDiasNom As Double
        Dim iDias As Integer
        Dim p As CLS_PERIODO
        Dim suelMin, topeAguinaldo, sueldoDiarioInt As Double
        Dim t As CLS_TRABAJADORc
        Dim tipoTrabajador As String


        Dim dVacaciones As Double = 0
        Dim dFospo As Double = 0


        Try
            p = mPERIODO
            t = mTRABAJADOR
            With mCONCEPTOS

                ' The cap is half of 30.4166 × 10 × 0.13 minimum salaries. For example, a minimum
                ' of 100 gives 100 × 30.4166 × 10 × 0.13 = 3954.158, halved to 1977.079.
                suelMin = GetSalarioMinimo_(t, p)
                '  5+18 +9+10+na
                topeAguinaldo = (suelMin * 30.4166 * 10 * 0.13)
                topeAguinaldo = topeAguinaldo / 2

                iDias = p.Dias

                ' A captured "42" uses Cap1 alone; a zero Cap1 gives zero even when Cap2 or Cap3
                ' hold values.
                If mCONCEPTOS.ITEM("42").Capturado Then
                    If mCONCEPTOS.ITEM("42").Cap1 <> 0 Then
                        mCONCEPTOS.ITEM("42").Total = mCONCEPTOS.ITEM("42").Cap1
                        dRetencion = mCONCEPTOS.ITEM("42").Total
                    Else
                        dRetencion = 0
                        mCONCEPTOS.ITEM("42").Total = dRetencion
                    End If

                    '26/09/2013
                    If MOD_CALCULO = "F" And mCONCEPTOS.ITEM("42").IsFiniquito = False Then
                        dRetencion = 0
                        mCONCEPTOS.ITEM("42").Cap1 = dRetencion
                        mCONCEPTOS.ITEM("42").Cap2 = dRetencion
                        mCONCEPTOS.ITEM("42").Cap3 = dRetencion
                        mCONCEPTOS.ITEM("42").Total = dRetencion
                        mCONCEPTOS.ITEM("42").Capturado = False
                    End If

                    '************************
                    mCONCEPTOS.ITEM("42").Exento = dRetencion
                    mCONCEPTOS.ITEM("42").Gravado = mCONCEPTOS.ITEM("42").Total - mCONCEPTOS.ITEM("42").Exento
                Else


                    dDiasNom = .ITEM("DVIG").Total + .ITEM("DVAC").Total + .ITEM("SEPD").Total + .ITEM("DFXV").Total

                    '09062015
                    dVacaciones = .ITEM("DVAC").Total + .ITEM("DIASC").Total + .ITEM("DPEND").Total + .ITEM("DDESC").Total + .ITEM("SEPD").Total 'dos
                    dFospo = .ITEM("DAUS").Total    'una
                    ' Days used for the contribution are the "DNOM" days plus the vacation-type
                    ' day concepts, minus the "DAUS" days. This value replaces the one computed
                    ' two lines above.
                    dDiasNom = .ITEM("DNOM").Total + dVacaciones - dFospo



                    '*************************

                    If dDiasNom <= 0 Then dDiasNom = 0
                    ' The rate is chosen by the first letter of TipoTrabajador: "S" uses
                    ' FondoAhorroSp and any other letter uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        sueldoDiarioInt = gPARAMS02.FondoAhorroSp
                    Else
                        sueldoDiarioInt = gPARAMS02.FondoAhorroCp
                    End If
                    ' The base is daily salary × days plus the Total of concept "14". For example,
                    ' 200 × 15 + 0 at a rate of 0.1 gives 300.
                    dRetencion = ((t.SueldoDiario * dDiasNom) + (.ITEM("14").Total)) * sueldoDiarioInt

                    ' Cap1 stores the day count, not an amount, so the captured branch must never
                    ' see this value as a manual capture.
                    mCONCEPTOS.ITEM("42").Cap1 = dDiasNom
                    mCONCEPTOS.ITEM("42").Total = dRetencion
                    '26/09/2013
                    If MOD_CALCULO = "F" And mCONCEPTOS.ITEM("42").IsFiniquito = False Then
                        dRetencion = 0
                        mCONCEPTOS.ITEM("42").Cap1 = dRetencion
                        mCONCEPTOS.ITEM("42").Cap2 = dRetencion
                        mCONCEPTOS.ITEM("42").Cap3 = dRetencion
                        mCONCEPTOS.ITEM("42").Total = dRetencion
                        mCONCEPTOS.ITEM("42").Capturado = False
                    End If
                End If

                '26/09/2013
                If dRetencion > topeAguinaldo Then
                    dRetencion = topeAguinaldo
                End If
                '********************************
                mCONCEPTOS.ITEM("42").Total = dRetencion
                mCONCEPTOS.ITEM("EX42").Total = dRetencion
                .ITEM("EXEN").Total += .ITEM("EX42").Total
                mCONCEPTOS.ITEM("42").Exento = dRetencion
                mCONCEPTOS.ITEM("42").Gravado = mCONCEPTOS.ITEM("42").Total - mCONCEPTOS.ITEM("42").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCPTO As CLS_CONCEPTO

        Try
            ' When "42A" is captured, Total takes the first nonzero captured value; otherwise the
            ' existing Total stays. In both cases the concept reports zero Exento and zero
            ' Gravado.
            oCPTO = mCONCEPTOS.ITEM("42A")
            With oCPTO

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' There is no Capturado check: the first nonzero of Cap1, Cap2, Cap3 wins, and GoTo
            ' skips the later tests. When all three are zero, Total keeps its previous value.
            With mCONCEPTOS
                ' In a single-line If, the statements after the colon, GoTo included, run only
                ' when the condition holds.
                If .ITEM("43").Cap1 <> 0 Then .ITEM("43").Total = .ITEM("43").Cap1 : GoTo finalizar
                If .ITEM("43").Cap2 <> 0 Then .ITEM("43").Total = .ITEM("43").Cap2 : GoTo finalizar
                If .ITEM("43").Cap3 <> 0 Then .ITEM("43").Total = .ITEM("43").Cap3

finalizar:
                ' The whole amount goes to "PGR1" and is fully taxable.
                .ITEM("PGR1").Total += .ITEM("43").Total
                .ITEM("43").Exento = 0
                .ITEM("43").Gravado = .ITEM("43").Total - .ITEM("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCPTO As CLS_CONCEPTO


        Try


            With mANUALES
                ' The concept is read from mCONCEPTOS; the surrounding With block on mANUALES is
                ' not used by any member access.
                oCPTO = mCONCEPTOS.ITEM("44")
                If oCPTO.Capturado Then
                    If oCPTO.Cap1 <> 0 Then
                        oCPTO.Total = oCPTO.Cap1
                    ElseIf oCPTO.Cap2 <> 0 Then
                        oCPTO.Total = oCPTO.Cap2
                    ElseIf oCPTO.Cap3 <> 0 Then
                        oCPTO.Total = oCPTO.Cap3
                    Else
                        oCPTO.Total = 0
                    End If
                Else
                    ' When nothing was captured, Total takes the balance "54" from the balance
                    ' collection if one exists. Without a balance, the previous Total stays.
                    If Not mSALDOS.ITEM("54") Is Nothing Then
                        oCPTO.Total = mSALDOS.ITEM("54").Saldo
                    End If
                End If

                ' The refund is reported with zero Exento and zero Gravado.
                oCPTO.Exento = 0
                oCPTO.Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oCPTO As CLS_CONCEPTO


        Try


            With mANUALES
                ' Mirrors the worker-side refund, but reads concept "44A" and balance "54A".
                oCPTO = mCONCEPTOS.ITEM("44A")
                If oCPTO.Capturado Then
                    If oCPTO.Cap1 <> 0 Then
                        oCPTO.Total = oCPTO.Cap1
                    ElseIf oCPTO.Cap2 <> 0 Then
                        oCPTO.Total = oCPTO.Cap2
                    ElseIf oCPTO.Cap3 <> 0 Then
                        oCPTO.Total = oCPTO.Cap3
                    Else
                        oCPTO.Total = 0
                    End If
                Else
                    If Not mSALDOS.ITEM("54A") Is Nothing Then
                        oCPTO.Total = mSALDOS.ITEM("54A").Saldo
                    End If
                End If

                oCPTO.Exento = 0
                oCPTO.Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function

    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCPTO As CLS_CONCEPTO


        Try

            ' This method writes the same concept key "43" that p_43_ValesGasolina_ uses, so
            ' whichever of the two runs last decides its Total.
            oCPTO = mCONCEPTOS.ITEM("43")

            If oCPTO.Capturado Then
                If oCPTO.Cap1 <> 0 Then
                    oCPTO.Total = oCPTO.Cap1
                ElseIf oCPTO.Cap2 <> 0 Then
                    oCPTO.Total = oCPTO.Cap2
                ElseIf oCPTO.Cap3 <> 0 Then
                    oCPTO.Total = oCPTO.Cap3
                Else
                    oCPTO.Total = 0
                End If
            Else
                ' An uncaptured amount is the annual accumulation of "54" minus half of the "71"
                ' Total. For example, 5000 − 800 / 2 = 4600. Exento and Gravado are not touched
                ' here.
                oCPTO.Total = mCONCEPTOS.ITEM("54").AcumuladoAnual - (mCONCEPTOS.ITEM("71").Total / 2)
            End If


        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oCPTO As CLS_CONCEPTO


        Try
            ' Same rule as p_43_LiquidacionFondoAhorroTrabajador, but applied to "43A". The
            ' formula still reads the accumulation of "54".
            oCPTO = mCONCEPTOS.ITEM("43A")

            If oCPTO.Capturado Then
                If oCPTO.Cap1 <> 0 Then
                    oCPTO.Total = oCPTO.Cap1
                ElseIf oCPTO.Cap2 <> 0 Then
                    oCPTO.Total = oCPTO.Cap2
                ElseIf oCPTO.Cap3 <> 0 Then
                    oCPTO.Total = oCPTO.Cap3
                Else
                    oCPTO.Total = 0
                End If
            Else
                oCPTO.Total = mCONCEPTOS.ITEM("54").AcumuladoAnual - (mCONCEPTOS.ITEM("71").Total / 2)
            End If


        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS


                ' When "44Z" is captured but all three captured values are zero, Total is left
                ' unchanged, unlike the other methods, which set it to zero.
                If .ITEM("44Z").Capturado Then
                    If .ITEM("44Z").Cap1 <> 0 Then
                        .ITEM("44Z").Total = .ITEM("44Z").Cap1
                    ElseIf .ITEM("44Z").Cap2 <> 0 Then
                        .ITEM("44Z").Total = .ITEM("44Z").Cap2
                    ElseIf .ITEM("44Z").Cap3 <> 0 Then
                        .ITEM("44Z").Total = .ITEM("44Z").Cap3

                    End If
                Else
                    ' When nothing was captured, Total is the sum of the two refunds and "28". For
                    ' example, 1000 + 1000 + 50 = 2050. Those three must already be computed when
                    ' this runs.
                    .ITEM("44Z").Total = .ITEM("44").Total + .ITEM("44A").Total + .ITEM("28").Total '44 DEVOLUCION
                End If
                ' The source concepts are zeroed after being folded in, so their amounts appear
                ' only under "44Z". Calling this method again would find them at zero.
                .ITEM("44").Total = 0
                .ITEM("44A").Total = 0
                .ITEM("28").Total = 0
                .ITEM("44Z").Exento = 0
                .ITEM("44Z").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim p As CLS_PERIODO
        Dim dPrima, dDiasNom, suelMin, topeAguinaldo, sueldoDiarioInt As Double
        Dim iDias As Integer
        Dim t As CLS_TRABAJADORc
        Dim q() As System.Data.DataRow
        Dim strSQL As String
        Dim tipoTrabajador As String


        Try
            Dim dSueldoMensual As Double
            p = mPERIODO
            t = mTRABAJADOR

            Dim dSalarioMin As Double
            Dim iEx1Rows, sEx1RecNo As Integer
            Dim mDt As System.Data.DataTable

            ' The monthly salary of the previous month is fetched, but nothing below uses
            ' dSueldoMensual.
            dSueldoMensual = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(t.Clave.Trim, p.Ejercicio, p.MesAcumula)

            With mCONCEPTOS


                If .ITEM("45").Capturado Then
                    '----------------------------------- Tope Exento de 30 salarios minimos
                    suelMin = GetSalarioMinimo_(t, p)
                    topeAguinaldo = (suelMin * 30)
                    topeAguinaldo = Math.Round(topeAguinaldo, 0)
                    '----------------------------------------------
                    .ITEM("45").Total = .ITEM("45").Cap1
                    ' Exempt is the smaller of Total and the cap. The excess goes to "PGR1" and to
                    ' Gravado: Cap1 = 3500 with a cap of 3000 gives 3000 exempt and 500 taxable.
                    dPrima = IIf(.ITEM("45").Total <= topeAguinaldo, .ITEM("45").Total, topeAguinaldo)
                    .ITEM("EX49").Total = dPrima
                    .ITEM("EXEN").Total += .ITEM("EX49").Total
                    .ITEM("PGR1").Total += (.ITEM("45").Total - .ITEM("EX49").Total)

                    .ITEM("45").Exento = dPrima
                    .ITEM("45").Gravado = .ITEM("45").Total - .ITEM("45").Exento

                Else


                    ' The sum of the three day concepts is assigned to an Integer, so a fractional
                    ' day count is rounded when it is stored.
                    iDias = .ITEM("DVIG").Total + .ITEM("DVAC").Total + .ITEM("DFXV").Total
                    '----------------------------------- Tope Exento de 30 salarios minimos
                    suelMin = GetSalarioMinimo_(t, p)
                    topeAguinaldo = (suelMin * 30)
                    topeAguinaldo = Math.Round(topeAguinaldo, 0)
                    '----------------------------------------------
                    sueldoDiarioInt = 0
                    ' Total is reset first, so for any period that fails the test below the
                    ' concept ends at zero.
                    .ITEM("45").Total = 0
                    ' Vouchers are computed only in the first sequence of a period whose category
                    ' starts with "S" or "Q". Later sequences of the same period yield zero.
                    If (Mid(p.Categoria, 1, 1) = "S" And p.SecuenciaActual = 1) Or (Mid(p.Categoria, 1, 1) = "Q" And p.SecuenciaActual = 1) Then
                        If .ITEM("45").Capturado Then
                            sueldoDiarioInt = .ITEM("45").Cap1
                        Else
                            Dim sueldoDiario As Double = 0
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                sueldoDiario = gPARAMS02.ValesDespensaSp
                            Else
                                sueldoDiario = gPARAMS02.ValesDespensaCp
                            End If
                            ' The base is daily salary × days plus the Total of "14", times the
                            ' rate for the worker type. For example, (300 × 15 + 0) × 0.1 = 450.
                            sueldoDiarioInt = ((t.SueldoDiario * iDias) + (.ITEM("14").Total)) * sueldoDiario
                        End If
                    End If

                    ' The computed amount is capped at the exempt limit before rounding, so in
                    ' this branch Total never exceeds the cap.
                    If sueldoDiarioInt > topeAguinaldo Then
                        sueldoDiarioInt = topeAguinaldo
                    End If
                    ' Rounding goes up only when the fraction is strictly above one half: 1234.51
                    ' becomes 1235, while 1234.5 becomes 1234. The Double passes through Decimal
                    ' for the truncation.
                    If sueldoDiarioInt - Decimal.Truncate(sueldoDiarioInt) > 0.5 Then
                        sueldoDiarioInt = Decimal.Add(Decimal.Truncate(sueldoDiarioInt), 1)
                    Else
                        sueldoDiarioInt = Decimal.Truncate(sueldoDiarioInt)
                    End If

                    .ITEM("45").Total = sueldoDiarioInt
                    ' Because the amount was already capped, exempt always equals Total here, so
                    ' Gravado is zero and "PGR1" grows by zero.
                    dPrima = IIf(.ITEM("45").Total <= topeAguinaldo, .ITEM("45").Total, topeAguinaldo)
                    .ITEM("EX49").Total = dPrima
                    .ITEM("EXEN").Total += .ITEM("EX49").Total
                    .ITEM("PGR1").Total += (.ITEM("45").Total - .ITEM("EX49").Total)

                    .ITEM("45").Exento = dPrima
                    .ITEM("45").Gravado = .ITEM("45").Total - .ITEM("45").Exento

                End If

            End With

        Catch ex As Exception
            ' The message includes the worker key to identify which worker failed.
            MessageBox.Show("p_45_ValesDespensa_ (" & t.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim t As CLS_TRABAJADORc

        Try


            With mCONCEPTOS
                t = mTRABAJADOR
                ' Cap1 is paid as days at 40% of the daily salary, Cap2 as days at the full daily
                ' salary, and Cap3 as a direct amount. For example, a salary of 300 with Cap1 = 5
                ' gives 300 × 0.4 × 5 = 600.
                If .ITEM("46").Cap1 <> 0 Then
                    ' There is no Capturado check. When all three captured values are zero, Total
                    ' keeps its previous value but is still added to "PGR1".
                    .ITEM("46").Total = (t.SueldoDiario * 0.4) * .ITEM("46").Cap1
                ElseIf .ITEM("46").Cap2 <> 0 Then
                    .ITEM("46").Total = (t.SueldoDiario) * .ITEM("46").Cap2
                ElseIf .ITEM("46").Cap3 <> 0 Then
                    .ITEM("46").Total = .ITEM("46").Cap3
                End If

                .ITEM("PGR1").Total += .ITEM("46").Total
                .ITEM("46").Exento = 0
                .ITEM("46").Gravado = .ITEM("46").Total - .ITEM("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim iDuracion As Integer
        Dim sTipo, sClasificacion As String
        Dim t As CLS_TRABAJADORc
        Dim q() As System.Data.DataRow
        Dim z As System.Data.DataRow
        Dim strSQL As String
        Dim tabla As System.Data.DataTable

        Dim dInc40, dInc142, dInc180, dIncRT As Double


        Try

            With mCONCEPTOS
                t = mTRABAJADOR

                ' A captured "46A" takes Cap1 only and leaves "46B", "46C" and "46D" as they were.
                If .ITEM("46A").Capturado Then
                    .ITEM("46A").Total = .ITEM("46A").Cap1
                Else
                    ' Selects this worker's incapacity rows. Single quotes in the key are doubled
                    ' so the filter expression stays valid, and only the first matching row is
                    ' used.
                    strSQL = "(CLAVE_TRABAJADOR = '" & t.Clave.Trim.Replace("'", "''") & "')"
                    q = MOD_TABLAS.gdtINCAPACIDADESANTI.Select(strSQL)

                    If q.Length > 0 Then
                        z = q(0)
                        ' These columns are converted to Integer and String on assignment; a
                        ' DBNull value there raises an error, which the Catch block reports.
                        iDuracion = z("duracion")
                        sTipo = z("tipo")
                        sClasificacion = z("clasificacion")


                        dInc40 = 0
                        dInc142 = 0
                        dIncRT = 0
                        dInc180 = 0


                        ' For an "EG" incapacity whose classification starts with "2", three days
                        ' are removed when it lasts more than three. For example, 7 days become 4,
                        ' while 3 days stay 3.
                        If sTipo.Trim = "EG" Then
                            If Mid(sClasificacion, 1, 1) = "2" Then
                                If iDuracion > 3 Then
                                    iDuracion = iDuracion - 3
                                End If
                            End If
                        End If

                        '*****************************************
                        If InStr(",CB,CC,CD,CE,SA,", "," & t.TipoFactor.Trim & ",") > 0 Then
                            If sTipo.Trim = "EG" Then
                                ' For these factor types, an "EG" incapacity is split on the daily
                                ' salary: 40% goes to "46A" and 60% to "46B". For example, 250 × 4
                                ' days gives 400 and 600.
                                dInc40 = t.SueldoDiario * iDuracion * 0.4
                                dInc142 = t.SueldoDiario * iDuracion * 0.6
                                dIncRT = 0
                                dInc180 = 0
                            ElseIf sTipo.Trim = "AT" Or sTipo.Trim = "RT" Then ' ACCIDENTE DE TRABAJO O RIESGOS DE TRABAJO
                                dInc40 = 0
                                dInc142 = 0
                                ' "AT" and "RT" pay the full integrated salary for the duration
                                ' into "46C". "POS", "ENL", "PRE" and "MAT" pay it into "46D".
                                dIncRT = t.SueldoIntegrado * iDuracion
                                dInc180 = 0
                            ElseIf sTipo.Trim = "POS" Or sTipo.Trim = "ENL" Or sTipo.Trim = "PRE" Or sTipo.Trim = "MAT" Then
                                dInc40 = 0
                                dInc142 = 0
                                dIncRT = 0
                                dInc180 = t.SueldoIntegrado * iDuracion
                            End If

                        Else
                            If sTipo.Trim = "EG" Then
                                dInc40 = 0
                                ' Outside those factor types, "EG" pays only 60% of the integrated
                                ' salary, into "46B", and nothing into "46A".
                                dInc142 = t.SueldoIntegrado * iDuracion * 0.6
                                dIncRT = 0
                                dInc180 = 0
                            ElseIf sTipo.Trim = "AT" Or sTipo.Trim = "RT" Then 'ACCIDENTE DE TRABAJO O RIESGOS DE TRABAJO
                                dInc40 = 0
                                dInc142 = 0
                                dIncRT = t.SueldoIntegrado * iDuracion
                                dInc180 = 0
                            ElseIf sTipo.Trim = "POS" Or sTipo.Trim = "ENL" Or sTipo.Trim = "PRE" Or sTipo.Trim = "MAT" Then
                                dInc40 = 0
                                dInc142 = 0
                                dIncRT = 0
                                dInc180 = t.SueldoIntegrado * iDuracion
                            End If
                        End If
                    End If

                    ' When no row matched, or the type is none of the listed codes, the four
                    ' amounts are still zero, so all four concepts are reset.
                    .ITEM("46A").Total = dInc40
                    .ITEM("46B").Total = dInc142
                    .ITEM("46C").Total = dIncRT
                    .ITEM("46D").Total = dInc180
                End If

                ' Only "46A" is added to "PGR1" and gets Exento and Gravado. "46B", "46C" and
                ' "46D" receive only a Total here.
                .ITEM("PGR1").Total += .ITEM("46A").Total
                .ITEM("46A").Exento = 0
                .ITEM("46A").Gravado = .ITEM("46A").Total - .ITEM("46A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function


#End Region


End Class
