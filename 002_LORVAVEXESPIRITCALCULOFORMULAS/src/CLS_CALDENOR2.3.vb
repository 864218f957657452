' Computes perception entries for one worker and one period by reading and writing a shared
' concept collection keyed by codes such as "20", "21", "PGR1" and "EXEN". Each method takes the
' worker, the period and the collection. It derives an entry's Total from captured values (Cap1,
' Cap2, Cap3), the daily wage or rows of dbTIPOSINTEGRACION, then splits that Total into Exento
' and Gravado. Several methods add into the running totals "PGR1" and "EXEN" with +=, so each must
' run only once per calculation. The "21" methods read "20" and "20A", so those entries must be
' settled first, and results travel only through the collection.
Imports CoreLocal.Db.Compac
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data
Imports System.Data.SqlClient
Imports Procnasa
Imports System.Windows.Forms
Imports System


Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO


#Region "Percepcion"

#Region "METODOS...ING"

    ''' <summary>
    ''' When "20" is captured, a nonzero Cap1 is multiplied by the daily wage and copied into
    ''' "DVAC".Cap1; a zero Cap1 makes Cap2 the amount. When "20" is not captured, "DVAC".Total
    ''' drives it: e.g. 3 at a wage of 400 gives 1200, and Cap1 becomes 3. If neither applies, Total
    ''' keeps whatever it already held. The whole Total is Gravado and is added to "PGR1".
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oConceptos("20").Capturado Then
                If oConceptos("20").Cap1 <> 0 Then
                    oConceptos("20").Total = oConceptos("20").Cap1 * oTrabajador.SueldoDiario
                    oConceptos("DVAC").Cap1 = oConceptos("20").Cap1
                Else
                    oConceptos("20").Total = oConceptos("20").Cap2
                End If
            Else
                ' A zero or negative "DVAC".Total skips this, leaving both Total and Cap1 of "20"
                ' unchanged.
                If oConceptos("DVAC").Total > 0 Then
                    oConceptos("20").Total = oTrabajador.SueldoDiario * oConceptos("DVAC").Total
                    oConceptos("20").Cap1 = oConceptos("DVAC").Total
                End If
            End If

            ' Adding runs after Total is settled, so a second call for the same calculation would
            ' add "20" into "PGR1" twice.
            oConceptos("PGR1").Total += oConceptos("20").Total
            oConceptos("20").Exento = 0
            oConceptos("20").Gravado = oConceptos("20").Total - oConceptos("20").Exento
        Catch ex As Exception
            ' The error is shown and swallowed, so any writes made before the failure stay in the
            ' collection, and the caller gets no error.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds a rate from dbTIPOSINTEGRACION: the row for the worker type and seniority gives
    ''' dias_vacaciones, and the rate is that divided by 365. The amount is rate × (DNOM + DPEND +
    ''' dias_bo) × daily wage; e.g. 12 days gives 12/365, and 15 days at a wage of 365 then yield
    ''' 180. With no matching row the rate and the Total are 0. The rate is also written into
    ''' "21".Cap1 and "21" is marked captured, which later sends p_21_PRIMA_VACACIONAL_ into its
    ''' captured branch.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim rTipoIntegracion() As DataRow
            Dim iDiasv, antiguedad As Integer
            Dim prima, primavac As Double
            Dim iAntiguedad As Integer
            Dim diasaniomes As Integer
            Dim dias_bo As Integer = 0
            diasaniomes = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            ' dias_bo adds one day only if every test holds: FechaInicial's month has 31 days, the
            ' period category starts with "Q", the period closes the month, the trimmed worker
            ' type starts with "C" and PagoConfianza is set.
            If diasaniomes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin = True And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                dias_bo = 1
            End If
            ' Completed years of service, plus 1. A December hire with a period ending in
            ' January a month later has 0 completed years, so the lookup uses seniority 1.
            iAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Apostrophes in the worker type are doubled so the DataTable.Select filter stays
            ' well-formed, and the seniority is compared as a quoted value.
            rTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & iAntiguedad & "'")
            iDiasv = 0
            primavac = 0
            prima = 0
            ' Only the first matching row is used if several match.
            If rTipoIntegracion.Length > 0 Then
                iDiasv = rTipoIntegracion(0).Item("dias_vacaciones")
                primavac = rTipoIntegracion(0).Item("porcentaje_prima")
                prima = iDiasv / 365
            End If
            oConceptos("21").Cap1 = prima
            oConceptos("21").Capturado = True
            oConceptos("20A").Cap1 = prima
            oConceptos("20A").Total = prima * (oConceptos("DNOM").Total + oConceptos("DPEND").Total + dias_bo) * oTrabajador.SueldoDiario
            oConceptos("20A").Exento = 0
            oConceptos("20A").Gravado = oConceptos("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When "21" is captured, Total is Cap1 × daily wage × f_pvaca/100, else Cap2, else 0, and the
    ''' exempt part is capped at dblUnidadesMedida. Unlike the delegates, this branch does not add
    ''' into "EXEN". When not captured, control passes to one of three methods. Company "003" with
    ''' CategoriaFactor "C" goes to the anniversary method. Other companies choose by
    ''' TipoPrimaVacacional "P", "A" or "C". Any other combination leaves "21" untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The cap is 15 times UMA_Diario or SalarioMinimoDf, chosen by Exento_UMA; e.g.
            ' UMA_Diario = 100 gives 1500. IIf evaluates both products before choosing.
            Dim dblUnidadesMedida As Double = IIf(oConceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'PRIMERO PORQUE A LO MEJOR PUDO HABER SIDO EDITADO
            If oConceptos("21").Capturado Then
                If oConceptos("21").Cap1 <> 0 Then
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oTrabajador.f_pvaca / 100)
                Else
                    If oConceptos("21").Cap2 <> 0 Then
                        oConceptos("21").Total = oConceptos("21").Cap2
                    Else
                        oConceptos("21").Total = 0
                    End If
                End If

                oConceptos("EX21").Total = 0
                If oConceptos("21").Total <> 0 Then
                    ' When the cap exceeds Total, all of Total is exempt and Gravado is 0.
                    ' Otherwise exactly the cap is exempt: a Total of 2000 with a cap of 1500
                    ' leaves 500 Gravado.
                    If dblUnidadesMedida > oConceptos("21").Total Then
                        oConceptos("EX21").Total = oConceptos("21").Total
                        oConceptos("PGR1").Total += oConceptos("21").Total - dblUnidadesMedida
                        oConceptos("21").Exento = oConceptos("21").Total
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    Else
                        oConceptos("EX21").Total = dblUnidadesMedida
                        oConceptos("21").Exento = dblUnidadesMedida
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    End If
                End If
            Else

                If oTrabajador.ClaveCompania.Trim = "003" And oTrabajador.CategoriaFactor.Trim = "C" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
                End If
                If oTrabajador.ClaveCompania.Trim <> "003" Then
                    ' The key is compared without trimming, so a padded value matches none of the
                    ' three and nothing is calculated.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        'PRIMA PROPORCIONAL
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        'POR ANIVERSARIO
                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        'CAPTURADA
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When "21" is not captured, Total is ("20" + "20A") × f_pvaca/100; e.g. 1200 + 180 at 25
    ''' gives 345, and Cap1 becomes the sum of both Cap1 values. When it is captured, Cap1, Cap2 and
    ''' Cap3 are tried in order, and Cap3 is a percentage over the same base. The exempt split then
    ''' depends on whether annual totals are given. Last, "EX21" is added into "EXEN".
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim oConceptoAnual As CLS_CONCEPTO
            Dim dblExento As Double
            Dim dblUnidadesMedida As Double = IIf(oConceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If oConceptos("21").Capturado Then
                If oConceptos("21").Cap1 <> 0 Then
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oTrabajador.f_pvaca / 100)
                Else
                    If oConceptos("21").Cap2 <> 0 Then
                        oConceptos("21").Total = oConceptos("21").Cap2
                    Else
                        ' e.g. Cap3 = 30 over a base of 1000 gives 300.
                        If oConceptos("21").Cap3 <> 0 Then
                            oConceptos("21").Total = (oConceptos("20").Total + oConceptos("20A").Total) * (oConceptos("21").Cap3 / 100)
                        Else
                            oConceptos("21").Total = 0
                        End If
                    End If
                End If
            Else
                oConceptos("21").Total = (oConceptos("20").Total + oConceptos("20A").Total) * (oTrabajador.f_pvaca / 100)
                oConceptos("21").Cap1 = oConceptos("20").Cap1 + oConceptos("20A").Cap1
            End If

            ' With annual totals, the remaining yearly exemption is the cap minus what "EX21" has
            ' accumulated so far, reset to the full cap in the year's first period. e.g. a cap of
            ' 1500 with 1200 accumulated leaves 300, so a Total of 345 yields Exento 300 and
            ' Gravado 45.
            If Not oConceptosAnuales Is Nothing Then
                oConceptoAnual = oConceptosAnuales("EX21")
                If oPeriodo.IsAnioInicio Then
                    dblExento = dblUnidadesMedida
                Else
                    If dblUnidadesMedida.ToString = oConceptoAnual.AcumuladoAnual.ToString Then
                        dblExento = 0
                    Else
                        dblExento = dblUnidadesMedida - oConceptoAnual.AcumuladoAnual
                    End If
                End If
                ' A negative remainder means the yearly cap is already used up, and it is treated
                ' as no exemption left.
                If dblExento < 0 Then dblExento = 0
                ' A remainder larger than Total makes the whole Total exempt, so Exento never
                ' exceeds the amount paid in this branch.
                If dblExento > oConceptos("21").Total Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    If dblExento > 0 Then
                        oConceptos("EX21").Total = dblExento
                        oConceptos("21").Exento = dblExento
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    Else
                        oConceptos("EX21").Total = 0
                        oConceptos("21").Exento = 0
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    End If
                End If
            Else
                ' Without annual totals, the single-period cap applies, and a positive Total below
                ' the cap is fully exempt.
                If dblUnidadesMedida > oConceptos("21").Total And oConceptos("21").Total > 0 Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("PGR1").Total += oConceptos("21").Total - dblUnidadesMedida
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    oConceptos("EX21").Total = dblUnidadesMedida
                    oConceptos("21").Exento = dblUnidadesMedida
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                End If
            End If
            'SUMA EXENTOS
            oConceptos("EXEN").Total += oConceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Company "003" with CategoriaFactor "S" is passed to the proportional method, which also adds
    ''' into "EXEN". Otherwise the amount is paid only in a period whose window contains this year's
    ''' anniversary of the hire date. The window is the period itself for Frecuencia_PrimaVac "PA",
    ''' or the whole MesAcumula month for "IM" and "FM". That month counts only in its first or last
    ''' period respectively. Outside the window "21" is left as it was.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim oConceptoAnual As CLS_CONCEPTO

            Dim rTipoIntegracion() As DataRow
            Dim dFechaIngreso As Date
            Dim dFechaAninversario As Date
            Dim Anios As Double
            Dim Vaca_Pend As Integer = 0
            Dim PVac_Pend As Integer = 0
            Dim dblExento, dblUnidadesMedida As Double
            Dim dutFechaAni, Fecha_Antig As String
            Dim amtfiltro As String
            Dim dFechaInicial As Date
            Dim dFechaFinal As Date
            Dim dts As DateTime
            Dim vacantiguedad As Integer
            Dim Pvacantiguedad As Integer

            Dim bRegion As Boolean = False

            If oTrabajador.ClaveCompania.Trim = "003" And oTrabajador.CategoriaFactor = "S" Then


                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTrabajador, oPeriodo, oConceptos, oConceptosAnuales)

            Else
                'Buscar en vacaciones las vacaciones dependiendo de los años laborados 

                dblUnidadesMedida = IIf(oConceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' A FechaIngreso equal to the default Date falls back to FechaAlta.
                dFechaIngreso = IIf(oTrabajador.FechaIngreso = Nothing, oTrabajador.FechaAlta, oTrabajador.FechaIngreso)

                ' A hire on 29/2 is moved to 28/2 when the period is not in a leap year, so the
                ' anniversary text below names a real day.
                If Not oPeriodo.IsBisiesto And dFechaIngreso.Day.ToString() = "29" And dFechaIngreso.Month.ToString() = "2" Then
                    dFechaIngreso = dFechaIngreso.AddDays(-1)
                End If
                ' The anniversary is built as day/month/Ejercicio text. CDate parses it with the
                ' current culture, so this and the month bounds below expect a day-first date
                ' order.
                dutFechaAni = (dFechaIngreso.Day).ToString & "/" & (dFechaIngreso.Month).ToString & "/" & oPeriodo.Ejercicio.ToString().Trim

                ' Any Frecuencia_PrimaVac other than "PA", "IM" or "FM" leaves bRegion False, so
                ' no amount is calculated in any period.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                    dFechaInicial = oPeriodo.FechaInicial
                    dFechaFinal = oPeriodo.FechaFinal
                    bRegion = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    ' The month window runs from day 1 to Dias_Mes of MesAcumula in Ejercicio,
                    ' whatever the period's own dates are.
                    dFechaInicial = CDate("1" & "/" & oPeriodo.MesAcumula & "/" & oPeriodo.Ejercicio)
                    dFechaFinal = CDate(oPeriodo.Dias_Mes & "/" & oPeriodo.MesAcumula & "/" & oPeriodo.Ejercicio)

                    ' With "IM" or "FM", every period of the month gets the same window, but only
                    ' the first or last one may pay.
                    If oPeriodo.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                        bRegion = True
                    End If
                    If oPeriodo.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                        bRegion = True
                    End If

                End If

                vacantiguedad = oTrabajador.f_vaca
                Pvacantiguedad = oTrabajador.f_pvaca

                ' e.g. with a hire on 10/3 of an earlier year and a window from 1/3 to 15/3, the
                ' anniversary 10/3 lies inside and the amount is paid. A hire date on or after the
                ' window start never qualifies, so nothing is paid in the hiring year.
                If bRegion = True And ((dFechaIngreso < dFechaInicial) And (dFechaInicial <= CDate(dutFechaAni)) And (dFechaFinal >= CDate(dutFechaAni))) Then

                    Anios = DateDiff(DateInterval.Day, dFechaIngreso, oPeriodo.FechaInicial.AddMonths(-2)) / 365
                    Anios = Decimal.Truncate(Anios)
                    Anios = Anios + 1
                    ' The amount uses f_vaca and f_pvaca from the worker rather than
                    ' dbTIPOSINTEGRACION; e.g. 12 × 400 × 25/100 = 1200, with Cap1 holding 12.
                    oConceptos("21").Total = vacantiguedad * oTrabajador.SueldoDiario * (Pvacantiguedad / 100)
                    oConceptos("21").Cap1 = vacantiguedad

                    ' For company "009", Cap3 holds the amount divided by 365, and Total becomes
                    ' Cap3 times DiasPV. DiasPV counts days from a fixed start date to the hire
                    ' anniversary in the current calendar year, taken from DateTime.Now rather
                    ' than Ejercicio. DiasPV is zeroed when FechaFinal falls before that
                    ' anniversary.
                    If oTrabajador.ClaveCompania.Trim = "009" Then
                        oConceptos("21").Cap3 = oConceptos("21").Total / 365
                        Dim DiasPV As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(dFechaIngreso.Day.ToString() & "/" & dFechaIngreso.Month.ToString() & "/" & DateTime.Now.Year.ToString())) * If(oPeriodo.FechaFinal >= CDate(dFechaIngreso.Day.ToString() & "/" & dFechaIngreso.Month.ToString() & "/" & DateTime.Now.Year.ToString()), 1, 0)
                        oConceptos("21").Total = oConceptos("21").Cap3 * DiasPV
                    End If

                    ' This uses the same remaining-yearly-cap split as the proportional method,
                    ' based on the "EX21" annual accumulation.
                    If Not oConceptosAnuales Is Nothing Then
                        oConceptoAnual = oConceptosAnuales("EX21")
                        If oPeriodo.IsAnioInicio Then
                            dblExento = dblUnidadesMedida
                        Else
                            If dblUnidadesMedida.ToString.Trim = oConceptoAnual.AcumuladoAnual.ToString.Trim Then
                                dblExento = 0
                            Else
                                dblExento = dblUnidadesMedida - oConceptoAnual.AcumuladoAnual
                            End If
                        End If
                        If dblExento < 0 Then
                            dblExento = 0
                        End If
                        If dblExento > oConceptos("21").Total Then
                            oConceptos("EX21").Total = oConceptos("21").Total
                            oConceptos("21").Exento = oConceptos("21").Total
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        Else
                            If dblExento > 0 Then
                                oConceptos("EX21").Total = dblExento
                                oConceptos("21").Exento = dblExento
                                oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                            ElseIf dblExento = 0 Then
                                oConceptos("EX21").Total = 0
                                oConceptos("21").Exento = 0
                                oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                            End If
                        End If
                    Else
                        If (dblUnidadesMedida > oConceptos("21").Total) And (oConceptos("21").Total > 0) Then
                            oConceptos("EX21").Total = dblUnidadesMedida
                            oConceptos("PGR1").Total += oConceptos("21").Total - dblUnidadesMedida
                            oConceptos("21").Exento = dblUnidadesMedida
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        Else
                            oConceptos("EX21").Total = oConceptos("21").Total
                            oConceptos("21").Exento = oConceptos("21").Total
                            oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                        End If
                    End If
                End If

                ' This add runs whether or not the window matched, so any "EX21" value already in
                ' the collection is still added into "EXEN".
                oConceptos("EXEN").Total += oConceptos("EX21").Total

            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is set only when "21" is captured. A nonzero Cap1 is multiplied by the daily wage and
    ''' by f_pvaca, which is also stored in Cap2 and divided by 100. A zero Cap1 makes Cap3 the
    ''' amount. When not captured, Total keeps its prior value and only the exempt split runs.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim oConceptoAnual As CLS_CONCEPTO
            Dim dblExento As Double
            Dim dblUnidadesMedida As Double = IIf(oConceptos("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If oConceptos("21").Capturado Then
                If oConceptos("21").Cap1 <> 0 Then
                    oConceptos("21").Cap2 = oTrabajador.f_pvaca
                    oConceptos("21").Total = oConceptos("21").Cap1 * oTrabajador.SueldoDiario * (oConceptos("21").Cap2 / 100)
                Else
                    oConceptos("21").Total = oConceptos("21").Cap3
                End If
            End If
            If Not oConceptosAnuales Is Nothing Then
                oConceptoAnual = oConceptosAnuales("EX21")
                If oPeriodo.IsAnioInicio Then
                    dblExento = dblUnidadesMedida
                Else
                    ' e.g. a cap of 1500 with 1600 already accumulated gives −100, which the clamp
                    ' below turns into 0.
                    dblExento = dblUnidadesMedida - oConceptoAnual.AcumuladoAnual
                End If
                If dblExento < 0 Then
                    dblExento = 0
                End If
                If dblExento > oConceptos("21").Total Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    If dblExento > 0 Then
                        oConceptos("EX21").Total = dblExento
                        oConceptos("21").Exento = dblExento
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    Else
                        oConceptos("EX21").Total = 0
                        oConceptos("21").Exento = 0
                        oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                    End If
                End If
            Else

                ' Without annual totals, a positive Total below the cap is fully exempt; any other
                ' Total records the cap itself as Exento.
                If dblUnidadesMedida > oConceptos("21").Total And oConceptos("21").Total > 0 Then
                    oConceptos("EX21").Total = oConceptos("21").Total
                    oConceptos("PGR1").Total += oConceptos("21").Total - dblUnidadesMedida
                    oConceptos("21").Exento = oConceptos("21").Total
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                Else
                    oConceptos("EX21").Total = dblUnidadesMedida
                    oConceptos("21").Exento = dblUnidadesMedida
                    oConceptos("21").Gravado = oConceptos("21").Total - oConceptos("21").Exento
                End If
            End If
            'SUMA EXENTOS
            oConceptos("EXEN").Total += oConceptos("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 becomes Total; otherwise Total keeps its prior value. The whole amount is
    ''' Gravado and is added to "PGR1".
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oConceptos("21A").Capturado Then
                oConceptos("21A").Total = oConceptos("21A").Cap1
            End If

            oConceptos("PGR1").Total += oConceptos("21A").Total


            oConceptos("21A").Exento = 0
            oConceptos("21A").Gravado = oConceptos("21A").Total - oConceptos("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes Total regardless of Capturado; e.g. Cap1 =
    ''' 0 and Cap2 = 500 give 500. If all three are 0, Total keeps its prior value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oConceptos("22").Cap1 <> 0 Then
                oConceptos("22").Total = oConceptos("22").Cap1
            ElseIf oConceptos("22").Cap2 <> 0 Then
                oConceptos("22").Total = oConceptos("22").Cap2
            ElseIf oConceptos("22").Cap3 <> 0 Then
                oConceptos("22").Total = oConceptos("22").Cap3
            End If

            oConceptos("PGR1").Total += oConceptos("22").Total

            oConceptos("22").Exento = 0
            oConceptos("22").Gravado = oConceptos("22").Total - oConceptos("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 becomes Total. The amount is fully Gravado and added to "PGR1".
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oConceptos("23").Capturado Then
                oConceptos("23").Total = oConceptos("23").Cap1
            End If

            oConceptos("PGR1").Total += oConceptos("23").Total
            oConceptos("23").Exento = 0
            oConceptos("23").Gravado = oConceptos("23").Total - oConceptos("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This follows the same captured-Cap1 rule as p_23_GRATIFICACION_10_MAYO_, but the amount is
    ''' not added to "PGR1" here.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oConceptos("24").Capturado Then
                oConceptos("24").Total = oConceptos("24").Cap1
            End If
            oConceptos("24").Exento = 0
            oConceptos("24").Gravado = oConceptos("24").Total - oConceptos("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This uses the same first-nonzero rule as p_22_PREMIOxPRODUCTIVIDAD_, so a Cap1 set to 0 lets
    ''' Cap2 or Cap3 take over.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oConceptos("25").Cap1 <> 0 Then
                oConceptos("25").Total = oConceptos("25").Cap1
            ElseIf oConceptos("25").Cap2 <> 0 Then
                oConceptos("25").Total = oConceptos("25").Cap2
            ElseIf oConceptos("25").Cap3 <> 0 Then
                oConceptos("25").Total = oConceptos("25").Cap3
            End If

            oConceptos("PGR1").Total += oConceptos("25").Total

            oConceptos("25").Exento = 0
            oConceptos("25").Gravado = oConceptos("25").Total - oConceptos("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is prorated by a day count: DVIG + DVAC + SEPD + DPEND, minus DIASF, DIASP
    ''' and DIASS. The divisor is 30 for company "008", 15 for CategoriaFactor "C", and otherwise
    ''' the days in FechaInicial's month. e.g. Cap1 = 3000 over 30 with 15 days gives 1500. When not
    ''' captured, Total keeps its prior value; either way it is added to "PGR1" and is fully
    ''' Gravado.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim dbDias, dbDiasP As Double
            Dim diasaniomes As Integer = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))

            dbDias = oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("SEPD").Total + oConceptos("DPEND").Total
            ' The subtraction covers all three totals together, so a count that goes negative
            ' makes the amount negative too.
            dbDias -= oConceptos("DIASF").Total + oConceptos("DIASP").Total + oConceptos("DIASS").Total
            If oConceptos("27").Capturado Then
                If oTrabajador.ClaveCompania.Trim = "008" Then
                    oConceptos("27").Total = (oConceptos("27").Cap1 / 30) * dbDias  '30 dias constantes
                Else
                    If oTrabajador.CategoriaFactor.Trim = "C" Then
                        oConceptos("27").Total = (oConceptos("27").Cap1 / 15) * dbDias
                    Else
                        oConceptos("27").Total = (oConceptos("27").Cap1 / diasaniomes) * dbDias
                    End If
                End If

            End If
            oConceptos("PGR1").Total += oConceptos("27").Total
            oConceptos("27").Exento = 0
            oConceptos("27").Gravado = oConceptos("27").Total - oConceptos("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
