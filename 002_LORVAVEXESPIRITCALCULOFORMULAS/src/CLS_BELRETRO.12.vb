' Payroll formula routines that each take a worker, a period and the shared collection of concept
' totals, read some totals by key and write others back into that collection. Since all results
' live in the same collection, call order matters: absence and day totals such as DAUS, DNOM or
' DVIG must be filled before the provisions and SOBRESUELDO, PERC and DEDU before the net-pay
' routines, and EXEN before its deductible split. Each routine catches its own errors and shows
' the function name and message in a message box, so totals written before the failure stay in
' place. fnAplicaPercepciones turns captured amounts into perception totals and resets their taxed
' and exempt parts.
Imports MinetraLogic
Imports MinetraLogic.CAPLOGICA
Imports MinetraLogic.ModNomina
Imports ESPIRIT_CONSULTA = MinetraLogic.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_BD
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
'Cambios
'09 de Marzo del 2004 s13
Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO
#Region " PROVISIONES "

    ''' <summary>
    ''' Vacation-premium provision: looks up vacation days and premium percentage for the worker
    ''' type and seniority year, then prorates the days over 365 and applies them to the day totals
    ''' DNOM, SEPD and DPEND times the daily salary and the percentage. Example: 6 days, 25%, 15
    ''' days counted, daily salary 300 gives (6/365)*15*300*0.25 ≈ 18.49.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim POrcentajePrima As Double
                Dim nPrima As Double
                Dim rows() As DataRow
                Dim nDias As Integer
                Dim MeasAntigueda As Integer

                MeasAntigueda = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                ' Completed years of service up to FechaFinal, plus 1.
                Dim AntigAnios As Long = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal)
                ' With the existing comment's meaning, a worker with 2 completed years looks up
                ' the row for antiguedad 3, so the first year of service matches row 1.
                Dim Antiguedad As Integer = AntigAnios + 1
                ' Both values go into the filter as quoted text, so the table's CLAVE_FACTOR must
                ' equal the trimmed worker type exactly.
                rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim _
                                                 & "' AND antiguedad = '" & Antiguedad & "'")
                ' Only the first matching row is used; with no match nPrima stays 0.
                If rows.Length > 0 Then
                    nDias = CInt(rows(0)("dias_vacaciones"))
                    POrcentajePrima = CDbl(rows(0)("porcentaje_prima"))
                    nPrima = (nDias / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + _
                                              .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario _
                             * (POrcentajePrima / 100)
                End If
                ' Assigned whether or not a row was found, so a missing table row overwrites any
                ' earlier PROPV with 0.
                .Item("PROPV").Total = nPrima
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement-savings provision: 2% of the integrated daily salary over the period days, plus
    ''' one day for categories starting with "S", plus one more under the month-end rule below,
    ''' minus DAUS absence days. Example: SueldoIntegrado 400, 15 days, extra day applies, 2
    ''' absences gives (15+0+1-2)*400*0.02 = 112.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim MeasAntigueda As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim nImporte As Double
                        Dim nMeasDias As Integer
                        Dim nMes As Integer
                        ' Day count of the month holding FechaInicial, e.g. 31 for a January
                        ' period.
                        Dim tFactor As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        nMeasDias = 0
                        ' The extra day is paid only when every condition holds: 31-day month,
                        ' category starting with "Q", period flagged as month end, worker type
                        ' starting with "C" and the PagoConfianza parameter on.
                        If tFactor = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And _
                            Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And _
                            gPARAMS02.PagoConfianza Then
                            nMeasDias = 1
                        End If
                        ' DAUS must already hold the absence days; c_NO_CALCULADO_INCAPACITADO
                        ' writes it from DiasAusentismo. Assigning the Double total to an Integer
                        ' rounds it.
                        Dim nAusentismos As Integer = mCONCEPTOS.Item("DAUS").Total
                        nImporte = (mTRABAJADOR.SueldoIntegrado * ((mPERIODO.Dias + MeasAntigueda + nMeasDias) - nAusentismos)) * 0.02
                        mCONCEPTOS.Item("SAR").Total = nImporte
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " INTEGRACION DE CONCEPTOS OBLIGADOS "


    ''' <summary>
    ''' Sports aid of a fixed 210 only for active workers of type SAB in company 003, branch 043;
    ''' for anyone else AYDE is left as it was, not reset.
    ''' </summary>
    Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .Activo Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CONCEPTOS TOTALIZADORES "

    ''' <summary>
    ''' Resets PERC and NOGR so repeated runs do not accumulate, then adds every perception (type
    ''' "P") flagged Totaliza into PERC, and every perception of class AJUSTE into NOGR whatever its
    ''' Totaliza flag.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try
            'Se inicializan los totalizadores.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza Then mCONCEPTOS.Item("PERC").Total += Concepto.Total
                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS.Item("NOGR").Total += Concepto.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for deductions: DEDU is zeroed, then receives the totals of type "D" concepts
    ''' flagged Totaliza.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try
            'Se inicializan los totalizadores.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza Then mCONCEPTOS.Item("DEDU").Total += Concepto.Total
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both totalizers must run first. All three payment targets are
    ''' cleared and the net goes only to the one matching TipoPago, compared case-insensitively; any
    ''' other payment type leaves all three at 0. Example: PERC 5000, DEDU 1200, "tarjeta" gives
    ''' TARJ 3800.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'agregado 29/01/2004
                Dim Neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, but when DEDU is nonzero it also records an
    ''' overdraft and stores a negative net as a positive SGIRO. Example: PERC 1000, DEDU 1300 gives
    ''' cNet -300, SGIRO 300, and CHEQ -300 for a check payer. With DEDU at 0, SGIRO is not touched.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim cNet As Double
                        Dim iHand As Integer
                        cNet = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        '***********************************************************************
                        ' INCORPORA SOBREGIROS
                        ' NUEVA VERSION DEL 16 DE AGOSTO DE 2005
                        '***********************************************************************
                        Dim SalNetEnec As Double
                        'Se genera sobregiro si aplica.
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' Inside the period With block, SecuenciaActual and Clave are the
                            ' period's, while the first argument is the worker key.
                            iHand = CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, cNet, .Clave.Trim)
                            If cNet < 0 Then
                                SalNetEnec = cNet * -1
                                mCONCEPTOS.Item("SGIRO").Total = SalNetEnec
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = cNet
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = cNet
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = cNet
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or check payers only: CHEQ1 is PERC minus the totals of keys 51, 59, 65 and REDO;
    ''' cash payers keep their previous CHEQ1.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For cash payers only, TOTA receives PERC minus DEDU; unlike the net-pay splitters, TARJ and
    ''' CHEQ are not cleared here.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " NUEVAS COLUMNAS DE LA FICHA DE TIEMPO A-158 "

    ''' <summary>
    ''' Exempt amounts are collected in a local sum and then assigned, so EXEN is replaced on each
    ''' call rather than added to. Concept 49 counts regardless of its type or total.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim nExentos As Double = 0

            For Each Concepto In mCONCEPTOS
                '---------------------------------------------------------------
                'PARA COMPENSACION DE SABADOS NO LABORADOS, SE ENTRA
                'A INGRESAR VALOR DEL CONCEPTO 49 CON EL TOTAL Y NO EXISTE
                'CONCEPTO DE P
                '--------------------------------------------------------------
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0) _
                    Or (Concepto.Clave.Trim = "49") Then
                    nExentos += Concepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = nExentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage: EXEN 1000 with factor 30 gives EXDED 300 and
    ''' EXNDE 700. With a zero factor neither total is written and earlier values remain.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim nPorDed As Double = gPARAMS02.FactorSubcidio / 100
                    Dim nExenDed As Double = .Item("EXEN").Total * nPorDed
                    Dim nExentos As Double = .Item("EXEN").Total - nExenDed
                    .Item("EXDED").Total = nExenDed
                    .Item("EXNDE").Total = nExentos
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the taxed part of every concept by its Reglamento code (80, 86, 79) into PGR1, PGR2 and
    ''' PGR3; concepts with other codes are ignored and each total is replaced on each call.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Concepto As CLS_CONCEPTO
            Dim nGravado As Double = 0
            Dim nTolerancia As Double = 0
            Dim nVacaciones As Double = 0
            'pgr1 = Produccion
            'pgr2 = Tolerancia
            'pgr3 = Vacaciones

            For Each Concepto In mCONCEPTOS
                Select Case Concepto.Reglamento
                    Case 80
                        nGravado += Concepto.Gravado
                    Case 86
                        nTolerancia += Concepto.Gravado
                    Case 79
                        nVacaciones += Concepto.Gravado
                End Select
            Next

            mCONCEPTOS.Item("PGR1").Total = nGravado
            mCONCEPTOS.Item("PGR2").Total = nTolerancia
            mCONCEPTOS.Item("PGR3").Total = nVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets 2%SN, B2%N and BIETU, then accumulates the payroll-tax base and amount for listed
    ''' perceptions and the BIETU base.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim sConcepto As String
            'Se inicializan los totalizadores.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each Concepto In mCONCEPTOS
                ' The key is searched with a trailing comma, so entries in Conceptos2pSn are
                ' expected to be written with a comma after each, e.g. key "01" matches a list
                ' "01,02,".
                sConcepto = Concepto.Clave.Trim & ","
                ' InStr returns the match position, and And with the Boolean tests yields nonzero
                ' only when the key is found and the concept is a nonzero perception flagged
                ' Totaliza.
                If (InStr(gPARAMS02.Conceptos2pSn, sConcepto) And Concepto.TipoConcepto.Trim = "P" _
                    And Concepto.Total <> 0 And Concepto.Totaliza = True) Then
                    ' Each match adds its total times the rate parameter and its plain total to
                    ' the base; with a rate of 0.02, a 5000 total adds 100 to 2%SN and 5000 to
                    ' B2%N.
                    mCONCEPTOS.Item("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += Concepto.Total
                End If
                ' NO CONSIDERA SOBRE SALARIO
                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
                    ' Any concept whose key occurs in ConceptosIETU adds to BIETU, with no check
                    ' on type, total or Totaliza.
                    mCONCEPTOS.Item("BIETU").Total += Concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies incapacity and absence days into DINCAP and DAUS and zeroes the payment target: CHEQ
    ''' for card or check payers, TOTA for everyone else; TARJ is not touched.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

#Region " DIVISAS NO "

    ''' <summary>
    ''' Foreign-currency capture, run only when any of 01A's three captures is nonzero. The result
    ''' chains through 01A, 61 and 50.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim tFactor As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim MeasAusentismos As Double = .Item("50").Total
                        Dim fCambio As Double
                        Dim nCapitl As Double
                        Dim nCapitl2 As Double
                        If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                            If .Item("01A").Cap1 <> 0 Then
                                ' Cap1 is an amount in foreign currency converted with TipoCambio;
                                ' Cap3 is taken as is. With only Cap2 set, 01A keeps its total and
                                ' fCambio stays 0. Example: Cap1 100, TipoCambio 20 gives 2000 and
                                ' fCambio 1000.
                                .Item("01A").Total = ((.Item("01A").Cap1 * gPARAMS02.TipoCambio))
                                fCambio = (.Item("01A").Total / CDbl(2))
                            Else
                                If .Item("01A").Cap3 <> 0 Then
                                    .Item("01A").Total = ((.Item("01A").Cap3))
                                    fCambio = (.Item("01A").Total / CDbl(2))
                                End If
                            End If

                            ' The first nonzero capture of 61 wins; otherwise half of 01A minus
                            ' 65A is computed, e.g. 1000 - 200 = 800, and saved as Cap1 and marked
                            ' captured with an incidence, so later runs take the Cap1 branch.
                            If .Item("61").Cap1 <> 0 Then
                                .Item("61").Total = (.Item("61").Cap1)
                            ElseIf .Item("61").Cap2 <> 0 Then
                                .Item("61").Total = (.Item("61").Cap2)
                            ElseIf .Item("61").Cap3 <> 0 Then
                                .Item("61").Total = (.Item("61").Cap3)
                            Else
                                .Item("61").Total = (fCambio - .Item("65A").Total)
                                .Item("61").Cap1 = .Item("61").Total
                                .Item("61").Capturado = True
                                .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                            End If

                            If .Item("50").Cap1 <> 0 Then
                                ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ
                                ' from it into Total.
                                .Item("50").Total = (.Item("50").Cap1 - .Item("CHEQ").Total)
                                .Item("50").Capturado = True
                                .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                            Else
                                If .Item("50").Cap2 <> 0 Then
                                    .Item("50").Total = (.Item("50").Cap2)
                                Else
                                    If .Item("50").Cap3 <> 0 Then
                                        .Item("50").Total = (.Item("50").Cap3)
                                    Else
                                        ' Without captures, 50 starts from the 61 total and keeps
                                        ' it in Cap1, so with 61 at 800 and CHEQ at 300, 50 totals
                                        ' 500.
                                        .Item("50").Cap1 = (.Item("61").Total)
                                        .Item("50").Total = (.Item("50").Cap1 - .Item("CHEQ").Total)
                                        .Item("50").Capturado = True
                                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Walks the concepts and tests them against ConceptosIETU but writes no total; the BIETU base
    ''' is accumulated in c_DOS_POR_CIENTO_SN_.
    ''' </summary>
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
                    ' DO NOTHING FOR THE MOMENT
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " SOBRESUELDO "

    ''' <summary>
    ''' Extra-pay amount: takes REMANENTE from the first row returned for the worker's company and
    ''' key, spreads it over 7 days and multiplies by DVIG plus SEPD minus DAUS. Example: REMANENTE
    ''' 700, 6 + 1 - 0 days gives 700. A null REMANENTE yields 0, while no table or no rows leaves
    ''' SOBRE unchanged.
    ''' </summary>
    Function c_SOBRESUELDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pRemanente As Double = 0
        Dim venc As Double = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim tbRem As DataTable = CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, 0, "F")
                    If tbRem IsNot Nothing Then
                        If tbRem.Rows.Count > 0 Then
                            If Not IsDBNull(tbRem.Rows(0).Item("REMANENTE")) Then
                                pRemanente = tbRem.Rows(0).Item("REMANENTE")
                            End If
                            venc = .Item("DVIG").Total + .Item("SEPD").Total - .Item("DAUS").Total
                            ' The result is stored in Cap1 as well as Total, so it appears as a
                            ' captured value.
                            .Item("SOBRE").Cap1 = (pRemanente / 7) * venc
                            .Item("SOBRE").Total = .Item("SOBRE").Cap1
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SOBRESUELDO() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " CALLED FROM REGMOV "

    ''' <summary>
    ''' For each perception (type compared case-insensitively) whose total is still 0: if it was
    ''' captured, Total takes the first nonzero of Cap1, Cap2, Cap3. Concepts with a nonzero total
    ''' are left untouched.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                With Concepto
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0 Then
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

                        ' Exento is reset to 0 for every such perception, captured or not, so
                        ' exempt parts must be computed after this runs.
                        .Exento = 0 'SON GRAVADOS
                        ' ClaseCon is compared untrimmed, so only the exact value "NORMAL" makes
                        ' the whole total taxed; any other class leaves Gravado at 0.
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)

                    End If
                End With
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
