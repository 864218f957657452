' Computes payroll concept totals for one worker and one period. Each function reads worker and
' period data, global parameters in gPARAMS02 and other concepts' totals from the shared concept
' collection, and writes its result back into a named concept's Total. The provision functions use
' the daily or integrated wage, day counts, and a row of dbTIPOSINTEGRACION matched by worker type
' and seniority year. Later functions total perceptions and deductions, split the net among card,
' check and cash concepts, and sum exempt and taxed amounts and the payroll-tax and IETU bases.
' Because the collection is shared, call order matters: DAUS, DNOM and DPEND must hold values
' before the provisions run, PERC and DEDU before the payment split, and EXEN before
' c_EXEN_DEDUCIBLE_.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Math
Imports NOMINA_ESPIRIT.ADMINISTRADOR_CONCEPTOS

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' INFONAVIT provision is 5% of the integrated wage times the days paid, which are the period
    ''' days plus the extra day dx minus the absence days in DAUS. For example, SueldoIntegrado 400,
    ''' Dias 15, dx 1 and DAUS 2 give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Inside the innermost With, names with a leading dot such as .FechaInicial,
            ' .Categoria, .IsMesFin and .Dias resolve to mPERIODO. That is why the worker type is
            ' written out as mTRABAJADOR.TipoTrabajador.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim dx As Integer
                        Dim mDias_Mes_Periodo As Integer
                        mDias_Mes_Periodo = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))   '30 o 31  de acuerdo al calendario 
                        dx = 0
                        ' The extra day is added only when every condition holds: the period's
                        ' starting month has 31 days, the period category starts with "Q", the
                        ' period closes the month, the worker type starts with "C", and the
                        ' PagoConfianza parameter is on. Otherwise dx stays 0.
                        If mDias_Mes_Periodo = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dx = 1
                        Dim diasAusentismo As Integer
                        ' CInt rounds the absence total to the nearest whole number and sends
                        ' halves to the even one, so 2.5 becomes 2 and 3.5 becomes 4.
                        diasAusentismo = CInt(mCONCEPTOS("DAUS").Total)
                        mCONCEPTOS("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + dx - diasAusentismo) * 0.05


                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Year-end bonus provision: the bonus days for the worker's type and seniority year, divided
    ''' by 365 and multiplied by the paid days (DNOM + DPEND) and the daily wage. Unlike
    ''' c_AGUI_PROVISION_AGUINALDO_, it adds no extra 31st day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim antig As Integer
                ' Completed years plus one. A December hire with a period ending the next
                ' January gets antig 1.
                antig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                Dim elFilter As String
                Dim dias_aguinaldo As Integer
                Dim total_aguinaldo As Double
                Dim foundrows As DataRow()


                ' Only the first matching row is used. If no row matches, total_aguinaldo stays 0
                ' and PROAG is still overwritten with 0.
                elFilter = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'"
                foundrows = dbTIPOSINTEGRACION.Select(elFilter)

                If foundrows.Length > 0 Then
                    dias_aguinaldo = foundrows(0).Item("dias_aguinaldo")
                    ' With the / operator the division is done in floating point. For example, 15
                    ' bonus days, DNOM 14, DPEND 1 and SueldoDiario 365 give 15/365 × 15 × 365 =
                    ' 225.
                    total_aguinaldo = dias_aguinaldo / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = total_aguinaldo
            End With

        Catch ex As Exception

            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but the day count also includes dx,
    ''' so a qualifying 31-day month-end period earns one more day. The result is written to AGUI
    ''' instead of PROAG.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim antig As Integer


                Dim elFilter As String
                Dim dias_aguinaldo As Integer
                Dim total_aguinaldo As Double
                Dim foundrows As DataRow()
                Dim dx As Integer


                ' These nested With blocks exist only to compute dx. Inside them, .FechaInicial,
                ' .Categoria and .IsMesFin refer to mPERIODO.
                With mTRABAJADOR

                    With mPERIODO

                        Dim mDias_Mes_Periodo As Integer
                        mDias_Mes_Periodo = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))   '30 o 31  de acuerdo al calendario 
                        dx = 0
                        If mDias_Mes_Periodo = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dx = 1

                    End With

                End With

                antig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                elFilter = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'"
                foundrows = dbTIPOSINTEGRACION.Select(elFilter)

                If foundrows.Length > 0 Then
                    dias_aguinaldo = foundrows(0).Item("dias_aguinaldo")
                    ' For example, 15 bonus days, DNOM 14, DPEND 1, dx 1 and SueldoDiario 365 give
                    ' 15/365 × 16 × 365 = 240.
                    total_aguinaldo = dias_aguinaldo / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + dx) * mTRABAJADOR.SueldoDiario
                End If

                .Item("AGUI").Total = total_aguinaldo
            End With


        Catch ex As Exception

            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Vacation provision: the vacation days from the matching dbTIPOSINTEGRACION row, prorated
    ''' over 365, times the paid days including dx, times the daily wage. With no matching row, PVAC
    ''' is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim antig As Integer
                Dim dx As Integer

                With mTRABAJADOR

                    With mPERIODO

                        Dim mDias_Mes_Periodo As Integer
                        mDias_Mes_Periodo = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))   '30 o 31  de acuerdo al calendario 
                        dx = 0
                        If mDias_Mes_Periodo = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dx = 1

                    End With

                End With


                antig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim elFilter As String
                Dim dias_vacaciones As Integer
                Dim total_vacaciones As Double
                Dim foundrows As DataRow()


                elFilter = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'"
                foundrows = dbTIPOSINTEGRACION.Select(elFilter)

                If foundrows.Length > 0 Then
                    dias_vacaciones = foundrows(0).Item("dias_vacaciones")
                    ' For example, 12 vacation days, DNOM 15, DPEND 0, dx 0 and SueldoDiario 365
                    ' give 12/365 × 15 × 365 = 180.
                    total_vacaciones = dias_vacaciones / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + dx) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = total_vacaciones
            End With


        Catch ex As Exception

            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Vacation-premium provision uses the same vacation days as c_PVAC_PROVISION_VACACIONES_ but
    ''' without dx, scaled by the row's porcentaje_prima, which is read as a percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim antig As Integer
                antig = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim elFilter As String
                Dim dias_vacaciones As Integer
                Dim porciento_prima As Double
                Dim total_primas_vac As Double
                Dim foundrows As DataRow()


                elFilter = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antig & "'"
                foundrows = dbTIPOSINTEGRACION.Select(elFilter)

                If foundrows.Length > 0 Then
                    dias_vacaciones = foundrows(0).Item("dias_vacaciones")
                    porciento_prima = foundrows(0).Item("porcentaje_prima")
                    ' For example, 12 days, DNOM 15, DPEND 0, SueldoDiario 365 and a 25 percent
                    ' premium give 12/365 × 15 × 365 × 0.25 = 45.
                    total_primas_vac = (dias_vacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porciento_prima / 100)
                End If
                .Item("PROPV").Total = total_primas_vac
            End With


        Catch ex As Exception

            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Retirement-fund provision uses the same day count as the INFONAVIT provision, including dx
    ''' and minus the DAUS absences, at 2% of the integrated wage. For example, 400 × 14 × 0.02 =
    ''' 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO

                        Dim dx As Integer
                        Dim mDias_Mes_Periodo As Integer
                        mDias_Mes_Periodo = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))   '30 o 31  de acuerdo al calendario 
                        dx = 0
                        If mDias_Mes_Periodo = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dx = 1
                        Dim diasAusentismo As Integer
                        diasAusentismo = CInt(mCONCEPTOS("DAUS").Total)
                        Dim sar As Double
                        sar = mTRABAJADOR.SueldoIntegrado * (.Dias + dx - diasAusentismo) * 0.02
                        mCONCEPTOS("SAR").Total = sar
                    End With
                End With
            End With

        Catch ex As Exception

            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Sets a fixed AYDE amount of 210 only for active workers of type "SAB" at company "003",
    ''' branch "043". For every other worker, AYDE is left as it was, not reset to 0.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                With mTRABAJADOR
                    If .Activo Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then mCONCEPTOS("AYDE").Total = 210

                        End If
                    End If
                End With

            End With

        Catch ex As Exception

            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Recomputes both totals from scratch on each call, so running it again does not pile up. PERC
    ''' sums perceptions flagged Totaliza. NOGR sums perceptions of class "AJUSTE" whether or not
    ''' they are flagged Totaliza.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            Dim elCon As CLS_CONCEPTO
            For Each elCon In mCONCEPTOS
                If elCon.TipoConcepto.Trim = "P" And elCon.Totaliza Then mCONCEPTOS("PERC").Total += elCon.Total
                If elCon.TipoConcepto.Trim = "P" And elCon.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += elCon.Total
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Resets DEDU and then sums the totals of every deduction ("D") flagged Totaliza, so repeated
    ''' calls give the same result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS("DEDU").Total = 0

            Dim elCon As CLS_CONCEPTO
            For Each elCon In mCONCEPTOS
                If elCon.TipoConcepto.Trim = "D" And elCon.Totaliza Then mCONCEPTOS("DEDU").Total += elCon.Total
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU. All three payment concepts are cleared first, then the net goes
    ''' to exactly one of them according to the payment type, compared case-insensitively. Any other
    ''' payment type leaves all three at 0, and a negative net is stored as it is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim vALOR As Double
                vALOR = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = vALOR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = vALOR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = vALOR
                End If


            End With


        Catch ex As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Same payment split as c_CHEQ_NOMINA_ELECTRONICA_, but when there are deductions it also
    ''' passes the net to CLS_CONCEPTO.CreaSobreGiro and sets SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim vALOR As Double
                vALOR = .Item("PERC").Total - .Item("DEDU").Total

                ' When DEDU is exactly 0, neither the overdraft call nor SGIRO is touched, so
                ' SGIRO keeps its earlier value.
                If Not .Item("DEDU").Total = 0 Then

                    Dim ret As Integer =
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, vALOR, mPERIODO.Clave.Trim)


                    ' SGIRO holds the overdrawn amount as a positive number. For example, PERC
                    ' 1000 and DEDU 1200 give a net of -200, so SGIRO becomes 200 and the chosen
                    ' payment concept still receives -200.
                    If vALOR < 0 Then
                        Dim SobreGiro As Double = vALOR * (-1)
                        .Item("SGIRO").Total = SobreGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = vALOR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = vALOR
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = vALOR
                End If


            End With

        Catch ex As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Runs only for card or check payment. Cash workers keep whatever CHEQ1 already held. The
    ''' result is PERC minus concepts 51, 59, 65 and REDO.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                With mCONCEPTOS
                    'Calcula un total de percepciones a pagarse en cheques para poder mostrar la cantidad recibida en USD
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)

                End With

            End If


        Catch ex As Exception

            MessageBox.Show("c_CHEQ1_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' For cash payment only, TOTA is set to PERC minus DEDU. For other payment types it is not
    ''' touched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                With mCONCEPTOS

                    'Calcula un total de percepciones a pagarse en Efectivo
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                End With

            End If

        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Sums the exempt portion of every nonzero perception, plus concept "49" whatever its type or
    ''' total, and replaces EXEN with that sum.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim vTotalExcentas As Double = 0

            Dim elCon As CLS_CONCEPTO

            For Each elCon In mCONCEPTOS

                If (elCon.TipoConcepto.Trim = "P" And Not elCon.Total = 0) Or elCon.Clave.Trim = "49" Then

                    vTotalExcentas = vTotalExcentas + elCon.Exento

                End If

            Next


            mCONCEPTOS("EXEN").Total = vTotalExcentas


        Catch ex As Exception

            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage into a deductible part and the remainder. For
    ''' example, EXEN 1000 and factor 30 give EXDED 300 and EXNDE 700. When the factor is 0, both
    ''' concepts keep their earlier values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                If (Not gPARAMS02.FactorSubcidio = 0.0) Then

                    Dim factor As Double = gPARAMS02.FactorSubcidio / 100

                    Dim vExentoDeducible As Double
                    Dim vExentoNoDeducible As Double


                    vExentoDeducible = .Item("EXEN").Total * factor
                    vExentoNoDeducible = .Item("EXEN").Total - vExentoDeducible

                    .Item("EXDED").Total = vExentoDeducible
                    .Item("EXNDE").Total = vExentoNoDeducible

                End If

            End With


        Catch ex As Exception

            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Groups the taxed portion of every concept by its Reglamento: BONOS goes to PGR1, DESPENSA to
    ''' PGR2 and OTROS to PGR3. Any other Reglamento is ignored. All three totals are replaced
    ''' rather than added to.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim vPGR1 As Double = 0
            Dim vPGR2 As Double = 0
            Dim vPGR3 As Double = 0

            Dim El_Con As CLS_CONCEPTO

            For Each El_Con In mCONCEPTOS

                Select Case El_Con.Reglamento

                    Case reglamento.BONOS

                        vPGR1 = vPGR1 + El_Con.Gravado


                    Case reglamento.DESPENSA
                        vPGR2 = vPGR2 + El_Con.Gravado


                    Case reglamento.OTROS ''REGULARMENTE SON LAS INSIDENCIAS

                        vPGR3 = vPGR3 + El_Con.Gravado


                End Select

            Next

            mCONCEPTOS("PGR1").Total = vPGR1
            mCONCEPTOS("PGR2").Total = vPGR2
            mCONCEPTOS("PGR3").Total = vPGR3

        Catch ex As Exception

            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Builds three figures in one pass: the payroll-tax amount 2%SN and its base B2%N from the
    ''' keys listed in Conceptos2pSn, and the IETU base BIETU from the keys in ConceptosIETU. All
    ''' three are reset first.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim aux As String
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0 '2020
            mCONCEPTOS("BIETU").Total = 0 '2022

            Dim El_Con As CLS_CONCEPTO

            For Each El_Con In mCONCEPTOS

                ' The key with a trailing comma is searched in the parameter list with a leading
                ' comma added and spaces removed, so only whole keys match. Because the list gets
                ' no trailing comma here, its last entry matches only if the parameter itself ends
                ' with a comma.
                aux = El_Con.Clave.Trim & ","

                'Si La clave del CONCEPTO ESTA EN LA RELACION DE CONCEPTOS A LOS QUE SI SE LES APLICA 2%

                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & aux) And El_Con.TipoConcepto.Trim = "P" And Not El_Con.Total = 0 And El_Con.Totaliza Then

                    ' The parameter is multiplied in directly, not divided by 100. For example,
                    ' with a factor of 0.02, a 1000 perception adds 20 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += El_Con.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += El_Con.Total

                End If

                ' The IETU base matches the whole key in the comma-separated list and has no
                ' type, zero or Totaliza filter, so deductions listed there are added too.
                If (InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & El_Con.Clave.Trim & ",") <> 0) Then
                    mCONCEPTOS("BIETU").Total += El_Con.Total
                End If

            Next

        Catch ex As Exception

            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)

        End Try

    End Function
End Class
