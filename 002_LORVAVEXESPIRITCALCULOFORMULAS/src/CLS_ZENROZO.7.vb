' Payroll concept formulas that each write the Total of one concept in the shared
' CLS_COLLECTION_CONCEPTOS passed in, rather than returning a value. Each method first honours a
' manual capture: when the concept is Capturado, its Cap1 becomes its Total and nothing is
' calculated. The two tax formulas run the CLS_IMPUESTOS table calculation on a monthly base and
' spread the resulting tax over other concepts' totals. For that reason 08A, 31, EX31, 31A and
' PGR3 must already be computed when they run. The day-count formulas filter global tables in
' MOD_TABLAS by worker key, a date window and a type code, and store the number of matching rows.
' Every exception is caught and shown in a message box with the method name, and the concept keeps
' whatever it held at that point.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_ZENROZO : Implements I_FORMULARIO
    ''' <summary>
    ''' Copies the captured amount of concept 84 into its Total; the worker and period arguments are
    ''' not read. When 84 is not captured its Total is left as it was, so any earlier value
    ''' survives.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            '-----------------------------------------------------
            With cc
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1

            End With
            '-----------------------------------------------------
        Catch ex As Exception
            ' The error is reported and swallowed, so the caller gets a normal return and concept
            ' 84 keeps its previous Total.
            System.Windows.Forms.MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-only rule as concept 84, applied to concept 85; no value is derived when
    ''' nothing was captured.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            '-----------------------------------------------------
            With cc
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1

            End With
            '-----------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture-only rule, applied to concept 86.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            '-----------------------------------------------------
            With cc
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1

            End With
            '-----------------------------------------------------
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 51B to the extra tax that the annual amounts in 08A, 31 (less EX31) and 31A add when
    ''' their Reglamento is 86. For each one it turns the amount into a monthly share (amount / 365
    ''' * 30.4) and taxes salary plus share. It then divides the tax increase by the share to get a
    ''' rate and applies that rate to the whole amount. Example: 36,500 gives a share of 3,040; if
    ''' the base tax is 1,000 and the tax with the share is 1,600, the rate is 600 / 3,040 ≈ 0.1974
    ''' and the charge is about 7,204.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim sdi As Double
        Dim aIsptNm5 As New CLS_IMPUESTOS
        Dim aIsptNm5_2 As New CLS_IMPUESTOS
        Dim aIsptNm5_3 As New CLS_IMPUESTOS
        Dim base As Double
        Dim l_isr As Double
        Dim dias As Integer
        Dim IsptSd5 As Double
        Dim concepto As Double
        Dim mMontoMensual As Double
        Dim mSueldoCotizable As Double
        Dim mSdiMensual As Double
        Dim totPTGR As Double
        Dim totALINEACION As Double
        Dim ISPT31E_diff As Double
        Dim ISPT31E_coef As Double
        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try


            With cc

                dias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly base is fixed at 30 daily salaries whatever the month's length,
                ' unlike 51C, which uses the real day count.
                sdi = mTRABAJADOR.SueldoDiario * 30


                totALINEACION = 0
                totPTGR = 0
                ' Tax on the plain monthly base is computed once and kept in aIsptNm5 as the
                ' subtrahend for all three concepts. aIsptNm5_2 is reused, and each block
                ' recalculates it before reading its ISPT.
                aIsptNm5.CalculoReglamento113_(sdi)

                ' A captured 51B skips the whole calculation, including the three Reglamento
                ' checks.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' The 08A part is assigned, not accumulated, and kept in totPTGR apart from
                    ' the 31 and 31A parts that share totALINEACION.
                    If .Item("08A").Reglamento = 86 Then
                        concepto = .Item("08A").Total
                        mSdiMensual = (concepto / 365) * 30.4
                        mSueldoCotizable = sdi + mSdiMensual
                        aIsptNm5_2.CalculoReglamento113_(mSueldoCotizable)

                        ' The difference isolates the tax that the share adds on top of the base
                        ' salary alone.
                        ISPT31E_diff = (aIsptNm5_2.ISPT - aIsptNm5.ISPT)

                        ' A zero amount gives a zero share and an unchanged tax, so the rate would
                        ' be 0 / 0, which is NaN in Double arithmetic; this guard turns that case
                        ' into a zero contribution.
                        If mSdiMensual <> 0 Then
                            ISPT31E_coef = ISPT31E_diff / mSdiMensual
                            totPTGR = concepto * ISPT31E_coef
                        Else
                            totPTGR = 0
                        End If
                    Else
                        totPTGR = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of 31 above EX31 is taxed here. If EX31 exceeds 31 the
                        ' amount is negative, for example 100 - 150 = -50, and its contribution
                        ' can come out negative.
                        concepto = .Item("31").Total - .Item("EX31").Total
                        mSdiMensual = (concepto / 365) * 30.4
                        mSueldoCotizable = sdi + mSdiMensual
                        aIsptNm5_2.CalculoReglamento113_(mSueldoCotizable)

                        ISPT31E_diff = (aIsptNm5_2.ISPT - aIsptNm5.ISPT)

                        If mSdiMensual <> 0 Then
                            ISPT31E_coef = ISPT31E_diff / mSdiMensual
                            ' Added to the running total, so the 31 and 31A parts combine in
                            ' totALINEACION.
                            totALINEACION = totALINEACION + (concepto * ISPT31E_coef)
                        Else
                            totALINEACION = totALINEACION + 0
                        End If
                    Else
                        totALINEACION = totALINEACION + 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        ' 31A is taxed on its full Total, with no exempt part subtracted.
                        concepto = .Item("31A").Total
                        mSdiMensual = (concepto / 365) * 30.4
                        mSueldoCotizable = sdi + mSdiMensual
                        aIsptNm5_2.CalculoReglamento113_(mSueldoCotizable)

                        ISPT31E_diff = (aIsptNm5_2.ISPT - aIsptNm5.ISPT)

                        If mSdiMensual <> 0 Then
                            ISPT31E_coef = ISPT31E_diff / mSdiMensual
                            totALINEACION = totALINEACION + (concepto * ISPT31E_coef)
                        Else
                            totALINEACION = totALINEACION + 0
                        End If
                    Else
                        totALINEACION = totALINEACION + 0
                    End If

                    ' The final charge is the 08A part plus the combined 31 and 31A parts; any
                    ' concept whose Reglamento is not 86 adds zero.
                    .Item("51B").Total = totALINEACION + totPTGR
                    ' A negative sum, such as one driven by EX31 exceeding 31, is floored at zero,
                    ' so a calculated 51B is never negative.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If

            End With

        Catch ex As Exception
            ' On an error 51B keeps its earlier Total, because the calculated branch writes it
            ' only after all three parts are computed.
            System.Windows.Forms.MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets 51C by applying the average tax rate of a month's salary to the PGR3 total. The base is
    ''' the daily salary times the real number of days in the month where the period starts. For
    ''' example, a 31-day month and a daily salary of 500 give a base of 15,500.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                 , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                 )
        Dim sdi As Double
        Dim isptRef As New CLS_IMPUESTOS
        Dim base As Double
        Dim dias As Integer
        Dim totISPTG As Double = 0
        Dim CoefIsptGratif As Double
        Dim mCONCEPTO As CLS_CONCEPTO

        Try


            ' The leading-dot members in the With block below act on the 51C concept object
            ' itself, while PGR3 is read through mCONCEPTOS.
            mCONCEPTO = mCONCEPTOS.Item("51C")
            With mCONCEPTO
                If .Capturado Then
                    .Total = .Cap1
                Else

                    ' Only the start date's month sets the day count, so a period that runs into
                    ' the next month still uses the first month's length.
                    dias = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    sdi = mTRABAJADOR.SueldoDiario * dias
                    ' The tax on the base comes from the same CalculoReglamento113_ routine that
                    ' 51B uses.
                    isptRef.CalculoReglamento113_(sdi)

                    ' This is an average rate, not a marginal one. Example: a base of 15,500
                    ' taxed at 1,550 gives 0.10, and a PGR3 of 2,000 then yields 200. A zero
                    ' daily salary leaves the rate at zero, so Total is set to zero.
                    If sdi <> 0 Then totISPTG = isptRef.ISPT / sdi
                    ' PGR3 must already hold its Total for this period, because it is read as it
                    ' stands and not recalculated here.
                    base = mCONCEPTOS.Item("PGR3").Total
                    CoefIsptGratif = base * totISPTG
                    ' Written only in the non-captured branch; if an exception occurs before this
                    ' line, 51C keeps its previous Total.
                    .Total = CoefIsptGratif

                End If



            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts days for DIASF as the number of type F rows in gdtFALTAS for this worker inside the
    ''' period's window. It calculates only when PagoVigencia is NO; otherwise a non-captured DIASF
    ''' is left untouched. Being Overridable, a derived formula class can replace the rule.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try
            ' Only the innermost With cc gives meaning to the leading dots below; the worker and
            ' the period are always named in full.
            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0


                        If .Item("DIASF").Capturado Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        Else
                            ' Any PagoVigencia value other than NO skips the count, and DIASF
                            ' keeps its earlier values.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' TipoCorteAusentismo A selects the period's cut-off dates as the
                                ' window; any other value uses the period's own start and end
                                ' dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fini = mPERIODO.FechaCorteInicial
                                    ffin = mPERIODO.FechaCorteFinal
                                Else
                                    fini = mPERIODO.FechaInicial
                                    ffin = mPERIODO.FechaFinal
                                End If

                                ' When the worker's last movement falls inside the window,
                                ' counting starts there. For example, a 1 to 15 window with a
                                ' movement on the 10th counts only the 10th through the 15th. A
                                ' movement outside the window leaves the window whole.
                                If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                    fini = mTRABAJADOR.FechaUltimoMov
                                End If


                                Dim sSql As String


                                ' Single quotes in the worker key are doubled so the DataTable
                                ' filter literal stays intact, and both date bounds are inclusive.
                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & _
                                            Format(ffin, "dd/MM/yyyy") & "') and (tipo ='F')"

                                Dim dtrs As DataRow()
                                dtrs = MOD_TABLAS.gdtFALTAS.Select(sSql)
                                ' Each matching row counts as one day, so two rows on the same
                                ' date count twice.
                                dias = dtrs.Length
                                ' The count is stored in Cap1 as well as Total; Capturado is not
                                ' changed here, so this write does not turn the concept into a
                                ' captured one.
                                .Item("DIASF").Cap1 = dias
                                .Item("DIASF").Total = dias

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' On an error DIASF keeps its earlier Cap1 and Total, because both are written only
            ' after the Select succeeds.
            System.Windows.Forms.MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type PP rows in gdtAUSENTISMOSc into DPXP. Unlike the other day counts here, it has
    ''' no PagoVigencia check, so a non-captured DPXP is always recalculated.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try
            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0

                        If .Item("DPXP").Capturado Then
                            .Item("DPXP").Total = .Item("DPXP").Cap1
                        Else


                            ' The window follows TipoCorteAusentismo, as it does for the gdtFALTAS
                            ' counts.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fini = mPERIODO.FechaCorteInicial
                                ffin = mPERIODO.FechaCorteFinal
                            Else
                                fini = mPERIODO.FechaInicial
                                ffin = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                fini = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim sSql As String


                            sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                        "(fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & _
                                        Format(ffin, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            Dim dtrs As DataRow()
                            ' This reads gdtAUSENTISMOSc rather than gdtFALTAS, though it uses the
                            ' same cve146, fha194 and tipo columns.
                            dtrs = MOD_TABLAS.gdtAUSENTISMOSc.Select(sSql)
                            dias = dtrs.Length
                            .Item("DPXP").Cap1 = dias
                            .Item("DPXP").Total = dias

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function


    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try
            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0
                        If .Item("DINCAP").Capturado Then
                            .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' The incapacity counts take their window from
                                ' TipoCorteIncapacidades, so absences and incapacities can use
                                ' different cut-offs.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fini = mPERIODO.FechaCorteInicial
                                    ffin = mPERIODO.FechaCorteFinal
                                Else
                                    fini = mPERIODO.FechaInicial
                                    ffin = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                    fini = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim sSql As String


                                ' This table is filtered by CLAVE_TRABAJADOR and FECHA instead of
                                ' cve146 and fha194; the clasificacion letter is what separates
                                ' DINCAP, DIASM and DIAST.
                                sSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(FECHA>='" & Format(fini, "dd/MM/yyyy") & "' and FECHA<='" & _
                                            Format(ffin, "dd/MM/yyyy") & "') and (tipo ='I') " & _
                                            "and (clasificacion = 'E')"

                                Dim dtrs As DataRow()
                                dtrs = MOD_TABLAS.gdtINCAPACIDADES.Select(sSql)
                                dias = dtrs.Length
                                .Item("DINCAP").Cap1 = dias
                                .Item("DINCAP").Total = dias

                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same incapacity count as DINCAP, but for clasificacion M, stored in DIASM.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try
            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0
                        If .Item("DIASM").Capturado Then
                            .Item("DIASM").Total = .Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fini = mPERIODO.FechaCorteInicial
                                    ffin = mPERIODO.FechaCorteFinal
                                Else
                                    fini = mPERIODO.FechaInicial
                                    ffin = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                    fini = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim sSql As String


                                sSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(FECHA>='" & Format(fini, "dd/MM/yyyy") & "' and FECHA<='" & _
                                            Format(ffin, "dd/MM/yyyy") & "') and (tipo ='I') " & _
                                            "and (clasificacion = 'M')"

                                Dim dtrs As DataRow()
                                dtrs = MOD_TABLAS.gdtINCAPACIDADES.Select(sSql)
                                dias = dtrs.Length
                                .Item("DIASM").Cap1 = dias
                                .Item("DIASM").Total = dias

                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same incapacity count for clasificacion T, stored in DIAST.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try


            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0
                        If .Item("DIAST").Capturado Then
                            .Item("DIAST").Total = .Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fini = mPERIODO.FechaCorteInicial
                                    ffin = mPERIODO.FechaCorteFinal
                                Else
                                    fini = mPERIODO.FechaInicial
                                    ffin = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                    fini = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim sSql As String

                                sSql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(FECHA>='" & Format(fini, "dd/MM/yyyy") & "' and FECHA<='" & _
                                            Format(ffin, "dd/MM/yyyy") & "') and (tipo ='I') " & _
                                            "and (clasificacion = 'T')"

                                Dim dtrs As DataRow()
                                dtrs = MOD_TABLAS.gdtINCAPACIDADES.Select(sSql)
                                dias = dtrs.Length
                                .Item("DIAST").Cap1 = dias
                                .Item("DIAST").Total = dias

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type O rows in gdtFALTAS into DIASO, with the same window and PagoVigencia rule as
    ''' DIASF.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try


            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0
                        If .Item("DIASO").Capturado Then
                            .Item("DIASO").Total = .Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fini = mPERIODO.FechaCorteInicial
                                    ffin = mPERIODO.FechaCorteFinal
                                Else
                                    fini = mPERIODO.FechaInicial
                                    ffin = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                    fini = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim sSql As String


                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & _
                                            Format(ffin, "dd/MM/yyyy") & "') and (tipo ='O')"

                                Dim dtrs As DataRow()
                                dtrs = MOD_TABLAS.gdtFALTAS.Select(sSql)
                                dias = dtrs.Length
                                .Item("DIASO").Cap1 = dias
                                .Item("DIASO").Total = dias

                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type P rows in gdtFALTAS into DIASP. The exact match keeps P apart from PP, which
    ''' DPXP reads from gdtAUSENTISMOSc.
    ''' </summary>
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try
            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0
                        If .Item("DIASP").Capturado Then
                            .Item("DIASP").Total = .Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fini = mPERIODO.FechaCorteInicial
                                    ffin = mPERIODO.FechaCorteFinal
                                Else
                                    fini = mPERIODO.FechaInicial
                                    ffin = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                    fini = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim sSql As String


                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & _
                                            Format(ffin, "dd/MM/yyyy") & "') and (tipo ='P')"

                                Dim dtrs As DataRow()
                                dtrs = MOD_TABLAS.gdtFALTAS.Select(sSql)
                                dias = dtrs.Length
                                .Item("DIASP").Cap1 = dias
                                .Item("DIASP").Total = dias

                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type R rows in gdtFALTAS into DIASR, one per row, under the same capture,
    ''' PagoVigencia and window rules.
    ''' </summary>
    Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try
            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0
                        If .Item("DIASR").Capturado Then
                            .Item("DIASR").Total = .Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fini = mPERIODO.FechaCorteInicial
                                    ffin = mPERIODO.FechaCorteFinal
                                Else
                                    fini = mPERIODO.FechaInicial
                                    ffin = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                    fini = mTRABAJADOR.FechaUltimoMov
                                End If

                                Dim sSql As String


                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & _
                                            Format(ffin, "dd/MM/yyyy") & "') and (tipo ='R')"

                                Dim dtrs As DataRow()
                                dtrs = MOD_TABLAS.gdtFALTAS.Select(sSql)
                                dias = dtrs.Length
                                .Item("DIASR").Cap1 = dias
                                .Item("DIASR").Total = dias

                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type S rows in gdtFALTAS into DIASS, one per row, under the same capture,
    ''' PagoVigencia and window rules.
    ''' </summary>
    Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


        Try
            With mTRABAJADOR
                With mPERIODO
                    With cc

                        Dim fini, ffin As Date
                        Dim dias As Integer = 0
                        If .Item("DIASS").Capturado Then
                            .Item("DIASS").Total = .Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fini = mPERIODO.FechaCorteInicial
                                    ffin = mPERIODO.FechaCorteFinal
                                Else
                                    fini = mPERIODO.FechaInicial
                                    ffin = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= fini And mTRABAJADOR.FechaUltimoMov <= ffin Then
                                    fini = mTRABAJADOR.FechaUltimoMov
                                End If


                                Dim sSql As String


                                sSql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & _
                                            Format(ffin, "dd/MM/yyyy") & "') and (tipo ='S')"

                                Dim dtrs As DataRow()
                                ' gdtFALTAS serves DIASF, DIASO, DIASP, DIASR and DIASS, which are
                                ' told apart only by the tipo letter.
                                dtrs = MOD_TABLAS.gdtFALTAS.Select(sSql)
                                dias = dtrs.Length
                                .Item("DIASS").Cap1 = dias
                                .Item("DIASS").Total = dias

                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is not rethrown, so the caller sees a normal return while DIASS keeps its
            ' previous values.
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try

    End Function

End Class
