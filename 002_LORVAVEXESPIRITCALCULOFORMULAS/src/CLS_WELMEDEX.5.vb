' Calculates payroll deductions for one worker and period. Each function receives the worker, the
' period and the period's concept collection keyed by code. It writes its result into that
' concept's Total, and in a few cases into Cap1 or Cap3, instead of returning a value. Most
' functions follow one pattern. When the concept is marked Capturado, the captured amounts decide
' the Total. Otherwise a rule built from worker fields, the global gPARAMS02 parameters, the
' ANUALES accumulations or the shared MOD_TABLAS tables computes it. Several functions read totals
' of other concepts (the day concepts DVIG, DPEND, SEPD and DAUS, PERC, and 56), so those must be
' filled in first. Every function catches its own exceptions and shows them in a message box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO


    '''<summary>DEDUCCIONES /PERCEPCIONES </summary>


    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim BASE As Double = 0
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS

        Dim TOPE As Double
        Dim DIAS As Double
        Dim DIASMES As Double

        Dim DISMINUCION As Double
        Dim I As Integer

        Dim dr() As System.Data.DataRow

        Dim FILTRO As String
        Dim SALARIOMINIMO As Double
        Dim FACTOR As Double
        Dim SDYSM As Double
        Dim RANGO As DataRow()

        Try
            PERIODO = mPERIODO
            ANUALES = mANUALES
            TRABAJADOR = mTRABAJADOR


            DIASMES = DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)

            ' mCONCEPTOS("56") is looked up once, and every .Total, .Cap1 and .Cap3 below acts on
            ' that single concept object.
            With mCONCEPTOS("56")
                If .Capturado Then
                    ' With Option Strict Off a numeric capture converts to Boolean, so any nonzero
                    ' value counts as true. Cap1 = 0 with Cap2 = 150 gives Total = 150, and all
                    ' three at zero give 0.
                    If (.Cap1) Then
                        .Total = .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 sends control to the Else below, which forces the
                    ' deduction to 0 whatever the credit type.
                    If (mTRABAJADOR.Tipo_mov_infonavit <> 1) Then
                        '** CON CREDITO 1,2,3,4
                        If (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 2) Or (mTRABAJADOR.TipoCredito = 3) Or (mTRABAJADOR.TipoCredito = 4) Then
                            '** PROPORCIONAL

                            If (mTRABAJADOR.InfonavitProporcional) Then
                                ' Proportional mode starts from the worker's own day count. It
                                ' subtracts one day per matching absence row and one per matching
                                ' incapacity row, dated from the credit start to the period end.
                                ' For example, 15 days with 2 absences and 1 incapacity gives 12.
                                ' The result is clamped at 0.
                                DIAS = mTRABAJADOR.DiasCalculoInfonavit

                                ' The worker key is trimmed and the dates are written into the
                                ' filter as dd/MM/yyyy text. Each matching row counts as exactly
                                ' one day, whatever it contains.
                                FILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " & _
                                         "(fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                         "fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                         "(tipo IN ('F','O','P','R','S'))"

                                dr = MOD_TABLAS.gdtFALTAS.Select(FILTRO)
                                I = dr.Length

                                FILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " & _
                                         "(FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                         "FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                         "(tipo in ('I','M','T'))"

                                dr = MOD_TABLAS.gdtINCAPACIDADES.Select(FILTRO)
                                I = I + dr.Length
                                DIAS = DIAS - I
                                If DIAS <= 0 Then DIAS = 0
                            Else
                                ' Non-proportional mode sums the period's day concepts and removes
                                ' the DAUS days. Unlike the proportional branch, this result is
                                ' not clamped at zero.
                                DIAS = mCONCEPTOS("DVIG").Total +
                                       mCONCEPTOS("DVAC").Total +
                                       mCONCEPTOS("DIASC").Total +
                                       mCONCEPTOS("DPEND").Total +
                                       mCONCEPTOS("SEPD").Total
                                DIAS = DIAS - mCONCEPTOS("DAUS").Total
                            End If

                            ''*** TOPAR DIAS
                            TOPE = mTRABAJADOR.DiasTopeInfonavit


                            ' Types 1 and 4 apply a percentage FACTOR to the integrated salary.
                            ' Credits granted on or before the cutoff in the comparison look the
                            ' factor up by salary band, and later ones use ValorCredito directly
                            ' as the percentage. TOPE only feeds BASE; the deduction itself uses
                            ' DIAS.
                            If (mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 4) Then
                                '**** CENTIMOS
                                If DateTime.Compare(TRABAJADOR.FechaOtorgamiento, New DateTime(1998, 1, 30)) <= 0 Then
                                    SALARIOMINIMO = GetSalarioMinimo_(TRABAJADOR, PERIODO)

                                    ' SDYSM expresses the integrated salary as a multiple of the
                                    ' minimum wage, e.g. 600 / 200 = 3. A band row matches when
                                    ' Rango_inferior < 3 and Rango_superior >= 3, so a value
                                    ' exactly on a boundary falls into the lower band.
                                    SDYSM = (TRABAJADOR.SueldoIntegrado / SALARIOMINIMO)

                                    RANGO = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SDYSM & " AND Rango_superior >= " & SDYSM)

                                    ' If no band row matches, FACTOR keeps its default of 0 and
                                    ' both Total and BASE come out as 0. ValorCredito of 20, 25 or
                                    ' 30 selects the column of that name, and any other value is
                                    ' used as the percentage itself.
                                    If RANGO.Length > 0 Then
                                        If TRABAJADOR.ValorCredito = 20 Then
                                            FACTOR = RANGO(0).Item("20%")
                                        ElseIf TRABAJADOR.ValorCredito = 25 Then
                                            FACTOR = RANGO(0).Item("25%")
                                        ElseIf TRABAJADOR.ValorCredito = 30 Then
                                            FACTOR = RANGO(0).Item("30%")
                                        Else
                                            FACTOR = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    FACTOR = mTRABAJADOR.ValorCredito
                                End If


                                ' Worked example: FACTOR 20, SueldoIntegrado 500 and DIAS 15 give
                                ' 20 * 7500 / 100 = 1500.
                                .Total = (FACTOR * (mTRABAJADOR.SueldoIntegrado * DIAS)) / 100
                                ' BASE applies the same percentage over TOPE days instead of DIAS.
                                ' With TOPE 30 and the figures above, it is 500 * 30 * 0.2 = 3000.
                                BASE = mTRABAJADOR.SueldoIntegrado * TOPE * (FACTOR / 100)
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' This deducts the monthly ValorCredito prorated by DIAS.
                                ' Example: 3000 / 30 * 15 = 1500.
                                .Total = ((mTRABAJADOR.ValorCredito / 30) * DIAS)
                                ' BASE prorates the same monthly ValorCredito to TOPE days rather
                                ' than DIAS.
                                BASE = mTRABAJADOR.ValorCredito
                                BASE = ((BASE / 30) * TOPE)
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' Type 3 expresses ValorCredito in minimum wages per month. With
                                ' SalarioMinimoDf 200 and ValorCredito 30, the monthly amount is
                                ' 6000 and the daily share 200, so 15 days give 3000. BASE is that
                                ' monthly amount prorated to TOPE days, which is 6000 for a TOPE
                                ' of 30.
                                SALARIOMINIMO = gPARAMS02.SalarioMinimoDf
                                .Total = (SALARIOMINIMO * mTRABAJADOR.ValorCredito / 30) * DIAS
                                BASE = (SALARIOMINIMO * mTRABAJADOR.ValorCredito)
                                BASE = ((BASE / 30) * TOPE)

                                ' The month-end top-up applies only when the month's DVIG and SEPD
                                ' days reach 30 (accumulated plus this period) and something is
                                ' being deducted. It adds the gap between BASE and everything
                                ' concept 56 has deducted in the month, including this period.
                                If PERIODO.IsMesFin Then
                                    If ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total >= 30 Then
                                        If .Total > 0 Then

                                            ' Example: BASE 6000, AcumuladoMensual 2800 and Total
                                            ' 3000 give DISMINUCION 200 and a final Total of 3200.
                                            ' When the month already covers BASE, the difference
                                            ' is zero or negative and nothing is added.
                                            DISMINUCION = BASE - (ANUALES("56").AcumuladoMensual + .Total)
                                            If DISMINUCION > 0 Then
                                                ' The top-up is also stored in Cap3, so the concept
                                                ' keeps the adjustment amount alongside the enlarged
                                                ' Total.
                                                .Cap3 = DISMINUCION
                                                .Total += DISMINUCION
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        .Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            ' The error is only displayed. Total keeps whatever value it had when the exception
            ' occurred, and the caller gets no signal of failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56A takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. If
    ''' all three are zero, Total is left unchanged rather than reset to 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                If .Item("56A").Cap1 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same capture rule to concept 56C: the first nonzero capture wins, and all-zero
    ''' captures leave the existing Total in place.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                If .Item("56C").Cap1 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured concept 58 uses Cap1, or 0 when Cap1 is zero. An uncaptured one gives the fixed
    ''' gPARAMS02.CuotaSindicalMonto to workers whose trimmed CategoriaFactor is "S"; any other
    ''' category leaves Total as it was.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            With CONCEPTOS

                If .Item("58").Capturado Then
                    If .Item("58").Cap1 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If


                Else

                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept 58A uses Cap1 or 0. An uncaptured one is charged only to category "S"
    ''' workers whose PERC annual accumulation is exactly 0; everyone else keeps the existing Total.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            With CONCEPTOS

                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If


                Else
                    ANUALES = mANUALES

                    ' VB And does not short-circuit, so ANUALES("PERC") is read even when the
                    ' category is not "S".
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And ANUALES("PERC").AcumuladoAnual = 0 Then
                        ' The charge is the full gPARAMS02.InscripcionSindical amount, not
                        ' prorated by days.
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            ' Resetting first means an uncaptured 58B always ends at 0, because its Else branch is
            ' empty. Only a captured nonzero Cap1 produces a deduction.
            CONCEPTOS("58B").Total = 0

            With CONCEPTOS
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If


                Else

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the meal deduction for concept 59. A captured concept uses Cap1 or 0. Otherwise it
    ''' charges gPARAMS02.Alimentos per working day when three conditions hold: the DescuentoComedor
    ''' switch is on, PERC is positive and the worker's uso_comedor flag does not start with N. PERC
    ''' and the day concepts must already be computed.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim LIMITE As Double

        Dim BASE As Double = 0

        Dim dr() As System.Data.DataRow
        Dim USO_COMEDOR As String


        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            PERIODO = mPERIODO
            LIMITE = gPARAMS02.SalarioMinimoDf
            LIMITE = LIMITE * 2 * 1.2

            With CONCEPTOS("59")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    USO_COMEDOR = ""
                    ' Only the first row for the worker key is used. A missing row or a DBNull
                    ' uso_comedor becomes an empty string, which does not start with N and so
                    ' allows the deduction.
                    dr = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "'")
                    If dr.Length > 0 Then
                        USO_COMEDOR = IIf(IsDBNull(dr(0).Item("uso_comedor")) = False, dr(0).Item("uso_comedor"), "")
                    End If
                    ' When any of the three conditions fails, Total keeps its prior value instead
                    ' of being set to 0.
                    If gPARAMS02.DescuentoComedor And CONCEPTOS("PERC").Total > 0 And Mid(USO_COMEDOR.Trim.ToUpper, 1, 1) <> "N" Then

                        '***DIAS HABILES

                        BASE = (CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("SEPD").Total)
                        ' Working days are DVIG + DPEND + SEPD minus DAUS, clamped at 0 before the
                        ' payroll-type reduction.
                        BASE = BASE - CONCEPTOS("DAUS").Total

                        BASE = IIf(BASE < 0, 0, BASE)

                        ' TipoNomina 1 removes one day and TipoNomina 2 removes two; other types
                        ' remove none. Example: DVIG 7 and DAUS 1 with TipoNomina 1 gives 5 days.
                        If PERIODO.TipoNomina = 1 Then BASE -= 1
                        If PERIODO.TipoNomina = 2 Then BASE -= 2

                        ' Continuing the example, Alimentos 10 gives 50. A base that the reduction
                        ' takes to 0 or below yields 0.
                        .Total = IIf(BASE > 0, gPARAMS02.Alimentos * BASE, 0)

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try

            CONCEPTOS = mCONCEPTOS
            ' Resetting first makes an uncaptured 60A end at 0, since its Else branch does
            ' nothing. A captured one uses Cap1 or 0.
            CONCEPTOS("60A").Total = 0

            With CONCEPTOS
                If .Item("60A").Capturado Then
                    If .Item("60A").Cap1 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If
                Else
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS


            ' Multiplies Cap1 by the daily salary and adds Cap2 as a flat amount: SueldoDiario
            ' 400, Cap1 2 and Cap2 100 give 900. Capturado is not consulted, so empty captures
            ' give 0.
            CONCEPTOS("61").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("61").Cap1 + CONCEPTOS("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                ' The first nonzero capture wins. With all three at zero, concept 65 keeps its
                ' existing Total.
                If .Item("65").Cap1 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 Then
                    .Item("65").Total = .Item("65").Cap3
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            CONCEPTOS = mCONCEPTOS

            With CONCEPTOS
                ' Only a captured 65A is set, to Cap1 or 0. An uncaptured one keeps whatever Total
                ' it already had.
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 Then
                        .Item("65A").Total = .Item("65A").Cap1

                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try

    End Function
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            ' Uses the same arithmetic as concept 61: Cap1 daily salaries plus Cap2. For example,
            ' Cap1 3, SueldoDiario 400 and Cap2 0 give 1200.
            CONCEPTOS("65B").Total = CONCEPTOS("65B").Cap1 * mTRABAJADOR.SueldoDiario + CONCEPTOS("65B").Cap2
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            ' Copies Cap1 unconditionally, so a zero capture gives a zero deduction.
            CONCEPTOS("65C").Total = CONCEPTOS("65C").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function

    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            ' Copies Cap1 as the Total whether or not the concept is marked captured.
            CONCEPTOS("65E").Total = CONCEPTOS("65E").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 66 needs concept 56 to already hold this period's Total, so d_56_CreditoInfonavit
    ''' must run first. Without a credit deduction, this one is forced to 0.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim _CONCEPTOS, _ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim _PERIODO As CLS_PERIODO
        Dim _TRABAJADOR As CLS_TRABAJADORc

        Try
            _TRABAJADOR = mTRABAJADOR
            _PERIODO = mPERIODO

            _CONCEPTOS = mCONCEPTOS
            _ANUALES = mANUALES

            If _CONCEPTOS("56").Total = 0 Then
                _CONCEPTOS("66").Total = 0
            Else


                If _CONCEPTOS("66").Capturado Then
                    If _CONCEPTOS("66").Cap1 Then
                        _CONCEPTOS("66").Total = _CONCEPTOS("66").Cap1
                    ElseIf _CONCEPTOS("66").Cap2 Then
                        _CONCEPTOS("66").Total = _CONCEPTOS("66").Cap2
                    ElseIf _CONCEPTOS("66").Cap3 Then
                        _CONCEPTOS("66").Total = _CONCEPTOS("66").Cap3
                    Else
                        ' This branch is reached only when Cap1, Cap2 and Cap3 are all zero, so it
                        ' yields 0.
                        _CONCEPTOS("66").Total = _CONCEPTOS("66").Cap1
                    End If
                Else
                    ' Uncaptured, the policy amount is charged until the bimonthly accumulation
                    ' reaches gPARAMS02.PolizaSeguroInfonavit. A bimester start charges the full
                    ' amount, and any other period charges only the remainder. Example: policy 15
                    ' with 5 accumulated gives 10, and 15 or more accumulated gives 0.
                    If _ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If _PERIODO.IsBimestreFin Then
                            _CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - _ANUALES("66").AcumuladoBimestral
                        ElseIf _PERIODO.IsBimestreInicio Then
                            _CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            _CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - _ANUALES("66").AcumuladoBimestral
                        End If

                    Else
                        _CONCEPTOS("66").Total = 0
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            ' Copies Cap1 directly, with no Capturado check.
            CONCEPTOS("69").Total = CONCEPTOS("69").Cap1
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_SeguroCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            CONCEPTOS = mCONCEPTOS
            ' Resetting first means only category "S" workers carry the fixed 33, and every other
            ' worker ends at 0 even if a value was set earlier.
            CONCEPTOS("73").Total = 0

            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                CONCEPTOS("73").Total = 33
            End If
        Catch ex As Exception
            MessageBox.Show("d_73_SeguroCroc_ : " & ex.Message)
        End Try
    End Function
    Public Function d_77_ServiCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try

            CONCEPTOS = mCONCEPTOS
            ' Follows the same rule as concept 73, with a fixed 2.5 for category "S" and 0 for
            ' everyone else.
            CONCEPTOS("77").Total = 0

            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                CONCEPTOS("77").Total = 2.5
            End If
        Catch ex As Exception
            MessageBox.Show("d_77_SeguroCroc_ : " & ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ' Copies Cap1 as the deduction, ignoring Capturado.
            CONCEPTOS("85").Total = CONCEPTOS("85").Cap1

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            ' Copies Cap1 as the deduction, ignoring Capturado.
            CONCEPTOS("86").Total = CONCEPTOS("86").Cap1

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' Cap1 is overwritten with the value CLS_CONCEPTO.GetSobreGiro returns for the trimmed
            ' worker key, the period's current sequence and the period key. Any manually entered
            ' Cap1 is replaced before it becomes the Total.
            CONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, PERIODO.Clave)
            CONCEPTOS("99").Total = CONCEPTOS("99").Cap1

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)

        End Try

    End Function

End Class
