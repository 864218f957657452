' Computes one worker's payroll concepts for a period: employer social-security, INFONAVIT and SAR
' provisions, Christmas-bonus and vacation provisions, totals of perceptions and deductions, net
' pay by payment method, and exempt and taxable sums. Each method reads the Total of other
' concepts from the keyed concept collection and writes into the Total of one or more concepts in
' that collection, so the collection is the shared state between calls. Call order therefore
' matters: the net-pay methods read PERC and DEDU, which c_PERC_PERCEPCIONES_ and
' c_DEDU_DEDUCCIONES_ fill, and c_EXEN_DEDUCIBLE_ reads EXEN, which c_EXEN_EXENTOS_NOMINA_ fills.
' Every method catches any exception and shows it in a message box instead of rethrowing, and none
' has a Return, so each returns Nothing.
#Region "  Imports  "

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

#End Region

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO



    ''' <summary>
    ''' Builds eight employer quotas from three sources: percentages from the rate table, day counts
    ''' from earlier concepts, and the work-risk rate from the employer registration row for this
    ''' worker. It then stores two of the quotas and their total.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Per As CLS_PERIODO = mPERIODO
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim UmaDiario As Double = gPARAMS02.UMA_Diario
            ' These are the 25-UMA and 3-UMA caps. For example, a daily UMA of 100 gives Tope25Uma
            ' = 2500 and Tope3Uma = 300.
            Dim Tope25Uma As Double = UmaDiario * 25
            Dim Tope3Uma As Double = UmaDiario * 3
            Dim PorcCuotaFija, PorcExcedente, PorcPrestDinero, PorcGastosPens, PorcInvVida, PorcGuarderia As Double
            Dim FactorTopeIV, PorcRetiro, PorcCesVejez, PorcInfonavit, PorcRiesgo As Double
            Dim CuotaFija, Excedente, PrestDinero, GastosPens, Riesgo, InvVida, Guarderia, CesVejez, Infonavit As Double
            Dim Fila As DataRow
            ' Rows are sorted newest first, so Filas(0) is the latest rate set dated on or before
            ' the period's start date. With no such row every percentage stays 0 and all quotas come out zero.
            Dim Filas As DataRow() = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If Filas.Length > 0 Then
                Fila = Filas(0)
                PorcCuotaFija = CDbl(Fila("cfp"))
                PorcExcedente = CDbl(Fila("cpp"))
                PorcPrestDinero = CDbl(Fila("pdp"))
                PorcGastosPens = CDbl(Fila("crpp"))
                PorcInvVida = CDbl(Fila("ivp"))
                PorcGuarderia = CDbl(Fila("guard"))
                FactorTopeIV = CDbl(Fila("ivst"))
                ' Only retiro, cvp and APINF fall back to 0 when null. A DBNull in any other rate
                ' column makes CDbl throw, which jumps to the catch before any concept is written.
                PorcRetiro = CDbl(IIf(Not IsDBNull(Fila("retiro")), Fila("retiro"), 0))
                PorcCesVejez = CDbl(IIf(Not IsDBNull(Fila("cvp")), Fila("cvp"), 0))
                PorcInfonavit = CDbl(IIf(Not IsDBNull(Fila("APINF")), Fila("APINF"), 0))
            End If

            ' CInt rounds fractional day totals to the nearest integer, with halves going to the
            ' even number. Incapacity days add three concepts together, and contributed days add
            ' five.
            Dim DiasAusencia As Integer = CInt(conc("DAUS").Total)
            Dim DiasIncap As Integer = CInt(conc("DINCAP").Total + conc("DIASM").Total + conc("DIAST").Total)
            Dim DiasCot As Double = conc("DVIG").Total + conc("SEPD").Total + conc("DVAC").Total + conc("DPEND").Total + conc("DIASC").Total

            ' Only the first row for the worker's key is used. With no row, the risk quota is
            ' zero.
            Filas = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If Filas.Length > 0 Then
                Fila = Filas(0)
                PorcRiesgo = CDbl(Fila("RIESGO_TRABAJO"))
            Else
                PorcRiesgo = 0
            End If

            ' The fixed quota is based on the UMA and not on salary, over contributed days minus
            ' incapacity days only. For example, UMA 100, 15 contributed days, 2 incapacity days
            ' and 20% give 100 * 13 * 0.20 = 260.
            CuotaFija = UmaDiario * (DiasCot - DiasIncap) * (PorcCuotaFija / 100)
            ' Only the part of the integrated salary above 3 UMA is charged, and this test is a
            ' strict >. For example, salary 500, cap 300, 13 days and 1.1% give 200 * 13 * 0.011 =
            ' 28.6.
            If mTRABAJADOR.SueldoIntegrado > Tope3Uma Then
                Excedente = (mTRABAJADOR.SueldoIntegrado - Tope3Uma) * (DiasCot - DiasIncap) * (PorcExcedente / 100)
            Else
                Excedente = 0
            End If
            PrestDinero = mTRABAJADOR.SueldoIntegrado * (DiasCot - DiasIncap) * (PorcPrestDinero / 100)
            GastosPens = mTRABAJADOR.SueldoIntegrado * (DiasCot - DiasIncap) * (PorcGastosPens / 100)
            ' From here on, risk, disability-and-life, nursery and old-age quotas subtract both
            ' absence and incapacity days. The four quotas above subtract incapacity days only.
            Riesgo = mTRABAJADOR.SueldoIntegrado * (DiasCot - (DiasAusencia + DiasIncap)) * (PorcRiesgo / 100)
            ' At or above 25 UMA, the base switches from salary to UMA * FactorTopeIV. Note >=
            ' here, against > for the 3-UMA test.
            If mTRABAJADOR.SueldoIntegrado >= Tope25Uma Then
                InvVida = UmaDiario * FactorTopeIV * (DiasCot - (DiasAusencia + DiasIncap)) * (PorcInvVida / 100)
            Else
                InvVida = mTRABAJADOR.SueldoIntegrado * (DiasCot - (DiasAusencia + DiasIncap)) * (PorcInvVida / 100)
            End If
            Guarderia = mTRABAJADOR.SueldoIntegrado * (DiasCot - (DiasAusencia + DiasIncap)) * (PorcGuarderia / 100)
            If mTRABAJADOR.SueldoIntegrado >= Tope25Uma Then
                CesVejez = UmaDiario * FactorTopeIV * (DiasCot - (DiasAusencia + DiasIncap)) * (PorcCesVejez / 100)
                ' The INFONAVIT amount uses the full contributed days, with no absence or
                ' incapacity deduction.
                Infonavit = UmaDiario * FactorTopeIV * DiasCot * (PorcInfonavit / 100)
            Else
                CesVejez = mTRABAJADOR.SueldoIntegrado * (DiasCot - (DiasAusencia + DiasIncap)) * (PorcCesVejez / 100)
                Infonavit = mTRABAJADOR.SueldoIntegrado * DiasCot * (PorcInfonavit / 100)
            End If

            ' PROIV and PROCV keep two of the quotas separately. PIMSP adds up the eight quotas
            ' named in the sum, and the INFONAVIT amount is not among them.
            conc("PROIV").Total = InvVida
            conc("PROCV").Total = CesVejez
            conc("PIMSP").Total = CuotaFija + Excedente + PrestDinero + GastosPens + Riesgo + InvVida + Guarderia + CesVejez

        Catch ex As Exception
            ' Concepts assigned before a failure keep their new values, and later ones keep their
            ' old values.
            Windows.Forms.MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision is 5% of integrated salary times contributed days minus absence days. There is no
    ''' cap and no incapacity deduction. For example, 500 * (15 - 1) * 0.05 = 350.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasAusencia As Integer
            Dim DiasCot As Double
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            DiasAusencia = CInt(conc("DAUS").Total)
            DiasCot = conc("DVIG").Total + conc("SEPD").Total + conc("DVAC").Total + conc("DPEND").Total + conc("DIASC").Total
            conc("PINFP").Total = Trab.SueldoIntegrado * (DiasCot - DiasAusencia) * 0.05

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the bonus days for the worker type and seniority in the integration table. The
    ''' seniority is matched as a quoted string in the filter. If no row matches, PROAG is set to 0,
    ''' not left unchanged.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Seniority is the number of completed years of service plus one, so a worker still
            ' in the first year of service gets seniority 1.
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim Dias As Integer
            Dim Provision As Double = 0.0
            Dim Filas As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Filas.Length > 0 Then
                Dias = CInt(Filas(0)("dias_aguinaldo"))
                ' Dias is an Integer, but / in VB yields a Double, so 15 / 365 is not truncated to
                ' 0. For example, 15 bonus days, 15 paid days and a daily wage of 300 give 15 /
                ' 365 * 15 * 300 ≈ 184.93.
                Provision = Dias / 365 * (conc("DNOM").Total + conc("DPEND").Total + conc("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            conc("PROAG").Total = Provision

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but the result goes to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim Dias As Integer
            Dim Provision As Double = 0.0
            Dim Filas As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Filas.Length > 0 Then
                Dias = CInt(Filas(0)("dias_aguinaldo"))
                Provision = Dias / 365 * (conc("DNOM").Total + conc("DPEND").Total + conc("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            conc("AGUI").Total = Provision

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and proportional formula as the bonus provision, using dias_vacaciones. The
    ''' result goes to PVAC, or 0 when no row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim Dias As Integer
            Dim Provision As Double = 0.0
            Dim Filas As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Filas.Length > 0 Then
                Dias = CInt(Filas(0)("dias_vacaciones"))
                Provision = Dias / 365 * (conc("DNOM").Total + conc("DPEND").Total + conc("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            conc("PVAC").Total = Provision

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the vacation provision and scales it by the row's premium percentage. For example, 12
    ''' days, 15 paid days, wage 300 and 25% give 12 / 365 * 15 * 300 * 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Antiguedad As Integer = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim Dias As Integer
            Dim PorcPrima As Double
            Dim Provision As Double = 0.0
            Dim Filas As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If Filas.Length > 0 Then
                Dias = CInt(Filas(0)("dias_vacaciones"))
                PorcPrima = CDbl(Filas(0)("porcentaje_prima"))
                Provision = Dias / 365 * (conc("DNOM").Total + conc("DPEND").Total + conc("SEPD").Total) * mTRABAJADOR.SueldoDiario * (PorcPrima / 100)
            End If
            conc("PROPV").Total = Provision

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision is 2% of integrated salary times contributed days minus absence days. For example,
    ''' 500 * 14 * 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasAusencia As Integer = CInt(conc("DAUS").Total)
            Dim DiasCot As Double = conc("DVIG").Total + conc("SEPD").Total + conc("DVAC").Total + conc("DPEND").Total + conc("DIASC").Total
            Dim Provision As Double = mTRABAJADOR.SueldoIntegrado * (DiasCot - DiasAusencia) * 0.02
            conc("SAR").Total = Provision

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PERC and NOGR are reset to 0 first, so running this again does not add onto an earlier
    ''' result.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            For Each Conc As CLS_CONCEPTO In mCONCEPTOS
                If Conc.TipoConcepto.Trim = "P" And Conc.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += Conc.Total
                End If
                ' NOGR collects AJUSTE-class perceptions whether or not they are flagged Totaliza.
                ' A concept can therefore count toward both PERC and NOGR.
                If Conc.TipoConcepto.Trim = "P" And Conc.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += Conc.Total
                End If
            Next

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DEDU is reset, then it sums only deduction concepts flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each Conc As CLS_CONCEPTO In mCONCEPTOS
                If Conc.TipoConcepto.Trim = "D" And Conc.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += Conc.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already be computed. All three payment concepts are
    ''' cleared first, and the net goes into exactly one of them.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Salida As Double = conc("PERC").Total - conc("DEDU").Total
            With mTRABAJADOR
                conc("CHEQ").Total = 0
                conc("TOTA").Total = 0
                conc("TARJ").Total = 0
                ' The payment type is trimmed and upper-cased before comparing. Any other value
                ' leaves CHEQ, TOTA and TARJ all at 0.
                If UCase(.TipoPago.Trim) = "TARJETA" Then
                    conc("TARJ").Total = Salida
                ElseIf UCase(.TipoPago.Trim) = "CHEQUE" Then
                    conc("CHEQ").Total = Salida
                ElseIf UCase(.TipoPago.Trim) = "EFECTIVO" Then
                    conc("TOTA").Total = Salida
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same net-pay split as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step first. The net is
    ''' written even when it is negative.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trab As CLS_TRABAJADORc = mTRABAJADOR
            Dim Per As CLS_PERIODO = mPERIODO
            Dim Salida As Double = conc("PERC").Total - conc("DEDU").Total
            Dim SobreGiro As Integer
            Dim vSobregiro As Double
            ' The overdraft step runs only when DEDU is non-zero. When DEDU is 0, SGIRO keeps
            ' whatever value it already had.
            If conc("DEDU").Total <> 0 Then
                ' Passes the worker key, the period's current sequence, the net amount and the
                ' period key to CLS_CONCEPTO.CreaSobreGiro.
                SobreGiro = CLS_CONCEPTO.CreaSobreGiro(Trab.Clave.Trim, Per.SecuenciaActual, Salida, Per.Clave.Trim)

                ' SGIRO holds the shortfall as a positive amount. For example, PERC 1000 and DEDU
                ' 1200 give Salida = -200, so SGIRO = 200 and the payment concept gets -200.
                If Salida < 0 Then
                    vSobregiro = Salida * -1
                    conc("SGIRO").Total = vSobregiro
                Else
                    conc("SGIRO").Total = 0
                End If
            End If

            With mTRABAJADOR
                conc("CHEQ").Total = 0
                conc("TOTA").Total = 0
                conc("TARJ").Total = 0
                If UCase(.TipoPago.Trim) = "TARJETA" Then
                    conc("TARJ").Total = Salida
                ElseIf UCase(.TipoPago.Trim) = "CHEQUE" Then
                    conc("CHEQ").Total = Salida
                ElseIf UCase(.TipoPago.Trim) = "EFECTIVO" Then
                    conc("TOTA").Total = Salida
                End If
            End With

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Applies only to card or cheque payment. For any other type, CHEQ1 keeps its previous
            ' value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Subtracts concepts 51, 59, 65 and REDO from PERC, not DEDU. For example, PERC
                ' 1000 minus 100 + 50 + 0 + 20 gives CHEQ1 = 830.
                conc("CHEQ1").Total = conc("PERC").Total - (conc("51").Total + conc("59").Total + conc("65").Total + conc("REDO").Total)
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash payment overwrites TOTA. For other types, TOTA is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                conc("TOTA").Total = conc("PERC").Total - conc("DEDU").Total
            End If

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Exentos As Double = 0.0
            For Each Conc As CLS_CONCEPTO In mCONCEPTOS
                ' Adds the Exento of every perception with a non-zero Total, plus concept 49
                ' whatever its type or total. Because of the Or, concept 49 is counted once even
                ' when it meets both conditions.
                If (Conc.TipoConcepto.Trim = "P" And Conc.Total <> 0) Or Conc.Clave.Trim = "49" Then
                    Exentos += Conc.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = Exentos

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim conc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vFactor As Double
            Dim NoDed, Deduc As Double
            Dim Gravable As Double
            ' Splits EXEN into a deductible share of FactorSubcidio percent and the remainder. For
            ' example, EXEN 1000 at 53 gives EXDED 530 and EXNDE 470. A factor of 0 leaves both
            ' concepts unchanged.
            If gPARAMS02.FactorSubcidio <> 0 Then
                vFactor = gPARAMS02.FactorSubcidio / 100
                Deduc = conc("EXEN").Total * vFactor
                NoDed = conc("EXEN").Total - Deduc
                conc("EXDED").Total = Deduc
                conc("EXNDE").Total = NoDed
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Imss As Double = 0.0
            Dim Prev As Double = 0.0
            Dim Isr As Double = 0.0
            For Each Conc As CLS_CONCEPTO In mCONCEPTOS
                ' Sums each concept's Gravado by its Reglamento code: 80 goes to PGR1, 86 to PGR2
                ' and 79 to PGR3. Any other code is ignored.
                Select Case Conc.Reglamento
                    Case 80
                        Imss += Conc.Gravado
                    Case 86
                        Prev += Conc.Gravado
                    Case 79
                        Isr += Conc.Gravado
                End Select
            Next
            mCONCEPTOS.Item("PGR1").Total = Imss
            mCONCEPTOS.Item("PGR2").Total = Prev
            mCONCEPTOS.Item("PGR3").Total = Isr

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

End Class
