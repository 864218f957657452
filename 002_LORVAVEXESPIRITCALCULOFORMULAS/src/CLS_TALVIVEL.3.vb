' Computes the perception concepts of one worker for one payroll period and writes each result
' into the concept collection, keyed by concept code, as Total, Exento and Gravado values rather
' than as a return value. Most methods share one pattern: a captured concept takes the first
' non-zero of its Cap1, Cap2 and Cap3 fields, and an uncaptured one is derived from the daily
' salary, day-count concepts, absence rows in gdtFALTAS, balances or annual accumulations. Taxable
' or exempt parts are also added into shared aggregate concepts such as PGR1, PGR2, PGR3 and EXEN,
' so each method should run once per calculation. Call order matters: p_41 clears concept 40,
' p_44Z consumes and zeroes 44, 44A and 28, and the day and 71 concepts must already hold their
' totals. Errors are shown in a message box and not rethrown, so the caller continues with
' whatever was written before the failure.
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

#Region "TitulosSeccion"


#End Region
#Region "TitulosSeccion"


#End Region

#Region " Percepciones "

#Region "TitulosSeccion"

    ''' <summary>
    ''' Concept 30 is a number of days times the daily salary, or a direct amount. Its exempt part
    ''' is capped at 30 days of minimum salary, less what EX30 has already exempted this year. Any
    ''' excess over the cap is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim MaximoExento As Double

            'Asignar el Concepto a una variable local
            If mCONCEPTOS.Item("30").Capturado Then
                ' When captured, Cap1 counts as days and Cap2 as a direct amount, with Cap1 taking
                ' priority. For example, Cap1 = 15 and SueldoDiario = 200 give a Total of 3000.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as days, so an empty Cap1 gives a Total of
                ' zero.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'Salario minimo df * 30 dias
            MaximoExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            ' Removing the year's accumulated EX30 keeps the total exemption across all payments
            ' within the annual cap. For example, a minimum salary of 100 gives 3000, and with
            ' 1200 already exempted, 1800 remains.
            MaximoExento -= mANUALES.Item("EX30").AcumuladoAnual
            ' Clamps the remaining cap to zero once earlier payments have used it up. IIf
            ' evaluates both branches and returns an Object, which is converted back to Double
            ' here.
            MaximoExento = IIf(MaximoExento < 0, 0, MaximoExento)


            ' For example, with a Total of 5000 and a cap of 1800, EX30 becomes 1800, PGR2 grows
            ' by 3200, Exento is 1800 and Gravado is 3200.
            If mCONCEPTOS.Item("30").Total > MaximoExento Then
                'Exento
                mCONCEPTOS.Item("EX30").Total = MaximoExento
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                'Gravado
                mCONCEPTOS.Item("30").Exento = MaximoExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else

                'Exento
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' In this branch EX30 equals the Total, so the amount added to PGR2 is zero and
                ' Gravado ends at zero.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                'Gravado
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

            'Asignar el Resultado a la Misma Variable
        Catch ex As System.Exception
            ' The concept can be left partly updated, with PGR2 already increased but Exento not
            ' yet set.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31 is exempt up to 15 days of minimum salary, and the rest goes to PGR3. Unlike
    ''' concept 30, no annual accumulation is subtracted. When not captured, Total keeps the value
    ''' it already held.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The worker and period With blocks are never used through a leading dot. Every dot
            ' reference below resolves to the innermost block on mCONCEPTOS.
            With mTRABAJADOR

                With mPERIODO

                    With mCONCEPTOS

                        If .Item("31").Capturado Then
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                        Dim MaximoExento As Double 'salario minimo df * 15 dias
                        MaximoExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' For example, a minimum salary of 100 gives a cap of 1500. A Total of
                        ' 4000 then sets EX31 to 1500, adds 2500 to PGR3, and leaves Gravado at
                        ' 2500.
                        If .Item("31").Total > MaximoExento Then
                            'Exento
                            .Item("EX31").Total = MaximoExento
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            'Gravado
                            .Item("31").Exento = MaximoExento
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            'EXCENTO
                            .Item("EX31").Total = .Item("31").Total
                            ' Here the difference is zero, so PGR3 is unchanged.
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            'Gravado
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With

            'Asignar el Resultado a la Misma Variable
        Catch ex As System.Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31A is fully taxable and its whole Total is added to PGR2. When captured, Cap3 is a
    ''' direct amount that overrides Cap1 × Cap2; otherwise 10 × 250, for example, gives 2500.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Asignar el Concepto a una variable local
            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                'Asignar el Total al Concepto PERCEPCIONES GRAVADAS II
                .Item("PGR2").Total += .Item("31A").Total

                'Gravado
                .Item("31A").Exento = 0
                ' When not captured, the Total already held is still added to PGR2 and made fully
                ' taxable.
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
            'Asignar el Resultado a la Misma Variable

        Catch ex As System.Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 32B takes Cap1, then Cap2, then zero when captured. It is fully taxable and added to
    ''' PGR2, and an uncaptured Total is used as it already stands.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Asignar el Concepto a una variable local
            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                'Asignar el Total al Concepto PERCEPCIONES GRAVADAS II
                .Item("PGR2").Total += .Item("32B").Total

                'Gravado
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
            'Asignar el Resultado a la Misma Variable

        Catch ex As System.Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 40 is a captured amount or, otherwise, a share of the wage for the days in force.
    ''' That share is cancelled by absence records found in gdtFALTAS for this worker and period.
    ''' Its Exento is always set to zero, and nothing here adds it to any aggregate.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDPEND As Double
            Dim DIASPP As Integer
            Dim DPPR As Double
            Dim SalarioMinimoDf As Double

            Dim Premio As Double
            Dim Rs1() As DataRow


            With mPERIODO

                With mTRABAJADOR

                    'Salario Minimo Df
                    SalarioMinimoDf = gPARAMS02.SalarioMinimoDf

                    With mCONCEPTOS

                        With .Item("40")
                            ' A captured value uses the first non-zero of Cap1, Cap2 and Cap3, and
                            ' skips the absence checks entirely.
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
                                Dim strC As String
                                ' The period dates are written in the #MM/dd/yyyy# form, the
                                ' DataTable literal date syntax.
                                strC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) and (tipo ='R')"

                                ' The filter matches the trimmed worker key, type R and dates
                                ' inclusive at both ends of the period. Each matching row counts
                                ' as one record.
                                Rs1 = gdtFALTAS.Select(strC)
                                'AUSENTISMOS DEL PERIODO
                                mDPEND = Rs1.Length

                                strC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','S'))"

                                ' Any row of type F or S inside the period makes DIASPP positive,
                                ' which zeroes the premium below.
                                Rs1 = gdtFALTAS.Select(strC)
                                'INCAPACIDADES DEL PERIODO
                                DIASPP = Rs1.Length


                                'SUELDO DE LOS DIAS EN VIGOR
                                Premio = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mCONCEPTOS.Item("DAUS").Total)

                                ' The base is the daily salary times (DVIG + DVAC + DIASC − DAUS).
                                ' For example, 200 × (14 + 1 + 0 − 1) = 2800, and a factor of 0.10
                                ' then gives 280. Category "C" selects the Cp factor; anything
                                ' else selects Sp.
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    'CONFIANZA Y/O SINDICALIZADOS
                                    .Total = Premio * gPARAMS02.PremioPuntualidadCp

                                Else
                                    'SINDICALIZADO
                                    .Total = Premio * gPARAMS02.PremioPuntualidadSp
                                End If


                                DPPR = mDPEND / 3

                                ' This check runs after the factor, so a DIASR total of 3 or more
                                ' overrides the computed premium. DIASR must already be calculated
                                ' before this method runs.
                                If (mCONCEPTOS.Item("DIASR").Total >= 3) Or (DIASPP > 0) Then .Total = 0

                            End If


                            'EXENCIONES

                            .Exento = 0
                            ' Runs for both captured and computed values, making the whole Total
                            ' taxable.
                            .Gravado = .Total - .Exento
                        End With


                    End With

                End With
            End With


        Catch ex As System.Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 41 uses the same base and absence queries as concept 40, with the Asistencia
    ''' factors. It also cancels concept 40, so it must run after p_40 or the premium would be
    ''' recomputed afterwards.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDPEND As Double
            Dim DIASPP As Integer
            Dim DPPR As Double
            Dim SalarioMinimoDf As Double

            Dim Premio As Double
            Dim Rs1() As DataRow


            With mPERIODO

                With mTRABAJADOR

                    'Salario Minimo Df
                    SalarioMinimoDf = gPARAMS02.SalarioMinimoDf

                    With mCONCEPTOS

                        With .Item("41")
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
                                Dim strC As String
                                strC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) and (tipo ='R')"

                                Rs1 = gdtFALTAS.Select(strC)
                                'AUSENTISMOS DEL PERIODO
                                mDPEND = Rs1.Length

                                strC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','S'))"

                                Rs1 = gdtFALTAS.Select(strC)
                                'INCAPACIDADES DEL PERIODO
                                DIASPP = Rs1.Length

                                'SUELDO DE LOS DIAS EN VIGOR
                                Premio = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mCONCEPTOS.Item("DAUS").Total)

                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    'CONFIANZA Y/O SINDICALIZADOS
                                    .Total = Premio * gPARAMS02.PremioAsistenciaCp
                                Else
                                    'SINDICALIZADO
                                    .Total = Premio * gPARAMS02.PremioAsistenciaSp
                                End If
                            End If


                            ' Lies outside the captured branch, so the cancellation below also
                            ' applies to captured amounts. In that case mDPEND and DIASPP stay at
                            ' zero.
                            DPPR = mDPEND / 4

                            ' A DIASR total of 4 or more, or any F or S record, zeroes both this
                            ' premium and concept 40, even when 40 was captured.
                            If (mCONCEPTOS.Item("DIASR").Total >= 4) Or (DIASPP > 0) Then
                                .Total = 0
                                mCONCEPTOS.Item("40").Total = 0
                                ' Keeps concept 40's Exento, which p_40 left at zero, so its
                                ' Gravado also becomes zero.
                                mCONCEPTOS.Item("40").Gravado = mCONCEPTOS.Item("40").Total - mCONCEPTOS.Item("40").Exento
                            End If


                            'EXENCIONES

                            .Exento = 0
                            .Gravado = .Total - .Exento
                        End With


                    End With

                End With
            End With


        Catch ex As System.Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 42 comes from a captured Cap1 amount or from days × daily salary × a factor. In
    ''' either case the amount is capped at SMDP and made entirely exempt, with the same value
    ''' copied into EX42 and added to EXEN. In mode "F", a concept not flagged IsFiniquito is
    ''' cleared to zero.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim DTES As Double
        Try
            Dim DECC As Double
            Dim DEC1 As Double
            Dim Dias As Integer
            Dim DA As Double = 0
            Dim DIC As Double = 0
            Dim SMD As Double
            Dim SMDP As Double

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        SMD = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The cap is minimum salary × 30.4166 × 10 × 0.13, halved on the next
                        ' line. For example, a minimum salary of 100 gives 3954.158, then
                        ' 1977.079.
                        SMDP = SMD * 30.4166 * 10 * 0.13

                        SMDP /= 2

                        Dias = mPERIODO.Dias

                        'FONDO DE AHORRO
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                DEC1 = mCONCEPTOS.Item("42").Total
                            Else
                                DEC1 = 0
                                mCONCEPTOS.Item("42").Total = DEC1
                            End If
                            'OBVIO
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                ' In mode "F" a concept without IsFiniquito is emptied and its
                                ' Capturado flag cleared, so the cap logic below then writes
                                ' zeros.
                                DEC1 = 0
                                mCONCEPTOS.Item("42").Cap1 = DEC1
                                mCONCEPTOS.Item("42").Cap2 = DEC1
                                mCONCEPTOS.Item("42").Cap3 = DEC1
                                mCONCEPTOS.Item("42").Total = DEC1
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' These values are replaced by the capped Total, Exento and Gravado
                            ' set after the If.
                            .Item("42").Exento = DEC1
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        Else
                            DTES = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            DA = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total
                            DIC = .Item("DAUS").Total

                            ' Counts paid days as DVIG + DVAC + DIASC − DAUS, which replaces the
                            ' first DTES value. For example, 15 + 0 + 0 − 2 = 13.
                            DTES = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total - DIC

                            ' Keeps the amount from going negative when absences exceed the
                            ' counted days.
                            If DTES <= 0 Then DTES = 0

                            'Obtener el factor
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                ' Only a TipoTrabajador whose first trimmed character is "S" gets
                                ' the Sp factor; any other value gets Cp.
                                DECC = gPARAMS02.FondoAhorroSp 'FACTOR
                            Else
                                DECC = gPARAMS02.FondoAhorroCp 'FACTOR
                            End If
                            ' For example, 200 × 13 × a factor of 0.13 gives 338.
                            DEC1 = mTRABAJADOR.SueldoDiario * DTES * DECC
                            ' Cap1 records the computed days rather than a captured amount,
                            ' because this branch runs only when the concept is not captured.
                            .Item("42").Cap1 = DTES
                            .Item("42").Total = DEC1

                            'OBVIO
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                DEC1 = 0
                                mCONCEPTOS.Item("42").Cap1 = DEC1
                                mCONCEPTOS.Item("42").Cap2 = DEC1
                                mCONCEPTOS.Item("42").Cap3 = DEC1
                                mCONCEPTOS.Item("42").Total = DEC1
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                        End If

                        ' For example, 2500 against a cap of 1977.08 becomes 1977.08. The excess
                        ' is dropped from Total instead of being moved to Gravado.
                        If DEC1 > SMDP Then
                            DEC1 = SMDP
                        End If
                        .Item("42").Total = DEC1
                        .Item("EX42").Total = DEC1

                        ' Adds the capped amount into the shared EXEN aggregate, so a second call
                        ' in the same calculation would add it again.
                        .Item("EXEN").Total += .Item("EX42").Total

                        .Item("42").Exento = DEC1
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

                    End With
                End With
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 42A is taken from the first non-zero capture. When not captured, its Total is left
    ''' as it was. Exento and Gravado are both zero, and no aggregate is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
                'Intereses de Fondo de Ahorro trabajador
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
        Catch ex As System.Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 43 has no Capturado check. If all three captures are zero, the Total it already held
    ''' is kept, still counted as taxable, and added to PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Vales de Gasolina trabajador
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                'Asignar el Total al Concepto PERCEPCIONES GRAVADAS
                .Item("PGR1").Total += .Item("43").Total
                'Gravado
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
            'Asignar el Resultado a la Misma Variable

        Catch ex As System.Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 44 uses a captured value or else the worker balance of code 54 from mSALDOS. Exento
    ''' and Gravado are zero.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    ' Total is replaced only when the balance collection yields an item for 54;
                    ' otherwise the Total it already held stays.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 44A mirrors concept 44, using the company balance of code 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Writes concept 43, the same code that p_43_ValesGasolina_ writes, so whichever of the two
    ''' runs later decides its Total. Exento and Gravado are not changed here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    ' Uses half of concept 71's Total. For example, an accumulation of 6000 in 54
                    ' and a Total of 400 in 71 give 6000 − 200 = 5800.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Follows the same capture rule as concept 43, writing concept 43A. Exento and Gravado are
    ''' left as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    ' This uses the same formula as the worker settlement, with the company "54A"
                    ' accumulated value.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Concept 44Z combines 44, 44A and 28 into one total, then zeroes those three so they are not
    ''' counted again. It must therefore run after p_44 and p_44A.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Asignar el Concepto a una variable local
            With mCONCEPTOS

                ' If all three captures are zero, 44Z keeps the Total it already held instead of
                ' being set to zero.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 5000 + 5000 + 300 gives 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The zeroing runs even when 44Z was captured, so the separate amounts are dropped
                ' in that case too.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0


                'Gravado
                .Item("44Z").Exento = 0
                ' Like 44 and 44A, the combined total counts as neither exempt nor taxable.
                .Item("44Z").Gravado = 0

            End With

            'Asignar el Resultado a la Misma Variable
        Catch ex As System.Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function


#End Region


#End Region 'Percepciones

End Class
