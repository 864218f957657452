' Computes payroll concept totals for one worker and one period. Each method writes its results
' into entries of the shared concepts collection, keyed by concept code, and returns nothing
' useful. Provisions read day counts (DAUS, DINCAP, DVIG, DVAC, DPEND) from that collection, plus
' rate tables and the worker's salaries; the summing methods then fill PERC, DEDU and EXEN, which
' later methods subtract or split into CHEQ, CHEQ1, TOTA, EXDED and EXNDE. Callers must therefore
' set the day counts first, then the provisions and perceptions, then the sums, then the nets.
' Every method catches any exception and shows it in a message box, and totals assigned before the
' failure stay as they are.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.VisualBasic.Strings
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa
Imports Consoft_Logic
Imports LORVAVEX.ESPIRIT.LIB_CALCULO
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_DB_COLLECTIONS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.LIB_CALCULO_FORMULAS
Imports Espirit
Imports System

Partial Public Class CLS_RALMEDOR : Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the employer IMSS provision from the dated percentage row and the worker's integrated
    ''' daily salary. Some components count period days less incapacity (DINCAP) only, and others
    ''' also subtract absences (DAUS). For example, with 15 days, 2 incapacity and 1 absence, the
    ''' fixed quota, excess, PDP and CRPP use 13 days, while the risk premium, IVP, GUARD and CVP
    ''' use 12.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qPERIODO As CLS_PERIODO, qSM As Double, qEPF As Double, qCAV As Double = 0, qRCA2 As Double, qSMLGDF As Double, qSMDGDF As Double
        Dim qDI As Integer, qDA As Integer, qSDINT As Double, qPCP As Double, qRT As Double, qPCPR As Double, qCUSR As Double
        Dim qCVP As Double, qAPINF As Double, qPRIMA_RT As Double
        Try
            qPERIODO = mPERIODO
            qCONCEPTOS = mCONCEPTOS
            qSM = gPARAMS02.SalarioMinimoDf
            ' These are the two salary thresholds used below, 25 and 3 minimum wages. With a
            ' minimum wage of 100 they are 2500 and 300.
            qSMLGDF = qSM * 25
            qSMDGDF = qSM * 3
            ' Takes the newest rate row dated on or before the period's start. If there is
            ' no row, every rate stays 0 and the IMSS provision comes out 0.
            Dim dr As System.Data.DataRow() = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            Dim drw As System.Data.DataRow
            Dim qCFP As Double = 0, qCPP As Double = 0, qPDP As Double = 0, qCRPP As Double = 0, qIVP As Double = 0, qGUARD As Double = 0, qIVST As Double = 0, qRET As Double = 0
            If dr.Length > 0 Then
                drw = dr(0)
                ' These seven columns are assigned without a DBNull check. A null in any of them
                ' fails the conversion to Double and jumps to the catch, leaving PIMSP unchanged.
                ' The rates are percentages and are divided by 100 further down.
                qCFP = drw.Item("cfp") : qCPP = drw.Item("cpp") : qPDP = drw.Item("pdp") : qCRPP = drw.Item("crpp") : qIVP = drw.Item("ivp") : qGUARD = drw.Item("guard") : qIVST = drw.Item("ivst")
                qRET = IIf(Not IsDBNull(drw.Item("retiro")), drw.Item("retiro"), 0)
                qCVP = IIf(Not IsDBNull(drw.Item("cvp")), drw.Item("cvp"), 0)
                qAPINF = IIf(Not IsDBNull(drw.Item("APINF")), drw.Item("APINF"), 0)

            End If

            ' qDI receives the absence count (DAUS) and qDA the incapacity count (DINCAP). Each
            ' Double total is rounded to a whole number of days when it is stored in the Integer.
            qDI = qCONCEPTOS("DAUS").Total
            qDA = qCONCEPTOS("DINCAP").Total
            ' The risk-of-work percentage comes from the first row matching the worker's key. With
            ' no row the premium is 0.
            dr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dr.Length > 0 Then
                drw = dr(0)
                qRT = drw.Item("RIESGO_TRABAJO")
            Else
                qRT = 0
            End If
            ' The fixed quota is based on the minimum wage, not the worker's salary. With a
            ' minimum wage of 100, 13 days and cfp 20, the result is 100 * 13 * 0.20 = 260.
            qCFP = qSM * (qPERIODO.Dias - qDA) * (qCFP / 100)
            ' Only the part of the integrated salary above 3 minimum wages is charged. With a
            ' salary of 500 and a minimum wage of 100, the base is 200 per day; at or below 300
            ' the component is 0.
            If mTRABAJADOR.SueldoIntegrado > qSMDGDF Then
                qCPP = (mTRABAJADOR.SueldoIntegrado - qSMDGDF) * (qPERIODO.Dias - qDA) * (qCPP / 100)
            Else
                qCPP = 0
            End If
            qPDP = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - qDA) * (qPDP / 100)
            qCRPP = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - qDA) * (qCRPP / 100)
            ' The risk premium counts days net of both incapacity and absence.
            qPRIMA_RT = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - (qDA + qDI)) * (qRT / 100)
            ' At or above 25 minimum wages, the daily base becomes the minimum wage times the ivst
            ' column instead of the salary. With a minimum wage of 100, ivst 25 and a salary of
            ' 3000, the base is 2500. The same switch is repeated for CVP below.
            If mTRABAJADOR.SueldoIntegrado >= qSMLGDF Then
                qIVP = qSM * qIVST * (qPERIODO.Dias - (qDA + qDI)) * (qIVP / 100)
            Else
                qIVP = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - (qDA + qDI)) * (qIVP / 100)
            End If
            qGUARD = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - (qDA + qDI)) * (qGUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= qSMLGDF Then
                qCVP = qSM * qIVST * (qPERIODO.Dias - (qDA + qDI)) * (qCVP / 100)
                ' This day base is the sum of the DVIG, DVAC and DPEND totals rather than the
                ' period days.
                qCAV = qSM * qIVST * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total) * (qAPINF / 100)
            Else
                qCVP = mTRABAJADOR.SueldoIntegrado * (qPERIODO.Dias - (qDA + qDI)) * (qCVP / 100)
                qCAV = mTRABAJADOR.SueldoIntegrado * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total) * (qAPINF / 100)
            End If

            ' PROIV and PROCV keep the invalidity and CVP parts on their own. PIMSP is the sum of
            ' the eight components above.
            qCONCEPTOS("PROIV").Total = qIVP
            qCONCEPTOS("PROCV").Total = qCVP
            qCONCEPTOS("PIMSP").Total = qCFP + qCPP + qPDP + qCRPP + qPRIMA_RT + qIVP + qGUARD + qCVP
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The INFONAVIT provision is 5% of the integrated salary times period days less absences. For
    ''' example, 400 * (15 - 1) * 0.05 = 280.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qDA As Integer
        Try
            qCONCEPTOS = mCONCEPTOS
            qDA = qCONCEPTOS("DAUS").Total
            qCONCEPTOS("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - qDA) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the yearly aguinaldo days from the factor table over 365, using the counted days
    ''' DVIG + DVAC + DPEND and the plain daily salary. With 15 aguinaldo days, 15 counted days and
    ''' a salary of 300, the result is 15/365 * 15 * 300 ≈ 184.93. With no matching row, PROAG is
    ''' set to 0.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qDiasAguinaldos As Integer, qTotalAguinaldos As Double, qDiasFactor As Integer
        Try
            qCONCEPTOS = mCONCEPTOS
            ' Completed years at the period end, plus 1. Someone hired in December whose period
            ' ends the next January gets a factor of 1.
            qDiasFactor = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As System.Data.DataRow()
            ' The lookup key is the trimmed worker type plus the seniority year, and the first
            ' matching row is used.
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & qDiasFactor & "'")
            If dr.Length > 0 Then
                qDiasAguinaldos = dr(0).Item("dias_aguinaldo")
                qTotalAguinaldos = ((qDiasAguinaldos / 365) * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            qCONCEPTOS("PROAG").Total = qTotalAguinaldos
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same lookup and formula as the PROAG provision, but writes the result into AGUI.
    ''' With no matching row, AGUI is set to 0.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qDiasAguinaldos As Integer, qTotalAguinaldos As Double, qDiasFactor As Integer
        Try
            qCONCEPTOS = mCONCEPTOS
            qDiasFactor = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As System.Data.DataRow()
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & qDiasFactor & "'")
            If dr.Length > 0 Then
                qDiasAguinaldos = dr(0).Item("dias_aguinaldo")
                qTotalAguinaldos = ((qDiasAguinaldos / 365) * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            qCONCEPTOS("AGUI").Total = qTotalAguinaldos
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same proration with the table's vacation days instead of aguinaldo days. For
    ''' example, 12/365 * 15 * 300 ≈ 147.95.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qDiasVacaciones As Integer, qTotalVacaciones As Double, qDiasFactor As Integer
        Try
            qCONCEPTOS = mCONCEPTOS
            qDiasFactor = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As System.Data.DataRow()
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & qDiasFactor & "'")
            If dr.Length > 0 Then
                qDiasVacaciones = dr(0).Item("dias_vacaciones")
                qTotalVacaciones = ((qDiasVacaciones / 365) * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            qCONCEPTOS("PVAC").Total = qTotalVacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the table's premium percentage to the prorated vacation amount. With 12 days, 15
    ''' counted days, a salary of 300 and 25%, the result is about 147.95 * 0.25 ≈ 36.99. With no
    ''' matching row, PROPV is 0.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qDiasVacaciones As Integer, qPorcentajePrima As Double, qTotalPrima As Double, qDiasFactor As Integer
        Try
            qCONCEPTOS = mCONCEPTOS
            qDiasFactor = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr As System.Data.DataRow()
            dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & qDiasFactor & "'")
            If dr.Length > 0 Then
                qDiasVacaciones = dr(0).Item("dias_vacaciones")
                qPorcentajePrima = dr(0).Item("porcentaje_prima")
                qTotalPrima = ((qDiasVacaciones / 365) * (qCONCEPTOS("DVIG").Total + qCONCEPTOS("DVAC").Total + qCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (qPorcentajePrima / 100)
            End If
            qCONCEPTOS("PROPV").Total = qTotalPrima
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR is 2% of the integrated salary times period days less absences. For example, 400 * 14 *
    ''' 0.02 = 112.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qDA As Integer, qSAR As Double
        Try
            qCONCEPTOS = mCONCEPTOS
            qDA = qCONCEPTOS("DAUS").Total
            qSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - qDA) * 0.02
            qCONCEPTOS("SAR").Total = qSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC to 0 first, so a repeated run does not add onto the previous sum. It then adds
    ''' the Total of every concept whose trimmed type is "P" and that is marked to totalize. It must
    ''' run after all perception totals are set and before CHEQ, CHEQ1, TOTA and the 2% tax.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            Dim c As CLS_CONCEPTO, dr As CLS_CONCEPTO
            For Each c In mCONCEPTOS
                If c.TipoConcepto.Trim = "P" And c.Totaliza = True Then
                    dr = mCONCEPTOS("PERC")
                    dr.Total += c.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the perception sum for concepts of type "D" into DEDU, again resetting the total to
    ''' 0 first.
    ''' </summary>
    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            Dim c As CLS_CONCEPTO, dr As CLS_CONCEPTO
            For Each c In mCONCEPTOS
                If c.TipoConcepto.Trim = "D" And c.Totaliza = True Then
                    dr = mCONCEPTOS("DEDU")
                    dr.Total += c.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The net for card or cheque payment is PERC minus DEDU. For example, 5000 - 1200 = 3800. The
    ''' payment type is compared trimmed and in upper case, and for any other payment type CHEQ
    ''' keeps its previous value.
    ''' </summary>
    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                qCONCEPTOS = mCONCEPTOS
                qCONCEPTOS("CHEQ").Total = qCONCEPTOS("PERC").Total - qCONCEPTOS("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike CHEQ, this net subtracts only concepts 51, 59, 65 and REDO from PERC, not the whole
    ''' DEDU total. All four keys must exist in the collection.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                qCONCEPTOS = mCONCEPTOS
                qCONCEPTOS("CHEQ1").Total = qCONCEPTOS("PERC").Total - (qCONCEPTOS("51").Total + qCONCEPTOS("59").Total +
                    qCONCEPTOS("65").Total + qCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gives the cash-payment net, under the same PERC minus DEDU rule as CHEQ. It is written only
    ''' when the type is EFECTIVO.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                qCONCEPTOS = mCONCEPTOS
                qCONCEPTOS("TOTA").Total = qCONCEPTOS("PERC").Total - qCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up Exento over every concept in the collection, whatever its type or Totaliza flag. The
    ''' sum is kept in a local variable, so EXEN's own previous Total does not feed into it. It must
    ''' run before the deductible split.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TotalExento As Double, c As CLS_CONCEPTO
        Try
            TotalExento = 0
            For Each c In mCONCEPTOS
                TotalExento += c.Exento
            Next
            mCONCEPTOS("EXEN").Total = TotalExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage into a deductible share and the remainder. For
    ''' example, EXEN 1000 with a factor of 53 gives EXDED 530 and EXNDE 470. When the factor is 0,
    ''' both targets keep their previous values.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim qCONCEPTOS As CLS_COLLECTION_CONCEPTOS, qEXDED As Double, qEXNDE As Double, qFactor As Double
        Try
            qCONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                qFactor = gPARAMS02.FactorSubcidio / 100
                qEXDED = qCONCEPTOS("EXEN").Total * qFactor
                qEXNDE = qCONCEPTOS("EXEN").Total - qEXDED
                qCONCEPTOS("EXDED").Total = qEXDED
                qCONCEPTOS("EXNDE").Total = qEXNDE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Groups taxable amounts by Reglamento code: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. Other
    ''' codes are ignored, and all three totals are overwritten on each run.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TotalGravadoPGR1 As Double, TotalGravadoPGR2 As Double, TotalGravadoPGR3 As Double, c As CLS_CONCEPTO
        Try
            TotalGravadoPGR1 = 0 : TotalGravadoPGR2 = 0 : TotalGravadoPGR3 = 0
            For Each c In mCONCEPTOS
                Select Case c.Reglamento
                    Case 80
                        TotalGravadoPGR1 += c.Gravado
                    Case 86
                        TotalGravadoPGR2 += c.Gravado
                    Case 79
                        TotalGravadoPGR3 += c.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = TotalGravadoPGR1
            mCONCEPTOS("PGR2").Total = TotalGravadoPGR2
            mCONCEPTOS("PGR3").Total = TotalGravadoPGR3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accumulates the payroll tax for listed perceptions with a nonzero total that are marked to
    ''' totalize. Each Total is multiplied by _2PorcientoSobreNomina as given, with no division by
    ''' 100.
    ''' </summary>
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim sConceptos As String, c As CLS_CONCEPTO
        Try
            mCONCEPTOS("2%SN").Total = 0
            For Each c In mCONCEPTOS
                ' The key wrapped in commas is searched for inside the comma-separated
                ' Conceptos2pSn list, also wrapped in commas. A nonzero InStr position counts as true.
                sConceptos = "," & c.Clave.Trim & ","
                ' The spaces are removed so that a list such as "10, 12" becomes ",10,12," and key
                ' 12 matches. The surrounding commas stop key 1 from matching inside 10.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", sConceptos) And c.TipoConcepto.Trim = "P" And c.Total <> 0 And c.Totaliza = True Then
                    mCONCEPTOS("2%SN").Total += c.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS,
    ''' which the provisions then read as their day bases. It also zeroes the net pay concept for
    ''' the payment type: CHEQ for card or cheque, and TOTA for any other value, including
    ''' unrecognised ones.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

End Class
