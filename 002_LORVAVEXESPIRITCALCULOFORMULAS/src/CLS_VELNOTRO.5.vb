' Works out the total and the exempt and taxable split of a series of perception concepts for one
' worker in one period, writing the results into entries of the shared concept collection keyed by
' concept code. Most methods follow one pattern: a captured concept takes its amount from the
' first nonzero of Cap1, Cap2 and Cap3, and an uncaptured one is derived from the worker's daily
' salary, the global gPARAMS02 parameters or a data table. Several methods add their taxable or
' whole total into the running PGR1 or PGR2 entries, so each must run only once per calculation.
' Entries they read, such as DNOM, DPEND, DVAC and the EX30 annual accumulation, must already be
' filled. Any exception is shown in a message box and the method returns, leaving entries written
' before the failure in place.
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.Data_Base

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

#Region "VARIABLES"



#End Region

#Region "FUNCIONES PROPIAS DE FORMULAS ASOCIADOS A CONCEPTOS"

    'FUNCIONES DE CALCULO DE CADA CONCEPTO************************
    'SE MUESTRAN EN ORDEN DE EJECUCION

#Region "PERCEPCIONES"

#Region "ORDENADAS POR CLAVE"


    ''' <summary>
    ''' Captured: a nonzero Cap1 is taken as a number of days and multiplied by SueldoDiario,
    ''' otherwise a nonzero Cap2 is taken as a ready amount, otherwise the total is zero.
    ''' Uncaptured: Cap1 times SueldoDiario. The exemption ceiling is 30 zone minimum wages less the
    ''' EX30 amount already accumulated this year. For example, with a zone minimum of 200 and 4000
    ''' accumulated, the ceiling is 2000; a total of 3500 gives EX30 = Exento = 2000, Gravado =
    ''' 1500, and PGR2 grows by 1500.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim concepto As CLS_CONCEPTO
            ' Cap1 wins over Cap2 even when both are filled; Cap2 is only read when Cap1 is
            ' exactly zero.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0.0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0.0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            '5401 METODO DE CÁLCULO DE AGUINALDO

            Dim pSG As Double = (gPARAMS02.SalarioMinimoZona * 30) - mANUALES.Item("EX30").AcumuladoAnual
            ' Once the year's exemption is used up the ceiling is zero rather than negative, so
            ' the whole total becomes taxable instead of producing a negative Exento and a Gravado
            ' above the total.
            pSG = IIf(pSG < 0, 0, pSG)
            If mCONCEPTOS.Item("30").Total > pSG Then
                mCONCEPTOS.Item("EX30").Total = pSG
                ' PGR2 receives only the part above the ceiling; in the other branch the same
                ' expression adds zero.
                concepto = mCONCEPTOS.Item("PGR2") : concepto.Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = pSG
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                concepto = mCONCEPTOS.Item("PGR2") : concepto.Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            ' The failure is only reported; entries already written above stay as they are.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, a captured Cap1 is used as a money amount, not as days, and the
    ''' exemption ceiling is a flat 30 zone minimum wages that is not reduced by the annual
    ''' accumulation. This method does not add anything to PGR1 or PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim con As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim per As CLS_PERIODO = mPERIODO
            Dim salarioMinZona As Double
            Dim mensual As Double
            ' Number of days in the month of the period's start date; it is only used to decide
            ' the extra day below.
            Dim dias As Integer = DateTime.DaysInMonth(Year(per.FechaInicial), Month(per.FechaInicial))


            salarioMinZona = gPARAMS02.SalarioMinimoZona
            mensual = salarioMinZona * 30


            If con.Item("30").Capturado Then
                con.Item("30").Total = con.Item("30").Cap1
                ' A total exactly equal to the ceiling goes to the else branch, which gives the
                ' same result: all exempt, Gravado zero.
                If mensual > con.Item("30").Total Then
                    con.Item("30").Exento = con.Item("30").Total
                    con.Item("30").Gravado = 0.0
                Else
                    con.Item("30").Exento = mensual
                    con.Item("30").Gravado = con.Item("30").Total - mensual
                End If
                con.Item("EX30").Total = con.Item("30").Exento
            Else
                Dim consMAS As Integer = 0
                ' One extra day is counted only when every condition holds: a 31-day month, a
                ' period category starting with Q, a period that ends the month, a worker type
                ' starting with C, and PagoConfianza switched on. All five are evaluated because
                ' And does not short-circuit.
                If dias = 31 And Mid(per.Categoria, 1, 1) = "Q" And per.IsMesFin = True _
                  And Mid(trab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then consMAS = 1


                ' Completed years of service plus one. Entry in December with a period end the
                ' following January gives 0 + 1 = 1.
                Dim antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                ' Looks up the annual bonus days for the worker's trimmed type and the seniority
                ' just computed; only the first matching row is used.
                Dim drs() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                Dim diasaguinaldo As Integer
                Dim valor As Double


                ' With no matching row valor stays 0, so Cap1 is set to 0 and the total comes out
                ' as 0 without any error.
                If drs.Length > 0 Then
                    diasaguinaldo = CInt(drs(0).Item("dias_aguinaldo"))
                    ' The / operator divides as Double, so 15 days give 15 / 365 ≈ 0.0411 rather
                    ' than an integer zero.
                    valor = (diasaguinaldo / 365)
                End If

                ' Cap1 is overwritten with the daily factor, replacing whatever it held before.
                con.Item("30").Cap1 = valor

                ' For example, a factor of 0.0411 with DNOM 15, DPEND 0 and one extra day is 16 ×
                ' 0.0411 ≈ 0.658 days, which at a daily salary of 300 gives about 197.26.
                con.Item("30").Total = (valor * (con.Item("DNOM").Total + con.Item("DPEND").Total + consMAS)) * trab.SueldoDiario

                If mensual > con.Item("30").Total Then
                    con.Item("30").Exento = con.Item("30").Total
                    con.Item("30").Gravado = 0.0
                Else
                    con.Item("30").Exento = mensual
                    con.Item("30").Gravado = con.Item("30").Total - mensual
                End If
                con.Item("EX30").Total = con.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured: the first nonzero of Cap1, Cap2 and Cap3, or zero. Uncaptured: Total keeps the
    ''' value it already had. The exemption ceiling is 15 times the value returned by
    ''' GetSalarioMinimo_; for example 250 gives 3750, so a total of 5000 splits into Exento 3750
    ''' and Gravado 1250, and PGR2 grows by 1250.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
            Dim concepto As CLS_CONCEPTO
            If .Item("31").Capturado Then
                If .Item("31").Cap1 <> 0.0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0.0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0.0 Then
                    .Item("31").Total = .Item("31").Cap3
                Else
                    .Item("31").Total = 0.0
                End If
            End If

            Dim pSegun As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
            If .Item("31").Total > pSegun Then
                .Item("EX31").Total = pSegun
                concepto = .Item("PGR2") : concepto.Total += .Item("31").Total - .Item("EX31").Total
                .Item("31").Exento = pSegun
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
            Else
                .Item("EX31").Total = .Item("31").Total
                concepto = .Item("PGR2") : concepto.Total += .Item("31").Total - .Item("EX31").Total
                .Item("31").Exento = .Item("31").Total
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
            End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Taken fully as taxable; the whole total, captured or previously set, is added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0.0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured totals follow Cap1, then Cap2, then zero. The whole total is added to PGR2 and is
    ''' all taxable, whether or not the concept was captured.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0.0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0.0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0.0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0.0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim f02G As Double = mCONCEPTOS.Item("02G").Cap1 'Faltas * inasistencias injustificadas
                Dim f02F As Double = mCONCEPTOS.Item("02G").Cap2 'faltas platanta
                Dim f02I As Double = mCONCEPTOS.Item("02G").Cap3 'Inasistencias
                Dim diasVacaciones As Double = mCONCEPTOS.Item("DVAC").Total
                Dim faltas As Double = mCONCEPTOS.Item("02T").Cap1
                Dim strSQL As String = "(cve146='" & .Clave.Trim & "') and (fha194>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) and (tipo='F' or tipo='I' or tipo='S')"
                Dim drs() As DataRow = gdtFALTAS.Select(strSQL)
                Dim i As Double = drs.Length
                Dim sMinDF As Double = gPARAMS02.SalarioMinimoDf
                Dim sMinZ As Double = gPARAMS02.SalarioMinimoZona
                Dim dias As Double
                Dim limiteCapturado As Double
                'si hay un incapacidad en el calculo normal el sueldo se recalcula para el PP
                'esdiferente a respetar solo el sueldo diario
                dias = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total - mCONCEPTOS.Item("DINCAP").Total
                dias = IIf(dias < 0, 0, dias)
                limiteCapturado = sMinDF * dias

                ' Proration divisor: 7 for period categories starting with S, 15 for all others.
                Dim dfs As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)
                Dim concepto As CLS_CONCEPTO

                concepto = mCONCEPTOS.Item("40")
                If concepto.Capturado Then
                    '5401
                    If concepto.Cap1 <> 0.0 Then
                        concepto.Total = concepto.Cap1
                    ElseIf concepto.Cap2 <> 0.0 Then
                        concepto.Total = concepto.Cap2
                    ElseIf concepto.Cap3 <> 0.0 Then
                        concepto.Total = concepto.Cap3
                    Else
                        concepto.Total = 0.0
                    End If
                Else


                    ' InStr returns a position, so any match is True. The key is wrapped in
                    ' commas, so it only matches an entry with a comma on both sides; a listed
                    ' worker returns here with Total, Exento and Gravado left as they were.
                    If InStr(gPARAMS02.Trab_p_punt, "," & .Clave.Trim & ",") Then Exit Function
                    ' Only CategoriaFactor S sets an amount here; for any other value Total keeps
                    ' its prior value before being capped. A hire in department 007 gets a share,
                    ' e.g. 300 / 15 × 10 days = 200. A hire elsewhere who started after
                    ' FechaInicial gets zero, and everyone else gets the full amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .AltaEnPeriodo And .ClaveDepartamento.Trim = "007" Then
                            concepto.Total = gPARAMS02.PremioPuntualidadSc / dfs * dias
                        ElseIf .AltaEnPeriodo And .ClaveDepartamento.Trim <> "007" And .FechaIngreso > mPERIODO.FechaInicial Then
                            concepto.Total = 0.0
                        Else
                            concepto.Total = gPARAMS02.PremioPuntualidadSc
                        End If
                    End If
                    ' The cap applies only to computed amounts. With zero net days the limit is
                    ' zero, so the premium is zero.
                    If concepto.Total >= limiteCapturado Then concepto.Total = limiteCapturado
                End If

                ' In department 007 at branch 001, up to 5 in Cap3 of 02G is tolerated and
                ' vacation days do not cancel the premium. At branches 002 to 004, any absence
                ' count or any vacation day cancels it.
                If .ClaveDepartamento.Trim = "007" Then
                    If .ClaveSucursal.Trim = "001" Then
                        ''BARINAS_ACU
                        If i > 0.0 Or f02G > 0.0 Or f02F > 0.0 Or f02I > 5.0 Or faltas > 0.0 Then concepto.Total = 0.0
                    End If
                    If .ClaveSucursal.Trim = "002" Or .ClaveSucursal.Trim = "003" Or .ClaveSucursal.Trim = "004" Then
                        ''BARINAS_EMP
                        If i > 0.0 Or f02G > 0.0 Or f02F > 0.0 Or f02I > 0.0 Or faltas > 0.0 Or diasVacaciones > 0.0 Then concepto.Total = 0.0
                    End If
                End If

                ' Outside department 007, vacation days cancel the premium at all four branches,
                ' and branch 001 still tolerates up to 5 in Cap3 of 02G. Workers at any other
                ' branch key are not subject to any of these rules.
                If .ClaveDepartamento.Trim <> "007" Then
                    If .ClaveSucursal.Trim = "001" Then
                        ''BARINAS_ACU
                        If i > 0.0 Or f02G > 0.0 Or f02F > 0.0 Or f02I > 5.0 Or diasVacaciones > 0.0 Or faltas > 0.0 Then concepto.Total = 0.0
                    End If
                    If .ClaveSucursal.Trim = "002" Or .ClaveSucursal.Trim = "003" Or .ClaveSucursal.Trim = "004" Then
                        ''BARINAS_EMP
                        If i > 0.0 Or f02G > 0.0 Or f02F > 0.0 Or f02I > 0.0 Or diasVacaciones > 0.0 Or faltas > 0.0 Then concepto.Total = 0.0
                    End If
                End If

                ' The premium is fully taxable and is not added to PGR1 or PGR2 here.
                concepto.Exento = 0.0
                concepto.Gravado = concepto.Total - concepto.Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured totals come from Cap1 only; the whole amount is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("40B").Capturado Then .Item("40B").Total = .Item("40B").Cap1
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0.0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_40_PremioPuntualidad, using the Trab_p_asis exclusion list and the
    ''' PremioAsistenciaSc amount. The cancellation rules are narrower: only gdtFALTAS rows in the
    ''' period, Cap1 of 02T, and (outside department 007) vacation days set the premium to zero. The
    ''' 02G counters do not take part in these rules.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim f02G As Double = mCONCEPTOS.Item("02G").Cap1 'Faltas * inasistencias injustificadas
                Dim f02F As Double = mCONCEPTOS.Item("02G").Cap2 'faltas platanta
                Dim f02I As Double = mCONCEPTOS.Item("02G").Cap3 'Inasistencias
                Dim diasVacaciones As Double = mCONCEPTOS.Item("DVAC").Total
                Dim faltas As Double = mCONCEPTOS.Item("02T").Cap1
                Dim strSQL As String = "(cve146='" & .Clave.Trim & "') and (fha194>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) and (tipo='F' or tipo='I' or tipo='S')"
                Dim drs() As DataRow = gdtFALTAS.Select(strSQL)
                Dim i As Double = drs.Length
                Dim sMinDF As Double = gPARAMS02.SalarioMinimoDf
                Dim sMinZ As Double = gPARAMS02.SalarioMinimoZona
                Dim dias As Double
                Dim limiteCapturado As Double
                'si hay un incapacidad en el calculo normal el sueldo se recalcula para el PP
                'esdiferente a respetar solo el sueldo diario
                dias = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total - mCONCEPTOS.Item("DINCAP").Total
                dias = IIf(dias < 0, 0, dias)
                limiteCapturado = sMinDF * dias

                Dim dfs As Double = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)
                Dim concepto As CLS_CONCEPTO

                concepto = mCONCEPTOS.Item("41")
                If concepto.Capturado Then
                    '5401
                    If concepto.Cap1 <> 0.0 Then
                        concepto.Total = concepto.Cap1
                    ElseIf concepto.Cap2 <> 0.0 Then
                        concepto.Total = concepto.Cap2
                    ElseIf concepto.Cap3 <> 0.0 Then
                        concepto.Total = concepto.Cap3
                    Else
                        concepto.Total = 0.0
                    End If
                Else

                    If InStr(gPARAMS02.Trab_p_asis, "," & .Clave.Trim & ",") Then Exit Function
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If .AltaEnPeriodo And .ClaveDepartamento.Trim = "007" Then
                            ' Prorated share for a hire in department 007, e.g. 300 / 7 × 5 days ≈
                            ' 214.29 in a period whose category starts with S.
                            concepto.Total = gPARAMS02.PremioAsistenciaSc / dfs * dias
                        ElseIf .AltaEnPeriodo And .ClaveDepartamento.Trim <> "007" And .FechaIngreso > mPERIODO.FechaInicial Then
                            concepto.Total = 0.0
                        Else
                            concepto.Total = gPARAMS02.PremioAsistenciaSc
                        End If
                    End If
                    ' The cap on SalarioMinimoDf times net days only applies when the amount was
                    ' computed, not captured.
                    If concepto.Total >= limiteCapturado Then concepto.Total = limiteCapturado
                End If

                ' In department 007 vacation days never cancel this premium, at any of the four
                ' branches.
                If .ClaveDepartamento.Trim = "007" Then
                    If .ClaveSucursal.Trim = "001" Then
                        ''BARINAS_ACU
                        If i > 0.0 Or faltas > 0.0 Then concepto.Total = 0.0

                    End If
                    If .ClaveSucursal.Trim = "002" Or .ClaveSucursal.Trim = "003" Or .ClaveSucursal.Trim = "004" Then
                        ''BARINAS_EMP
                        If i > 0.0 Or faltas > 0.0 Then concepto.Total = 0.0
                    End If
                End If

                If .ClaveDepartamento.Trim <> "007" Then
                    If .ClaveSucursal.Trim = "001" Then
                        ''BARINAS_ACU
                        If i > 0.0 Or diasVacaciones > 0.0 Or faltas > 0.0 Then concepto.Total = 0.0
                    End If
                    If .ClaveSucursal.Trim = "002" Or .ClaveSucursal.Trim = "003" Or .ClaveSucursal.Trim = "004" Then
                        ''BARINAS_EMP
                        If i > 0.0 Or diasVacaciones > 0.0 Or faltas > 0.0 Then concepto.Total = 0.0
                    End If
                End If

                concepto.Exento = 0.0
                concepto.Gravado = concepto.Total - concepto.Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the neighbouring premiums, a nonzero Cap2 wins over Cap1. The whole total is taxable
    ''' and is added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                Dim per As CLS_PERIODO = mPERIODO
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0.0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0.0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured totals come from Cap1; the whole amount is taxable and is added to PGR1 whether or
    ''' not it was captured.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0.0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is taken as days and multiplied by SueldoDiario. The same amount is written
    ''' into 40B as its total, fully taxable, replacing whatever 40B held. Only the 41C total is
    ''' added to PGR1 by this method; the amount written into 40B is not added.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * trab.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0.0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0.0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#End Region



End Class
