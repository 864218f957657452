' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' concept collection looked up by string keys. Most of the c_ methods share one pattern: a
' captured entry takes its Total from Cap1, otherwise the Total is derived from the "REMA" entry,
' either as a fixed fraction of REMA's Total or by drawing down REMA's Cap3 as a running balance.
' Because c_AEDE_APOYO_DESAYUNO_ and c_AERE_APOYO_RETIRO_ both subtract from REMA's Cap3, the
' order in which they run decides how much each one receives. The Sub helpers sweep the whole
' collection to settle perception ("P") and deduction ("D") totals and add taxable amounts into
' the PGR1 to PGR3 entries by regulation number, while fnUltimoAniversario finds the latest
' anniversary of a hire date. Every method except fnUltimoAniversario catches its exceptions and
' shows them in a message box instead of rethrowing them to the caller.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES_CODE
Imports System.Math
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

#Region "APOYO BECAS ESTUDIO"

    ''' <summary>
    ''' When AEBER is not captured, its Total becomes REMA's Total times 0.3774, so a REMA Total of
    ''' 1000 gives 377.40. If REMA's Total is zero or negative, AEBER's Total is left at whatever
    ''' value it already held.
    ''' </summary>
    Public Function c_AEBE_R_APOYO_BECAS_ESTUDIO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TrabajadorxD As CLS_TRABAJADORc = mTRABAJADOR
                Dim PeriodoxD As CLS_PERIODO = mPERIODO
                ' A captured entry always wins: its first capture field replaces any computed
                ' value, and REMA is not read.
                If .Item("AEBER").Capturado = True Then
                    .Item("AEBER").Total = .Item("AEBER").Cap1
                Else

                    If .Item("REMA").Total > 0 Then
                        .Item("AEBER").Total = .Item("REMA").Total * 0.3774
                    End If
                   
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AEBE_R_APOYO_BECAS_ESTUDIO_ : " & ex.Message)

        End Try

    End Function
#End Region

#Region "APOYO DESAYUNO"
    ''' <summary>
    ''' Pays AEDE out of REMA's Cap3, which acts as a balance shared with c_AERE_APOYO_RETIRO_. AEDE
    ''' takes at most the cap and leaves the rest in Cap3 for later methods.
    ''' </summary>
    Public Function c_AEDE_APOYO_DESAYUNO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TrabajadorxD As CLS_TRABAJADORc = mTRABAJADOR
                Dim PeriodoxD As CLS_PERIODO = mPERIODO

                ' The cap is 10000, halved to 5000 when the period's Categoria starts with "S"
                ' after trimming. An empty Categoria gives an empty Mid result, so the full cap
                ' applies.
                Dim TopeApoyo As Double = 10000.0
                If Mid(PeriodoxD.Categoria.Trim, 1, 1) = "S" Then
                    TopeApoyo = TopeApoyo / 2
                End If

                If .Item("AEDE").Capturado = True Then
                    .Item("AEDE").Total = .Item("AEDE").Cap1
                Else
                    ' A balance above the cap pays exactly the cap, and anything else pays the
                    ' whole balance. For example, Cap3 12000 gives AEDE 10000 and leaves 2000, and
                    ' with the "S" cap it gives 5000 and leaves 7000.
                    If .Item("REMA").Cap3 > 0.0 And .Item("REMA").Cap3 > TopeApoyo Then
                        .Item("AEDE").Total = TopeApoyo
                    Else
                        .Item("AEDE").Total = .Item("REMA").Cap3
                    End If
                    ' The balance is reduced before the clamp below. A negative Cap3, such as
                    ' -300, first makes AEDE -300, then leaves Cap3 at 0, and the clamp then sets
                    ' AEDE to 0.
                    .Item("REMA").Cap3 = .Item("REMA").Cap3 - .Item("AEDE").Total
                    If .Item("AEDE").Total < 0.0 Then .Item("AEDE").Total = 0.0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AEDE_APOYO_DESAYUNO_ : " & ex.Message)

        End Try

    End Function
#End Region

#Region "APOYO DESAYUNO RETROACTIVO"

    ''' <summary>
    ''' Uncaptured AEDER is 5.65 percent of REMA's Total, so 1000 gives 56.50. Nothing is written
    ''' when REMA's Total is not positive.
    ''' </summary>
    Public Function c_AEDE_R_APOYO_DESAYUNO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TrabajadorxD As CLS_TRABAJADORc = mTRABAJADOR
                Dim PeriodoxD As CLS_PERIODO = mPERIODO
                If .Item("AEDER").Capturado = True Then
                    .Item("AEDER").Total = .Item("AEDER").Cap1

                Else

                    If .Item("REMA").Total > 0 Then
                        .Item("AEDER").Total = .Item("REMA").Total * 0.0565
                    End If

                  
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AEDE_R_APOYO_DESAYUNO_ : " & ex.Message)

        End Try

    End Function
#End Region

#Region "SALDO APOYO ECONOMICO POR RETIRO"
    ''' <summary>
    ''' Uncaptured AERE takes everything left in REMA's Cap3 and sets that balance to zero. After
    ''' c_AEDE_APOYO_DESAYUNO_ has left 2000, AERE gets 2000. There is no clamp here, so a negative
    ''' balance passes through as a negative Total. A captured AERE leaves Cap3 untouched.
    ''' </summary>
    Public Function c_AERE_APOYO_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TrabajadorxD As CLS_TRABAJADORc = mTRABAJADOR
                Dim PeriodoxD As CLS_PERIODO = mPERIODO
                If .Item("AERE").Capturado = True Then
                    .Item("AERE").Total = .Item("AERE").Cap1
                Else
                    .Item("AERE").Total = .Item("REMA").Cap3
                    .Item("REMA").Cap3 = .Item("REMA").Cap3 - .Item("AERE").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AERE_APOYO_RETIRO_ : " & ex.Message)

        End Try

    End Function

#End Region

#Region "APOYO DE RETIRO RETROACTIVO"

    ''' <summary>
    ''' Uncaptured AERER is REMA's Total times 0.1887, so 1000 gives 188.70. Nothing is written when
    ''' REMA's Total is not positive.
    ''' </summary>
    Public Function c_AERE_R_APOYO_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TrabajadorxD As CLS_TRABAJADORc = mTRABAJADOR
                Dim PeriodoxD As CLS_PERIODO = mPERIODO
                If .Item("AERER").Capturado = True Then
                    .Item("AERER").Total = .Item("AERER").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AERER").Total = .Item("REMA").Total * 0.1887
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AERE_R_APOYO_RETIRO_ : " & ex.Message)

        End Try

    End Function
#End Region

#Region "APOYO PARA GASTOS MEDICOS DENTALES"
    ''' <summary>
    ''' Uses the same 0.1887 factor as the retroactive retiro concept, taken from REMA's Total and
    ''' only when that Total is positive.
    ''' </summary>
    Public Function c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TrabajadorxD As CLS_TRABAJADORc = mTRABAJADOR
                Dim PeriodoxD As CLS_PERIODO = mPERIODO
                If .Item("AGMD").Capturado = True Then
                    .Item("AGMD").Total = .Item("AGMD").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AGMD").Total = .Item("REMA").Total * 0.1887
                    End If


                End If


            End With
        Catch ex As Exception
            MessageBox.Show("c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_ : " & ex.Message)

        End Try

    End Function
#End Region

#Region "APOYO PARA GASTOS MEDICOS DENTALES RETROACTIVO"
    ''' <summary>
    ''' This is the retroactive counterpart of AGMD, with the same 0.1887 factor applied to REMA's
    ''' Total.
    ''' </summary>
    Public Function c_AGMD_R_APOYO_GASTOS_MEDICOS_DENTALES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TrabajadorxD As CLS_TRABAJADORc = mTRABAJADOR
                Dim PeriodoxD As CLS_PERIODO = mPERIODO
                If .Item("AGMDR").Capturado = True Then
                    .Item("AGMDR").Total = .Item("AGMDR").Cap1
                Else
                    If .Item("REMA").Total > 0 Then
                        .Item("AGMDR").Total = .Item("REMA").Total * 0.1887
                    End If


                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AGMD_R_APOYO_GASTOS_MEDICOS_DENTALES_ : " & ex.Message)

        End Try

    End Function
#End Region

#Region "NETO A PAGAR INCAPACIDAD O VACACIONES"
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS.
    ''' It then zeroes one net-pay entry chosen by payment type.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' The payment type is trimmed and upper-cased, so " tarjeta " matches. TARJETA or
                ' CHEQUE zeroes CHEQ, and every other type, including an empty one, zeroes TOTA. A
                ' Nothing TipoPago throws and ends in the message box.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

#Region "NETO A PAGAR INCAPACIDAD O VACACIONES RETROACTIVO"
    ''' <summary>
    ''' Does the same work as c_NO_CALCULADO_INCAPACITADO, but on the R-suffixed keys DINCAPR,
    ''' DVACR, DAUSR, CHEQR and TOTAR.
    ''' </summary>
    Function c_NO_R_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, _
                                 mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                .Item("DINCAPR").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVACR").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUSR").Total = mTRABAJADOR.DiasAusentismo

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQR").Total = 0.0
                Else


                    .Item("TOTAR").Total = 0.0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_R_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

#Region "01A DIVISAS EXTRANJERAS()"
    ''' <summary>
    ''' Does nothing unless at least one capture field of 01A is nonzero. In that case it fills 01A,
    ''' then 61 from half of 01A, then 50 from 61, in that order, because each step reads the one
    ''' before.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TrabajadorxD As CLS_TRABAJADORc = mTRABAJADOR
            Dim PeriodoxD As CLS_PERIODO = mPERIODO
            Dim ConceptosxD As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(PeriodoxD.FechaInicial), Month(PeriodoxD.FechaInicial))

            Dim Aux1 As Double
            Dim Aux2 As Double = 0.0
            Dim AuxTotal As Double
            AuxTotal = ConceptosxD.Item("50").Total
            If ConceptosxD.Item("01A").Cap1 <> 0.0 Or _
                ConceptosxD.Item("01A").Cap2 <> 0.0 Or _
                ConceptosxD.Item("01A").Cap3 <> 0.0 Then
                ' Cap1 wins over Cap2, and Cap2 wins over Cap3. Only Cap1 is multiplied by
                ' gParams02.TipoCambio. For example, Cap1 100 at a rate of 20 gives a Total of
                ' 2000 and Aux2 1000, while Cap2 2000 gives the same Total unconverted.
                If ConceptosxD.Item("01A").Cap1 <> 0.0 Then
                    'PRIMER ABONO SEGUN EL TIPO DE CAMBIO DEL DOLAR
                    ConceptosxD.Item("01A").Total = ConceptosxD.Item("01A").Cap1 * gParams02.TipoCambio
                    Aux2 = ConceptosxD.Item("01A").Total / 2

                ElseIf ConceptosxD.Item("01A").Cap2 <> 0.0 Then
                    ConceptosxD.Item("01A").Total = ConceptosxD.Item("01A").Cap2
                    Aux2 = ConceptosxD.Item("01A").Total / 2

                ElseIf ConceptosxD.Item("01A").Cap3 <> 0.0 Then

                    ConceptosxD.Item("01A").Total = ConceptosxD.Item("01A").Cap3
                    Aux2 = ConceptosxD.Item("01A").Total / 2
                End If

                ' Concept 61 uses its first nonzero capture field. Only when all three are zero is
                ' it derived from Aux2, which stays 0.0 if no 01A branch ran.
                If ConceptosxD.Item("61").Cap1 <> 0.0 Then
                    ConceptosxD.Item("61").Total = ConceptosxD.Item("61").Cap1

                ElseIf ConceptosxD.Item("61").Cap2 <> 0.0 Then
                    ConceptosxD.Item("61").Total = ConceptosxD.Item("61").Cap2

                ElseIf ConceptosxD.Item("61").Cap3 <> 0.0 Then
                    ConceptosxD.Item("61").Total = ConceptosxD.Item("61").Cap3
                Else

                    ' With Aux2 1000 and 65A Total 150, 61 becomes 850. Storing it in Cap1 and
                    ' marking it captured means a later call takes the Cap1 branch and reuses 850
                    ' instead of recomputing it, as long as the value was nonzero.
                    ConceptosxD.Item("61").Total = Aux2 - ConceptosxD.Item("65A").Total
                    ConceptosxD.Item("61").Cap1 = ConceptosxD.Item("61").Total
                    ConceptosxD.Item("61").Capturado = True
                    ConceptosxD.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' Cap1 is reduced by CHEQ's Total, while Cap2 and Cap3 are used as they stand.
                ' Only the Cap1 and derived paths record an incidencia under the worker's Clave.
                If ConceptosxD.Item("50").Cap1 <> 0.0 Then
                    ConceptosxD.Item("50").Total = ConceptosxD.Item("50").Cap1 - ConceptosxD.Item("CHEQ").Total
                    ConceptosxD.Item("50").Capturado = True
                    ConceptosxD.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf ConceptosxD.Item("50").Cap2 <> 0.0 Then
                    ConceptosxD.Item("50").Total = ConceptosxD.Item("50").Cap2
                ElseIf ConceptosxD.Item("50").Cap3 <> 0.0 Then
                    ConceptosxD.Item("50").Total = ConceptosxD.Item("50").Cap3
                Else

                    ' Concept 50 takes 61's Total as its capture and then subtracts CHEQ. With 61
                    ' at 850 and CHEQ at 200, 50 becomes 650.
                    ConceptosxD.Item("50").Cap1 = ConceptosxD.Item("61").Total
                    ConceptosxD.Item("50").Total = ConceptosxD.Item("50").Cap1 - ConceptosxD.Item("CHEQ").Total
                    ConceptosxD.Item("50").Capturado = True
                    ConceptosxD.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If


            End If


        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PROCESO ESPECIAL PARA CALCULAR EN QUE MOMENTO PODEMOS CALCULARE IETU"

    ''' <summary>
    ''' Walks every concept in the collection and checks its trimmed Clave against the text held in
    ''' gParams02.ConceptosIETU.
    ''' </summary>
    Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, _
                               mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Aux As Boolean
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                ' InStr returns the 1-based position of the Clave inside the list, or 0 when it is
                ' absent. Assigning that to a Boolean turns any match into True, so a Clave that
                ' only appears inside a longer key also matches.
                Aux = InStr(gParams02.ConceptosIETU, Concepto.Clave.Trim)
                If Aux = True Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function
#End Region

#Region ""
    ''' <summary>
    ''' Settles every perception ("P", after trimming and upper-casing) whose Total is still exactly
    ''' zero. Perceptions that already have a Total are skipped entirely, so their Exento and
    ''' Gravado keep the values set earlier. The extra collection parameters and Operacion are not
    ''' read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, _
                               mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   mSALDOS As CLS_SALDOS_COLLECTION, _
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   Operacion As String)
        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0.0 Then
                    ' A captured perception takes its first nonzero capture field, or zero if all
                    ' three are zero. An uncaptured perception keeps its zero Total.
                    If Concepto.Capturado = True Then
                        If Concepto.Cap1 <> 0.0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0.0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0.0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0.0
                        End If
                    End If
                    Concepto.Exento = 0.0
                    ' Every perception handled here is made fully taxable when its ClaseCon equals
                    ' "NORMAL" as stored, without trimming, and otherwise it is neither exempt nor
                    ' taxable.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next Concepto
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
#End Region

#Region ""
    ''' <summary>
    ''' Adds a concept's taxable part, Total minus Exento, to one accumulator chosen by Reglamento:
    ''' 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and any other value adds nothing. For example, a
    ''' Total of 1500 with Exento 500 adds 1000. The accumulators are only ever added to, so calling
    ''' this twice for the same concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento

                Case 80
                    With mCONCEPTOS.Item("PGR1")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                    End With
                Case 86
                    With mCONCEPTOS.Item("PGR2")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                    End With
                Case 79
                    With mCONCEPTOS.Item("PGR3")
                        .Total = .Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                    End With
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
#End Region

#Region ""
    ''' <summary>
    ''' Unlike fnAplicaPercepciones, this handles every deduction ("D") whatever its current Total,
    ''' so a captured deduction always overwrites a previous value.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(mTRABAJADOR As CLS_TRABAJADORc, _
                              mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  mSALDOS As CLS_SALDOS_COLLECTION, _
                                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    AplicaSaldos As Boolean, _
                                  Operacion As String
                                  )


        Try
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured deduction takes its first nonzero capture field, or zero if all
                    ' three are zero. An uncaptured one is passed to fnCALCULaSALDoCONCEPTo only
                    ' when AplicaSaldos is set and the concept handles a balance, and otherwise
                    ' its Total stays as it was.
                    If Concepto.Capturado = True Then
                        If Concepto.Cap1 <> 0.0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0.0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0.0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0.0
                        End If
                    Else
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are cleared for
                    ' each one.
                    Concepto.Exento = 0.0
                    Concepto.Gravado = 0.0

                End If
            Next Concepto
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that falls strictly before the current
    ''' day, measured from DateTime.Now. A hire day of 15 March gives this year's 15 March when
    ''' today is 20 March, and last year's 15 March when today is 10 March or 15 March.
    ''' </summary>
    Public Function fnUltimoAniversario(FechaIngreso As DateTime) As DateTime

        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        ' This is 1 only for a 29 February hire date in a year without that day. The If below
        ' treats any nonzero value as True.
        Dim GenerateFebruary29th As Integer = If(Mes = 2 And Dia = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year), 1, 0)
        Dim FechaConvertida As DateTime
        ' The date is built from its numbers, so the machine's date order does not matter.
        If GenerateFebruary29th Then
            'Se debe generar la fecha para el 28 de febrero porque el dia 29 no existe en este año
            FechaConvertida = New Date(DateTime.Now.Year, Mes, Dia - 1)
        Else
            ' A day difference of zero, meaning the anniversary is today, is not greater than
            ' zero. In that case the previous year's anniversary is returned.
            FechaConvertida = New Date(DateTime.Now.Year, Mes, Dia)
        End If

        'Se obtiene la diferencia en días entre el aniversario de este año y la fecha actual
        Dim DiferenciaDias As Integer = DateDiff(DateInterval.Day, FechaConvertida, DateTime.Now)
        'De acuerdo a la diferencia devuelve el último aniversario o el año anterior
        If DiferenciaDias > 0 Then
            Return FechaConvertida
        Else
            'Se toma el año anterior
            If Mes = 2 And Dia = 29 AndAlso Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                'Se debe generar la fecha para el 28 de febrero porque el dia 29 no existe en este año
                FechaConvertida = New Date(DateTime.Now.Year - 1, Mes, Dia - 1)
            Else
                ' The previous year gets its own leap-year check, so a 29 February hire date falls
                ' back to 28 February whenever that year has no 29th.
                FechaConvertida = New Date(DateTime.Now.Year - 1, Mes, Dia)
            End If
            Return FechaConvertida

        End If

    End Function
End Class
