Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS.ESPIRITUALES
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

    Dim OPERACION As String

    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Captured values win over derived ones. Cap1 and Cap2 are tested as numbers, so
                ' any nonzero value counts as present. Cap1 is a day count paid at SueldoDiario,
                ' otherwise Cap2 is a ready amount, and when both are zero the salary is zero.
                If .Item("01").Capturado Then
                    'Obtengo el valor del día dentro del periodo (Día normal).
                    If (.Item("01").Cap1) Then
                        ' This assigns DNOM, while p_02_SeptimoDia adds its captured days to DNOM.
                        ' This concept has to run first, or those seventh-day days are
                        ' overwritten.
                        .Item("DNOM").Total = .Item("01").Cap1
                        ' Example: 15 captured days at SueldoDiario 300 give 4500.
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf (.Item("01").Cap2) Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                    End If

                    'Vemos si existe algun tipo de movimiento en el periodo, para tener que
                    'dividir el sueldo a pagar dentro del mismo periodo.
                    If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                        'Variable para regresar un valor uno en caso de que se le pague el dia Cero
                        'a los trabajadores por confianza
                        Dim dosvez As Integer = 0
                        ' dosvez moves one day from the new daily salary to the previous salary.
                        ' It is set only for a 16-day period whose category starts with "Q", for a
                        ' "C" employee, when PagoConfianza is on and the period closes the month.
                        ' And evaluates every operand here, not just until one is false.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And (mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin) Then dosvez = 1
                        ' Days counted in DiasMovimiento are paid at the current SueldoDiario,
                        ' less the dosvez day.
                        Dim SueldoNuevoAux As Double = (mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - dosvez))
                        ' The previous salary covers the rest of the DVIG days, so the two parts
                        ' always add up to DVIG days. Example: SueldoDiario 300, SalarioAnterior
                        ' 250, DVIG 15, DiasMovimiento 6, dosvez 0 gives 300*6 + 250*9 = 4050.
                        ' With DVIG 16 and dosvez 1 it gives 300*5 + 250*11 = 4250.
                        Dim SueldoAntAux As Double = mTRABAJADOR.SalarioAnterior * ((.Item("DVIG").Total) - (mTRABAJADOR.DiasMovimiento - dosvez))
                        'El valor del sueldo se obtiene mediante el sueldo nuevo más el sueldo anterior.
                        .Item("01").Total = SueldoNuevoAux + SueldoAntAux
                    Else
                        'Obtengo el valor del día dentro del periodo(Días normales)
                        .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                    End If
                End If

                .Item("01").Exento = 0
                ' Exento is zeroed first, so the whole salary is taxable. Any exempt part set here
                ' later comes out of Gravado automatically.
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento 'Preparo la variable gravable.

                ' PGR1 accumulates with +=, so running this twice for one employee and period
                ' counts the salary twice in the gross total.
                .Item("PGR1").Total += .Item("01").Total
            End With
        Catch ex As Exception
            ' As in every formula here, the exception is shown and swallowed. The run goes on with
            ' whatever values this concept wrote before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    ' Without a capture the full SueldoMensual is paid, with no proration by the
                    ' days in the period.
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Total is set only from a capture. Otherwise it keeps the value it had on entry.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' Same capture order as the other concepts: days in Cap1, else an amount in
                    ' Cap2, else Cap3. A nonzero value counts as present.
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' These days are also added to DNOM, on top of any days p_01_Sueldo
                        ' assigned there, so this must run after that concept. Example: 2 days at
                        ' SueldoDiario 300 give 600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        'Obtengo el valor del día dentro del periodo(Día normal)
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD receives the captured days and replaces any earlier value.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia "NO" the days come from SEPD's Cap1, otherwise from
                        ' its Total.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    ' Days captured in Cap1 are also written to DIASF, so anything reading DIASF
                    ' afterwards sees the captured count.
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Days become a negative amount so the absence reduces pay. For example, 2
                        ' days at 300 give -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        ' Amounts captured in Cap2 or Cap3 are taken as entered, without changing
                        ' their sign.
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' As with unjustified absences, captured days go to DINCAP and become a
                        ' negative amount, while Cap2 and Cap3 amounts keep their entered sign.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total

                    ' When not captured, Cap1 first takes the days from DINCAP, so the days shown
                    ' match the deducted amount.
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' Captured days go to DIASM and are deducted at SueldoDiario. Captured
                        ' amounts keep their sign.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' Captured days go to DIAST and are deducted at SueldoDiario. Captured
                        ' amounts keep their sign.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' Captured days go to DIASO and are deducted at SueldoDiario. Captured
                        ' amounts keep their sign.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' Captured days go to DIASP and are deducted at SueldoDiario. Captured
                        ' amounts keep their sign.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' Captured days go to DIASR and are deducted at the full SueldoDiario per
                        ' day. Captured amounts keep their sign.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' Captured days go to DIASS and are deducted at SueldoDiario. Captured
                        ' amounts keep their sign.
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' Captured days go to DIASC and are paid, as in the uncaptured case.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total

                    ' Unlike the other leaves, this amount stays positive. Days in DIASC are paid,
                    ' not deducted.
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If (.Cap1) Then
                        ' Here a captured Cap1 is an amount, not a day count. It is not multiplied
                        ' by SueldoDiario, and no day counter is updated.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' Days in DPXP are paid at SueldoDiario as a positive amount. For example, 5
                    ' days at 300 give 1500.
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If (.Cap1) Then 'El dato se obtiene de la captura del concepto como un día
                        ' Captured days go to DIASX and are deducted at SueldoDiario. Captured
                        ' amounts keep their sign.
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1 'Obtengo el valor total a pagar
                    ElseIf (.Cap2) Then 'El dato se obtiene de la captura del concepto como Importe
                        .Total = .Cap2
                    ElseIf (.Cap3) Then
                        .Total = .Cap3
                    Else 'El dato se obtiene de la captura de la potencia
                        .Total = 0
                    End If
                Else
                    'Obtengo el valor del día dentro del periodo (Días normales)
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' There is no Capturado check here. The first nonzero of Cap1, Cap2 and Cap3 sets
                ' Total. When all three are zero, Total keeps the value it had on entry, and that
                ' value still goes into PGR1.
                If .Item("03").Cap1 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim CuartoAux As Double = 0
                Dim num As Integer = 0
                Dim dt As New DataTable
                ' Total is reset first, so a lookup that returns nothing leaves zero rather than a
                ' value from before.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    ' Captured rooms are charged at the CuartosExtras rate, plus any amount in
                    ' Cap2. Example: 3 rooms at 150 plus 50 give 500.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' Both keys are trimmed and the form key is upper-cased before the lookup.
                    dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    ' If the lookup returns Nothing, Cap1 keeps its entered value and Total stays
                    ' 0.
                    If Not (dt Is Nothing) Then
                        Dim dr As DataRow
                        ' Only the first row is read, and DBNull columns count as zero. With no
                        ' rows, Cap1 becomes 0 and Total is 0.
                        If dt.Rows.Count > 0 Then
                            dr = dt.Rows(0)
                            ' IIf evaluates both branches, so the column is read even when it is
                            ' null. Only the chosen value is kept.
                            CuartoAux = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                            num = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                        End If
                        .Item("04").Cap1 = num
                        .Item("04").Total = CuartoAux
                    End If
                End If
                ' This is added after the reset and the lookup, so a lookup without data adds zero
                ' to PGR1.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento 'Preparo la variable gravable.
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
