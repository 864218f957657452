' Payroll concept formulas for one partial class. Each function receives the worker, the period
' and the concept collection, and works only by writing Cap1 and Total of named concepts in that
' collection; none of them sets a return value. Most functions first honour a captured entry by
' copying Cap1 into Total. The two tax deductions otherwise derive a rate from CLS_IMPUESTOS and
' apply it to the totals of other concepts (08A, 31, EX31, 31A, PGR3), so those totals must
' already be calculated when these functions run. The day-count functions filter the shared tables
' gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES by worker key, by a date window chosen from
' gPARAMS02 and by record type, then cap the count and store it in both Cap1 and Total.
Option Strict Off
Imports LORVAVEX.ESPIRIT.PROCESOS.CLASES
Imports LORVAVEX.ESPIRIT.MOD_DECLARACIONES


Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO
#Region "DEDUCCIONES gobierno"
    ''' <summary>
    ''' When concept 84 is captured, its Total becomes the captured amount Cap1; when it is not,
    ''' Total is left as it was, so no amount is derived here.
    ''' </summary>
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_84_DUPLICADO_GAFETE_
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With

        Catch ex As Exception
            ' The error is shown with the function name and then swallowed, so the caller
            ' continues with whatever totals were written before the failure.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 85 follows the same rule as 84: Cap1 is copied into Total only when captured,
    ''' otherwise Total is untouched.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_85_ReposicionTarjetaVales_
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
    ''' Concept 86 follows the same copy-if-captured rule, with no computed fallback.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_86_ReposicionTarjetaNomina_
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
    ''' Computes concept 51B as the tax on the 08A payment plus the tax on PTU (31 and 31A), each
    ''' counted only when its concept has Reglamento 86. For each amount the code builds a monthly
    ''' equivalent and takes the tax on salary plus that equivalent, minus the tax on salary alone.
    ''' That extra tax divided by the equivalent gives a rate, which is applied to the whole amount.
    ''' Example: an equivalent of 304 with an extra tax of 60 gives a rate of about 0.1974.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_51x_REGLAMENTO_86_PTU_
        Dim Impuesto86 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Impuesto113 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Impuesto113B As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly base always uses 30 days, whatever the length of the month; for
                ' example, a daily salary of 300 gives 9000.
                Dim SD113 As Double = (mTRABAJADOR.SueldoDiario * 30)
                Dim ISPTAnual86 As Double = 0
                Dim ISPTPTU As Double = 0

                ' This is the baseline tax on the 30-day salary alone. Every block below subtracts
                ' this ISPT from the tax on salary plus its own equivalent, so this call must come
                ' before them.
                Impuesto86.CalculoReglamento113SinSubsEmp_(SD113)

                ' pasame solo cuando es 86 y este tipo de pagos es anual , si no asignales cero al total 
                If .Item("51B").Capturado Then
                    ' A captured 51B wins: Total takes Cap1, and the jump skips every calculation
                    ' below, including the floor at zero.
                    .Item("51B").Total = .Item("51B").Cap1
                    GoTo Termina
                End If

                ' If 08A is not under Reglamento 86, its share is 0. Only the Reglamento value of
                ' each source concept decides whether that concept is taxed here.
                If .Item("08A").Reglamento = 86 Then
                    Dim Anual As Double = .Item("08A").Total
                    Dim DiasAnual As Double = 365
                    ' This is the monthly equivalent of the yearly amount; for example, 3650 / 365
                    ' * 30.4 = 304, and with SD113 = 9000 the higher base is 9304.
                    Dim SD30 As Double = Anual / DiasAnual * 30.4
                    Dim SD30Mas113 As Double = SD113 + SD30

                    ' Impuesto113B is recalculated in each block, and the ISPT used in each block
                    ' is the value read right after that block's own call.
                    Impuesto113B.CalculoReglamento113SinSubsEmp_(SD30Mas113)
                    Dim TotalISPT As Double = Impuesto113B.ISPT - Impuesto86.ISPT
                    ' A zero amount gives a zero equivalent. This check avoids dividing by zero
                    ' and leaves this share at 0.
                    If SD30 <> 0 Then
                        Dim TasaIVA As Double = TotalISPT / SD30
                        ' TasaIVA here is the extra tax per unit of the monthly equivalent.
                        ' Multiplying it by the full amount scales it back to the whole payment;
                        ' for example, 3650 at a rate of 0.1974 gives about 720.
                        ISPTAnual86 = Anual * TasaIVA
                    Else
                        ISPTAnual86 = 0
                    End If
                Else
                    ISPTAnual86 = 0
                End If

                'PTU TOTAL PTU "31" (MES ACTUAL)

                If .Item("31").Reglamento = 86 Then

                    ' Only the current-month PTU above the EX31 total is taxed; for example, 31 =
                    ' 5000 and EX31 = 1500 leave 3500 as the amount.
                    Dim Anual As Double = .Item("31").Total - .Item("EX31").Total
                    Dim DiasAnual As Double = 365
                    Dim SD30 As Double = Anual / DiasAnual * 30.4
                    Dim SD30Mas113 As Double = SD113 + SD30

                    Impuesto113B.CalculoReglamento113SinSubsEmp_(SD30Mas113)
                    Dim TotalISPT As Double = Impuesto113B.ISPT - Impuesto86.ISPT
                    If SD30 <> 0 Then
                        Dim TasaIVA As Double = TotalISPT / SD30
                        ' The share is added rather than assigned, so the 31A share below
                        ' accumulates into the same PTU tax.
                        ISPTPTU += Anual * TasaIVA
                    Else
                        ISPTPTU += 0
                    End If
                Else
                    ISPTPTU += 0
                End If


                'PTU TOTAL PTU "31a" (meses anteriores)

                If .Item("31A").Reglamento = 86 Then

                    ' For 31A the whole total is used; no subtraction like the EX31 one is made
                    ' here.
                    Dim Anual As Double = .Item("31A").Total
                    Dim DiasAnual As Double = 365
                    Dim SD30 As Double = Anual / DiasAnual * 30.4
                    Dim SD30Mas113 As Double = SD113 + SD30

                    Impuesto113B.CalculoReglamento113SinSubsEmp_(SD30Mas113)
                    Dim TotalISPT As Double = Impuesto113B.ISPT - Impuesto86.ISPT
                    If SD30 <> 0 Then
                        Dim TasaIVA As Double = TotalISPT / SD30
                        ISPTPTU += Anual * TasaIVA
                    Else
                        ISPTPTU += 0
                    End If
                Else
                    ISPTPTU += 0
                End If

                ' 51B is the sum of the PTU tax and the 08A tax. Each part is 0 when its concept
                ' is not under Reglamento 86, so if none of them qualifies the total is 0.
                .Item("51B").Total = ISPTPTU + ISPTAnual86

                ' A negative result, which arises if the tax on the higher base came out lower
                ' than the baseline, is floored at 0.
                If (.Item("51B").Total < 0) Then .Item("51B").Total = 0

Termina:
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 51C as an average-rate tax on the PGR3 total. The salary for the actual
    ''' number of days in the period's starting month is taxed with CalculoReglamento113_, and tax
    ''' divided by salary gives the rate, which is then multiplied by PGR3. Example: a daily salary
    ''' of 300 in a 28-day month gives 8400; if the tax is 700, the rate is about 0.0833, and a PGR3
    ''' of 6000 yields 500.
    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION) 'Implements I_FORMULARIO.d_51xx_REGLAMENTO_79_

        Try

            Dim Concepto31 As CLS_CONCEPTO
            Dim diasdelmes As Integer
            Dim Sueldo113 As Double
            Dim TasaIVA As Double = 0
            Dim PTU111 As Double
            Dim PTU117 As Double
            Dim Impuesto113 As CLS_IMPUESTOS = New CLS_IMPUESTOS

            With mCONCEPTOS

                ' Concepto31 holds concept 51C; every read and write below goes through it.
                Concepto31 = .Item("51C")
                If Concepto31.Capturado Then
                    Concepto31.Total = Concepto31.Cap1
                Else

                    ' Unlike 51B, the month length here is the real one, taken from the period's
                    ' FechaInicial, so it ranges from 28 to 31 days.
                    diasdelmes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Sueldo113 = (mTRABAJADOR.SueldoDiario * diasdelmes)

                    Impuesto113.CalculoReglamento113_(Sueldo113)
                    ' With a zero daily salary the rate stays 0, so 51C becomes 0; unlike 51B, no
                    ' floor at zero is applied to the result.
                    If Sueldo113 <> 0 Then TasaIVA = Impuesto113.ISPT / Sueldo113

                    ' PGR3 must already hold its total before this runs; its value is used
                    ' unchanged.
                    PTU111 = .Item("PGR3").Total
                    PTU117 = (PTU111 * TasaIVA)
                    Concepto31.Total = PTU117

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CONCEPTOS CORRIDOS"

    ''' <summary>
    ''' Concept DAGU only takes its captured Cap1; when it is not captured, its Total is left
    ''' unchanged.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DAGU_DIAS_AGUINALDO_
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DPTU follows the same rule: Cap1 is copied only when captured, and nothing is computed
    ''' otherwise.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DPTU_DIAS_PTU_
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's type 'F' rows in gdtFALTAS inside the period window. A captured DIASF
    ''' returns at once, with Cap1 as its Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASF_DiasFaltaInjustificada
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim i As Integer = 0
                    If .Item("DIASF").Capturado Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                        Exit Function
                    End If

                    ' Counting happens only when PagoVigencia is "NO". Any other value ends the
                    ' function without touching DIASF, so Cap1 and Total keep their previous
                    ' values.
                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim cFiltro As String
                        Dim dRow() As DataRow
                        Dim FI As Date
                        Dim FF As Date

                        ' A value of "A" selects the period's cut-off dates FechaCorteInicial to
                        ' FechaCorteFinal; any other value selects the period's own FechaInicial
                        ' to FechaFinal.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FI = mPERIODO.FechaCorteInicial
                            FF = mPERIODO.FechaCorteFinal
                        Else
                            FI = mPERIODO.FechaInicial
                            FF = mPERIODO.FechaFinal
                        End If

                        ' When the worker's last movement date lies inside the window, counting
                        ' starts at that date, so rows dated before it are excluded. A movement
                        ' date outside the window leaves the window unchanged.
                        If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                            FI = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Dates go into the filter as dd/MM/yyyy text, and the worker key is
                        ' trimmed; both bounds are inclusive.
                        cFiltro = "(cve146='" & (mTRABAJADOR.Clave.Trim) & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") &
                          "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='F')"

                        dRow = gdtFALTAS.Select(cFiltro)
                        ' Each matching row counts as one day, so two rows with the same date
                        ' count as two.
                        i = dRow.Length

                        ' For period categories starting with "S", the count is capped at 7; for
                        ' example, 9 rows give 7.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And i > 7 Then
                            i = 7
                        End If

                        ' Both Cap1 and Total receive the count, so the computed value is also
                        ' visible in the captured field.
                        .Item("DIASF").Cap1 = i
                        .Item("DIASF").Total = i

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'PP' rows from gdtAUSENTISMOSc using the absence cut-off window. Unlike the
    ''' other day counts, it has no PagoVigencia check and no cap, so it recounts whenever DPXP is
    ''' not captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DPXP_DiasPermisoPaternidad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim i As Integer = 0
                    If .Item("DPXP").Capturado Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                        Exit Function
                    End If


                    Dim cFiltro As String
                    Dim dRow() As DataRow
                    Dim FI As Date
                    Dim FF As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FI = mPERIODO.FechaCorteInicial
                        FF = mPERIODO.FechaCorteFinal
                    Else
                        FI = mPERIODO.FechaInicial
                        FF = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                        FI = mTRABAJADOR.FechaUltimoMov
                    End If

                    cFiltro = "(cve146='" & (mTRABAJADOR.Clave.Trim) & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") &
                      "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='PP')"

                    dRow = gdtAUSENTISMOSc.Select(cFiltro)
                    i = dRow.Length

                    .Item("DPXP").Cap1 = i
                    .Item("DPXP").Total = i


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'E', again only when
    ''' PagoVigencia is "NO". Its window follows TipoCorteIncapacidades instead of
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DINCAP_DiasIncapacidadEG
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim i As Integer = 0
                    If .Item("DINCAP").Capturado Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then


                        Dim cFiltro As String
                        Dim dRow() As DataRow
                        Dim FI As Date
                        Dim FF As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FI = mPERIODO.FechaCorteInicial
                            FF = mPERIODO.FechaCorteFinal
                        Else
                            FI = mPERIODO.FechaInicial
                            FF = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                            FI = mTRABAJADOR.FechaUltimoMov
                        End If


                        ' This table is filtered on CLAVE_TRABAJADOR and FECHA rather than on the
                        ' cve146 and fha194 columns used for gdtFALTAS.
                        cFiltro = "(CLAVE_TRABAJADOR='" & (mTRABAJADOR.Clave.Trim) & "') and (FECHA>='" & Format(FI, "dd/MM/yyyy") &
                          "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                        dRow = gdtINCAPACIDADES.Select(cFiltro)
                        i = dRow.Length

                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And i > 7 Then
                            i = 7
                        End If

                        ' This second cap applies to period categories starting with "Q", for
                        ' workers with CategoriaFactor "C" when PagoConfianza is on; for example,
                        ' 17 rows give 15. Because And is used, not AndAlso, every part of the
                        ' condition is evaluated even when the first part is false.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And i > 15 Then
                            i = 15
                        End If

                        .Item("DINCAP").Cap1 = i
                        .Item("DINCAP").Total = i

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like DINCAP but for clasificacion 'M', with the same window rule and the same caps of
    ''' 7 and 15.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASM_DiasIncapacidadMaternidad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim i As Integer = 0
                    If .Item("DIASM").Capturado Then
                        .Item("DIASM").Total = .Item("DIASM").Cap1
                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim cFiltro As String
                        Dim dRow() As DataRow
                        Dim FI As Date
                        Dim FF As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FI = mPERIODO.FechaCorteInicial
                            FF = mPERIODO.FechaCorteFinal
                        Else
                            FI = mPERIODO.FechaInicial
                            FF = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                            FI = mTRABAJADOR.FechaUltimoMov
                        End If


                        cFiltro = "(CLAVE_TRABAJADOR='" & (mTRABAJADOR.Clave.Trim) & "') and (FECHA>='" & Format(FI, "dd/MM/yyyy") &
                          "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                        dRow = gdtINCAPACIDADES.Select(cFiltro)
                        i = dRow.Length

                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And i > 7 Then
                            i = 7
                        End If
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And i > 15 Then
                            i = 15
                        End If

                        .Item("DIASM").Cap1 = i
                        .Item("DIASM").Total = i

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like DINCAP but for clasificacion 'T', with the same window rule and the same caps of
    ''' 7 and 15.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIAST_DiasIncapacidadRT
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim i As Integer = 0
                    If .Item("DIAST").Capturado Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then


                        Dim cFiltro As String
                        Dim dRow() As DataRow
                        Dim FI As Date
                        Dim FF As Date

                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FI = mPERIODO.FechaCorteInicial
                            FF = mPERIODO.FechaCorteFinal
                        Else
                            FI = mPERIODO.FechaInicial
                            FF = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                            FI = mTRABAJADOR.FechaUltimoMov
                        End If

                        cFiltro = "(CLAVE_TRABAJADOR='" & (mTRABAJADOR.Clave.Trim) & "') and (FECHA>='" & Format(FI, "dd/MM/yyyy") &
                          "' and FECHA<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                        dRow = gdtINCAPACIDADES.Select(cFiltro)
                        i = dRow.Length

                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And i > 7 Then
                            i = 7
                        End If

                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And i > 15 Then
                            i = 15
                        End If

                        .Item("DIAST").Cap1 = i
                        .Item("DIAST").Total = i

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'O' rows in gdtFALTAS using the absence window, only when PagoVigencia is "NO".
    ''' Its cap depends on the worker rather than on the period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASO_DiasPermisoSolidario
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim i As Integer = 0
                    If .Item("DIASO").Capturado Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim cFiltro As String
                        Dim dRow() As DataRow
                        Dim FI As Date
                        Dim FF As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FI = mPERIODO.FechaCorteInicial
                            FF = mPERIODO.FechaCorteFinal
                        Else
                            FI = mPERIODO.FechaInicial
                            FF = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                            FI = mTRABAJADOR.FechaUltimoMov
                        End If

                        cFiltro = "(cve146='" & (mTRABAJADOR.Clave.Trim) & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") &
                          "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='O')"

                        dRow = gdtFALTAS.Select(cFiltro)
                        i = dRow.Length

                        ' When ClaveTipoNomina, trimmed, is "1", the count stops at 6; for
                        ' example, 8 rows give 6, while any other ClaveTipoNomina keeps all 8.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then i = 6


                        .Item("DIASO").Cap1 = i
                        .Item("DIASO").Total = i

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'P' rows of gdtFALTAS the same way as DIASO, with the same cap of 6 for
    ''' ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASP_DiasPermisoSinSueldo
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim i As Integer = 0

                    If .Item("DIASP").Capturado Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                        Exit Function
                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then

                        Dim cFiltro As String
                        Dim dRow() As DataRow
                        Dim FI As Date
                        Dim FF As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FI = mPERIODO.FechaCorteInicial
                            FF = mPERIODO.FechaCorteFinal
                        Else
                            FI = mPERIODO.FechaInicial
                            FF = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                            FI = mTRABAJADOR.FechaUltimoMov
                        End If

                        cFiltro = "(cve146='" & (mTRABAJADOR.Clave.Trim) & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") &
                          "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='P')"

                        dRow = gdtFALTAS.Select(cFiltro)
                        i = dRow.Length


                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then i = 6

                        .Item("DIASP").Cap1 = i
                        .Item("DIASP").Total = i

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'R' rows of gdtFALTAS the same way as DIASO, with the same cap of 6 for
    ''' ClaveTipoNomina "1" and no category-based cap.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASR_DiasRetardo
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim i As Integer = 0

                    If .Item("DIASR").Capturado Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                        Exit Function
                    End If

                    ' If PagoVigencia is anything other than "NO", DIASR keeps its previous Cap1
                    ' and Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim cFiltro As String
                        Dim dRow() As DataRow
                        Dim FI As Date
                        Dim FF As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FI = mPERIODO.FechaCorteInicial
                            FF = mPERIODO.FechaCorteFinal
                        Else
                            FI = mPERIODO.FechaInicial
                            FF = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= FI And mTRABAJADOR.FechaUltimoMov <= FF Then
                            FI = mTRABAJADOR.FechaUltimoMov
                        End If

                        cFiltro = "(cve146='" & (mTRABAJADOR.Clave.Trim) & "') and (fha194>='" & Format(FI, "dd/MM/yyyy") &
                          "' and fha194<='" & Format(FF, "dd/MM/yyyy") & "') and (tipo ='R')"

                        dRow = gdtFALTAS.Select(cFiltro)
                        i = dRow.Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And i > 6 Then i = 6

                        .Item("DIASR").Cap1 = i
                        .Item("DIASR").Total = i

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

#End Region

End Class
