' Computes one worker's salary, seventh-day pay, absence and leave adjustments, commissions and
' extra hours for a payroll period, with each method filling in one concept of the shared concept
' collection. Most methods follow one scheme. When the concept was captured, a non-zero Cap1 is a
' day count priced at the daily wage; failing that, a non-zero Cap2 or Cap3 is taken as the
' amount. When it was not captured, the days come from a counter concept in the collection, which
' the captured branch of the same method also writes. Every method sets Exento to 0 and Gravado to
' the full Total, and the salary, fee and commission methods also add their Total into the running
' sum PGR1. Shared entries such as DNOM, SEPD and PGR1 make the call order matter; results travel
' only through the concept objects, and the declared return value is never set.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.EXCEPCION


Partial Public Class CLS_OBMEVAN : Implements I_FORMULARIO
    Private OPERACION As String


#Region "PERCEPCIONES CONTINUA O_01..."
    '0.1 SUELDO QUINCENAL
    '1.1 SUELDO MENSUAL


    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                             ByVal modo As String) As Object 'Implements I_FORMULARIO.p_01_Sueldo


        ' Concept 01 is set from the first source that applies, in this order: captured days in
        ' Cap1, a captured amount in Cap2, captured hours in Cap3, the Total of DVIG when DVIG is
        ' captured, and finally the period's own days. Any failure, such as a key missing from the
        ' collection, lands in the Catch, which only displays the message. The caller sees no
        ' error, and the fields written before the failure stay as they are.
        Try


            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO


            ' A captured concept wins over every derived value. Within it Cap1, Cap2 and Cap3 are
            ' tried in that order, and only the first non-zero one is used.
            If CONCEPTOS("01").Capturado Then
                If CONCEPTOS("01").Cap1 <> 0 Then
                    ' Captured days also overwrite DNOM, which p_02_SeptimoDia later adds to; e.g.
                    ' Cap1 = 15 with SueldoDiario 300 gives DNOM 15 and a Total of 4,500.
                    CONCEPTOS("DNOM").Total = CONCEPTOS("01").Cap1
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                Else
                    If CONCEPTOS("01").Cap2 <> 0 Then
                        CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                    Else
                        If CONCEPTOS.Item("01").Cap3 > 0 Then
                            ' Hours are priced at the daily wage times 7 divided by 48; with
                            ' SueldoDiario 300 that is 43.75 per hour, so Cap3 = 10 gives 437.50.
                            ' Unlike Cap1 and Cap2, which only need to be non-zero, Cap3 must be
                            ' positive to count.
                            Dim pago_x_hora As Double = TRABAJADOR.SueldoDiario * 7 / 48
                            CONCEPTOS.Item("01").Total = pago_x_hora * CONCEPTOS.Item("01").Cap3
                        Else
                            ' All three captures are zero or Cap3 is negative, so a captured but
                            ' empty concept pays nothing instead of falling back to DVIG.
                            CONCEPTOS.Item("01").Total = 0
                        End If
                    End If
                End If
            Else
                ' When DVIG was captured, its Total becomes the day count and is always priced at
                ' SueldoDiario, skipping the wage check further down.
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                Else
                    ' A seven-day SEMANAL period pays all 7 days here, and p_02_SeptimoDia pays
                    ' zero for the same case; every other period takes its days from DVIG. And
                    ' evaluates both operands, so Categoria is trimmed even when Dias is not 7.
                    If PERIODO.Dias = 7 And PERIODO.Categoria.Trim = "SEMANAL" Then
                        CONCEPTOS("01").Cap1 = 7
                    Else
                        CONCEPTOS("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    End If

                    TRABAJADOR.LoadKardexBasico()

                    ' The amount comes from vig_sueldo_diario only when modo is "N" and
                    ' GetValidaSueldosVigenciaMovimiento returns True for the trimmed company key
                    ' and payroll type. That value becomes the whole Total and is not multiplied
                    ' by Cap1. Because And does not short-circuit,
                    ' GetValidaSueldosVigenciaMovimiento runs even when modo is something else.
                    If TRABAJADOR.GetValidaSueldosVigenciaMovimiento(TRABAJADOR.ClaveCompania.Trim, PERIODO.TipoNomina.ToString.Trim) And modo = "N" Then

                        TRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TRABAJADOR, PERIODO.TipoNomina.ToString.Trim)
                        CONCEPTOS.Item("01").Total = TRABAJADOR.vig_sueldo_diario

                    Else
                        ' Otherwise the pay is days times daily wage; e.g. a weekly period with 7
                        ' days at 300 gives 2,100.
                        CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1

                    End If

                End If
            End If

            ' No part of the salary is exempt, so Gravado always equals Total.
            CONCEPTOS.Item("01").Exento = 0
            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento
            ' PGR1 is a running sum shared with p_01A, p_01B and p_03. It has to start the run at
            ' zero, and a second call of this method for the same worker and period would add the
            ' salary twice.
            CONCEPTOS("PGR1").Total += CONCEPTOS("01").Total

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_01A y O_01B..."
    ''' <summary>
    ''' For concept 01A, a captured Cap1 is the fee amount itself. Otherwise the worker's full
    ''' SueldoMensual is paid whatever the period length, since PERIODO is not read. Cap2 and Cap3
    ''' are ignored, and the result is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01A_Honorarios
        Try
            With mCONCEPTOS
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                .Item("PGR1").Total += .Item("01A").Total
                ' exentos
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 01B, only a captured Cap1 sets Total. When the concept is not captured, Total
    ''' keeps whatever the collection already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_01B_HonorariosAsimilables
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("PGR1").Total += .Item("01B").Total
                ' exentos
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02..."
    'Fecha de creacion:28-09-07
    'Tipo de percepcion: 002
    'No de percepcion: 3

    'Descripcion: SEPTIMO DIA NORMAL.
    'Propósito del concepto:
    '   Cuando el trabajador presta sus servicios desde el día lunes y los continúa prestando ininterrumpidamente de lunes a sábado, siempre que curse el día sábado y las faltas de asistencia en dicho período, hayan sido plenamente justificadas, tendrá derecho a que se le pague el día domingo, sin que tenga que laborar en él; el pago del salario correspondiente a este día de descanso semanal, se obtiene con percepciones que el trabajador ha generado en el período ordinario de pago de cinco, seis, o siete días a la semana(quincenal, semanal, mensual, etc.); se calcula solamente al final del período, y se paga por anticipado, en el transcurso de la siguiente nómina.
    '   El séptimo día se cuantifica proporcionalmente de acuerdo con las percepciones regulares del trabajador en el período anterior, excepto percepciones por remuneraciones cubiertas por el patrón (Bonos, aguinaldo, etc).

    '12/10/2007. La parametrizacion anterior no contemplaba las capturas del concepto en las cuales se capturaba el DIAS opcionalmente en Cap1, 
    'ademas tampoco consideraba las capturas de los dias en los incidentes.
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02_SeptimoDia
        ' For the seventh day, captured days in Cap1 are priced at SueldoDiario and recorded
        ' twice: they are added to DNOM and stored as the Total of SEPD, which the uncaptured
        ' branch reads. Captured Cap2 or Cap3 amounts are used as entered. Unlike p_01_Sueldo,
        ' this Total is not added to PGR1.
        Dim concepto As CLS_CONCEPTO
        Dim PERIODO As CLS_PERIODO = mPERIODO

        Try
            concepto = mCONCEPTOS("02")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario

                    '15/08/2008. 
                    'GUARDAR LOS DIAS NORMALES CON EL CAP1 POR MEDIO DE CONCEPTOS("DNOM")
                    'Y PARA EL CASO DE QUE NO TENGA CAPTURA DE SUELDO NORMAL EN CAP1 SE TOMA TOTAL CON LO PAGADO EN QUINCENA NORMAL.
                    mCONCEPTOS("DNOM").Total += concepto.Cap1
                    ' p_01_Sueldo assigns DNOM when its own days are captured, while this line
                    ' adds to it, so p_01_Sueldo must run first for DNOM to hold both counts. For
                    ' example, 15 salary days and 2 seventh days leave DNOM at 17.
                    mCONCEPTOS("SEPD").Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If

            Else
                'RESPALDO
                If gPARAMS02.PagoVigencia = "NO" Then
                    'EN PAGO DE SEPTIMO DIA NO ES NECESARIO EL PAGO DE VIGENCIA
                    concepto.Cap1 = mCONCEPTOS("SEPD").Cap1
                Else
                    ' The days come from the Total of SEPD when PagoVigencia is anything other
                    ' than exactly "NO", and from the Cap1 of SEPD when it is "NO".
                    concepto.Cap1 = mCONCEPTOS("SEPD").Total
                End If

                ' p_01_Sueldo already sets 7 days for a seven-day SEMANAL period when neither 01
                ' nor DVIG is captured, so the seventh day is zero here. In other periods, e.g. 2
                ' days at 300 give 600.
                If PERIODO.Dias = 7 And PERIODO.Categoria.Trim = "SEMANAL" Then
                    concepto.Total = 0
                Else
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End If

            'EXENTOS

            mCONCEPTOS("02").Exento = 0
            ' The exempt share is zero, so the whole seventh day is taxable.
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02A..."
    ''' <summary>
    ''' Unjustified absences are a deduction. Captured days in Cap1 are recorded in DIASF and priced
    ''' negative, so 2 days at 300 give -600. When the concept is not captured, the Total of DIASF
    ''' supplies the days.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02A_FaltaInjust
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02A")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    ' The captured days are written to DIASF so the counter matches what was
                    ' charged; the uncaptured branch reads this same counter.
                    mCONCEPTOS("DIASF").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If

                ' Cap2 or Cap3 may be entered as a positive amount, and flipping a positive Total
                ' keeps this concept a deduction. For example, Cap2 = 250 becomes -250, -250 stays
                ' as it is, and zero stays zero.
                If concepto.Total > 0 Then
                    concepto.Total *= -1
                End If

            Else
                ' Cap1 is overwritten with the counter so the concept shows the days it was
                ' charged for.
                concepto.Cap1 = mCONCEPTOS("DIASF").Total
                concepto.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            ' With Exento at zero, the full negative Total is the taxable part.
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02B..."
    ''' <summary>
    ''' Concept 02B follows the same scheme as p_02A_FaltaInjust, with DINCAP as the day counter,
    ''' but has no sign check. A Cap2 or Cap3 amount keeps the sign it was entered with, so a
    ''' positive entry raises pay instead of reducing it.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02B_IncapEG
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02B")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    ' For example, 3 days at 300 set DINCAP to 3 and Total to -900.
                    mCONCEPTOS("DINCAP").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' The Total of DINCAP is both the recorded Cap1 and the days charged; a zero
                ' counter gives a zero Total.
                concepto.Cap1 = mCONCEPTOS("DINCAP").Total
                concepto.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02C..."
    ''' <summary>
    ''' Concept 02C follows the same scheme, with DIASM as the day counter. Captured days are
    ''' negated, and captured Cap2 or Cap3 amounts keep their entered sign.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02C_IncapMaternidad
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02C")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS("DIASM").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' When the concept is not captured, DIASM days are charged negative; e.g. 5 days
                ' at 300 give -1,500.
                concepto.Cap1 = mCONCEPTOS("DIASM").Total
                concepto.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02D..."
    ''' <summary>
    ''' Concept 02D follows the same day-deduction scheme, with DIAST as the day counter and no sign
    ''' correction for Cap2 or Cap3 amounts.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02D_IncapRT
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02D")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS("DIAST").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                concepto.Cap1 = mCONCEPTOS("DIAST").Total
                ' When the concept is not captured, the Total of DIAST is charged at SueldoDiario
                ' with the sign flipped.
                concepto.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02E..."
    ''' <summary>
    ''' Concept 02E follows the same day-deduction scheme, with DIASO as the day counter. Only Cap1
    ''' days are written to DIASO.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02E_PermisoSolidario
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02E")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS("DIASO").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                concepto.Cap1 = mCONCEPTOS("DIASO").Total
                concepto.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02F..."
    ''' <summary>
    ''' Concept 02F follows the same day-deduction scheme, with DIASP as the day counter. A captured
    ''' amount in Cap2 or Cap3 is used as entered, without negation.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02F_PermisoSSueldo
        Try

            Dim concepto As CLS_CONCEPTO

            concepto = mCONCEPTOS("02F")

            If concepto.Capturado Then

                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS("DIASP").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                concepto.Cap1 = mCONCEPTOS("DIASP").Total
                ' When the concept is not captured, e.g. a DIASP Total of 1 at SueldoDiario 300
                ' gives -300.
                concepto.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento


        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02G..."
    ''' <summary>
    ''' Late arrivals combine all three captures instead of picking the first non-zero one. Cap1
    ''' counts days, Cap2 counts hours at an eighth of the daily wage, and Cap3 counts minutes at a
    ''' sixtieth of that hourly rate, each charged negative.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02G_Retardos

        Try

            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02G")
            If concepto.Capturado Then
                Dim retardo_x_dia As Double = 0
                Dim retardo_x_hora As Double = 0
                Dim retardo_x_minuto As Double = 0
                ' DIASR is reset first so it carries only days captured in this call; hours and
                ' minutes never reach the counter.
                mCONCEPTOS("DIASR").Total = 0
                'DIAS
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS("DIASR").Total = concepto.Cap1
                    retardo_x_dia = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                End If
                'HORAS
                If concepto.Cap2 <> 0 Then
                    retardo_x_hora = concepto.Cap2 * (mTRABAJADOR.SueldoDiario / 8) * -1
                End If
                'MINUTOS
                If concepto.Cap3 <> 0 Then
                    retardo_x_minuto = concepto.Cap3 * ((mTRABAJADOR.SueldoDiario / 8) / 60) * -1
                End If
                ' For example, SueldoDiario 240 gives 30 per hour and 0.50 per minute. Cap1 = 1,
                ' Cap2 = 2 and Cap3 = 30 then add up to -240 - 60 - 15 = -315.
                concepto.Total = retardo_x_dia + retardo_x_hora + retardo_x_minuto
            Else
                ' When the concept is not captured, only whole days from DIASR are charged.
                concepto.Cap1 = mCONCEPTOS("DIASR").Total
                concepto.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02H..."
    ''' <summary>
    ''' Concept 02H follows the same day-deduction scheme, with DIASS as the day counter and
    ''' captured amounts kept at their entered sign.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02H_Suspendido
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02H")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS("DIASS").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                concepto.Cap1 = mCONCEPTOS("DIASS").Total
                ' When the concept is not captured, the Total of DIASS is priced at SueldoDiario
                ' and negated.
                concepto.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02I..."

    ''' <summary>
    ''' Concept 02I is the only concept in the day-count group whose days are priced positive, so it
    ''' adds to pay rather than deducting.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02I_PermisoCSueldo
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02I")

            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    ' DIASC is the day counter here. The days are paid positive, as on the
                    ' uncaptured path, and Cap2 or Cap3 amounts keep their entered sign.
                    mCONCEPTOS("DIASC").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' For example, a DIASC Total of 2 at SueldoDiario 300 gives 600.
                concepto.Cap1 = mCONCEPTOS("DIASC").Total
                concepto.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_02J..."


    ''' <summary>
    ''' For concept 02P, a captured Cap1 is an amount, not a day count, and Cap2 and Cap3 are
    ''' ignored. When the concept is not captured, DPXP days are paid positive at SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02P_PermisoPaternidad
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02P")
            If concepto.Capturado Then
                concepto.Total = concepto.Cap1
            Else
                concepto.Cap1 = mCONCEPTOS("DPXP").Total
                ' For example, a DPXP Total of 5 at 300 pays 1,500; a zero counter pays nothing.
                concepto.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02Q follows the same scheme as p_02P_PermisoPaternidad, with DMAT as the day
    ''' counter: a captured Cap1 is the amount, and uncaptured days are paid positive.
    ''' </summary>
    Public Function p_02Q_PermisoMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02Q_PermisoMatrimonio
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02Q")
            If concepto.Capturado Then
                concepto.Total = concepto.Cap1
            Else
                concepto.Cap1 = mCONCEPTOS("DMAT").Total
                concepto.Total = mCONCEPTOS("DMAT").Total * mTRABAJADOR.SueldoDiario
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02Q_PermisoMatrimonio : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 02S follows the same scheme, with DDEF as the day counter: a captured Cap1 is taken
    ''' as the amount, and uncaptured DDEF days are paid at SueldoDiario.
    ''' </summary>
    Public Function p_02S_PermisoDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02S_PermisoDefunsion
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02S")
            If concepto.Capturado Then
                concepto.Total = concepto.Cap1
            Else
                concepto.Cap1 = mCONCEPTOS("DDEF").Total
                concepto.Total = mCONCEPTOS("DDEF").Total * mTRABAJADOR.SueldoDiario
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02S_PermisoDefunsion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Permission hours in a captured Cap1 are charged at an eighth of the daily wage and negated;
    ''' e.g. 3 hours at 240 per day give -90. When the concept is not captured, Total keeps whatever
    ''' the collection already held.
    ''' </summary>
    Public Function p_02T_Permiso_Por_Horas(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02T_PermisoXhoras
        Try
            With mCONCEPTOS
                If .Item("02T").Capturado Then
                    .Item("02T").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("02T").Cap1 * -1
                End If
                ' exentos
                .Item("02T").Exento = 0
                .Item("02T").Gravado = .Item("02T").Total - .Item("02T").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02T_Permiso_Por_Horas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02J follows the same day-deduction scheme, with DIASX as the day counter. Captured
    ''' days are negated, and Cap2 or Cap3 amounts are used as entered.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_02J_DescansoXVac
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("02J")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    mCONCEPTOS("DIASX").Total = concepto.Cap1
                    concepto.Total = concepto.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                concepto.Cap1 = mCONCEPTOS("DIASX").Total
                ' When the concept is not captured, e.g. a DIASX Total of 2 at 300 gives -600.
                concepto.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If
            ' exentos
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_03..."
    'Fecha de creacion:28-09-07
    'Tipo de percepcion: 003
    'No de percepcion: 4

    'Descripcion: Comisiones
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_03_Comisiones
        ' Commissions have no Capturado check: the first non-zero of Cap1, Cap2 and Cap3 is taken
        ' as the amount. When all three are zero, Total keeps its prior value, and that value is
        ' still added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                Else
                    If .Item("03").Cap2 <> 0 Then
                        .Item("03").Total = .Item("03").Cap2
                    Else
                        If .Item("03").Cap3 <> 0 Then
                            .Item("03").Total = .Item("03").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("03").Total
                'exentos
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES CONTINUA O_04..."

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object 'Implements I_FORMULARIO.p_04_CuartosExtras
        Try
            With mCONCEPTOS
                ' Total is cleared first, so an uncaptured concept always ends at zero instead of
                ' keeping an earlier value.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    ' Cap1 hours are priced at an eighth of the daily wage, and Cap2 is added as a
                    ' flat amount; e.g. 4 hours at 240 per day give 120, plus Cap2 = 50 makes 170.
                    ' Cap3 is not read.
                    .Item("04").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("04").Cap1
                    .Item("04").Total += .Item("04").Cap2
                End If
                'exentos
                .Item("04").Exento = 0
                ' Extra hours are fully taxable here and, unlike p_01_Sueldo and p_03_Comisiones,
                ' are not added to PGR1.
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
