' Payroll concept formulas: each method reads captured values (Capturado, Cap1 to Cap3) from one
' entry of a concept collection keyed by code, sets that entry's Total, and splits it into Exento
' and Gravado. Most methods also add the taxable part into a shared accumulator entry (PGR1, PGR2
' or PGR3), and p_42_FondoAhorro adds its exempt part into EXEN. Because these are += updates,
' running a method twice in one calculation counts its amount twice. Several results read entries
' that must already be filled, such as the DVIG and DVAC day counts and the year's accumulated
' EX30 in a separate collection. Each method returns Nothing; an exception is shown in a message
' box and leaves the entries as far as they were updated.
#Region "Imports"

Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
#End Region

Partial Public Class CLS_TELBEREN : Implements I_FORMULARIO

    ''' <summary>
    ''' Pays concept 23 prorated by days. Cap1 is taken as the amount for a full period of 7 days
    ''' when the period category starts with "S", or 15 days otherwise, and is scaled by the DVIG
    ''' day count. For example, Cap1 1500 in a non-S period with DVIG 10 gives 1500 / 15 * 10 =
    ''' 1000. When the entry is not captured or Cap1 is 0, the Total already on the entry is kept
    ''' and still added to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' IIf evaluates both branches and returns Object, which is converted here to the
                ' Integer divisor.
                Dim dato As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)
                'Si esta capturado
                If .Item("23").Capturado Then
                    If .Item("23").Cap1 <> 0 Then
                        ' Reads DVIG's Total as it stands now, so the DVIG formula has to run
                        ' before this one.
                        .Item("23").Total = .Item("23").Cap1 / dato * .Item("DVIG").Total
                    End If
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 wins, so Cap2 is ignored whenever Cap1 is set. If
    ''' all three are 0, the Total already on the entry is left unchanged and is still added to
    ''' PGR1. The whole amount is taxable (Exento 0). The same pattern is used for 24A, 27, 29, 31A
    ''' and 31B.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture priority, PGR1 accumulation and fully taxable split as p_24_LIDER_DE_SERVICIO_,
    ''' applied to entry 24A.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture priority, PGR1 accumulation and fully taxable split as p_24_LIDER_DE_SERVICIO_,
    ''' applied to entry 27.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture priority, PGR1 accumulation and fully taxable split as p_24_LIDER_DE_SERVICIO_,
    ''' applied to entry 29.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 30 and its exempt share. When the entry is captured, Cap1 is a number of
    ''' days multiplied by SueldoDiario and Cap2 is a direct amount, with Cap1 preferred. When it is
    ''' not captured, Cap1 days times SueldoDiario is used. The exempt limit is 30 times the minimum
    ''' wage from GetSalarioMinimo_, less the EX30 amount already accumulated for the year, with a
    ''' floor of 0. Only the excess over that limit becomes Gravado and is added to PGR2.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim mExento As Double

            'Calculo de la proporcion del salario minimo de fin de año a que tiene derecho
            mExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' Subtracting the year's accumulated EX30 keeps all exemptions granted in the year
            ' within the 30-day limit. The floor on the next line stops the exemption from going
            ' negative once the limit is used up.
            mExento -= mANUALES.Item("EX30").AcumuladoAnual
            mExento = IIf(mExento < 0, 0, mExento)

            ' Example: a minimum wage of 100 gives 3000, and with 1000 already exempt this year
            ' the limit is 2000. A Total of 5000 then sets EX30 and Exento to 2000 and Gravado to
            ' 3000, and adds 3000 to PGR2. A Total of 1500 is fully exempt and adds 0.
            If mCONCEPTOS.Item("30").Total > mExento Then
                mCONCEPTOS.Item("EX30").Total = mExento
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' In this branch Gravado becomes 0 and PGR2 receives 0, while EX30 holds this
                ' payment's full amount.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant of concept 30 for a proportional payment up to FechaBaja. A captured entry takes
    ''' Cap1 or Cap2 as a direct amount, unlike p_30_AGUINALDO_, where Cap1 counts days. Otherwise
    ''' the days from the start of the counting window up to FechaBaja, minus absences, are
    ''' multiplied by PrestacionAguinaldo / 365 and by SueldoDiario. The exempt split then follows
    ''' the same rule as p_30_AGUINALDO_.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mExento As Double

            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else

                    'Ver si ingreso este año
                    Dim mfechaInicial As Date
                    ' January 1 of the year of FechaBaja, not of the system clock.
                    mfechaInicial = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)
                    ' A worker hired within that year counts from FechaIngreso instead; hiring on
                    ' the year's first day gives the same start either way.
                    If mTRABAJADOR.FechaIngreso >= mfechaInicial Then
                        mfechaInicial = mTRABAJADOR.FechaIngreso
                    End If

                    'Calcular Ausentismo
                    Dim mTABLA As DataTable
                    ' Only absences of types F, P, X and S dated from the start through FechaBaja,
                    ' both ends included, reduce the days. With no absence table, dato stays at
                    ' its default of 0 and nothing is deducted.
                    mTABLA = mTRABAJADOR.GetAusentismos()
                    Dim mFILTRO As String
                    Dim mROWS() As DataRow
                    Dim dato As Integer
                    If Not mTABLA Is Nothing Then
                        ' DataTable.Select expects date literals between # signs in month/day/year
                        ' order, hence the fixed format string.
                        mFILTRO = "(fecha_ausentismo>=#" & Format(mfechaInicial, "MM/dd/yyyy") & _
                            "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") _
                            & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        mROWS = mTABLA.Select(mFILTRO)
                        dato = mROWS.Length
                    End If

                    Dim mDias As Integer
                    ' DateDiff counts day boundaries, so the end day is excluded until 1 is added
                    ' below. Example: a FechaBaja 89 days after the start with 4 matching absences
                    ' gives 89 - 4 + 1 = 86 days.
                    mDias = DateDiff(DateInterval.Day, mfechaInicial, mTRABAJADOR.FechaBaja)
                    mDias = mDias - dato     'descontando los días de ausentismo
                    ' A FechaBaja earlier than the start, such as an ingreso after the baja,
                    ' yields 0 days instead of a negative count.
                    If mTRABAJADOR.FechaBaja >= mfechaInicial Then
                        mDias += 1
                    Else
                        mDias = 0
                    End If
                    Dim prestacion As Double
                    Dim dias As Integer
                    Dim Total As Double
                    ' Example: PrestacionAguinaldo 15 and 86 days give 15 / 365 * 86 ≈ 3.534 days;
                    ' with SueldoDiario 200 the Total is about 706.85.
                    prestacion = mTRABAJADOR.PrestacionAguinaldo / 365
                    dias = mDias
                    Total = prestacion * dias * mTRABAJADOR.SueldoDiario
                    ' Cap1 is overwritten with the proportional days rather than an amount, so the
                    ' entry keeps the day count that produced Total.
                    mCONCEPTOS.Item("30").Cap1 = prestacion * dias
                    mCONCEPTOS.Item("30").Total = Total

                End If

                'Calculo de la proporcion del salario minimo de fin de año a que tiene derecho
                mExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mExento -= mANUALES.Item("EX30").AcumuladoAnual
                mExento = IIf(mExento < 0, 0, mExento)


                'Hasta aqui, el 30 tiene el monto del aguinaldo proporcional
                If .Item("30").Total > mExento Then
                    .Item("EX30").Total = mExento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31, with an exempt limit of 15 times the minimum wage. A captured entry takes the
    ''' first nonzero of Cap1 to Cap3, or 0; an uncaptured entry keeps the Total already present.
    ''' Unlike concept 30, the limit is not reduced by any annual accumulation, and the taxable
    ''' excess goes to PGR3. Example: a minimum wage of 100 gives 1500, so a Total of 4000 sets EX31
    ''' and Exento to 1500 and adds a Gravado of 2500 to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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

                Dim mExento As Double

                mExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                If .Item("31").Total > mExento Then
                    .Item("EX31").Total = mExento
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture priority, PGR1 accumulation and fully taxable split as p_24_LIDER_DE_SERVICIO_,
    ''' applied to entry 31A.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture priority, PGR1 accumulation and fully taxable split as p_24_LIDER_DE_SERVICIO_,
    ''' applied to entry 31B.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B: a captured entry takes Cap1, else Cap2, else 0, and Cap3 is not consulted. An
    ''' uncaptured entry keeps its Total. The whole amount is taxable and is added to PGR2 rather
    ''' than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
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
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 40: a captured entry uses the first nonzero of Cap1 to Cap3, or 0. Otherwise the
    ''' per-day p_puntualidad value from the worker's row in the global gdtDATOsEXTRAS table is
    ''' multiplied by the DVIG plus DVAC days, for example 25 × (13 + 2) = 375. No matching row or a
    ''' null value gives 0, and only the first matching row is read. The result is fully taxable but
    ''' is not added to any PGR accumulator here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS.Item("40")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                mConcepto.Total = 0
                Dim monto As Double
                Dim dato() As DataRow
                ' The worker's Clave is trimmed before matching, so the stored CLAVE_TRABAJADOR
                ' has to equal the trimmed value to be found.
                dato = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                If dato.Length > 0 Then
                    monto = IIf(Not IsDBNull(dato(0).Item("p_puntualidad")), dato(0).Item("p_puntualidad"), 0)
                    ' Reads the current DVIG and DVAC Totals, so both must already be calculated
                    ' for the period.
                    monto *= mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total
                End If
                mConcepto.Total = monto
            End If
            mConcepto.Exento = 0
            mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 41 works like p_40_PremioPuntualidad, reading the p_asistencia column instead. The
    ''' per-day amount is multiplied by DVIG plus DVAC days, a missing row or null gives 0, and the
    ''' result is fully taxable with no PGR accumulation.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mConcepto As CLS_CONCEPTO
            mConcepto = mCONCEPTOS.Item("41")
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                mConcepto.Total = 0
                Dim monto As Double
                Dim dato() As DataRow
                dato = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                If dato.Length > 0 Then
                    monto = IIf(Not IsDBNull(dato(0).Item("p_asistencia")), dato(0).Item("p_asistencia"), 0)
                    monto *= mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total
                End If
                mConcepto.Total = monto

            End If
            mConcepto.Exento = 0
            mConcepto.Gravado = mConcepto.Total - mConcepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 42. A captured entry takes Cap1 or 0 and leaves Exento, Gravado, EX42 and EXEN
    ''' untouched. Otherwise the contribution is SueldoDiario × paid days (DVIG + DVAC) × a rate
    ''' from gPARAMS02: FondoAhorroSp when TipoTrabajador starts with "S", else FondoAhorroCp. It is
    ''' capped by a limit derived from the minimum wage. The whole amount is exempt, recorded in
    ''' EX42 and added to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    Else
                        mCONCEPTOS.Item("42").Total = 0
                    End If
                Else
                    Dim mSALARIO_MIN As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Example: a minimum wage of 100 gives 100 × 30.4166 × 10 × 0.13 = 3954.158,
                    ' halved on the next line to 1977.079.
                    Dim mTOPE As Double = mSALARIO_MIN * 30.4166 * 10 * 0.13
                    mTOPE = mTOPE / 2
                    Dim DIAS_PERIODO As Integer
                    Dim DIAS_PAGO As Integer
                    Dim FONDO_AHORRO As Double
                    Dim TOPE As Double
                    Dim TOPE_QUINCENAL As Double
                    Dim Tabla As String
                    DIAS_PERIODO = mPERIODO.Dias
                    ' CInt rounds halves to the nearest even number, so 14.5 paid days become 14.
                    DIAS_PAGO = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total)
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        FONDO_AHORRO = gPARAMS02.FondoAhorroSp
                    Else
                        FONDO_AHORRO = gPARAMS02.FondoAhorroCp
                    End If
                    TOPE = mTRABAJADOR.SueldoDiario * DIAS_PAGO * FONDO_AHORRO

                    ' Example with rate 0.13 and 15 paid days: SueldoDiario 300 gives 585, under
                    ' the 1977.079 limit, so 585 is kept. SueldoDiario 1200 gives 2340, so the
                    ' limit is spread as 1977.079 / DIAS_PERIODO × 15, which is 1977.079 in a
                    ' 15-day period. Fewer paid days than period days shrink the limit
                    ' proportionally.
                    If TOPE <= mTOPE Then
                        TOPE = mTRABAJADOR.SueldoDiario * FONDO_AHORRO * DIAS_PAGO
                    Else
                        TOPE = mTOPE / DIAS_PERIODO * DIAS_PAGO
                    End If
                    .Item("42").Total = TOPE

                    ' The whole contribution is exempt: EX42 and Exento equal Total, Gravado ends
                    ' at 0, and EXEN accumulates the amount.
                    .Item("EX42").Total = TOPE
                    .Item("EXEN").Total += .Item("EX42").Total

                    .Item("42").Exento = TOPE
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 42A: a captured entry takes the first nonzero of Cap1 to Cap3, or 0; an uncaptured
    ''' entry keeps its Total. Exento and Gravado are both set to 0, and no accumulator entry is
    ''' changed.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 44 follows the same rules as p_42A_InteresesFondoAhorro: the first nonzero captured
    ''' value or 0, Exento and Gravado both 0, and no accumulator touched.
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
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " + ex.Message)
        End Try
    End Function
End Class
