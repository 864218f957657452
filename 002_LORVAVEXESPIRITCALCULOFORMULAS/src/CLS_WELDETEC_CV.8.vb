' Payroll formula routines for CLS_WELDETEC_CV. Each one takes a worker, a period and the worker's
' concept collection, reads captured amounts (Cap1 to Cap3), the pay type, other concepts' totals
' and settings in gPARAMS02, and writes the results back into the Total, Exento and Gravado fields
' of entries looked up by key. The order of calls matters: the payment split needs PERC and DEDU
' already totalled, the deductible split needs EXEN, and the foreign-currency routine reads CHEQ
' and 65A. Errors are shown in a message box naming the routine and then swallowed. The Functions
' set no return value, so the collection carries every result.
Imports MINETRA.ENGINE.COMPONENTS.Automatic_Class_Generator

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the cash-payment total TOTA. A captured value always wins over the computed net.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("TOTA").Capturado Then
                    ' The first nonzero capture wins, checked in the order Cap1, Cap2, Cap3. For
                    ' example, Cap1 = 0 and Cap2 = 750 gives a Total of 750.
                    If Not .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf Not .Item("TOTA").Cap2 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf Not .Item("TOTA").Cap3 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ' Reached only when all three captures are zero, so a captured TOTA with no
                    ' amounts ends with a Total of 0.
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                Else
                    ' UCase and Trim let " efectivo" match. For any other pay type, an uncaptured
                    ' TOTA keeps whatever Total it already had.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Puts the net pay into exactly one of TARJ, CHEQ or TOTA according to the pay type. It
    ''' overwrites captured values in those entries.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR = mTRABAJADOR
                Dim PERIODO = mPERIODO
                Dim X As Double
                Dim NETO As Double

                Dim NETOCHEQUE As Double

                ' Needs PERC and DEDU already totalled. For example, PERC 5000 and DEDU 1200 give
                ' a NETO of 3800.
                NETO = .Item("PERC").Total - .Item("DEDU").Total

                ' All three are cleared first, so a pay type other than TARJETA, CHEQUE or
                ' EFECTIVO leaves all of them at 0.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NETO

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NETO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds up the exempt part of every perception that has a nonzero Total and stores it in EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim TOTAL As Double

            TOTAL = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' The comparison is case-sensitive, so a type of "p" is not counted. Because And
                ' does not short-circuit, Total is read even for non-perceptions.
                If mCONCEPTO.TipoConcepto.Trim = "P" And Not mCONCEPTO.Total = 0 Then
                    TOTAL = TOTAL + mCONCEPTO.Exento
                End If
            Next

            ' EXEN is written only after the whole loop, so an error part way through leaves its
            ' previous value.
            mCONCEPTOS.Item("EXEN").Total = TOTAL

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and the rest (EXNDE), using FactorSubcidio as a
    ''' percentage.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' With a factor of 0, EXDED and EXNDE keep their previous values. With a factor of
                ' 70 and EXEN at 1000, EXDED becomes 700 and EXNDE 300.
                If Not gPARAMS02.FactorSubcidio = 0 Then

                    Dim factorsubcidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim Deducible As Double = .Item("EXEN").Total * factorsubcidio
                    Dim NoDeducible As Double = .Item("EXEN").Total - Deducible
                    .Item("EXDED").Total = Deducible
                    .Item("EXNDE").Total = NoDeducible

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs GENERA_PERCEPCION_GRAVADA_ with the same arguments, then subtracts RPGR1 from whatever
    ''' PGR1 holds afterwards.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' For example, PGR1 at 10000 and RPGR1 at 1500 leave PGR1 at 8500. Calling this twice
            ' subtracts RPGR1 twice unless PGR1 is rebuilt in between.
            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total - mCONCEPTOS.Item("RPGR1").Total

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds 2%SN as the sum of the listed perception totals, each multiplied by the rate in
    ''' gPARAMS02.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim CLAVE As String

            ' Cleared first so that running the formula again for the same worker does not add on
            ' top of the last result.
            mCONCEPTOS.Item("2%SN").Total = 0

            For Each mCONCEPTO In mCONCEPTOS

                CLAVE = "," + mCONCEPTO.Clave.Trim + ","

                ' The commas around the key mean a key of 1 or 2 won't match an entry of 12 in
                ' Conceptos2pSn. The list is wrapped in commas and its spaces dropped, so its first
                ' and last keys match too. The rate is applied as a plain multiplier, so a Total of
                ' 1000 adds 1000 times _2PorcientoSobreNomina.
                If InStr("," + Replace(gPARAMS02.Conceptos2pSn, " ", "") + ",", CLAVE) And mCONCEPTO.TipoConcepto.Trim = "P" And Not mCONCEPTO.Total = 0 And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total = mCONCEPTOS.Item("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence days into their concepts and clears one
    ''' payment total.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Both card and check pay clear CHEQ. Every other pay type, including an empty
                ' one, clears TOTA.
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
    ''' <summary>
    ''' Sets 01A, 61 and 50 from a foreign-currency capture. It does nothing unless 01A has at least
    ''' one nonzero capture.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            Dim X As Double
            Dim DIASMES As Integer = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            With CONCEPTOS
                Dim TotalNominaOrdinaria As Double = .Item("50").Total
                If Not .Item("01A").Cap1 = 0 Or Not .Item("01A").Cap2 = 0 Or Not .Item("01A").Cap3 = 0 Then
                    Dim TOTALCONVERTIDO As Double

                    ' Cap1 is converted with TipoCambio: Cap1 = 100 at a rate of 20 gives a Total
                    ' of 2000, and X is half of that, 1000. If only Cap2 is nonzero, neither
                    ' branch runs and X stays 0.
                    If Not .Item("01A").Cap1 = 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        X = .Item("01A").Total / 2
                    ElseIf Not .Item("01A").Cap3 = 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        X = .Item("01A").Total / 2
                    End If

                    ' A nonzero capture on 61 overrides the derived value. Otherwise 61 gets X
                    ' less 65A, so X 1000 with 65A at 150 gives 850.
                    If Not .Item("61").Cap1 = 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf Not .Item("61").Cap2 = 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf Not .Item("61").Cap3 = 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' The derived amount is stored back as Cap1, marked as captured and saved
                        ' as an incidencia for the worker's key.
                        .Item("61").Total = X - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    'DEDUCCION
                    If Not .Item("50").Cap1 = 0 Then
                        ' Total is Cap1 minus CHEQ, and the stored capture is left as is. CHEQ
                        ' must already hold its value for this period when this runs.
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf Not .Item("50").Cap2 = 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf Not .Item("50").Cap3 = 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With nothing captured for 50, Cap1 takes 61, Total is 61 less CHEQ, and
                        ' it is saved as a captured incidencia.
                        .Item("50").Cap1 = .Item("61").Total
                        .Item("50").Total = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Fills in perceptions that still have a Total of 0, taking the first nonzero capture for
    ''' captured ones, then resets their exempt and taxable parts.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)


        Dim CONCEPTO As CLS_CONCEPTO

        Try

            For Each CONCEPTO In mCONCEPTOS


                '- P E R C E P C I O N E S ------------------------------------------------------>
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then

                    If CONCEPTO.Capturado Then

                        If Not CONCEPTO.Cap1 = 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf Not CONCEPTO.Cap2 = 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf Not CONCEPTO.Cap3 = 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If

                    End If

                    '--------------------------------------------------------------------------->
                    CONCEPTO.Exento = 0
                    ' Only a ClaseCon that is exactly "NORMAL" counts as fully taxable. Any other
                    ' class, including different case or padding, gets a Gravado of 0.
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)

                End If
                '----------------------------------------------------------------------------------


            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Adds a concept's taxable part, Total minus Exento, to the PGR bucket chosen by its
    ''' Reglamento code. Codes other than 80, 86 and 79 add nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Select Case mCONCEPTO.Reglamento

                Case 80 '- PGR1
                    ' It only adds, so for example Total 1200 and Exento 200 raise PGR1 by 1000 on
                    ' every call.
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86 '- PGR2
                    mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79 '- PGR3
                    mCONCEPTOS.Item("PGR3").Total = mCONCEPTOS.Item("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select


        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Settles every deduction: captured ones take their first nonzero capture, and uncaptured ones
    ''' that track a balance are computed from mSALDOS when AplicaSaldos is set.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim CONCEPTO As CLS_CONCEPTO

        Try

            For Each CONCEPTO In mCONCEPTOS


                ' Unlike the perception pass, this runs whatever the current Total is, so a
                ' captured deduction always replaces an existing Total.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    If CONCEPTO.Capturado Then

                        If Not CONCEPTO.Cap1 = 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf Not CONCEPTO.Cap2 = 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf Not CONCEPTO.Cap3 = 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos Then

                        ' APLICAR ----> S A L D O S    D E   D E D U C C I O N E S
                        If CONCEPTO.IsManejaSaldo Then Call fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                    End If

                    ' Deductions never carry exempt or taxable parts, so both are zeroed for each
                    ' one.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If

            Next


        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Calls the stored procedure sp_CAL_Get_No_Prima_ for one worker key and returns the cap1
    ''' column of the first row.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim Dia As Double
        Dim TBL As New DataTable

        Dim DRow As DataRow

        Try

            Using sqlconn As New SqlClient.SqlConnection(gCONFIG.CONN_STRING_SIST)

            sqlconn.Open()

            Dim sqlcmd As New SqlClient.SqlCommand
            sqlcmd.Connection = sqlconn
            ' CommandTimeout is in seconds, so this allows a very long wait before the query
            ' fails.
            sqlcmd.CommandTimeout = 30000
            sqlcmd.CommandType = CommandType.StoredProcedure
            sqlcmd.CommandText = "sp_CAL_Get_No_Prima_"
            sqlcmd.Parameters.Add("@clave_trabajador", clave_trabajador)

            Dim sqlda As New SqlClient.SqlDataAdapter(sqlcmd)

            sqlda.Fill(TBL)

            If TBL.Rows.Count > 0 Then
                ' A DBNull in cap1 fails conversion to Double and goes to the Catch.
                Dia = TBL.Rows(0)("cap1")
            End If

            ' With no rows, Dia keeps its default of 0. After an error the Function returns
            ' Nothing, because this assignment is never reached.
            Get_No_Primas_ = Dia
            End Using

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " + ex.Message)
        End Try


    End Function
End Class
