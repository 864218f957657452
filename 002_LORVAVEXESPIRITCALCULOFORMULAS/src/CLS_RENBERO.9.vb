' Computes payroll deduction concepts. Each public function takes the worker, the period and a
' concept collection, and writes its result into the Total of one concept in that collection. The
' functions return no value, so results move only through the shared collection objects. Several
' functions read Totals of other concepts (day counts DNOM, DVAC, DIASC, DPEND, SEPD, earnings 40
' and 41) or monthly accumulations in mANUALES, so those must be filled before these run. Rates
' and rows come from gPARAMS02 and the global tables gdtFALTAS, gdtINCAPACIDADES and
' gdtDESCUENTOsINFONAVIT. Each function catches its own exceptions and shows them in a message
' box, so a failure leaves Total at whatever value it held when the error occurred.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_MAIN
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Sets the Total of concept "56". A captured value takes precedence: the first nonzero of
    ''' Cap1, Cap2, Cap3, or 0 if all are zero. Otherwise, if the movement type is not 1 and the
    ''' credit type is 1 to 4, it finds the days to charge and applies the formula for that credit
    ''' type. For any other credit type, Total keeps its prior value. Credito is a monthly figure
    ''' computed alongside the period amount and stays local.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'bajas
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim dia_bim As Double
        Dim dias_mes As Double
        Dim descontar_dquinc As Double
        Dim _Concepto As CLS_CONCEPTO
        Dim dias_desc As Double
        Dim desc_faltas As Integer
        Dim dias_p As Integer
        Dim xPeriodo As CLS_PERIODO
        Dim porcentaje As Double = 0
        Dim Credito As Double
        Dim Faltas_inca As DataRow()

        'Descuento Infonavit
        Dim DescuentoDelMes As DataRow()
        Dim SalarioMinimoZona As Double
        Dim SueldoDeducible As Double

        Try
            'INICIALIZAMOS VARIABLES LOCALES
            xPeriodo = mPERIODO
            conceptos = mANUALES
            Dim xTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            ' Days in the calendar month of the period's start date (28 to 31). The type 2 formula
            ' divides by it, and the monthly Credito figures multiply by it.
            dias_mes = DateTime.DaysInMonth(xPeriodo.FechaInicial.Year, xPeriodo.FechaInicial.Month)
            dias_p = 0

            'revisamos si se debe descontar un dia por ajuste al calendario de dias del mes
            If dias_mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And xTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                ' This day is added only in the full-credit branch below, not in the proportional
                ' one. It requires a 31-day month, a category starting with Q or M, a month-end
                ' period, factor "C" and PagoConfianza enabled. Example: 15 nomina days become 16.
                dias_p = 1
            End If


            'CALCULAMOS EL CONCEPTO
            _Concepto = mCONCEPTOS.Item("56") 'CREDITO INFONAVIT
            ' When captured, the stored amount replaces the formula entirely, and the worker's
            ' credit data is not read.
            If _Concepto.Capturado Then
                If _Concepto.Cap1 <> 0 Then
                    _Concepto.Total = _Concepto.Cap1
                ElseIf _Concepto.Cap2 <> 0 Then
                    _Concepto.Total = _Concepto.Cap2
                ElseIf _Concepto.Cap3 <> 0 Then
                    _Concepto.Total = _Concepto.Cap3
                Else
                    _Concepto.Total = 0
                End If
            Else
                ' Movement type 1 is treated as a cancelled credit, and the else branch forces
                ' Total to 0.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then

                            ' Proportional mode starts from DiasCalculoInfonavit. It subtracts one
                            ' day for each absence row (types F, O, P, R, S) and each incapacity
                            ' row (types I, M, T) dated from the credit start through the period
                            ' end, and clamps the result at 0. Example: 15 days with 2 absences
                            ' and 1 incapacity gives 12.
                            dias_desc = mTRABAJADOR.DiasCalculoInfonavit
                            Dim filter As String
                            filter = "(cve146='" & xTrabajador.Clave.Trim & "') and (fha194>='" & Format(xTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & "fha194<='" & Format(xPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Faltas_inca = gdtFALTAS.Select(filter)
                            ' Only the number of matching rows counts, so each matching row is one
                            ' day regardless of its other columns.
                            desc_faltas = Faltas_inca.Length
                            filter = "(CLAVE_TRABAJADOR='" & xTrabajador.Clave.Trim & "') and (FECHA>='" & Format(xTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(xPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            Faltas_inca = gdtINCAPACIDADES.Select(filter)
                            desc_faltas = desc_faltas + Faltas_inca.Length
                            dias_desc = dias_desc - desc_faltas
                            If dias_desc <= 0 Then
                                dias_desc = 0
                            End If

                        Else 'descuento el credito completo
                            ' Full mode charges every paid day of the period. These five day-count
                            ' concepts must already hold their Totals for this worker, or the sum
                            ' is short.
                            dias_desc = (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total)
                            dias_desc = dias_desc + dias_p
                        End If

                        'obtencion de credito
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then  '(CEROU OTORGÓ CRÉDITO ANTES DEL 30 DE ENERO DE 1998 ) SU ORIGEN ERA EN % CONVERTIDO A PESOS

                            ' For types 1 and 4, a grant date on or before the cutoff uses the
                            ' range table below. A later grant uses ValorCredito directly as the
                            ' percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= New Date(1998, 1, 30) Then  'MENOR O IGUAL
                                'PASO 1
                                SalarioMinimoZona = CDbl(GetSalarioMinimo_(xTrabajador, xPeriodo))
                                ' Expresses the integrated daily salary as a multiple of the zone
                                ' minimum wage. Example: 600 / 200 = 3.
                                SueldoDeducible = mTRABAJADOR.SueldoIntegrado / SalarioMinimoZona
                                'PASO 2
                                'BUSCAMOS EL DESCUENTO DE CREDITOS ADQUIRIDOS ANTES DEL 3 DE FEBRERO DE 1992 (ANTES DEL 30 DE ENERO DE 1998)
                                DescuentoDelMes = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SueldoDeducible & " AND Rango_superior >= " & SueldoDeducible)

                                'CALCULAMOS BAJO LA TABLA ANTERIOR
                                If DescuentoDelMes.Length > 0 Then
                                    ' The table row whose range contains the multiple (lower bound
                                    ' exclusive, upper inclusive) supplies the column matching
                                    ' ValorCredito 20, 25 or 30. Any other ValorCredito is used as
                                    ' the percentage itself. If no row matches, porcentaje stays 0
                                    ' and Total becomes 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        porcentaje = DescuentoDelMes(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        porcentaje = DescuentoDelMes(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        porcentaje = DescuentoDelMes(0).Item("30%")
                                    Else
                                        porcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else   'CalculoINFONAVIT_S_Intervalos

                                'BUSCAMOS EN LA TABLA DE AÑOS LA SITUACION DE ÉL SOCIO PARA DETERMINAR EL PORCIENTO DE DESCUENTO
                                porcentaje = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage of integrated salary over the days charged. Example: 20 ×
                            ' (500 × 15) / 100 = 1500.
                            _Concepto.Total = ((porcentaje) * (mTRABAJADOR.SueldoIntegrado * (dias_desc))) / 100
                            ' The same percentage over the whole month. Example: 500 × 31 × 0.20 =
                            ' 3100.
                            Credito = ((mTRABAJADOR.SueldoIntegrado * dias_mes)) * (porcentaje / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'el credito es en pesos y en dias  (DICIEMBRE 1, 2009 EXISTE ESTE CONCEPTO ) SU ORIGEN ERA UN % CONVERTIDO A SALARIO MÍNIMO CONVERTIDO A PESOS

                            ' Type 2 treats ValorCredito as a monthly amount spread over the
                            ' actual days of the month. Example: 3100 / 31 × 15 = 1500.
                            _Concepto.Total = (mTRABAJADOR.ValorCredito / dias_mes) * dias_desc
                            Credito = mTRABAJADOR.ValorCredito
                            ' Rescales the monthly value from a 30-day base to the real month
                            ' length. Example: 3000 / 30 × 31 = 3100.
                            Credito = (Credito / 30) * dias_mes

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then 'el credito es en VSM y en dias (ENERO DE 2016)
                            'CREDITO:
                            'PRIMERO SE CALCULA EN UMA EN PROPORCION A LOS DIAS DEL BIMESTRE (dias_bim). SE OBTIENE EN PESOS
                            dia_bim = IIf(xTrabajador.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Type 3 takes the daily base (UMA when Aplica_Uma is "SI", otherwise
                            ' SalarioMinimoDf), multiplies it by ValorCredito and by 2, spreads
                            ' that over the period's Dias_Bim, and charges the days. Example: 100
                            ' × 30 × 2 / 61 × 15 ≈ 1475.41.
                            _Concepto.Total = (dia_bim * mTRABAJADOR.ValorCredito * 2) / xPeriodo.Dias_Bim * dias_desc

                            'PARA EL SALDO
                            'AQUI SE CALCULA EL VALOR MENSUAL DEL CREDITO, PREVIO A CALCULARLO PROPORCIONAL PARA EL PERIODO, SE TOMA SU VALOR MENSUAL
                            Credito = dia_bim * mTRABAJADOR.ValorCredito
                            ' Monthly value of ValorCredito base days, rescaled from 30 to the
                            ' month's days. Example: 100 × 30 / 30 × 31 = 3100.
                            Credito = (Credito / 30) * dias_mes

                        End If

                    End If
                Else 'SI ES MOVIMIENTO DEL CREDIT INFONAVIT ES DE BAJA
                    ' A cancelled credit always yields 0, even if day counts are present.
                    _Concepto.Total = 0

                End If
            End If

        Catch exm As Exception
            ' The message names the concept so the failing formula can be identified. Execution
            ' continues with the next caller step.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & exm.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets Total from Cap1 only when the concept is captured. Otherwise Total keeps its prior
    ''' value, because nothing computes this concept from worker data.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO BASE: DESCUENTO INFONAVIT BIMESTRAL	 PARA AQUELLOS CASOS EN LOS QUE LA EMPRESA DECIDE DESCONTAR TODO EN UNO SOLO DE LOS CUATRO MESES DEL BIMESTRE
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            xConceptos = mCONCEPTOS
            Dim xTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPeriodo As CLS_PERIODO = mPERIODO
            If xConceptos.Item("56B").Capturado Then
                xConceptos.Item("56B").Total = xConceptos.Item("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. If all three are
    ''' zero, Total is left unchanged rather than reset to 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO BASE: CREDITO INFONAVIT COMPLEMENTO
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            xConceptos = mCONCEPTOS
            If xConceptos.Item("56A").Cap1 <> 0 Then
                xConceptos.Item("56A").Total = xConceptos.Item("56A").Cap1
            ElseIf xConceptos.Item("56A").Cap2 <> 0 Then
                xConceptos.Item("56A").Total = xConceptos.Item("56A").Cap2
            ElseIf xConceptos.Item("56A").Cap3 <> 0 Then
                xConceptos.Item("56A").Total = xConceptos.Item("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Same precedence as concept 56A: the first nonzero capture wins, and all-zero captures leave
    ''' Total untouched.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'CONCEPTO BASE: CREDITO INFONAVIT COMPLEMENTO
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            xConceptos = mCONCEPTOS
            'PROCESO
            If xConceptos.Item("56C").Cap1 <> 0 Then
                xConceptos.Item("56C").Total = xConceptos.Item("56C").Cap1
            ElseIf xConceptos.Item("56C").Cap2 <> 0 Then
                xConceptos.Item("56C").Total = xConceptos.Item("56C").Cap2
            ElseIf xConceptos.Item("56C").Cap3 <> 0 Then
                xConceptos.Item("56C").Total = xConceptos.Item("56C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues for concept "58". A captured Cap1 wins. Otherwise there are two cases. The first
    ''' applies to a factor "S" worker of a company outside the listed set when CuotaSindicalMonto
    ''' is nonzero, or to any company 005 worker outside branch 005; either gets the flat
    ''' CuotaSindicalMonto. The second applies to remaining factor "S" workers, who get a
    ''' per-company rule. Other workers keep their prior Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'bajas
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Dim SalarioMinimoZona As Double

        Try
            xConceptos = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            conceptos = mANUALES
            SalarioMinimoZona = gPARAMS02.SalarioMinimoZona
            If xConceptos.Item("58").Capturado Then
                xConceptos.Item("58").Total = xConceptos.Item("58").Cap1
            Else
                'REALIZAMOS LAS VALIDACIONES PARA SABER EL CASO EN QUE SE DEBE APLICAR
                'SI SE USA POR DEFAULT Y SI ESTA INTEGRADO A NÓMINA
                If (Trabajador.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And ((Trabajador.ClaveCompania.Trim <> "001") And (Trabajador.ClaveCompania.Trim <> "002") And (Trabajador.ClaveCompania.Trim <> "003") And (Trabajador.ClaveCompania.Trim <> "004") And (Trabajador.ClaveCompania.Trim <> "006") And (Trabajador.ClaveCompania.Trim <> "012"))) Or (Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim <> "005") Then
                    xConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf Trabajador.CategoriaFactor.Trim = "S" Then   'YA NO ESTA INTEGRADO A NÓMINA ESTE CONCETO
                    'COMPAÑÍA 001
                    If Trabajador.ClaveCompania.Trim = "001" And Mid(Trabajador.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        ' Company 001, except TipoTrabajador starting with "SM": 3% of daily
                        ' salary per nomina day. Example: 300 × 0.03 × 15 = 135.
                        xConceptos.Item("58").Total = Trabajador.SueldoDiario * 0.03 * xConceptos.Item("DNOM").Total
                    End If

                    'COMPAÑÍA 002
                    If Trabajador.ClaveCompania.Trim = "002" And Mid(Trabajador.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        ' Company 002, except TipoTrabajador starting with "SM": 2% of daily
                        ' salary per nomina day. Example: 300 × 0.02 × 15 = 90.
                        xConceptos.Item("58").Total = Trabajador.SueldoDiario * 0.02 * xConceptos.Item("DNOM").Total
                    End If

                    'COMPAÑÍA 003
                    If Trabajador.ClaveCompania.Trim = "003" Then
                        ' Company 003 also counts vacation and pending days and has no "SM"
                        ' exclusion. Example: 300 × 0.03 × (15 + 2 + 1) = 162.
                        xConceptos.Item("58").Total = Trabajador.SueldoDiario * 0.03 * (xConceptos.Item("DNOM").Total + xConceptos.Item("DVAC").Total + xConceptos.Item("DPEND").Total)
                    End If

                    'COMPAÑÍA 004 NO ES "SMA"
                    If Trabajador.ClaveCompania.Trim = "004" And Trabajador.TipoTrabajador.Trim <> "SMA" And Periodo.IsMesInicio Then
                        ' Company 004 non-"SMA" workers are charged the flat amount in the period
                        ' that starts a month.
                        xConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    'COMPAÑÍA 004 NO ES "SMA"   'PARA EL QUINCENAL
                    If Trabajador.ClaveCompania.Trim = "004" And Trabajador.TipoTrabajador.Trim <> "SMA" And (Not (conceptos.Item("58").AcumuladoMensual <> 0)) And Periodo.IsMesFin Then
                        ' At month end the flat amount is charged only if nothing for "58" has
                        ' accumulated this month in mANUALES, so at most one charge lands per
                        ' month across the two rules.
                        xConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    'COMPAÑÍA 005 SUCURSAL 005
                    If Trabajador.ClaveCompania.Trim = "005" And Trabajador.ClaveSucursal.Trim = "005" And Periodo.IsMesFin Then
                        ' Company 005 branch 005 reaches this rule only when CuotaSindicalMonto is
                        ' 0, because a nonzero amount already matched the first condition. In that
                        ' case Total becomes 0 at month end.
                        xConceptos.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If

                    'COMPAÑÍA 006
                    If Trabajador.ClaveCompania.Trim = "006" Then
                        ' Company 006: 2% of daily salary per nomina day, with no worker-type
                        ' exclusion.
                        xConceptos.Item("58").Total = Trabajador.SueldoDiario * 0.02 * xConceptos.Item("DNOM").Total
                    End If

                    'COMPAÑÍA 012
                    If Trabajador.ClaveCompania.Trim = "012" Then
                        ' Company 012 gets a fixed half of the zone minimum wage from gPARAMS02,
                        ' regardless of days worked. Example: 200 / 2 = 100.
                        xConceptos.Item("58").Total = SalarioMinimoZona / 2
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Concept "58A" applies only to companies 009 and 012 with factor "S". A captured Cap1 wins.
    ''' At month end it tops the monthly accumulation up to 69; otherwise it charges 34.5. Example:
    ''' 34.5 already accumulated gives 34.5 at month end. If 69 or more has accumulated, the else
    ''' branch still charges 34.5.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'SE OCUPA PRETENDIENDO A MANUALES
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            xConceptos = mCONCEPTOS
            conceptos = mANUALES
            Dim xPeriodo As CLS_PERIODO = mPERIODO
            Dim xTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            If xTrabajador.ClaveCompania.Trim = "009" Or xTrabajador.ClaveCompania.Trim = "012" Then
                If xTrabajador.CategoriaFactor.Trim = "S" Then
                    If xConceptos.Item("58A").Capturado Then
                        xConceptos.Item("58A").Total = xConceptos.Item("58A").Cap1
                    ElseIf xPeriodo.IsMesFin And conceptos.Item("58A").AcumuladoMensual < 69 Then
                        ' Example: an accumulation of 20 gives 69 − 20 = 49.
                        xConceptos.Item("58A").Total = 69 - conceptos.Item("58A").AcumuladoMensual
                    Else
                        xConceptos.Item("58A").Total = 34.5
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as concept 58A for concept "58B", with a monthly ceiling of 5 (20 / 4) and a
    ''' per-period amount of 2.5 (5 / 2). Example: 2.5 accumulated at month end gives 2.5; nothing
    ''' accumulated gives 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS

        Try
            xConceptos = mCONCEPTOS
            conceptos = mANUALES
            Dim xPeriodo As CLS_PERIODO = mPERIODO
            Dim xTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            If xTrabajador.ClaveCompania.Trim = "009" Or xTrabajador.ClaveCompania.Trim = "012" Then
                If xTrabajador.CategoriaFactor.Trim = "S" Then
                    If xConceptos.Item("58B").Capturado Then
                        xConceptos.Item("58B").Total = xConceptos.Item("58B").Cap1
                    ElseIf xPeriodo.IsMesFin And conceptos.Item("58B").AcumuladoMensual < (20 / 4) Then
                        xConceptos.Item("58B").Total = (20 / 4) - conceptos.Item("58B").AcumuladoMensual
                    Else
                        xConceptos.Item("58B").Total = 5 / 2
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'descansadas
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim salario_minimo As Double
        Dim SalarioMinimoDf As Double
        Dim salario_minimo2 As Double
        Dim xPeriodo As CLS_PERIODO
        Dim xTrabajador As CLS_TRABAJADORc
        Try
            conceptos = mCONCEPTOS
            xTrabajador = mTRABAJADOR
            xPeriodo = mPERIODO
            SalarioMinimoDf = gPARAMS02.SalarioMinimoDf
            salario_minimo = SalarioMinimoDf * 2
            salario_minimo2 = salario_minimo * 1.2

            ' Resetting first makes a non-captured worker without factor "C" end at 0 instead of
            ' keeping a previous Total.
            conceptos.Item("59").Total = 0
            If conceptos.Item("59").Capturado Then
                If conceptos.Item("59").Cap1 <> 0 Then
                    conceptos.Item("59").Total = conceptos.Item("59").Cap1
                ElseIf conceptos.Item("59").Cap2 <> 0 Then
                    ' Cap2 is a count multiplied by the Alimentos rate. Example: 10 × 45 = 450.
                    conceptos.Item("59").Total = (conceptos.Item("59").Cap2 * gPARAMS02.Alimentos)
                Else
                    conceptos.Item("59").Total = 0
                End If
            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                ' Factor "C" workers repay exactly what concepts 40 and 41 paid, so those Totals
                ' must already be computed.
                conceptos.Item("59").Total = conceptos.Item("40").Total + conceptos.Item("41").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCANSADA
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Dim xTrabajador As CLS_TRABAJADORc
        Try
            xConceptos = mCONCEPTOS
            xTrabajador = mTRABAJADOR
            ' Reset so that only captured values or the company 005 branch 005 rule produce a
            ' nonzero amount.
            xConceptos.Item("60A").Total = 0
            If xConceptos.Item("60A").Capturado Then
                xConceptos.Item("60A").Total = xConceptos.Item("60A").Cap1
            Else
                If xTrabajador.CategoriaFactor.Trim = "S" Then
                    If (xTrabajador.ClaveCompania.Trim = "005" And xTrabajador.ClaveSucursal.Trim = "005") Then
                        ' Flat amount from gPARAMS02 for factor "S" workers of company 005 in
                        ' branch 005.
                        xConceptos.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCANSADAs
        'bajas
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Dim xTrabajador As CLS_TRABAJADORc

        Try
            xTrabajador = mTRABAJADOR
            xConceptos = mCONCEPTOS
            ' Always recomputed, with no Capturado check: Cap1 days of daily salary plus a fixed
            ' Cap2 amount. Example: 300 × 2 + 100 = 700. All-zero captures give 0.
            xConceptos.Item("61").Total = ((xTrabajador.SueldoDiario * xConceptos.Item("61").Cap1) + xConceptos.Item("61").Cap2)
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCANSADAs

        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            xConceptos = mCONCEPTOS
            ' Only a captured Cap1 sets the amount. Otherwise Total keeps its prior value.
            If xConceptos.Item("63").Capturado Then
                xConceptos.Item("63").Total = xConceptos.Item("63").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try


    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCANSADAs
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            xConceptos = mCONCEPTOS
            ' Only a captured Cap1 sets the amount. Otherwise Total keeps its prior value.
            If xConceptos.Item("65").Capturado Then
                xConceptos.Item("65").Total = xConceptos.Item("65").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'FUNERALES 65a
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Dim xTrabajador As CLS_TRABAJADORc
        Try
            xConceptos = mCONCEPTOS
            xTrabajador = mTRABAJADOR

            ' A captured Cap1 wins. Otherwise a factor "S" worker of company 001 who is not "SMA"
            ' is charged a fixed 5, and anyone else keeps the prior Total.
            If xConceptos.Item("65A").Capturado Then
                xConceptos.Item("65A").Total = xConceptos.Item("65A").Cap1
            Else
                If xTrabajador.CategoriaFactor.Trim = "S" And xTrabajador.ClaveCompania.Trim = "001" And xTrabajador.TipoTrabajador.Trim <> "SMA" Then
                    xConceptos.Item("65A").Total = 5
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DESCANSADAs
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            xConceptos = mCONCEPTOS
            ' Only a captured Cap1 sets the amount. Otherwise Total keeps its prior value.
            If xConceptos.Item("65B").Capturado Then
                xConceptos.Item("65B").Total = xConceptos.Item("65B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'bajas
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            xConceptos = mCONCEPTOS
            ' Only a captured Cap1 sets the amount. Otherwise Total keeps its prior value.
            If xConceptos.Item("65C").Capturado Then
                xConceptos.Item("65C").Total = xConceptos.Item("65C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'bajas
        Dim xConceptos As CLS_COLLECTION_CONCEPTOS
        Try
            xConceptos = mCONCEPTOS
            ' Only a captured Cap1 sets the amount. Otherwise Total keeps its prior value.
            If xConceptos.Item("65F").Capturado Then
                xConceptos.Item("65F").Total = xConceptos.Item("65F").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
