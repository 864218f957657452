' Fills in payroll concept values for one worker and one period by reading and writing entries of
' the concept collection, keyed by concept code. Every method first checks whether the concept was
' captured by hand; if so, it copies Cap1 into Total and computes nothing else. Otherwise the
' day-count methods count rows for the worker in global absence and incapacity DataTables within a
' date window, cap the count, and store it. The two tax methods use CLS_IMPUESTOS to get ISPT on
' monthly amounts and turn it into a rate. Each method catches its own exceptions, shows them in a
' message box and returns Nothing, so one failed concept does not stop the others.
Imports System.Windows.Forms

Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 84 only takes a hand-captured amount. When Capturado is false, Total is left exactly
    ''' as it was found. The other parameters are not read.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            ' The message carries the method name so the user can tell which concept failed; the
            ' exception is swallowed and Total keeps whatever value it had.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 84, for concept 85: Total mirrors Cap1 only when the concept was
    ''' captured.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for concept 86: with no capture, no value is computed here.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out concept 51B as the tax share of PTU (08A), annual items (31 minus EX31) and
    ''' aguinaldo (31A), for each of these whose Reglamento is 86. Each amount is spread over a
    ''' month and added to a 30-day salary. The ISPT increase this causes, divided by the monthly
    ''' share, gives a marginal rate, which is then applied to the full amount. Example: monto 3650
    ''' gives proporcional 3650/365*30.4 = 304; if base ISPT is 1000 and ISPT with the share is
    ''' 1060, the rate is 60/304 ≈ 0.197 and the tax is ≈ 720.39.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim sueldoDiario As Double
        Dim monto As Double
        Dim proporcional As Double
        Dim sueldoGravable As Double
        Dim montoISR As Double
        Dim montoISR2 As Double
        Dim impIgravadoMes02 As Double
        Dim pagoIgravadoPTU As Double
        Dim DiasMes As Integer

        Dim ispt01 As New CLS_IMPUESTOS
        Dim ispt02 As New CLS_IMPUESTOS
        Dim ispt03 As New CLS_IMPUESTOS

        Try
            conceptos = mCONCEPTOS

            DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Despite its name, sueldoDiario holds a 30-day monthly salary from here on. It is the
            ' base income that each prorated amount is added to.
            sueldoDiario = mTRABAJADOR.SueldoDiario * 30
            impIgravadoMes02 = 0
            pagoIgravadoPTU = 0

            ' ISPT on the base salary alone is computed once. ispt01 is not touched again, so each
            ' section below can subtract it as the same baseline.
            ispt01.CalculoReglamento113SinSubsEmp_(sueldoDiario)

            ' A captured 51B overrides the whole calculation, including all three Reglamento
            ' checks.
            If conceptos.Item("51B").Capturado Then
                conceptos.Item("51B").Total = conceptos.Item("51B").Cap1
            Else

                '---- PTU
                If conceptos.Item("08A").Reglamento = 86 Then
                    ' The full PTU total is used, with no exempt part taken off, unlike the
                    ' annual-items section.
                    monto = conceptos.Item("08A").Total
                    ' Dividing by 365 and multiplying by 30.4 turns an annual amount into its
                    ' average monthly share.
                    proporcional = monto / 365 * 30.4
                    sueldoGravable = sueldoDiario + proporcional
                    ispt02.CalculoReglamento113SinSubsEmp_(sueldoGravable)
                    ' The difference is the extra monthly tax caused only by adding the prorated
                    ' share to the salary.
                    montoISR = ispt02.ISPT - ispt01.ISPT
                    ' A zero monto gives a zero share; this guard avoids dividing by zero and
                    ' makes that item contribute nothing.
                    If proporcional <> 0 Then
                        ' Tax per unit of the monthly share serves as the marginal rate. It is
                        ' applied to the whole amount, not only to the monthly share.
                        montoISR2 = montoISR / proporcional
                        pagoIgravadoPTU = monto * montoISR2
                    Else
                        pagoIgravadoPTU = 0
                    End If
                Else
                    pagoIgravadoPTU = 0
                End If

                '---- AIANUALES
                If conceptos.Item("31").Reglamento = 86 Then
                    ' Only the taxable part of the annual items is used: the total of 31 minus the
                    ' exempt amount in EX31. A larger EX31 makes monto negative.
                    monto = conceptos.Item("31").Total - conceptos.Item("EX31").Total
                    proporcional = monto / 365 * 30.4
                    sueldoGravable = sueldoDiario + proporcional

                    ' ispt02 is reused. Each section recomputes it just before reading ISPT, so no
                    ' result from the PTU section leaks into this one.
                    ispt02.CalculoReglamento113SinSubsEmp_(sueldoGravable)
                    montoISR = ispt02.ISPT - ispt01.ISPT

                    If proporcional <> 0 Then
                        montoISR2 = montoISR / proporcional
                        ' Annual items and aguinaldo add into impIgravadoMes02, kept apart from
                        ' the PTU result until the final sum.
                        impIgravadoMes02 = impIgravadoMes02 + monto * montoISR2
                    Else
                        impIgravadoMes02 = impIgravadoMes02 + 0
                    End If
                Else
                    impIgravadoMes02 = impIgravadoMes02 + 0
                End If

                '---- AGUINALDO
                If conceptos.Item("31A").Reglamento = 86 Then
                    ' Aguinaldo is taken whole from 31A; no exempt concept is subtracted here.
                    monto = conceptos.Item("31A").Total
                    proporcional = monto / 365 * 30.4
                    sueldoGravable = sueldoDiario + proporcional

                    ispt02.CalculoReglamento113SinSubsEmp_(sueldoGravable)
                    montoISR = ispt02.ISPT - ispt01.ISPT

                    If proporcional <> 0 Then
                        montoISR2 = montoISR / proporcional
                        impIgravadoMes02 = impIgravadoMes02 + monto * montoISR2
                    Else
                        impIgravadoMes02 = impIgravadoMes02 + 0
                    End If
                Else
                    impIgravadoMes02 = impIgravadoMes02 + 0
                End If

                ' The result is the sum of the three parts; a part whose Reglamento is not 86 adds
                ' zero.
                conceptos.Item("51B").Total = impIgravadoMes02 + pagoIgravadoPTU
                ' A negative sum, such as one caused by EX31 exceeding 31, is clamped to zero so
                ' 51B never goes below zero.
                If conceptos.Item("51B").Total < 0 Then conceptos.Item("51B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 51C applies the worker's average tax rate on a monthly salary to the PGR3 total.
    ''' Example: daily salary 500 in a 31-day month gives 15500; if ISPT is 2000, the rate is ≈
    ''' 0.129, and a PGR3 of 1000 yields ≈ 129.03. mSALDOS is accepted but not read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim DiasMes As Integer
        Dim SueldoMensual As Double
        Dim pgr As Double
        Dim porcentIgravado As Double = 0
        Dim montoPagoIgravado As Double

        Dim ispt As New CLS_IMPUESTOS

        Try

            ' The With block holds the 51C item, so every unqualified member below refers to that
            ' concept.
            With mCONCEPTOS.Item("51C")

                If .Capturado Then
                    .Total = .Cap1
                Else

                    ' The month length comes from the period start date, e.g. 28 or 29 for
                    ' February. This differs from the fixed 30 days used in the Reglamento 86
                    ' calculation.
                    DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoMensual = mTRABAJADOR.SueldoDiario * DiasMes

                    ' This calls CalculoReglamento113_, not the SinSubsEmp_ variant used by the
                    ' Reglamento 86 method, so the two methods can get different ISPT for the same
                    ' income.
                    ispt.CalculoReglamento113_(SueldoMensual)
                    ' This is an average rate over the whole salary, not the marginal rate used
                    ' for 51B.
                    porcentIgravado = ispt.ISPT / SueldoMensual

                    ' PGR3 must already hold its total when this runs, so that concept has to be
                    ' computed first.
                    pgr = mCONCEPTOS.Item("PGR3").Total
                    montoPagoIgravado = pgr * porcentIgravado

                    .Total = montoPagoIgravado

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAGU is never derived here: it only takes a captured value, and otherwise its Total is left
    ''' as is.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DPTU behaves like DAGU: only a captured value is copied into Total.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences, tipo F rows in gdtFALTAS, for the worker within the period
    ''' window. Being Overridable, a derived class can replace the counting rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Registros() As DataRow
            Dim strFiltro As String
            Dim x As Integer = 0
            Dim fechaInicio As Date
            Dim fechaFinal As Date

            With mCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' Days are counted only when PagoVigencia is "NO". With any other value, Cap1
                    ' and Total keep their previous contents.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        ' TipoCorteAusentismo "A" selects the absence cutoff window; any other
                        ' value uses the plain period dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicio = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicio = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If

                        ' When the last movement date falls inside the window, counting starts
                        ' there. Example: window 01/03 to 15/03 with FechaUltimoMov 10/03 counts
                        ' only 10/03 to 15/03. A movement outside the window leaves the window
                        ' unchanged.
                        If mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                            fechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter is built as a DataTable expression with dates written as
                        ' dd/MM/yyyy literals and the trimmed worker key in quotes. Each matching
                        ' row counts as one.
                        strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        Registros = gdtFALTAS.Select(strFiltro)
                        x = Registros.Length
                        ' Periods whose category starts with "S" are capped at 7 days, so a weekly
                        ' period never counts more days than it has.
                        If _
                            Mid(mPERIODO.Categoria, 1, 1) = "S" And x > 7 Then x = 7
                        ' The count goes into Cap1 as well as Total, but Capturado is not changed,
                        ' so the next run recomputes it instead of treating it as captured.
                        .Item("DIASF").Cap1 = x
                        .Item("DIASF").Total = x
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo PP rows in gdtAUSENTISMOSc. Unlike the sibling methods, it does not check
    ''' PagoVigencia and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Registros() As DataRow
            Dim strFiltro As String
            Dim x As Integer = 0
            Dim fechaInicio As Date
            Dim fechaFinal As Date

            With mCONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else

                    ' The window rule matches the absence methods: "A" uses the cutoff dates,
                    ' anything else the period dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaInicio = mPERIODO.FechaCorteInicial
                        fechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        fechaInicio = mPERIODO.FechaInicial
                        fechaFinal = mPERIODO.FechaFinal
                    End If

                    ' Counting starts at the last movement date when it falls inside the window.
                    If mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                        fechaInicio = mTRABAJADOR.FechaUltimoMov
                    End If

                    strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    Registros = gdtAUSENTISMOSc.Select(strFiltro)
                    x = Registros.Length
                    .Item("DPXP").Cap1 = x
                    .Item("DPXP").Total = x
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Registros() As DataRow
            Dim strFiltro As String
            Dim x As Integer = 0
            Dim fechaInicio As Date
            Dim fechaFinal As Date

            With mCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Incapacities have their own setting, TipoCorteIncapacidades, separate
                        ' from the one that sets the absence window.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechaInicio = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicio = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                            fechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        Registros = gdtINCAPACIDADES.Select(strFiltro)
                        x = Registros.Length
                        ' Weekly periods (category starting "S") are capped at 7 days.
                        If _
                            Mid(mPERIODO.Categoria, 1, 1) = "S" And x > 7 Then x = 7
                        ' A fortnightly period (category starting "Q") is capped at 15 days only
                        ' when the worker's CategoriaFactor is "C" and PagoConfianza is set.
                        ' Otherwise, fortnightly counts are not capped.
                        If _
                            Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And x > 15 Then x = 15

                        .Item("DINCAP").Cap1 = x
                        .Item("DINCAP").Total = x
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as DINCAP, but for maternity rows (clasificacion M), with the same 7-day and
    ''' 15-day caps.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Registros() As DataRow
            Dim strFiltro As String
            Dim x As Integer = 0
            Dim fechaInicio As Date
            Dim fechaFinal As Date

            With mCONCEPTOS
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechaInicio = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicio = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                            fechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Only the clasificacion letter differs from the DINCAP filter; the window
                        ' and the start adjustment are the same.
                        strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        Registros = gdtINCAPACIDADES.Select(strFiltro)
                        x = Registros.Length

                        If _
                            Mid(mPERIODO.Categoria, 1, 1) = "S" And x > 7 Then x = 7

                        If _
                            Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And x > 15 Then x = 15

                        .Item("DIASM").Cap1 = x
                        .Item("DIASM").Total = x
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as DINCAP, but for clasificacion T rows, with the same caps.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Registros() As DataRow
            Dim strFiltro As String
            Dim x As Integer = 0
            Dim fechaInicio As Date
            Dim fechaFinal As Date

            With mCONCEPTOS
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechaInicio = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicio = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                            fechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Only the clasificacion letter T differs from the other incapacity
                        ' filters.
                        strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                        Registros = gdtINCAPACIDADES.Select(strFiltro)
                        x = Registros.Length

                        If _
                            Mid(mPERIODO.Categoria, 1, 1) = "S" And x > 7 Then x = 7

                        If _
                            Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And x > 15 Then x = 15

                        .Item("DIAST").Cap1 = x
                        .Item("DIAST").Total = x
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo O rows in gdtFALTAS. The cap depends on payroll type, not on period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Registros() As DataRow
            Dim strFiltro As String
            Dim x As Integer = 0
            Dim fechaInicio As Date
            Dim fechaFinal As Date

            With mCONCEPTOS
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicio = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicio = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                            fechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                        Registros = gdtFALTAS.Select(strFiltro)
                        x = Registros.Length

                        ' A worker whose trimmed ClaveTipoNomina is "1" is capped at 6 days; other
                        ' payroll types are not capped.
                        If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And x > 6 Then x = 6

                        .Item("DIASO").Cap1 = x
                        .Item("DIASO").Total = x
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo P rows in gdtFALTAS, with the same window, start adjustment and 6-day cap as
    ''' DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Registros() As DataRow
            Dim strFiltro As String
            Dim x As Integer = 0
            Dim fechaInicio As Date
            Dim fechaFinal As Date

            With mCONCEPTOS
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicio = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicio = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                            fechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                        Registros = gdtFALTAS.Select(strFiltro)
                        x = Registros.Length

                        ' The 6-day cap applies only when ClaveTipoNomina is "1".
                        If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And x > 6 Then x = 6

                        .Item("DIASP").Cap1 = x
                        .Item("DIASP").Total = x
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo R rows in gdtFALTAS, one per matching row, following the same rules as DIASO and
    ''' DIASP.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim Registros() As DataRow
            Dim strFiltro As String
            Dim x As Integer = 0
            Dim fechaInicio As Date
            Dim fechaFinal As Date

            With mCONCEPTOS
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaInicio = mPERIODO.FechaCorteInicial
                            fechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            fechaInicio = mPERIODO.FechaInicial
                            fechaFinal = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fechaInicio And mTRABAJADOR.FechaUltimoMov <= fechaFinal Then
                            fechaInicio = mTRABAJADOR.FechaUltimoMov
                        End If

                        strFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(fechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                        Registros = gdtFALTAS.Select(strFiltro)
                        x = Registros.Length

                        ' The 6-day cap for payroll type "1" applies here too. For other payroll
                        ' types, every matching row in the window counts.
                        If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And x > 6 Then x = 6

                        .Item("DIASR").Cap1 = x
                        .Item("DIASR").Total = x
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

End Class
