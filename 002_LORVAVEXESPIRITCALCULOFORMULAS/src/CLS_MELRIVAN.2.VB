Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.FUNCIONES_GLOBALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.CONSTANTES
Imports System.Windows.Forms
Imports Procnasa
Imports Minetra


Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO


    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                    , ByVal mPERIODO As CLS_PERIODO _
                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("12").Cap1 <> 0 Then
                CONCEPTOS("12").Total = CONCEPTOS("12").Cap1
            ElseIf CONCEPTOS("12").Cap2 <> 0 Then
                CONCEPTOS("12").Total = CONCEPTOS("12").Cap2
            ElseIf CONCEPTOS("12").Cap3 <> 0 Then
                CONCEPTOS("12").Total = CONCEPTOS("12").Cap3
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("12").Total
            CONCEPTOS("12").Exento = 0
            CONCEPTOS("12").Gravado = CONCEPTOS("12").Total - CONCEPTOS("12").Exento

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                , ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("13").Cap1 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap1
            ElseIf CONCEPTOS("13").Cap2 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap2
            ElseIf CONCEPTOS("13").Cap3 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap3
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("13").Total
            CONCEPTOS("13").Exento = 0
            CONCEPTOS("13").Gravado = CONCEPTOS("13").Total - CONCEPTOS("13").Exento

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " + ex.Message)
        End Try
    End Function


    Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("13A").Cap1 <> 0 Then
                CONCEPTOS("13A").Total = CONCEPTOS("13A").Cap1
            ElseIf CONCEPTOS("13A").Cap2 <> 0 Then
                CONCEPTOS("13A").Total = CONCEPTOS("13A").Cap2
            ElseIf CONCEPTOS("13A").Cap3 <> 0 Then
                CONCEPTOS("13A").Total = CONCEPTOS("13A").Cap3
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("13A").Total
            CONCEPTOS("13A").Exento = 0
            CONCEPTOS("13A").Gravado = CONCEPTOS("13A").Total - CONCEPTOS("13A").Exento

        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " + ex.Message)
        End Try
    End Function

    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPGR1 As Double
        Dim lEXEN As Double
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("14").Cap1 <> 0 Then
                lPGR1 = CONCEPTOS("14").Cap1
            End If
            If CONCEPTOS("14").Cap2 <> 0 Then
                lEXEN = CONCEPTOS("14").Cap2
            End If
            CONCEPTOS("14").Total = lPGR1 + lEXEN
            CONCEPTOS("PGR1").Total += lPGR1
            CONCEPTOS("EXEN").Total += lEXEN
            CONCEPTOS("14").Exento = lEXEN
            CONCEPTOS("14").Gravado = lPGR1
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " + ex.Message)
        End Try
    End Function


    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("15").Capturado Then
                If CONCEPTOS("15").Cap1 <> 0 Then
                    CONCEPTOS("15").Total = CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    CONCEPTOS("15").Total = 0
                End If
            Else
                CONCEPTOS("15").Total = CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("15").Total
            CONCEPTOS("15").Exento = 0
            CONCEPTOS("15").Gravado = CONCEPTOS("15").Total - CONCEPTOS("15").Exento

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " + ex.Message)
        End Try
    End Function

    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                               , ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("16").Cap1 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap1
            ElseIf CONCEPTOS("16").Cap2 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap2
            ElseIf CONCEPTOS("16").Cap3 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap3
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("16").Total
            CONCEPTOS("16").Exento = 0
            CONCEPTOS("16").Gravado = CONCEPTOS("16").Total - CONCEPTOS("16").Exento

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " + ex.Message)
        End Try
    End Function


    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                  , ByVal mPERIODO As CLS_PERIODO _
                                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lSalarioMinimo As Double
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORX As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO

        Try

            mTRABAJADORX = mTRABAJADOR
            Periodo = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado Then
                If CONCEPTOS("19").Cap2 <> 0 Then
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * mTRABAJADORX.SueldoDiario * gPARAMS02.PrimaDominical

                    lSalarioMinimo = GetSalarioMinimo_(mTRABAJADORX, Periodo)
                    If CONCEPTOS("19").Total > lSalarioMinimo * CONCEPTOS("19").Cap2 Then
                        CONCEPTOS("EX19").Total = lSalarioMinimo * CONCEPTOS("19").Cap2
                        CONCEPTOS("PGR1").Total += CONCEPTOS("19").Total - (lSalarioMinimo * CONCEPTOS("19").Cap2)
                        CONCEPTOS("19").Exento = lSalarioMinimo * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                ElseIf CONCEPTOS("19").Cap1 <> 0 Then
                    If (mTRABAJADORX.TipoTrabajador.Trim <> "" AndAlso InStr("," + Replace(gPARAMS02.NoPagaPrimaDominicalTT, " ", "") + ",", "," + mTRABAJADORX.TipoTrabajador.Trim + ",") <> 0) OrElse (mTRABAJADORX.ClaveDepartamento.Trim <> "" AndAlso InStr("," + Replace(gPARAMS02.NoPagaPrimaDominicalDepto, " ", "") + ",", "," + mTRABAJADORX.ClaveDepartamento.Trim + ",") <> 0) OrElse (mTRABAJADORX.ClavePuesto.Trim <> "" AndAlso InStr("," + Replace(gPARAMS02.NoPagaPrimaDominicalPuesto, " ", "") + ",", "," + mTRABAJADORX.ClavePuesto.Trim + ",") <> 0) Then
                        Exit Function
                    Else
                        CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * mTRABAJADORX.SueldoDiario * gPARAMS02.PrimaDominical
                        lSalarioMinimo = GetSalarioMinimo_(mTRABAJADORX, Periodo)
                        If CONCEPTOS("19").Total > lSalarioMinimo * CONCEPTOS("19").Cap1 Then
                            CONCEPTOS("EX19").Total = lSalarioMinimo * CONCEPTOS("19").Cap1
                            CONCEPTOS("PGR1").Total += CONCEPTOS("19").Total - (lSalarioMinimo * CONCEPTOS("19").Cap1)
                            CONCEPTOS("19").Exento = lSalarioMinimo * CONCEPTOS("19").Cap1
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                        Else
                            CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                            CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                            CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                        End If
                    End If
                End If
            End If
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX19").Total
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORX As CLS_TRABAJADORc

        Try
            mTRABAJADORX = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("20").Cap1 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap1 * (mTRABAJADORX.SueldoDiario)
                CONCEPTOS("DVAC").Cap1 = CONCEPTOS("20").Cap1
            ElseIf CONCEPTOS("20").Cap2 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf CONCEPTOS("20").Cap3 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf CONCEPTOS("DVAC").Total > 0 Then
                CONCEPTOS("20").Total = mTRABAJADORX.SueldoDiario * CONCEPTOS("DVAC").Total
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("20").Total
            CONCEPTOS("20").Exento = 0
            CONCEPTOS("20").Gravado = CONCEPTOS("20").Total - CONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function


    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDias_Vac_Ant As Double
        Dim lDias_Vac_Prop As Double
        Dim lDias_Vac As Integer
        Dim lVac_prop As Double
        Dim mTRABAJADORX As CLS_TRABAJADORc
        Dim lAniversario As Date
        CONCEPTOS = mCONCEPTOS
        mTRABAJADORX = mTRABAJADOR
        Dim lImporteVac As Double
        Dim lPrima_Sobre As Double
        Try
            If CONCEPTOS("20A").Capturado Then
                If CONCEPTOS("20A").Cap1 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * (mTRABAJADORX.SueldoDiario)
                ElseIf CONCEPTOS("20A").Cap2 <> 0 Then
                    CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
                Else
                    CONCEPTOS("20A").Total = 0
                End If
                CONCEPTOS("PGR1").Total += CONCEPTOS("20A").Total
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            Else
                lAniversario = fnUltimoAniversario(mTRABAJADORX.FechaIngreso)
                If mTRABAJADORX.FechaBaja < lAniversario Then
                    lAniversario = DateAdd(DateInterval.Year, -1, lAniversario)
                End If
                lDias_Vac = DateDiff(DateInterval.Day, lAniversario, mTRABAJADORX.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                lDias_Vac_Ant = (mTRABAJADORX.PrestacionVacaciones / 365)

                lDias_Vac_Prop = lDias_Vac_Ant * lDias_Vac

                lImporteVac = lDias_Vac_Prop * (mTRABAJADORX.SueldoDiario)
                lPrima_Sobre = (lImporteVac + CONCEPTOS("20A").Total) * (mTRABAJADOR.PrestacionPrimaVacacional / 100)
                CONCEPTOS("20A").Cap1 = lDias_Vac_Prop
                CONCEPTOS("20A").Total = lImporteVac
                CONCEPTOS("PGR1").Total += lImporteVac
                CONCEPTOS("20A").Exento = 0
                CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " + ex.Message)
        End Try
    End Function

    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                         , ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADORX As CLS_TRABAJADORc
        Dim mPeriodoX As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS
            mTRABAJADORX = mTRABAJADOR
            mPeriodoX = mPERIODO
            CONCEPTOSANUALES = mCONCEPTOSANUALES
            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORX, mPeriodoX, CONCEPTOS, CONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADORX, mPeriodoX, CONCEPTOS, CONCEPTOSANUALES)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function


    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                         , ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORX As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim lSalarioMinimo As Double

        Dim lEXEN As Double
        Dim lEXENdisponible As Double
        Dim CONCEPTO As CLS_CONCEPTO
        Dim mPeriodoX As CLS_PERIODO
        Dim OPCPrima_Vacacional As String
        Try
            CONCEPTOS = mCONCEPTOS
            mTRABAJADORX = mTRABAJADOR
            mPeriodoX = mPERIODO
            CONCEPTOSANUALES = mCONCEPTOSANUALES
            lSalarioMinimo = GetSalarioMinimo_(mTRABAJADORX, mPeriodoX) * 15

            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * mTRABAJADORX.SueldoDiario * 0.25
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                End If
            Else
                CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (0.25)
            End If
            If Not CONCEPTOSANUALES Is Nothing Then
                CONCEPTO = CONCEPTOSANUALES("EX21")
                If mPeriodoX.IsAnioInicio Then
                    lEXENdisponible = lSalarioMinimo
                ElseIf lSalarioMinimo.ToString = CONCEPTO.AcumuladoAnual.ToString Then
                    lEXENdisponible = 0
                Else
                    lEXENdisponible = lSalarioMinimo - CONCEPTO.AcumuladoAnual
                End If
                If lEXENdisponible < 0 Then
                    lEXENdisponible = 0
                End If
                If lEXENdisponible > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                ElseIf lEXENdisponible > 0 Then
                    CONCEPTOS("EX21").Total = lEXENdisponible
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - lEXENdisponible
                    CONCEPTOS("21").Exento = lEXENdisponible
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = 0.01
                    CONCEPTOS("21").Exento = 0.01
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total
                End If
            Else
                If CONCEPTOS("21").Total > lSalarioMinimo And CONCEPTOS("21").Total > 0 Then
                    CONCEPTOS("EX21").Total = lSalarioMinimo
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - lSalarioMinimo
                    CONCEPTOS("21").Exento = lSalarioMinimo
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            End If
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try

    End Function

    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS

        Dim lPASO1Ini As Date
        Dim lPASO1Aux As String
        Dim lPASO1Fin As Date
        Dim lPeriodos_Ant As Double
        Dim lDias_Vac As Integer = 0
        Dim lPorc_prima As Integer = 0
        Dim lSalarioMinimo As Double

        Dim lFechaAlta As Date
        Dim CONCEPTO As CLS_CONCEPTO
        Dim lEXEN As Double
        Dim mPeriodoX As CLS_PERIODO
        Dim mTRABAJADORX As CLS_TRABAJADORc
        Dim aniversario As Date

        Dim AnioFiscalIni As Integer = 0
        Dim AnioFiscalFin As Integer = 0
        Dim aniversarioAux As String

        Dim Mensaje As String
        Dim Bisiesto As Boolean = False

        Dim dt As DataTable
        Dim rows() As DataRow
        Dim lEXENdisponible As Double

        Try
            CONCEPTOS = mCONCEPTOS
            mTRABAJADORX = mTRABAJADOR
            mPeriodoX = mPERIODO
            CONCEPTOSANUALES = mCONCEPTOSANUALES
            lSalarioMinimo = GetSalarioMinimo_(mTRABAJADORX, mPeriodoX) * 15


            lFechaAlta = IIf(mTRABAJADORX.FechaIngreso = Nothing, mTRABAJADORX.FechaAlta, mTRABAJADORX.FechaIngreso)

            If mPeriodoX.IsBisiesto = False And lFechaAlta.Day.ToString = "29" And lFechaAlta.Month.ToString = "2" Then
                lFechaAlta = lFechaAlta.AddDays(-1)
            End If

            aniversarioAux = lFechaAlta.Day.ToString + "/" + lFechaAlta.Month.ToString + "/" + mPeriodoX.Ejercicio.ToString.Trim

            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                lPASO1Ini = mPeriodoX.FechaInicial
                lPASO1Fin = mPeriodoX.FechaFinal
                Bisiesto = True

            ElseIf gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                lPASO1Ini = CDate("1/" & mPeriodoX.MesAcumula & "/" & mPeriodoX.Ejercicio)
                lPASO1Fin = CDate(mPeriodoX.Dias_Mes & "/" & mPeriodoX.MesAcumula & "/" & mPeriodoX.Ejercicio)
                If mPeriodoX.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    Bisiesto = True
                End If
                If mPeriodoX.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                    Bisiesto = True

                End If
            End If

            lDias_Vac = mTRABAJADORX.f_vaca
            lPorc_prima = mTRABAJADORX.f_pvaca

            If Bisiesto And lFechaAlta < lPASO1Ini And lPASO1Ini <= aniversarioAux And lPASO1Fin >= aniversarioAux Then
                lPeriodos_Ant = (DateDiff(DateInterval.Day, lFechaAlta, mPeriodoX.FechaInicial.AddMonths(-2)) / 365)
                lPeriodos_Ant = Decimal.Truncate(lPeriodos_Ant)
                lPeriodos_Ant += 1
                dt = dbTIPOSINTEGRACION
                rows = dt.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" + CStr(lPeriodos_Ant) + "'")
                If rows.Length > 0 Then
                    lDias_Vac = rows(0)("dias_vacaciones")
                    lPorc_prima = rows(0)("porcentaje_prima")
                End If

                CONCEPTOS("21").Total = (lDias_Vac * mTRABAJADORX.SueldoDiario * (lPorc_prima / 100))

                If Not CONCEPTOSANUALES Is Nothing Then
                    CONCEPTO = CONCEPTOSANUALES("EX21")

                    If mPeriodoX.IsAnioInicio Then
                        lEXENdisponible = lSalarioMinimo
                    ElseIf lSalarioMinimo.ToString.Trim = CONCEPTO.AcumuladoAnual.ToString.Trim Then
                        lEXENdisponible = 0
                    Else
                        lEXENdisponible = lSalarioMinimo - CONCEPTO.AcumuladoAnual
                    End If
                    If lEXENdisponible < 0 Then
                        lEXENdisponible = 0
                    End If
                    If lEXENdisponible > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf lEXENdisponible > 0 Then
                        CONCEPTOS("EX21").Total = lEXENdisponible
                        CONCEPTOS("21").Exento = lEXENdisponible
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf lEXENdisponible = 0 Then
                        CONCEPTOS("EX21").Total = 0.01
                        CONCEPTOS("21").Exento = 0.01
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If

                Else
                    If CONCEPTOS("21").Total > lSalarioMinimo And CONCEPTOS("21").Total > 0 Then
                        CONCEPTOS("EX21").Total = lSalarioMinimo
                        CONCEPTO = CONCEPTOS("PGR1")
                        CONCEPTO.Total += CONCEPTOS("21").Total - lSalarioMinimo
                        CONCEPTOS("21").Exento = lSalarioMinimo
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
            End If
            CONCEPTO = CONCEPTOS("EXEN")
            CONCEPTO.Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function


    Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPeriodoX As CLS_PERIODO
        Dim mTRABAJADORX As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            mTRABAJADORX = mTRABAJADOR
            mPeriodoX = mPERIODO
            If CONCEPTOS("21A").Capturado Then
                If (CONCEPTOS("21A").Cap1 <> 0 AndAlso CONCEPTOS("21A").Cap2 <> 0) Then
                    CONCEPTOS("21A").Total = CONCEPTOS("21A").Cap1 * mTRABAJADORX.SueldoDiario * (CONCEPTOS("21A").Cap2 / 100)
                ElseIf CONCEPTOS("21A").Cap3 <> 0 Then
                    CONCEPTOS("21A").Total = CONCEPTOS("21A").Cap3
                End If
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("21A").Total
            CONCEPTOS("21A").Exento = 0
            CONCEPTOS("21A").Gravado = CONCEPTOS("21A").Total - CONCEPTOS("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function

End Class
