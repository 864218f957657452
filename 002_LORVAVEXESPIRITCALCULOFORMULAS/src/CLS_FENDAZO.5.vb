Option Strict Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Each formula reads and writes concepts of mCONCEPTOS by key. Any exception is shown in a
    ''' message box and not rethrown, so later formulas run with whatever totals already exist.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Base = ((Vigentes + Pendientes) * SBC/365) * Prima
        Try
            With mCONCEPTOS
                'Calcula los años cumplidos
                Dim ANTIG As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                'Lee la tabla TIPOS_INTEGRACION para obtener los DIAS VACACIONES y el PORCENTAJE PRIMA
                Dim dc_VACACIONES_VIGENTES As Integer
                Dim NN_PRIMA_R As Double
                Dim CONCEPTO_BASE As Double

                Dim RR() As DataRow
                ' Doubling quotes keeps the employee type a literal inside the filter. Antiguedad
                ' is compared as a quoted value.
                RR = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIG & "'")
                ' With no matching row, CONCEPTO_BASE stays 0 and PROPV is still overwritten with
                ' 0.
                If RR.Length > 0 Then
                    dc_VACACIONES_VIGENTES = RR(0).Item("dias_vacaciones")
                    NN_PRIMA_R = RR(0).Item("porcentaje_prima")
                    ' Example: 12 table days, DVIG+DVAC+DPEND = 15, SueldoDiario 300 and prima 25
                    ' give 12/365 * 15 * 300 * 0.25, about 36.99.
                    CONCEPTO_BASE = dc_VACACIONES_VIGENTES / 365 * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (NN_PRIMA_R / 100)
                End If

                .Item("PROPV").Total = CONCEPTO_BASE
            End With
        Catch EX As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & EX.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Base = (Dias Periodo - Dias Ausentismo) * 2% * Salario Base
        Try
            With mCONCEPTOS
                ' Under Option Strict Off the Double total is rounded into an Integer, so
                ' fractional absence days are not kept.
                Dim DAUS As Integer = .Item("DAUS").Total
                ' This uses SueldoIntegrado, not SueldoDiario. Example: 500 * (15 - 2) * 0.02 =
                ' 130.
                Dim SAR As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DAUS) * 0.02
                .Item("SAR").Total = SAR
            End With
        Catch EX As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & EX.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Suma los conceptos tipoDeConcepto = PERCEPCIONES()
        Try
            ' Resetting first keeps repeated runs from accumulating onto the previous sum.
            mCONCEPTOS.Item("PERC").Total = 0
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += Concepto.Total
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & EX.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Suma los conceptos TipoDeConcepto = DEDUCCIONES()
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += Concepto.Total
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & EX.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Si existe nomina eletrocnica y la forma de pago es diferente a efectivo
        'Se asigna la solo al concepto de CHEQ, si ahu mas de una nomina, 
        'si fue por el campo nominas.ne_forma_dispercion_pago o por concepto con id_tipo_formula 5
        Try
            ' Only card or cheque pay writes CHEQ; any other TipoPago leaves it untouched. PERC
            ' and DEDU must already be computed.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & EX.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Si existe nomina eletrocnica y la forma de pago es diferente a efectivo
        'Se asigna la solo al concepto de CHEQ, si ahu mas de una nomina, 
        'si fue por el campo nominas.ne_forma_dispercion_pago o por concepto con id_tipo_formula 5
        'ENTONCES TODAS LAS PERCEPCIONES - (TOS CON TIPO PRESTACION 51 + 54 + 65 + REDONDEO)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                'todas las percepciones menos el devengado CHEQ1 Y los que no afectan el chequez tp=51,61,65,
                'Los que tienen tp= 50
                With mCONCEPTOS
                    ' Concepts 51, 59, 65 and REDO must all exist in the collection. If any lookup
                    ' fails, CHEQ1 keeps its previous value.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch EX As Exception
            MessageBox.Show("c_CHEQ1_ : " & EX.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Si la forma de pago es efectivo 
        Try
            ' Only EFECTIVO writes TOTA; card or cheque pay leaves it as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch EX As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & EX.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Si la forma de pago es diferente a efectivo, transferencia o cheque
        'Le asigna el total al concepto TARJ
        Try
            With mCONCEPTOS
                Dim Total As Double = (.Item("PERC").Total - .Item("DEDU").Total)
                ' All three are cleared first so only the matching payment method holds the net.
                ' An unrecognised TipoPago leaves all three at 0.
                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TOTA").Total = 0
                mCONCEPTOS("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    mCONCEPTOS("TARJ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mCONCEPTOS("CHEQ").Total = Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mCONCEPTOS("TOTA").Total = Total
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & EX.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Suma los exentos de todos los conceptos
        Try
            ' Exento is summed over every concept, whatever its type or Totaliza flag.
            Dim Exento As Double = 0
            For Each CONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Exento += CONCEPTO.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = Exento
        Catch EX As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & EX.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Calcula el exento deducible y el no deducible 
        Try
            With mCONCEPTOS
                ' With a zero factor, EXDED and EXNDE keep their previous values rather than being
                ' zeroed.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Deducible As Double
                    Dim NoDeducible As Double
                    Dim fn_FACTOR_SUBCIDIO_ As Double = gPARAMS02.FactorSubcidio / 100.0
                    ' Example: EXEN 1000 and factor 30 give 300 deductible and 700 non-deductible.
                    Deducible = (.Item("EXEN").Total * fn_FACTOR_SUBCIDIO_)
                    NoDeducible = .Item("EXEN").Total - Deducible
                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = NoDeducible
                End If
            End With
        Catch EX As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & EX.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Suma el gravado de todos los conceptos para calcular el ISP (Impuesto Salarios)
        Try
            Dim PGR1 As Double = 0
            Dim PGR2 As Double = 0
            Dim PGR3 As Double = 0
            ' Reglamento values other than 80, 86 and 79 are ignored. This overwrites PGR1-PGR3
            ' with summed Gravado, while fnREGLAMENTO_IMPUESTOS adds Total - Exento onto them.
            For Each CONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Select Case CONCEPTO.Reglamento
                    Case 80
                        PGR1 += CONCEPTO.Gravado
                    Case 86
                        PGR2 += CONCEPTO.Gravado
                    Case 79
                        PGR3 += CONCEPTO.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = PGR1
            mCONCEPTOS.Item("PGR2").Total = PGR2
            mCONCEPTOS.Item("PGR3").Total = PGR3
        Catch EX As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & EX.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Base es el importe de percepciones que hay en el parametro 200 operativo y en el concepto 2%SN
        Try
            Dim Concepto2pSn As String
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each CONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' Only a whole key of the comma-separated parameter list matches. InStr
                ' returns a position, and any nonzero position counts as True.
                Concepto2pSn = CONCEPTO.Clave.Trim + ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & Concepto2pSn) And
                    CONCEPTO.TipoConcepto.Trim = "P" And
                    CONCEPTO.Total <> 0 And
                    CONCEPTO.Totaliza = True Then
                    ' The rate is multiplied in directly, not divided by 100 as FactorSubcidio is.
                    mCONCEPTOS.Item("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & EX.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '18/ENE/2017
        Try
            'El campo ausent.deincapacidad se copia en el concepto DINCAP
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            'El campo vacaciones.dias se copia en el concepto DVAC
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            'El campo ausent.dias_ausentismo se copia en el concepto DAUS
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' The Else branch covers EFECTIVO and every other payment value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0                   'Marca encanto cuando es dia de ausentismo puede o no marcar encanto
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch EX As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & EX.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '20/ENE/2016
        '07/FEB/2017 nueva regla: 
        'NN_50 es el importe del reporte, menos devengado CHEQ (El total no deducible), que es lo que se va a depositar
        'OP = NN_61 es el importe del reporte, entre 2 pesos
        'OP2 = NN_01A subsidio (01A_2 x tipo de cambio) Si no viene tipo_cambio en la hoja reporte, entonces op2= 01A_2 * 1 el factor salarial 
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim DiasDelMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim NN_50 As Double = mCONCEPTOS("50").Total                                'Importe total que viene en el reporte
                    With mCONCEPTOS
                        ' a) total se divide entre 2 (dos), el resultado será NN_OP
                        ' b) Al NN_OP se le restan las percepciones 01A_2*1000
                        ' c) El total resultante será el Subsidio al salario 01A_2
                        Dim NN_OP As Double
                        ' Nothing runs unless some 01A capture is nonzero.
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            If .Item("01A").Cap1 <> 0 Then
                                ' Cap1 takes precedence and is converted by TipoCambio, while Cap2
                                ' and Cap3 are used as is. Example: Cap1 100 at TipoCambio 20 gives
                                ' 2000, so NN_OP is 1000.
                                .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ElseIf .Item("01A").Cap2 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap2
                            ElseIf .Item("01A").Cap3 <> 0 Then
                                .Item("01A").Total = .Item("01A").Cap3
                            End If
                            NN_OP = .Item("01A").Total / 2
                            'El subsidio se cree que ya se obtuvo mediante la expresion anterior
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = .Item("61").Cap1                        'Se captura
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = .Item("61").Cap2
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = .Item("61").Cap3
                            Else
                                ' Example: NN_OP 1000 and 65A 150 give 850. The result is stored
                                ' back as Cap1, marked captured and recorded as an incidence for
                                ' the employee.
                                .Item("61").Total = NN_OP - .Item("65A").Total                                   'NN_61 =  NN_OP - NN_65A
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If
                            'Si en el reporte viene un importe en el conceptos y en el deposito en cheque, 
                            'es el importe a recibir en cheque o tarjeta
                            If .Item("50").Cap1 <> 0 Then
                                ' Cap1 itself is overwritten with the net after CHEQ, so the
                                ' captured gross is not kept.
                                .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total   'NN_50 = Lo que yo capture en NN_50 del reporte - nn_CHEQ
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                            ElseIf .Item("50").Cap2 <> 0 Then
                                .Item("50").Total = .Item("50").Cap2
                            ElseIf .Item("50").Cap3 <> 0 Then
                                .Item("50").Total = .Item("50").Cap3
                            Else
                                ' With nothing captured, 50 is derived from 61, so 61 must already
                                ' be set above.
                                .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                                .Item("50").Total = .Item("50").Cap1
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                        End If
                    End With
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & EX.Message)
        End Try

    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, oCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("c_IETU() : " & EX.Message)
        End Try
    End Function

    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Asigna el Impote gravado del concepto
        '79 = Percepciones ISP 2%
        '80 = Percepciones ISP 0%
        ' 0 = Percepciones ISP 0%
        '86 = Percepciones 3%
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Else

            End Select
        Catch EX As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & EX.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                              ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        '20 Dic 2016: El importe capturado manualmente en las deducciones es el importe total a descontar, no importa si tiene saldos, no se acumula
        'a lo saldos que tenga el trabajador.
        'El importe a descontar debe ser menor o igual a lo que que previamente capturó.
        'en operaciones de Efectivo, nomina electrónica, dispersar, timbre, etc NO se aplica los saldos, solo en aplicar o saldos dispersados
        '26 Dic 2016: Se corrige un bug reportado en un trabajador, habia clausulas agregadas
        Try

            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                ' This comparison upper-cases the type, unlike the other formulas.
                If concepto.TipoConcepto.Trim.ToUpper = "D" Then        'Si es una Concepto de DEDUCCIONES
                    If concepto.Capturado Then
                        ' A captured deduction takes its first nonzero capture. With all three
                        ' zero it becomes 0, and saldos are not applied to it.
                        If concepto.Cap1 <> 0.0 Then                    'Capturado en la primer quincena o en mensuales
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0.0 Then                'Capturado en la Segunda quincena
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0.0 Then                'Capturado manualmente por el usuario durante la captura de incidencias
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0.0
                        End If
                    Else                                            'El Concepto NO esta capturado en la hoja de incidencias
                        ' An uncaptured deduction changes only when saldos apply and the concept
                        ' manages a saldo; otherwise its Total stays as it was.
                        If AplicaSaldos Then                        'Quincena o Mensual
                            If concepto.IsManejaSaldo Then           'Si el concepto maneja saldo
                                Call fnCALCULaSALDoCONCEPTo(concepto, mSALDOS, Operacion)
                            End If
                        End If         'APLICA SALDO O CALCULADO
                    End If
                    ' Exento and Gravado are cleared for every deduction, captured or not.
                    concepto.Exento = 0.0                           'Obligado, la cuota fija del IMSS no tiene Exento ni Gravado
                    concepto.Gravado = 0.0
                End If
            Next
        Catch EX As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & EX.Message)
        End Try
    End Sub

    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        'Este es el ultimo aniversario del trabajador
        '23/ENE/2017
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        ' A 29 February hire date in a non-leap current year falls back to 28 February, because
        ' the date string built below could not be converted otherwise.
        Dim AnioBisiesto As Integer = If(Mes = 2 And Dia = 29 AndAlso Date.IsLeapYear(Date.Now.Year) = False, 1, 0)
        Dim Sfecha As String
        Dim Fecha As Date
        If AnioBisiesto Then
            Sfecha = Dia - 1 & "/" & Mes & "/" & Date.Now.Year.ToString
        Else
            Sfecha = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If
        ' The string is built as day/month/year and parsed with that exact pattern, whatever the
        ' current culture.
        Fecha = DateTime.ParseExact(Sfecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Date.Now keeps its time of day, but DateDiff by day counts midnight boundaries. An
        ' anniversary falling today gives 0 and so falls through to last year's date. Example:
        ' hired 15 March, today in June returns 15 March of this year; today in January returns 15
        ' March of last year.
        Dim Dias As Integer = DateDiff(DateInterval.Day, Fecha, Date.Now)
        If Dias > 0 Then
            Return Fecha
        Else
            ' The same 28 February fallback is checked again, this time against last year.
            If Mes = 2 And Dia = 29 AndAlso Date.IsLeapYear(Date.Now.Year - 1) = False Then        'Si el año anterior no es bisiesto se le resta 1 dia
                AnioBisiesto = 1
            Else
                AnioBisiesto = 0
            End If
            If AnioBisiesto Then
                Sfecha = Dia - 1 & "/" & Mes & "/" & Date.Now.Year - 1
            Else
                Sfecha = Dia & "/" & Mes & "/" & Date.Now.Year - 1
            End If
            Fecha = DateTime.ParseExact(Sfecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return Fecha
    End Function


End Class
