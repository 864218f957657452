' Computes payroll provisions and totals for one worker and one period. Each method reads the
' worker, the period and the shared concept collection, and writes its results into the Total
' field of concepts looked up by key. The provision methods build a day count from the period
' days, a one-day add-on for categories starting with S, an optional extra day and absence
' concepts, then multiply it by a salary and a rate from global tables or a fixed percentage. The
' percepciones and deducciones methods sum the collection into PERC and DEDU. The payment method
' reads those two totals, so it must run after both. Every method catches any exception, shows its
' message in a box and skips the assignments that follow.
#Region "Imports"
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.CONSOLA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports System.Windows.Forms
#End Region
Partial Public Class CLS_DISENO : Implements I_FORMULARIO
#Region "Declaración de Formulas"

    ''' <summary>
    ''' Splits the social-security provision into fixed, excess, sickness, disability, risk, daycare
    ''' and retirement parts and stores their sum in PIMSP. Some parts use the days minus incapacity
    ''' days, others the days minus all absence days.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        'Se contabilizan 30 DÍAS del mes, aún cuando este sea de 28 y 31 días

        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim isf As Double = gPARAMS02.SalarioMinimoDf
            ' VUMA is 25 times isf and VUMT is 3 times isf. For example, isf = 100 gives VUMA =
            ' 2500 and VUMT = 300, the thresholds tested below.
            Dim VUMA As Double = isf * 25
            Dim VUMT As Double = isf * 3
            ' Categories whose first letter is S add one day to every day count in this method.
            Dim MDQ As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim Mes30 As Integer = 0
            Dim DBREG As DataRow
            Dim DBROW() As DataRow
            Dim cfp As Double
            Dim cpp As Double
            Dim cp3p As Double
            Dim pdp As Double
            Dim pdi As Double
            Dim IMSSP As Double
            Dim GP As Double
            Dim AP As Double
            Dim crpp As Double
            Dim CTestimado As Double
            Dim reriesgo As Double
            Dim ivp As Double
            Dim IMSS1 As Double
            Dim ivst As Double
            Dim cvp As Double
            Dim apinf As Double
            Dim incapacidades As Integer
            Dim diasaus As Integer


            ' Takes the newest rate row dated on or before the period start date. If no row
            ' exists, every rate stays 0 and all provisions come out 0.
            DBROW = dbPORCIMSS.Select("FECHA<=#" & PERIODO.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            If DBROW.Length > 0 Then
                DBREG = DBROW(0)
                cfp = DBREG.Item("cfp")
                cpp = DBREG.Item("cpp")
                pdp = DBREG.Item("pdp")
                crpp = DBREG.Item("crpp")
                ivp = DBREG.Item("ivp")
                GP = DBREG.Item("guard")
                ivst = DBREG.Item("ivst")
                CTestimado = IIf(Not IsDBNull(DBREG.Item("retiro")), DBREG.Item("retiro"), 0)
                cvp = IIf(Not IsDBNull(DBREG.Item("cvp")), DBREG.Item("cvp"), 0)
                apinf = IIf(Not IsDBNull(DBREG.Item("APINF")), DBREG.Item("APINF"), 0)

            End If

            ' DAUS minus DINCAP leaves the absences that are not incapacity, so incapacidades +
            ' diasaus equals the DAUS total. For example, DAUS 5 and DINCAP 2 give diasaus 3.
            diasaus = CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DINCAP").Total
            incapacidades = CONCEPTOS.Item("DINCAP").Total
            ' The risk percentage comes from the worker's row in gdtREgPATRONALES. Without a row,
            ' the risk part is 0.
            DBROW = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If DBROW.Length > 0 Then
                DBREG = DBROW(0)
                reriesgo = DBREG.Item("RIESGO_TRABAJO")
            Else
                reriesgo = 0
            End If
            ' The fixed fee uses isf, not the worker's salary, over the days minus incapacity
            ' only. With 15 days and 2 incapacity days, 13 days are charged.
            cp3p = isf * (PERIODO.Dias + MDQ + Mes30 - incapacidades) * (cfp / 100)

            ' Only the part of the integrated salary above VUMT is charged. With SueldoIntegrado
            ' 500, VUMT 300 and 13 days, the base is 200 × 13 = 2600 before the cpp percentage; at
            ' or below VUMT the part is 0.
            If mTRABAJADOR.SueldoIntegrado > VUMT Then
                cpp = (mTRABAJADOR.SueldoIntegrado - VUMT) * (PERIODO.Dias + MDQ + Mes30 - incapacidades) * (cpp / 100)
            Else
                cpp = 0
            End If

            pdi = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + MDQ + Mes30 - incapacidades) * (pdp / 100)

            AP = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + MDQ + Mes30 - incapacidades) * (crpp / 100)

            ' Risk, guardería and the retirement estimate use the days minus all DAUS days. In the
            ' example above that is 15 − 5 = 10 days.
            reriesgo = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + MDQ + Mes30 - (incapacidades + diasaus)) * (reriesgo / 100)

            ' At or above VUMA the base switches from the worker's salary to isf × ivst, which
            ' caps the amount charged for high salaries.
            If mTRABAJADOR.SueldoIntegrado >= VUMA Then
                IMSS1 = isf * ivst * (PERIODO.Dias + MDQ - (incapacidades + diasaus)) * (ivp / 100)
            Else
                IMSS1 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + MDQ + Mes30 - (incapacidades + diasaus)) * (ivp / 100)
            End If

            GP = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + MDQ + Mes30 - (incapacidades + diasaus)) * (GP / 100)

            If mTRABAJADOR.SueldoIntegrado >= VUMA Then
                CTestimado = (isf * ivst) * (PERIODO.Dias + MDQ + Mes30 - (incapacidades + diasaus)) * (cvp / 100)
                IMSSP = (((isf * ivst) * ((CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total) + Mes30))) * (apinf / 100)
            Else
                CTestimado = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + MDQ + Mes30 - (incapacidades + diasaus)) * (cvp / 100)
                IMSSP = (mTRABAJADOR.SueldoIntegrado * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + Mes30)) * (apinf / 100)
            End If

            ' PROIV and PROCV expose two of the parts on their own. PIMSP receives the sum of all
            ' eight parts listed here.
            CONCEPTOS.Item("PROIV").Total = IMSS1
            CONCEPTOS.Item("PROCV").Total = CTestimado
            CONCEPTOS.Item("PIMSP").Total = cp3p + cpp + pdi + AP + reriesgo + IMSS1 + GP + CTestimado

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions 5% of the integrated salary over the period days plus add-ons, minus DAUS. For
    ''' example, 500 × 15 × 0.05 = 375.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        'Se contabilizan 30 DÍAS del mes, aún cuando este sea de 28 y 31 días

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim MDQ As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim Mes30 As Integer = 0
            Dim ausentismos As Integer

            ' Adds one day when the month has 31 days, the category starts with Q, the period
            ' closes the month, the worker type starts with C and PagoConfianza is on. All five
            ' must hold.
            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then Mes30 = 1
            ausentismos = CInt(CONCEPTOS.Item("DAUS").Total)
            CONCEPTOS.Item("PINFP").Total = ((TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + MDQ + Mes30 - ausentismos) * 0.05)) '5% Infonavit

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions year-end bonus days in proportion to days paid, using the bonus days for the
    ''' worker type and seniority.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim MDQ As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim Mes30 As Integer = 0
            Dim antiguedad As Integer
            Dim diastabla As Integer
            Dim DBROW() As System.Data.DataRow
            Dim provacac As Double


            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then Mes30 = 1
            ' Seniority is the number of completed years of service at the period end, plus 1.
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is matched by worker type and seniority year. For example, 3 completed years
            ' give antiguedad 4. Without a match, provacac stays 0 and AGUI is set to 0.
            DBROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
            If DBROW.Length > 0 Then
                diastabla = DBROW(0)("dias_aguinaldo")
                ' Paid days are DNOM + SEPD + DPEND plus the extra day. For example, 15 bonus
                ' days, 15 paid days and SueldoDiario 400 give 15/365 × 15 × 400 ≈ 246.58.
                provacac = diastabla / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + Mes30) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS.Item("AGUI").Total = provacac
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and proportion as the bonus provision, but uses dias_vacaciones and stores the
    ''' result in PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim MDQ As Integer = IIf(Mid(PERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim Mes30 As Integer = 0
            Dim antiguedad As Integer
            Dim diastabla As Integer
            Dim DBROW() As System.Data.DataRow
            Dim provacac As Double


            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then Mes30 = 1
            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            DBROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
            If DBROW.Length > 0 Then
                diastabla = DBROW(0)("dias_vacaciones")
                provacac = diastabla / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total + Mes30) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS.Item("PVAC").Total = provacac
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions 2% of the integrated salary over the period days plus the extra day minus DAUS.
    ''' The S-category day is not added here. For example, 500 × 15 × 0.02 = 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        'Se contabilizan 30 DÍAS del mes, aún cuando este sea de 28 y 31 días

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim Mes30 As Integer = 0
            Dim ausentismos As Integer
            Dim JX0 As Double

            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then Mes30 = 1
            ausentismos = CInt(CONCEPTOS.Item("DAUS").Total)
            JX0 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + Mes30 - ausentismos) * 0.02
            CONCEPTOS.Item("SAR").Total = JX0

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the vacation provision formula without the extra day and applies porcentaje_prima from
    ''' the same row. With the 246.58 example and 25%, PROPV is about 61.64.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim MDQ As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim antiguedad As Integer
            Dim diastabla As Integer
            Dim DBROW() As System.Data.DataRow
            Dim provacac As Double
            Dim pprima As Double

            antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            DBROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedad & "'")
            If DBROW.Length > 0 Then
                diastabla = DBROW(0)("dias_vacaciones")
                pprima = DBROW(0)("porcentaje_prima")
                provacac = (diastabla / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("SEPD").Total + CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (pprima / 100)
            End If
            CONCEPTOS.Item("PROPV").Total = provacac
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the payroll-tax base and amount and the IETU base from scratch on each call. The
    ''' three totals are zeroed before the loop so repeated runs do not double-count.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CLAVE2PsN As String
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                CLAVE2PsN = CONCEPTO.Clave.Trim & ","
                ' A concept qualifies only when the Conceptos2pSn list contains its key followed
                ' by a comma, and it is a totalizing perception with a nonzero total. InStr
                ' returns the match position, so any position above 0 counts as found.
                If InStr(gPARAMS02.Conceptos2pSn, CLAVE2PsN) And CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 And CONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += CONCEPTO.Total
                End If
                ' This test uses the bare key with no comma, so any substring match within
                ' ConceptosIETU includes the concept, whatever its type.
                If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) Then
                    mCONCEPTOS("BIETU").Total += CONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums perceptions into PERC, adjustment perceptions into NOGR and fiscal social-welfare
    ''' perceptions into PSIN, after zeroing the five targets.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim PSACUMULADO As Double
            Dim CONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            mCONCEPTOS("PSIN").Total = 0
            mCONCEPTOS("PSEX").Total = 0
            mCONCEPTOS("PSGR").Total = 0

            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then mCONCEPTOS("PERC").Total += CONCEPTO.Total
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += CONCEPTO.Total
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.PS_Fiscal.Trim = "SI" And mTRABAJADOR.Aplica_PsFiscal = "SI" Then mCONCEPTOS("PSIN").Total += CONCEPTO.Total
            Next

            ' At month end, PSIN becomes the month's accumulated amount plus the current one,
            ' capped as exempt at PS_Mensual with the rest taxable. For example, 800 accumulated +
            ' 400 current with a cap of 1000 gives PSIN 1200, PSEX 1000 and PSGR 200.
            If mPERIODO.IsMesFin And mTRABAJADOR.Aplica_PsFiscal = "SI" Then
                PSACUMULADO = (mANUALES("PSIN").AcumuladoMensual + mCONCEPTOS("PSIN").Total)
                mCONCEPTOS("PSIN").Total = PSACUMULADO


                mCONCEPTOS("PSEX").Total = IIf(PSACUMULADO > gPARAMS02.PS_Mensual, gPARAMS02.PS_Mensual, PSACUMULADO)
                mCONCEPTOS("PSGR").Total = (PSACUMULADO - mCONCEPTOS("PSEX").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums totalizing deductions into DEDU after resetting it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza Then mCONCEPTOS("DEDU").Total += CONCEPTO.Total
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes net pay, PERC minus DEDU, into the field for the worker's payment type. PERC and DEDU
    ''' must already be computed.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TOTAL As Double = (CONCEPTOS.Item("PERC").Total - CONCEPTOS.Item("DEDU").Total)
            Dim SGIROID As Integer

            ' An overdraft record is created only when there are deductions. A negative net stores
            ' its absolute value in SGIRO. For example, PERC 5000 and DEDU 5200 give TOTAL −200
            ' and SGIRO 200.
            If CONCEPTOS.Item("DEDU").Total <> 0 Then
                SGIROID = CLS_CONCEPTO.CreaSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, TOTAL, PERIODO.Clave.Trim)
                If TOTAL < 0 Then
                    Dim SG As Double = TOTAL * -1
                    CONCEPTOS.Item("SGIRO").Total = SG
                Else
                    CONCEPTOS.Item("SGIRO").Total = 0
                End If
            End If

            ' A captured SGIRO value replaces the computed one.
            If CONCEPTOS.Item("SGIRO").Capturado Then CONCEPTOS.Item("SGIRO").Total = CONCEPTOS.Item("SGIRO").Cap1

            CONCEPTOS.Item("CHEQ").Total = 0
            CONCEPTOS.Item("TOTA").Total = 0
            CONCEPTOS.Item("TARJ").Total = 0

            ' The comparison is case-insensitive. Any other payment type leaves TARJ, CHEQ and
            ' TOTA all at 0. TOTAL is stored as computed, including a negative value.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                CONCEPTOS.Item("TARJ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                CONCEPTOS.Item("CHEQ").Total = TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                CONCEPTOS.Item("TOTA").Total = TOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears all three payment fields so the worker gets no payment amount in this period.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


#End Region

End Class
