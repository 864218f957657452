' Payroll formula methods of CLS_DISENOS, each filling the Total of one concept in the
' CLS_COLLECTION_CONCEPTOS passed in for a worker and period. Every method first checks the
' concept's Capturado flag: a captured concept just takes its Cap1 value, and otherwise the method
' computes the value. The d_ methods either copy captured amounts or derive a tax amount from
' other concept totals through CLS_IMPUESTOS.CalculoReglamento113_. The c_ methods count a
' worker's rows in the global tables gdtFALTAS, gdtAUSENTISMOSc or gdtINCAPACIDADES inside a date
' window chosen from gPARAMS02 settings. The tax methods read concepts 08A, 31, EX31, 31A and
' PGR3, so those must already hold their totals when these methods run. Each method catches its
' own exceptions and shows them in a message box, and the target concept keeps whatever it held
' before the failing step.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class CLS_DISENOS
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Copies the captured amount of concept 84 into its Total. When 84 is not captured the Total
    ''' is left untouched, because no fallback is computed. The function sets no return value.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Try
            C = mCONCEPTOS
            If C("84").Capturado Then
                C("84").Total = C("84").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-only rule for concept 85: nothing is computed when Capturado is false.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Try
            C = mCONCEPTOS
            If C("85").Capturado Then
                C("85").Total = C("85").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture-only rule for concept 86: nothing is computed when Capturado is false.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Try
            C = mCONCEPTOS
            If C("86").Capturado Then
                C("86").Total = C("86").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes into 51B the tax on the concepts marked Reglamento 86: 08A, 31 net of EX31, and
    ''' 31A. For each part it spreads the amount over one month and taxes the monthly salary both
    ''' with and without that share. It turns the tax difference into an effective rate, applies
    ''' that rate to the full amount, and adds the parts together.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim neto86 As Double
        Dim tbase As Double
        Dim base113 As Double
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim lngDiasMes As Integer
        Dim sueldodiario As Double
        Dim Impuestos1 As New CLS_IMPUESTOS
        Dim Impuestos2 As New CLS_IMPUESTOS
        Dim Impuestos3 As New CLS_IMPUESTOS
        Dim basePtu As Double 'Sueldo Base + PTU Anual
        Dim ptuAnual As Double
        Dim tasaEfectiva_actual As Double
        Dim tasaEfectiva_nueva As Double
        Dim impuestoPtu_actual As Double 'Impuesto de la PTU 
        Dim ispt_neto86 As Double
        Dim ispt_pt31 As Double
        Try
            C = mCONCEPTOS
            lngDiasMes = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            ' The monthly base here is always 30 days of daily salary, whatever the length of the
            ' period's month.
            base113 = mTRABAJADOR.SueldoDiario * 30
            ispt_pt31 = 0
            ispt_neto86 = 0
            ' Computes the tax on salary alone. Each part below subtracts this ISPT from the tax
            ' on salary plus its share, so the difference is the tax that the share adds.
            Impuestos1.CalculoReglamento113_(base113)
            ' A captured 51B overrides the whole calculation, so none of the other concepts are
            ' read in that case.
            If C("51B").Capturado Then
                C("51B").Total = C("51B").Cap1
            Else
                'NETO 86
                If C("08A").Reglamento = 86 Then
                    tbase = C("08A").Total
                    ' Gives the share of the amount for one month, e.g. 3650 / 365 * 30.4 = 304.
                    ptuAnual = (tbase / 365) * 30.4
                    basePtu = (base113) + (ptuAnual)
                    Impuestos2.CalculoReglamento113_(basePtu)
                    ' The extra tax caused by adding the monthly share to the salary base.
                    impuestoPtu_actual = Impuestos2.ISPT - Impuestos1.ISPT
                    ' A zero amount gives a zero share. This check avoids dividing by it, and the
                    ' part then contributes nothing.
                    If Not ptuAnual = 0 Then
                        tasaEfectiva_actual = (impuestoPtu_actual / ptuAnual)
                        ' Worked example: tbase 3650 gives a ptuAnual of 304. If the ISPT
                        ' difference were 30.40, the rate would be 0.10 and ispt_neto86 would
                        ' become 365. The rate found on the monthly slice is applied to the whole
                        ' amount.
                        ispt_neto86 = tbase * tasaEfectiva_actual
                    Else
                        ispt_neto86 = 0
                    End If
                Else
                    ispt_neto86 = 0
                End If

                'PART 31
                If C("31").Reglamento = 86 Then
                    ' Only the part of concept 31 above EX31 is taxed here. If EX31 exceeds 31
                    ' the base is taken as zero, so this part adds nothing.
                    tbase = C("31").Total - C("EX31").Total
                    If tbase < 0 Then tbase = 0
                    ptuAnual = (tbase / 365) * 30.4
                    basePtu = (base113) + (ptuAnual)
                    ' Follows the same steps as for 08A, but the result is added to ispt_pt31, so
                    ' 31 and 31A accumulate into one figure. Impuestos2 is reused, and each part
                    ' reads ISPT right after its own CalculoReglamento113_ call.
                    Impuestos2.CalculoReglamento113_(basePtu)
                    impuestoPtu_actual = Impuestos2.ISPT - Impuestos1.ISPT
                    If Not ptuAnual = 0 Then
                        tasaEfectiva_actual = (impuestoPtu_actual / ptuAnual)
                        ispt_pt31 = ispt_pt31 + (tbase * tasaEfectiva_actual)
                    Else
                        ispt_pt31 = ispt_pt31 + 0
                    End If
                Else
                    ispt_pt31 = ispt_pt31 + 0
                End If

                'PART 31A
                If C("31A").Reglamento = 86 Then
                    ' 31A is taken whole, with no exempt amount subtracted as is done for 31.
                    tbase = C("31A").Total
                    ptuAnual = (tbase / 365) * 30.4
                    basePtu = (base113) + (ptuAnual)
                    Impuestos2.CalculoReglamento113_(basePtu)
                    impuestoPtu_actual = Impuestos2.ISPT - Impuestos1.ISPT
                    If Not ptuAnual = 0 Then
                        tasaEfectiva_actual = (impuestoPtu_actual / ptuAnual)
                        ispt_pt31 = ispt_pt31 + (tbase * tasaEfectiva_actual)
                    Else
                        ispt_pt31 = ispt_pt31 + 0
                    End If
                Else
                    ispt_pt31 = ispt_pt31 + 0
                End If


                ' 51B is the sum of both partial taxes. A negative sum, which arises when the tax
                ' with the share comes out below the tax on salary alone, is floored at zero on
                ' the next line.
                C("51B").Total = ispt_pt31 + ispt_neto86
                If C("51B").Total < 0 Then C("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills 51C by applying the effective tax rate of one month's salary to the PGR3 total. The
    ''' month length here is the real number of days in the month of the period's start date, unlike
    ''' the fixed 30 used for 51B. mSALDOS is not read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim sueldo113 As Double
        Dim tasaEfectiva113 As Double = 0
        Dim lngDiasMes As Integer
        Dim PTU As Double
        Dim impuestoPtu_nueva_base As Double

        Dim Impuestos As New CLS_IMPUESTOS
        Dim C1 As CLS_CONCEPTO

        Try
            C1 = mCONCEPTOS("51C")
            If C1.Capturado Then
                C1.Total = C1.Cap1
            Else

                'CALCULO PTU ANUAL
                lngDiasMes = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)

                'CALCULO IMPUESTOS RENTAS
                sueldo113 = mTRABAJADOR.SueldoDiario * lngDiasMes
                Impuestos.CalculoReglamento113_(sueldo113)
                ' Effective rate = ISPT / salary. Example: a daily salary of 100 in a 28-day
                ' February gives 2800, and if ISPT were 280 the rate would be 0.10. With a zero
                ' daily salary this Double division raises no exception; it yields NaN or
                ' infinity, and that value is stored in 51C.
                tasaEfectiva113 = Impuestos.ISPT / sueldo113


                PTU = mCONCEPTOS("PGR3").Total
                ' Unlike 51B, PGR3 is taxed at the salary's own rate. It is not added to the base
                ' first.
                impuestoPtu_nueva_base = PTU * tasaEfectiva113

                C1.Total = impuestoPtu_nueva_base
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's gdtFALTAS rows with tipo 'F' inside the absence window and stores the
    ''' count in both Cap1 and Total of DIASF. The other gdtFALTAS counters below repeat this shape
    ''' with a different tipo and target concept.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer
        With mTRABAJADOR
            Try
                C = mCONCEPTOS
                ' Inside this inner With, members written with a leading dot, such as
                ' .FechaInicial, resolve to mPERIODO, not to the worker of the outer With.
                With mPERIODO
                    val = 0
                    If C("DIASF").Capturado Then
                        C("DIASF").Total = C("DIASF").Cap1
                    Else
                        ' Counting happens only when PagoVigencia is exactly "NO". For any other
                        ' value DIASF is neither counted nor written and keeps what it held.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' TipoCorteAusentismo "A" selects the period's cut-off dates. Any
                            ' other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = .FechaCorteInicial
                                F = .FechaCorteFinal
                            Else
                                F1 = .FechaInicial
                                F = .FechaFinal
                            End If
                            ' If the worker's last movement falls inside the window, counting
                            ' starts from that date instead, so rows dated earlier are ignored. A
                            ' movement outside the window leaves the window unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Both ends are inclusive. The dates go into the filter as
                            ' #MM/dd/yyyy# date literals, whatever the current culture.
                            Dim where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(F1, "MM/dd/yyyy") & "# and fha194<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='F')"
                            ' Select returns every matching row, so the count is the number of
                            ' rows, with rows sharing the same date each counted. An empty result
                            ' gives 0.
                            Dim Faltas_Array() As DataRow = gdtFALTAS.Select(where)
                            val = Faltas_Array.Length
                            ' Payroll type "1" caps the count at 6, so 8 matching rows yield 6.
                            ' Other payroll types are not capped.
                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And val > 6 Then val = 6

                            ' The computed count is written to Cap1 as well as Total, so both hold
                            ' the same number afterwards.
                            C("DIASF").Cap1 = val
                            C("DIASF").Total = val
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'PP' into DPXP. Unlike the other counters it does not
    ''' check PagoVigencia and applies no cap of 6, so it counts whenever DPXP is not captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer
        With mTRABAJADOR
            Try
                C = mCONCEPTOS
                With mPERIODO
                    val = 0
                    If C("DPXP").Capturado Then
                        C("DPXP").Total = C("DPXP").Cap1
                    Else
                        ' Uses the same window rule as the gdtFALTAS counters, driven by
                        ' TipoCorteAusentismo.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            F1 = .FechaCorteInicial
                            F = .FechaCorteFinal
                        Else
                            F1 = .FechaInicial
                            F = .FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                            F1 = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Uses the same column names and inclusive date bounds as the gdtFALTAS
                        ' filters, but runs against gdtAUSENTISMOSc.
                        Dim where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(F1, "MM/dd/yyyy") & "# and fha194<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='PP')"
                        Dim Ausentismos_Array() As DataRow = gdtAUSENTISMOSc.Select(where)

                        val = Ausentismos_Array.Length
                        C("DPXP").Cap1 = val
                        C("DPXP").Total = val
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Counts gdtINCAPACIDADES rows with tipo 'I' and clasificacion 'E' into DINCAP. DIASM and
    ''' DIAST differ only in clasificacion ('M' and 'T') and in the target concept.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer

        With mTRABAJADOR
            Try
                C = mCONCEPTOS
                With mPERIODO
                    val = 0
                    If C("DINCAP").Capturado Then
                        C("DINCAP").Total = C("DINCAP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' Incapacity counters take their window from TipoCorteIncapacidades,
                            ' not TipoCorteAusentismo, so the two settings can select different
                            ' windows for the same period.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                F1 = .FechaCorteInicial
                                F = .FechaCorteFinal
                            Else
                                F1 = .FechaInicial
                                F = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' This table is filtered on CLAVE_TRABAJADOR and FECHA instead of
                            ' cve146 and fha194, with both date bounds inclusive. No cap of 6 is
                            ' applied to incapacity counts.
                            Dim where = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>=#" & Format(F1, "MM/dd/yyyy") & "# and FECHA<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='I') and (clasificacion = 'E')"
                            Dim Incapacidades_Array() As DataRow = gdtINCAPACIDADES.Select(where)


                            val = Incapacidades_Array.Length
                            C("DINCAP").Cap1 = val
                            C("DINCAP").Total = val
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Works the same way as DINCAP but with clasificacion 'M', writing DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer

        With mTRABAJADOR
            Try
                C = mCONCEPTOS
                With mPERIODO
                    val = 0
                    If C("DIASM").Capturado Then
                        C("DIASM").Total = C("DIASM").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                F1 = .FechaCorteInicial
                                F = .FechaCorteFinal
                            Else
                                F1 = .FechaInicial
                                F = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If


                            Dim where = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>=#" & Format(F1, "MM/dd/yyyy") & "# and FECHA<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='I') and (clasificacion = 'M')"
                            Dim Incapacidades_Array() As DataRow = gdtINCAPACIDADES.Select(where)


                            val = Incapacidades_Array.Length
                            C("DIASM").Cap1 = val
                            C("DIASM").Total = val
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Works the same way as DINCAP but with clasificacion 'T', writing DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer
        With mTRABAJADOR
            Try
                C = mCONCEPTOS
                With mPERIODO
                    val = 0
                    If C("DIAST").Capturado Then
                        C("DIAST").Total = C("DIAST").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                F1 = .FechaCorteInicial
                                F = .FechaCorteFinal
                            Else
                                F1 = .FechaInicial
                                F = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If


                            Dim where = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>=#" & Format(F1, "MM/dd/yyyy") & "# and FECHA<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='I') and (clasificacion = 'T')"
                            Dim Incapacidades_Array() As DataRow = gdtINCAPACIDADES.Select(where)


                            val = Incapacidades_Array.Length
                            C("DIAST").Cap1 = val
                            C("DIAST").Total = val
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'O' into DIASO. It uses the same window, movement-date start
    ''' and payroll-type-1 cap of 6 as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer

        With mTRABAJADOR
            Try
                C = mCONCEPTOS
                With mPERIODO
                    val = 0
                    If C("DIASO").Capturado Then
                        C("DIASO").Total = C("DIASO").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = .FechaCorteInicial
                                F = .FechaCorteFinal
                            Else
                                F1 = .FechaInicial
                                F = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If


                            Dim where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(F1, "MM/dd/yyyy") & "# and fha194<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='O')"
                            Dim Faltas_Array() As DataRow = gdtFALTAS.Select(where)
                            val = Faltas_Array.Length
                            ' The cap applies after counting, so Cap1 and Total receive the capped
                            ' value.
                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And val > 6 Then val = 6

                            C("DIASO").Cap1 = val
                            C("DIASO").Total = val
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'P' into DIASP, with the same window rules and cap as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer

        With mTRABAJADOR

            Try
                C = mCONCEPTOS
                With mPERIODO
                    val = 0
                    If C("DIASP").Capturado Then
                        C("DIASP").Total = C("DIASP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = .FechaCorteInicial
                                F = .FechaCorteFinal
                            Else
                                F1 = .FechaInicial
                                F = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If


                            Dim where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(F1, "MM/dd/yyyy") & "# and fha194<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='P')"
                            Dim Faltas_Array() As DataRow = gdtFALTAS.Select(where)
                            val = Faltas_Array.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And val > 6 Then val = 6
                            C("DIASP").Cap1 = val
                            C("DIASP").Total = val
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'R' into DIASR, with the same window rules and cap as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer

        With mTRABAJADOR

            Try
                C = mCONCEPTOS
                With mPERIODO
                    val = 0
                    If C("DIASR").Capturado Then
                        C("DIASR").Total = C("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = .FechaCorteInicial
                                F = .FechaCorteFinal
                            Else
                                F1 = .FechaInicial
                                F = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If


                            Dim where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(F1, "MM/dd/yyyy") & "# and fha194<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='R')"
                            Dim Faltas_Array() As DataRow = gdtFALTAS.Select(where)
                            val = Faltas_Array.Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And val > 6 Then val = 6
                            C("DIASR").Cap1 = val
                            C("DIASR").Total = val

                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'S' into DIASS, with the same window rules and cap as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim F As Date, F1 As Date
        Dim val As Integer

        With mTRABAJADOR

            Try
                C = mCONCEPTOS
                With mPERIODO
                    val = 0
                    If C("DIASS").Capturado Then
                        C("DIASS").Total = C("DIASS").Cap1
                    Else
                        ' When PagoVigencia is not "NO", DIASS is left as it was and no count is
                        ' written.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                F1 = .FechaCorteInicial
                                F = .FechaCorteFinal
                            Else
                                F1 = .FechaInicial
                                F = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= F1 And mTRABAJADOR.FechaUltimoMov <= F Then
                                F1 = mTRABAJADOR.FechaUltimoMov
                            End If


                            Dim where = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>=#" & Format(F1, "MM/dd/yyyy") & "# and fha194<=#" & Format(F, "MM/dd/yyyy") & "#) and (tipo ='S')"
                            Dim Faltas_Array() As DataRow = gdtFALTAS.Select(where)
                            val = Faltas_Array.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And val > 6 Then val = 6
                            C("DIASS").Cap1 = val
                            C("DIASS").Total = val
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
            End Try
        End With
    End Function

End Class
