' Computes the IMSS, INFONAVIT and related payroll deduction concepts for one worker in one
' period. Each calculation reads and writes entries in the shared concept collection, keyed by
' concept code, rather than returning a value, so every function returns Nothing. Several
' calculations read totals that other calculations set, so they must run in order. For example, 53
' mirrors 45, 53D is derived from 53, 54 copies 42, and the alimony calculation uses 52. Most
' functions follow the same pattern: a captured amount overrides the calculation. Any exception is
' shown in a message box and then swallowed, so totals written before the failure stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SHAM

#Region "secciones NOMINA"

#Region "IMSS _ Acreditamiento"

#End Region

#End Region

#Region "IMSS"

    ''' <summary>
    ''' Builds the IMSS worker quota (concept 52) from five parts: excess over three UMA, PD, GMP,
    ''' IV and CV. It also stores the IV plus CV part in 52A. Each part uses its own day count,
    ''' which is the vigent days less incapacity, maternity and work-risk days, floored at zero. IV
    ''' and CV also subtract the period's net DAUS days.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim anuales As CLS_COLLECTION_CONCEPTOS
        Dim diasAnual As Integer, diasPrevios As Integer, diasPeriodo As Integer
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim cuotaCV As Double
        Dim resultado As Object = Nothing
        Dim diaAdicional As Integer, diasCV As Integer, diasExcedente As Integer, diasGMP As Integer, diasIV As Integer, diasPD As Integer, diasMes As Integer, diasVigentes As Integer
        Dim cuotaExcedente As Double, cuotaGMP As Double, cuotaIV As Double
        Dim concepto As CLS_CONCEPTO
        Dim factorVacaciones As Double, porcCV As Double, porcExcedente As Double, porcGMP As Double, porcIV As Double, porcPD As Double, cuotaPD As Double, promedioVariable As Double
        Dim filas As DataRow()
        Dim fila As DataRow
        Dim sueldoIntegrado As Double, uma As Double
        Dim trabajador As CLS_TRABAJADORc
        Dim topeCV As Integer, topeIV As Integer, diasTotales As Integer
        Try
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            anuales = mANUALES
            uma = gPARAMS02.UMA_Diario
            ' Counts the days in the calendar month where the period starts. This count is only
            ' used to decide whether the extra 31st day applies.
            diasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' Takes the year-to-date DAUS accumulation less the incapacity, maternity (DIASM) and
            ' DIAST accumulations.
            diasAnual = CInt(anuales("DAUS").AcumuladoMensual)
            diasAnual = CInt(diasAnual - (anuales("DINCAP").AcumuladoMensual + anuales("DIASM").AcumuladoMensual + anuales("DIAST").AcumuladoMensual))
            If diasPrevios >= 7 Then
                diasAnual -= 7
            Else
                diasAnual = 0
            End If
            ' Gets the period's net DAUS days in the same way as the annual figure, using this
            ' period's totals instead of the accumulations.
            diasPeriodo = CInt(conceptos("DAUS").Total)
            diasPeriodo = CInt(diasPeriodo - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total))
            diasTotales = diasAnual + diasPeriodo
            diasTotales = CInt(IIf(diasTotales < 0, 0, diasTotales))
            ' Vigent days are the DVIG days plus the pending days (DPEND).
            diasVigentes = CInt(conceptos("DVIG").Total + conceptos("DPEND").Total)
            diaAdicional = 0
            ' Adds one extra day only when all five conditions hold: the month has 31 days, the
            ' period category starts with Q or M, the period closes the month, the worker's factor
            ' category is C, and confidence-staff pay is enabled. And does not short-circuit, so
            ' every operand is evaluated.
            If diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                diaAdicional = 1
            End If
            concepto = mCONCEPTOS("52")
            diasVigentes = diasVigentes + diaAdicional
            ' With 16 vigent days (15 plus the extra day) and 2 incapacity days, the excess, PD
            ' and GMP days are each 14.
            diasExcedente = CInt(diasVigentes - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total))
            diasPD = CInt(diasVigentes - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total))
            diasGMP = CInt(diasVigentes - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total))
            ' IV and CV days also subtract diasPeriodo. For example, with 16 vigent days, 10 net
            ' DAUS days and 2 incapacity days, the result is 4. A negative result becomes 0 on the
            ' lines below.
            diasIV = CInt(diasVigentes - diasPeriodo - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total))
            diasCV = CInt(diasVigentes - diasPeriodo - (conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total))
            diasExcedente = CInt(IIf(diasExcedente < 0, 0, diasExcedente))
            diasPD = CInt(IIf(diasPD < 0, 0, diasPD))
            diasGMP = CInt(IIf(diasGMP < 0, 0, diasGMP))
            diasIV = CInt(IIf(diasIV < 0, 0, diasIV))
            diasCV = CInt(IIf(diasCV < 0, 0, diasCV))
            ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all three
            ' are zero. Only a Cap1 capture is also added into the DNOM total.
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                    mCONCEPTOS("DNOM").Total += concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                ' Workers whose daily wage is below a fixed multiple of the Mexico City minimum
                ' wage get a zero quota. In that case 52A is left as it was.
                If trabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    conceptos("52").Total = 0
                Else
                    ' Neither factorVacaciones nor promedioVariable feeds the quota below. The
                    ' quota is based on the worker's stored SueldoIntegrado.
                    factorVacaciones = (conceptos("DVAC").Total * conceptos("21").Total + conceptos("30").Total) / 365
                    promedioVariable = (conceptos("10").Total + conceptos("19").Total + conceptos("18").Total + conceptos("17").Total + conceptos("45").Total) / diasVigentes
                    sueldoIntegrado = trabajador.SueldoIntegrado
                    ' Selects the percentage rows dated up to now, newest first, and uses only the
                    ' first one. If there is no row, every percentage and cap stays 0, so each
                    ' quota part works out to 0.
                    filas = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & CStr(Now) & "'", "FECHA DESC")
                    If filas.Length > 0 Then
                        fila = filas(0)
                        porcExcedente = CDbl(IIf(Not IsDBNull(fila("cpt")), fila("cpt"), 0))
                        porcPD = CDbl(IIf(Not IsDBNull(fila("pdt")), fila("pdt"), 0))
                        porcGMP = CDbl(IIf(Not IsDBNull(fila("crpt")), fila("crpt"), 0))
                        porcIV = CDbl(IIf(Not IsDBNull(fila("ivt")), fila("ivt"), 0))
                        porcCV = CDbl(IIf(Not IsDBNull(fila("cvt")), fila("cvt"), 0))
                        topeCV = CInt(IIf(Not IsDBNull(fila("cvst")), fila("cvst"), 0))
                        topeIV = CInt(IIf(Not IsDBNull(fila("ivst")), fila("ivst"), 0))
                    End If
                    ' Only the part of the integrated wage above three UMA is charged. For
                    ' example, with SueldoIntegrado 500, UMA 100, porcExcedente 2 and 14 days:
                    ' (500 - 300) × 0.02 × 14 = 56. A wage below three UMA gives a negative value,
                    ' which is clamped to 0.
                    cuotaExcedente = (sueldoIntegrado - uma * 3) * (porcExcedente / 100) * diasExcedente
                    If cuotaExcedente < 0 Then cuotaExcedente = 0
                    cuotaPD = sueldoIntegrado * (porcPD / 100) * diasPD
                    cuotaGMP = sueldoIntegrado * (porcGMP / 100) * diasGMP
                    ' The IV base is capped at topeIV UMAs. For example, with UMA 100, topeIV 25
                    ' and SueldoIntegrado 3000, the base is 2500. A wage of 2000 would be used as
                    ' is.
                    If trabajador.SueldoIntegrado >= topeIV * uma Then
                        cuotaIV = uma * topeIV * (porcIV / 100) * diasIV
                    Else
                        cuotaIV = trabajador.SueldoIntegrado * (porcIV / 100) * diasIV
                    End If
                    ' The CV base is capped at topeCV UMAs in the same way as IV.
                    If trabajador.SueldoIntegrado >= topeCV * uma Then
                        cuotaCV = uma * topeCV * (porcCV / 100) * diasCV
                    Else
                        cuotaCV = trabajador.SueldoIntegrado * (porcCV / 100) * diasCV
                    End If
                    If cuotaExcedente < 0 Then cuotaExcedente = 0
                    conceptos("52").Total = cuotaExcedente + cuotaPD + cuotaGMP + cuotaIV + cuotaCV
                    ' 52A receives only the IV and CV share, so d_52A must not recalculate it. It
                    ' only overrides the amount when the concept is captured.
                    conceptos("52A").Total = cuotaIV + cuotaCV
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Keeps the 52A amount set by d_52_Imss unless the concept is captured, in which case Cap1
    ''' replaces it. Exempt and taxed are always reset to zero, whether captured or not.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("52A").Capturado Then conceptos("52A").Total = conceptos("52A").Cap1
            conceptos("52A").Exento = 0
            conceptos("52A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' The IMSS refund (52D) is only ever taken from Cap1 when captured. Its exempt and taxed parts
    ''' are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("52D").Capturado Then conceptos("52D").Total = conceptos("52D").Cap1
            conceptos("52D").Exento = 0
            conceptos("52D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Links food vouchers (53) to concept 45 in both directions. A capture sets both to Cap1.
    ''' Otherwise 53 copies the current total of 45, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("53").Capturado Then
                conceptos("53").Total = conceptos("53").Cap1
                conceptos("45").Total = conceptos("53").Cap1
            Else
                conceptos("53").Total = conceptos("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Sets the extraordinary union dues from Cap1 only when captured. Exempt and taxed are always
    ''' zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("53A").Capturado Then conceptos("53A").Total = conceptos("53A").Cap1
            conceptos("53A").Exento = 0
            conceptos("53A").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Union death-benefit dues come only from Cap1 when captured. Otherwise the total is left
    ''' untouched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("53B").Capturado Then conceptos("53B").Total = conceptos("53B").Cap1
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' The death insurance amount comes only from Cap1 when captured. Otherwise the total is left
    ''' untouched.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("53C").Capturado Then conceptos("53C").Total = conceptos("53C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' When not captured, 53D is 0.001 times the 53 total. This applies only for company 002, at
    ''' month-end periods, for factor types SPA, SNA or SMB. For example, a 53 total of 2000 gives
    ''' 2. In any other case the total is left unchanged, and 53 must be computed first.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        Try
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            If conceptos("53D").Capturado Then
                conceptos("53D").Total = conceptos("53D").Cap1
            Else
                ' Trim is applied to ClaveCompania and TipoFactor, so surrounding spaces do not
                ' affect the comparison.
                If trabajador.ClaveCompania.Trim() = "002" And periodo.IsMesFin And (trabajador.TipoFactor.Trim() = "SPA" Or trabajador.TipoFactor.Trim() = "SNA" Or trabajador.TipoFactor.Trim() = "SMB") Then
                    conceptos("53D").Total = conceptos("53").Total * 0.001
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' The savings fund deduction (54) and its mirror (54A) copy concept 42 when not captured.
    ''' Payroll type 6 then zeroes both. A capture with Cap1 equal to 0 leaves both totals as they
    ''' were.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Dim periodo As CLS_PERIODO
        Try
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            If conceptos("54").Capturado Then
                If conceptos("54").Cap1 <> 0 Then
                    conceptos("54").Total = conceptos("54").Cap1
                    conceptos("54A").Total = conceptos("54").Cap1
                End If
            Else
                conceptos("54").Total = conceptos("42").Total
                conceptos("54A").Total = conceptos("42").Total
                If periodo.TipoNomina = 6 Then
                    conceptos("54").Total = 0
                    conceptos("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' The savings fund advance comes only from Cap1 when captured.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("54D").Capturado Then conceptos("54D").Total = conceptos("54D").Cap1
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' When not captured, alimony is delegated to CalculaPensionAlimenticia. It receives the
    ''' combined 51, 51B and 51C totals as deductions, plus the PERC, 51A and 52 totals. This means
    ''' 52 and the 51 family must already be computed. The remaining five arguments are passed as
    ''' zeros.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim deducciones As Double
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        Try
            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            If conceptos("55").Capturado Then
                conceptos("55").Total = conceptos("55").Cap1
            Else
                deducciones = conceptos("51").Total + conceptos("51B").Total + conceptos("51C").Total
                ' Loads the worker's basic kardex before the alimony calculation is requested.
                trabajador.LoadKardexBasico()
                conceptos("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(trabajador.ClaveCompania, trabajador.Clave, CStr(periodo.TipoNomina), periodo.Clave, conceptos("PERC").Total, deducciones, conceptos("51A").Total, conceptos("52").Total, 0, 0, 0, 0, 0)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT credit deduction (56) from the credit type and a credit-day count.
    ''' Type 1 or 4 uses a percentage of the integrated wage, type 2 a fixed monthly amount, and
    ''' type 3 a multiple of UMA or the minimum wage. A captured value takes the first nonzero of
    ''' Cap1 to Cap3. When the INFONAVIT movement type is 1, the total is 0.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim resultado As Object = Nothing
        Dim diaAdicional As Integer
        Dim diasCredito As Double, diasMes As Double, descuentoMensual As Double
        Dim concepto As CLS_CONCEPTO
        Dim salarioBase As Double
        Dim diasAusencia As Integer
        Dim periodo As CLS_PERIODO
        Dim porcentaje As Double = 0
        Dim filas As DataRow(), filasDescuento As DataRow()
        Dim salarioMinimo As Double
        Dim filtro As String
        Dim trabajador As CLS_TRABAJADORc
        Dim vecesSalario As Double
        Try
            periodo = mPERIODO
            trabajador = mTRABAJADOR
            diasMes = DateTime.DaysInMonth(periodo.FechaInicial.Year, periodo.FechaInicial.Month)
            diaAdicional = 0
            ' Uses the same extra-31st-day rule as the IMSS quota. Here the extra day only applies
            ' to the non-proportional day count.
            If diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                diaAdicional = 1
            End If
            concepto = mCONCEPTOS("56")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                ' Credit types other than 1 to 4 leave the concept total unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode, the starting day count is the worker's
                            ' DiasCalculoInfonavit. Each matching absence or incapacity row from
                            ' the credit start through the period end subtracts one day, with a
                            ' floor of 0.
                            diasCredito = mTRABAJADOR.DiasCalculoInfonavit
                            ' Absence rows of type F, O, P, R or S count. The dates are formatted
                            ' as day/month/year text inside the filter.
                            filtro = "(cve146='" & trabajador.Clave.Trim() & "') and (fha194>='" & Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            filas = MOD_TABLAS.gdtFALTAS.Select(filtro)
                            diasAusencia = filas.Length
                            ' Incapacity rows of type I, M or T count toward the absences in the
                            ' same date window.
                            filtro = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim() & "') and (FECHA>='" & Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            filas = MOD_TABLAS.gdtINCAPACIDADES.Select(filtro)
                            diasAusencia += filas.Length
                            diasCredito -= diasAusencia
                            If diasCredito <= 0 Then diasCredito = 0
                        Else
                            ' Outside proportional mode, credit days are the sum of the DNOM,
                            ' DVAC, DIASC, DPEND and SEPD totals plus the extra day.
                            diasCredito = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            diasCredito += diaAdicional
                        End If
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before a fixed cutoff date take their
                            ' percentage from the discount table. The row is found by how many
                            ' minimum wages the integrated wage represents. Later credits use
                            ' ValorCredito directly as the percentage.
                            If DateTime.Compare(trabajador.FechaOtorgamiento, CDate("30/1/1998")) <= 0 Then
                                salarioMinimo = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(trabajador, periodo))
                                vecesSalario = trabajador.SueldoIntegrado / salarioMinimo
                                ' Matches the range whose lower bound is exclusive and upper bound
                                ' inclusive. If no range matches, the percentage stays 0.
                                filasDescuento = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & CStr(vecesSalario) & " AND Rango_superior >= " & CStr(vecesSalario))
                                If filasDescuento.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 picks that column of the
                                    ' matched row. Any other value is used itself as the
                                    ' percentage.
                                    If trabajador.ValorCredito = 20 Then
                                        porcentaje = CDbl(filasDescuento(0)("20%"))
                                    ElseIf trabajador.ValorCredito = 25 Then
                                        porcentaje = CDbl(filasDescuento(0)("25%"))
                                    ElseIf trabajador.ValorCredito = 30 Then
                                        porcentaje = CDbl(filasDescuento(0)("30%"))
                                    Else
                                        porcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcentaje = mTRABAJADOR.ValorCredito
                            End If
                            ' For example, 20 percent of SueldoIntegrado 500 over 15 days: 20 ×
                            ' 500 × 15 / 100 = 1500.
                            concepto.Total = porcentaje * (mTRABAJADOR.SueldoIntegrado * diasCredito) / 100
                            descuentoMensual = mTRABAJADOR.SueldoIntegrado * diasMes * (porcentaje / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 prorates a fixed monthly amount by calendar days. For
                            ' example, 3100 / 31 × 15 = 1500.
                            concepto.Total = mTRABAJADOR.ValorCredito / diasMes * diasCredito
                            descuentoMensual = mTRABAJADOR.ValorCredito
                            descuentoMensual = descuentoMensual / 30 * diasMes
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 uses the UMA only when Aplica_Uma is exactly SI, and the
                            ' Mexico City minimum wage otherwise.
                            salarioBase = CDbl(IIf(trabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                            ' The base times ValorCredito is doubled and spread over the two-month
                            ' day count. For example, 100 × 20 × 2 / 61 × 15 ≈ 983.61.
                            concepto.Total = salarioBase * mTRABAJADOR.ValorCredito * 2 / periodo.Dias_Bim * diasCredito
                            descuentoMensual = salarioBase * mTRABAJADOR.ValorCredito
                            descuentoMensual = descuentoMensual / 30 * diasMes
                        End If
                    End If
                Else
                    concepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' The INFONAVIT refund comes only from Cap1 when captured.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("56B").Capturado Then conceptos("56B").Total = conceptos("56B").Cap1
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' The INFONAVIT adjustment ignores the Capturado flag and takes the first nonzero of Cap1,
    ''' Cap2 and Cap3. When all three are zero, the total is left untouched.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim resultado As Object = Nothing
        Try
            conceptos = mCONCEPTOS
            If conceptos("56A").Cap1 <> 0 Then
                conceptos("56A").Total = conceptos("56A").Cap1
            ElseIf conceptos("56A").Cap2 <> 0 Then
                conceptos("56A").Total = conceptos("56A").Cap2
            ElseIf conceptos("56A").Cap3 <> 0 Then
                conceptos("56A").Total = conceptos("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
        Return resultado
    End Function

#End Region

End Class
