' Computes vacation pay, the vacation premium and several fixed-amount pay concepts for one worker
' and one period. It works on a keyed concept collection that is shared across calls. Each method
' reads and writes items of that collection in place (Total, Cap1 to Cap3, Exento, Gravado,
' Capturado) and returns no value, so later formulas see what earlier ones wrote. Most methods add
' their total into the PGR1 item, and the premium variants add their exempt part into EXEN, so
' running a method twice counts its amount twice. p_21_PRIMA_VACACIONAL_ either handles a captured
' premium itself or dispatches to the proportional, anniversary or captured variant. Each method
' catches its own errors and shows them in a message box, leaving the collection updated only up
' to the failing step.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.DataRow
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic
Imports System.IO.File
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO
    ''' <summary>
    ''' Vacation pay for concept 20. Captured days in Cap1 are paid at the daily salary and copied
    ''' into DVAC.Cap1. A captured Cap1 of zero makes Cap2 the amount itself. Without capture, the
    ''' DVAC total is taken as days, so 6 days at 400 gives 2400. If nothing applies, Total keeps
    ''' whatever value it already held. The amount is always fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS.item("20").Capturado Then
                If vCONCEPTOS.item("20").Cap1 <> 0 Then
                    vCONCEPTOS.item("20").Total = vCONCEPTOS.item("20").Cap1 * vTRABAJADOR.SueldoDiario
                    vCONCEPTOS.item("DVAC").Cap1 = vCONCEPTOS.item("20").Cap1
                Else
                    vCONCEPTOS.item("20").Total = vCONCEPTOS.item("20").Cap2
                End If
            Else
                ' Only a positive DVAC total triggers the automatic calculation. The days are also
                ' stored in Cap1, so the premium methods that sum 20.Cap1 see them.
                If vCONCEPTOS.item("DVAC").Total > 0 Then
                    vCONCEPTOS.item("20").Total = (vTRABAJADOR.SueldoDiario * vCONCEPTOS.item("DVAC").Total)
                    vCONCEPTOS.item("20").Cap1 = vCONCEPTOS.item("DVAC").Total
                End If
            End If
            vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("20").Total
            vCONCEPTOS.item("20").Exento = 0
            vCONCEPTOS.item("20").Gravado = vCONCEPTOS.item("20").Total - vCONCEPTOS.item("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional vacation accrual for concept 20A. The worker-type factor row for the next
    ''' service year gives the annual vacation days, and those days are spread over 365. The
    ''' resulting per-day factor is multiplied by the paid days and the daily salary.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLLECTION_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pPeriodo As CLS_PERIODO = mPERIODO
            Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(pPeriodo.FechaInicial), Month(pPeriodo.FechaInicial))
            Dim cAgre As Integer = 0
            ' One extra day (cAgre) is paid only when all of these hold: the period's month has 31
            ' days, the category starts with "Q", the period closes its month, the worker type
            ' starts with "C", and the PagoConfianza parameter is on.
            If mDiasMes = 31 And Mid(pPeriodo.Categoria, 1, 1) = "Q" And pPeriodo.IsMesFin = True And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                cAgre = 1
            End If
            Dim mAntiguedad As Integer
            ' Completed years of service plus one. A December hire gets 0 + 1 = 1 in the next
            ' January's period.
            mAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            'Procesamos datos Vacaciones
            Dim rCOLUMNAS() As DataRow
            ' Single quotes in the worker type are doubled so the DataTable filter expression
            ' stays well formed. The seniority is compared as a quoted literal, and only the first
            ' matching row is used.
            rCOLUMNAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
            Dim dias_vac As Integer = 0
            Dim porcentaje_prima As Double = 0
            Dim DiasPos As Double = 0
            ' With no matching row, dias_vac stays 0 and DiasPos stays 0. Both 20A and the factor
            ' stored in 21 then come out as zero.
            If rCOLUMNAS.Length > 0 Then
                dias_vac = rCOLUMNAS(0)!dias_vacaciones
                porcentaje_prima = rCOLUMNAS(0)!porcentaje_prima
                ' VB's "/" divides as floating point, so 12 vacation days give 12 / 365 ≈ 0.032877
                ' per day rather than an integer 0.
                DiasPos = dias_vac / 365
            End If
            ' Concept 21 is marked as captured with this factor in Cap1. If p_21_PRIMA_VACACIONAL_
            ' runs afterwards, it takes its captured branch, and a zero factor sends it on to
            ' Cap2.
            mCOLLECTION_CONCEPTOS.item("21").Cap1 = DiasPos
            mCOLLECTION_CONCEPTOS.item("21").Capturado = True
            mCOLLECTION_CONCEPTOS.item("20A").Cap1 = DiasPos
            ' Example: a factor of 0.032877 × (15 DNOM + 0 DPEND + 1 extra day) × 500 daily salary
            ' ≈ 263.01. The whole amount is taxed, with nothing exempt.
            mCOLLECTION_CONCEPTOS.item("20A").Total = DiasPos * (mCOLLECTION_CONCEPTOS.item("DNOM").Total + mCOLLECTION_CONCEPTOS.item("DPEND").Total + cAgre) * vTRABAJADOR.SueldoDiario

            mCOLLECTION_CONCEPTOS.item("20A").Exento = 0
            mCOLLECTION_CONCEPTOS.item("20A").Gravado = mCOLLECTION_CONCEPTOS.item("20A").Total
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium (concept 21). The exemption cap is 15 times either the
    ''' UMA daily value or the minimum wage, chosen by the concept's Exento_UMA flag. For example, a
    ''' UMA of 100 gives 1500. A captured premium is computed and split here directly; otherwise the
    ''' work goes to one of the variant methods.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim mCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mEXENTO As Double = IIf(vCONCEPTOS.item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If vCONCEPTOS.item("21").Capturado = True Then
                ' Captured values are tried in order. Cap1 is taken as days, priced at the daily
                ' salary and the worker's premium percentage f_pvaca. Failing that, Cap2 is taken
                ' as the amount. Otherwise the total is 0.
                If vCONCEPTOS.item("21").Cap1 <> 0 Then
                    vCONCEPTOS.item("21").Total = (vCONCEPTOS.item("21").Cap1) * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)
                ElseIf vCONCEPTOS.item("21").Cap2 <> 0 Then
                    vCONCEPTOS.item("21").Total = vCONCEPTOS.item("21").Cap2
                Else
                    vCONCEPTOS.item("21").Total = 0
                End If

                vCONCEPTOS.item("EX21").Total = 0
                ' The exempt part is the whole total when it is below the cap. Otherwise it is the
                ' cap and the rest is taxed: a total of 2000 with a 1500 cap gives Exento 1500 and
                ' Gravado 500. A zero total leaves EX21 at 0. This branch does not add to EXEN.
                If vCONCEPTOS.item("21").Total <> 0 Then
                    If mEXENTO > vCONCEPTOS.item("21").Total Then
                        vCONCEPTOS.item("EX21").Total = vCONCEPTOS.item("21").Total
                        vCONCEPTOS.item("PGR1").Total += (vCONCEPTOS.item("21").Total - mEXENTO)
                        vCONCEPTOS.item("21").Exento = vCONCEPTOS.item("21").Total
                        vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                    Else
                        vCONCEPTOS.item("EX21").Total = mEXENTO
                        vCONCEPTOS.item("21").Exento = mEXENTO
                        vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                    End If
                End If
            Else
                'Aqui Llama a la Subrutina del Calculo de la Prima de Vacaciones 
                If vTRABAJADOR.ClaveCompania.Trim = "003" And vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(vTRABAJADOR, vPERIODO, vCONCEPTOS, mCONCEPTOS_ANUALES)
                End If
                If vTRABAJADOR.ClaveCompania.Trim <> "003" Then
                    ' Any TipoPrimaVacacional other than "P", "A" or "C" calculates nothing, and
                    ' concept 21 keeps its prior values.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(vTRABAJADOR, vPERIODO, vCONCEPTOS, mCONCEPTOS_ANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(vTRABAJADOR, vPERIODO, vCONCEPTOS, mCONCEPTOS_ANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(vTRABAJADOR, vPERIODO, vCONCEPTOS, mCONCEPTOS_ANUALES)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium as a percentage of the vacation pay already computed in concepts 20 and 20A, so
    ''' those formulas must run first. The exempt part is limited by the yearly cap still unused,
    ''' taken from the annual EX21 accumulation when an annual collection is supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim mCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mEXENTO As Double = IIf(vCONCEPTOS.item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If vCONCEPTOS.item("21").Capturado = True Then
                If vCONCEPTOS.item("21").Cap1 <> 0 Then
                    vCONCEPTOS.item("21").Total = (vCONCEPTOS.item("21").Cap1) * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)
                ElseIf vCONCEPTOS.item("21").Cap2 <> 0 Then
                    vCONCEPTOS.item("21").Total = vCONCEPTOS.item("21").Cap2
                ElseIf vCONCEPTOS.item("21").Cap3 <> 0 Then
                    ' Cap3 is a captured percentage applied to the same 20 + 20A base that the
                    ' automatic branch uses.
                    vCONCEPTOS.item("21").Total = (vCONCEPTOS.item("20").Total + vCONCEPTOS.item("20A").Total) * (vCONCEPTOS.item("21").Cap3 / 100)
                Else
                    vCONCEPTOS.item("21").Total = 0
                End If
            Else
                ' Example: (2400 + 263.01) × 25 / 100 ≈ 665.75. Cap1 gets the summed vacation days
                ' so the days behind the amount stay visible.
                vCONCEPTOS.item("21").Total = ((vCONCEPTOS.item("20").Total + vCONCEPTOS.item("20A").Total) * (vTRABAJADOR.f_pvaca / 100))
                vCONCEPTOS.item("21").Cap1 = (vCONCEPTOS.item("20").Cap1 + vCONCEPTOS.item("20A").Cap1)

            End If
            Dim mEXENTOANUAL As Double
            ' With annual data, the first period of the year gets the full cap. Later periods get
            ' the cap minus the EX21 amount accumulated so far, clamped at zero. When the two
            ' values print the same, the remainder is taken as zero. Example: a cap of 1500 with
            ' 1200 accumulated leaves 300, so a total of 665.75 splits into 300 exempt and 365.75
            ' taxed.
            If Not mCONCEPTOS_ANUALES Is Nothing Then
                Dim mCONS_EXEN21 As CLS_CONCEPTO
                mCONS_EXEN21 = mCONCEPTOS_ANUALES.item("EX21")
                If vPERIODO.IsAnioInicio = True Then
                    mEXENTOANUAL = mEXENTO
                Else
                    If mEXENTO.ToString = mCONS_EXEN21.AcumuladoAnual.ToString Then
                        mEXENTOANUAL = 0
                    Else
                        mEXENTOANUAL = mEXENTO - mCONS_EXEN21.AcumuladoAnual
                    End If
                End If
                If mEXENTOANUAL < 0 Then
                    mEXENTOANUAL = 0
                End If

                If mEXENTOANUAL > vCONCEPTOS.item("21").Total Then
                    vCONCEPTOS.item("EX21").Total = vCONCEPTOS.item("21").Total
                    vCONCEPTOS.item("21").Exento = vCONCEPTOS.item("21").Total
                    vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                ElseIf mEXENTOANUAL > 0 Then
                    vCONCEPTOS.item("EX21").Total = mEXENTOANUAL
                    vCONCEPTOS.item("21").Exento = mEXENTOANUAL
                    vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                Else
                    vCONCEPTOS.item("EX21").Total = 0
                    vCONCEPTOS.item("21").Exento = 0
                    vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                End If
            Else
                ' Without annual data, the whole total is exempt only when it is positive and
                ' below the cap. Every other case records the full cap as exempt.
                If mEXENTO > vCONCEPTOS.item("21").Total And vCONCEPTOS.item("21").Total > 0 Then
                    vCONCEPTOS.item("EX21").Total = vCONCEPTOS.item("21").Total
                    vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("21").Total - mEXENTO
                    vCONCEPTOS.item("21").Exento = vCONCEPTOS.item("21").Total
                    vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                Else
                    vCONCEPTOS.item("EX21").Total = mEXENTO
                    vCONCEPTOS.item("21").Exento = mEXENTO
                    vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                End If
            End If
            ' The exempt part is added to the EXEN accumulator on every path of this method.
            vCONCEPTOS.item("EXEN").Total += vCONCEPTOS.item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium paid in the period containing the worker's hiring anniversary. It uses the worker's
    ''' f_vaca days and f_pvaca percentage. When called for company "003" with CategoriaFactor "S",
    ''' it hands off to the proportional method instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim mCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mAntig As Double = 0
            Dim mDias_vaca As Integer = 0
            Dim mDias_vacaA As Integer = 0
            Dim GET_FecAlta As DateTime
            Dim mEXENTO As Double

            Dim mCadena As String
            Dim mFecha_Inicio As DateTime
            Dim mFecha_Final As DateTime

            Dim wFechaPeriodo As Integer = 0

            Dim mCALCULO As Boolean = False

            If vTRABAJADOR.ClaveCompania.Trim = "003" And vTRABAJADOR.CategoriaFactor.Trim = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(vTRABAJADOR, vPERIODO, vCONCEPTOS, mCONCEPTOS_ANUALES)
            Else
                mEXENTO = IIf(vCONCEPTOS.item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' An unset FechaIngreso (the default DateTime) falls back to FechaAlta.
                GET_FecAlta = IIf(vTRABAJADOR.FechaIngreso = Nothing, vTRABAJADOR.FechaAlta, vTRABAJADOR.FechaIngreso)

                ' In a non-leap period, a 29 February hire date moves to 28 February so that the
                ' anniversary date built below exists.
                If vPERIODO.IsBisiesto = False And GET_FecAlta.Day.ToString = "29" And GET_FecAlta.Month.ToString = "2" Then
                    GET_FecAlta = GET_FecAlta.AddDays(-1)
                End If

                ' The anniversary in the period's fiscal year is assembled as day/month/year text
                ' and converted with CDate in the checks that follow.
                mCadena = GET_FecAlta.Day.ToString + "/" + GET_FecAlta.Month.ToString + "/" + vPERIODO.Ejercicio.ToString.Trim

                ' "PA" tests the anniversary against the period's own dates on every period. "IM"
                ' and "FM" test it against the whole accumulation month, but only in the month's
                ' first or last period respectively. Any other setting leaves mCALCULO False, so
                ' nothing is calculated.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    mFecha_Inicio = vPERIODO.FechaInicial
                    mFecha_Final = vPERIODO.FechaFinal
                    mCALCULO = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mFecha_Inicio = CDate("1/" & vPERIODO.MesAcumula & "/" & vPERIODO.Ejercicio)
                    mFecha_Final = CDate(vPERIODO.Dias_Mes & "/" & vPERIODO.MesAcumula & "/" & vPERIODO.Ejercicio)
                    If vPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        mCALCULO = True
                    End If
                    If vPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        mCALCULO = True
                    End If
                End If

                mDias_vaca = vTRABAJADOR.f_vaca
                mDias_vacaA = vTRABAJADOR.f_pvaca

                ' The hire date must fall before the window start, and the anniversary must fall
                ' inside the window. Example: a hire on 10/3/2015 with a 1/3/2024 to 15/3/2024
                ' window pays in that period. A worker whose first anniversary is not yet reached,
                ' or whose anniversary falls outside the window, gets nothing.
                If mCALCULO = True And GET_FecAlta < mFecha_Inicio And mFecha_Inicio <= CDate(mCadena) And mFecha_Final >= CDate(mCadena) Then
                    mAntig = DateDiff(DateInterval.Day, GET_FecAlta, vPERIODO.FechaInicial.AddMonths(-2)) / 365
                    mAntig = Decimal.Truncate(mAntig)
                    mAntig = mAntig + 1

                    ' Example: 12 days × 500 daily salary × 25 / 100 = 1500.
                    vCONCEPTOS.item("21").Total = (mDias_vaca) * vTRABAJADOR.SueldoDiario * (mDias_vacaA / 100)
                    vCONCEPTOS.item("21").Cap1 = mDias_vaca

                    If vTRABAJADOR.ClaveCompania.Trim = "009" Then
                        ' For company "009", Cap3 keeps the yearly amount divided by 365. The
                        ' total is then rebuilt as that daily share multiplied by wFechaPeriodo.
                        vCONCEPTOS.item("21").Cap3 = vCONCEPTOS.item("21").Total / 365

                        wFechaPeriodo = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(GET_FecAlta.Day.ToString & "/" & GET_FecAlta.Month.ToString & "/" & DateTime.Now.Year)) And vPERIODO.FechaFinal >= CDate(GET_FecAlta.Day.ToString & "/" & GET_FecAlta.Month.ToString & "/" & DateTime.Now.Year)
                        vCONCEPTOS.item("21").Total = vCONCEPTOS.item("21").Cap3 * wFechaPeriodo
                    End If

                    If Not mCONCEPTOS_ANUALES Is Nothing Then
                        Dim mCONS_EXEN21 As CLS_CONCEPTO
                        Dim mCONS_EXENANUAL21 As Double
                        mCONS_EXEN21 = mCONCEPTOS_ANUALES.item("EX21")

                        ' The remaining yearly cap is worked out as in the proportional method:
                        ' the full cap at the start of the year, otherwise the cap minus the
                        ' annual EX21 accumulation, clamped at zero.
                        If vPERIODO.IsAnioInicio = True Then
                            mCONS_EXENANUAL21 = mEXENTO
                        Else
                            If mEXENTO.ToString.Trim = mCONS_EXEN21.AcumuladoAnual.ToString.Trim Then
                                mCONS_EXENANUAL21 = 0
                            Else
                                mCONS_EXENANUAL21 = mEXENTO - mCONS_EXEN21.AcumuladoAnual
                            End If
                        End If

                        If mCONS_EXENANUAL21 < 0 Then
                            mCONS_EXENANUAL21 = 0
                        End If

                        If mCONS_EXENANUAL21 > vCONCEPTOS.item("21").Total Then
                            vCONCEPTOS.item("EX21").Total = vCONCEPTOS.item("21").Total
                            vCONCEPTOS.item("21").Exento = vCONCEPTOS.item("21").Total
                            vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                        ElseIf mCONS_EXENANUAL21 > 0 Then
                            vCONCEPTOS.item("EX21").Total = mCONS_EXENANUAL21
                            vCONCEPTOS.item("21").Exento = mCONS_EXENANUAL21
                            vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                        ElseIf mCONS_EXENANUAL21 = 0 Then
                            vCONCEPTOS.item("EX21").Total = 0
                            vCONCEPTOS.item("21").Exento = 0
                            vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                        End If
                    Else
                        ' Without annual data, a total at or above the cap is split into the cap
                        ' as exempt and the excess as taxed. Example: 2000 against 1500 makes 1500
                        ' exempt and adds 500 to PGR1.
                        If vCONCEPTOS.item("21").Total >= mEXENTO Then
                            vCONCEPTOS.item("EX21").Total = mEXENTO
                            vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("21").Total - mEXENTO
                            vCONCEPTOS.item("21").Exento = mEXENTO
                            vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                        Else
                            vCONCEPTOS.item("EX21").Total = vCONCEPTOS.item("21").Total
                            vCONCEPTOS.item("21").Exento = vCONCEPTOS.item("21").Total
                            vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                        End If
                    End If
                End If
                ' This addition runs whether or not the anniversary test passed. When it failed,
                ' EX21 contributes whatever total it already held.
                vCONCEPTOS.item("EXEN").Total += vCONCEPTOS.item("EX21").Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium taken from captured values only. Captured days in Cap1 are priced at the daily
    ''' salary, and Cap2 is overwritten with the worker's f_pvaca percentage first. A captured Cap1
    ''' of zero makes Cap3 the amount. Without capture, the total is left as it was and only the
    ''' exempt split is recomputed.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO

            Dim mCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mEXENTO As Double = IIf(vCONCEPTOS.item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            Dim vCONCEPTO As CLS_CONCEPTO

            If vCONCEPTOS.item("21").Capturado = True Then
                If vCONCEPTOS.item("21").Cap1 <> 0 Then
                    vCONCEPTOS.item("21").Cap2 = vTRABAJADOR.f_pvaca
                    vCONCEPTOS.item("21").Total = vCONCEPTOS.item("21").Cap1 * vTRABAJADOR.SueldoDiario * (vCONCEPTOS.item("21").Cap2 / 100)
                Else
                    vCONCEPTOS.item("21").Total = vCONCEPTOS.item("21").Cap3
                End If
            End If

            Dim mEXENTOANUAL As Double
            ' Unlike the other variants, the remaining yearly cap here is a plain subtraction of
            ' the annual EX21 accumulation, clamped at zero, with no text comparison.
            If Not mCONCEPTOS_ANUALES Is Nothing Then

                vCONCEPTO = mCONCEPTOS_ANUALES.item("EX21")
                If vPERIODO.IsAnioInicio = True Then
                    mEXENTOANUAL = mEXENTO
                Else
                    mEXENTOANUAL = mEXENTO - vCONCEPTO.AcumuladoAnual
                End If
                If mEXENTOANUAL < 0 Then
                    mEXENTOANUAL = 0
                End If

                If mEXENTOANUAL > vCONCEPTOS.item("21").Total Then
                    vCONCEPTOS.item("EX21").Total = vCONCEPTOS.item("21").Total
                    vCONCEPTOS.item("21").Exento = vCONCEPTOS.item("21").Total
                    vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                Else
                    If mEXENTOANUAL > 0 Then
                        vCONCEPTOS.item("EX21").Total = mEXENTOANUAL
                        vCONCEPTOS.item("21").Exento = mEXENTOANUAL
                        vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                    Else
                        vCONCEPTOS.item("EX21").Total = 0
                        vCONCEPTOS.item("21").Exento = 0
                        vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                    End If
                End If
            Else
                If mEXENTO > vCONCEPTOS.item("21").Total And vCONCEPTOS.item("21").Total > 0 Then
                    vCONCEPTOS.item("EX21").Total = vCONCEPTOS.item("21").Total
                    vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("21").Total - mEXENTO
                    vCONCEPTOS.item("21").Exento = vCONCEPTOS.item("21").Total
                    vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                Else
                    vCONCEPTOS.item("EX21").Total = mEXENTO
                    vCONCEPTOS.item("21").Exento = mEXENTO
                    vCONCEPTOS.item("21").Gravado = vCONCEPTOS.item("21").Total - vCONCEPTOS.item("21").Exento
                End If
            End If
            vCONCEPTOS.item("EXEN").Total += vCONCEPTOS.item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium carried over from the prior fiscal year (concept 21A). A captured Cap1 is the
    ''' amount, otherwise the existing total stays. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS.item("21A").Capturado = True Then
                vCONCEPTOS.item("21A").Total = vCONCEPTOS.item("21A").Cap1
            End If
            vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("21A").Total
            vCONCEPTOS.item("21A").Exento = 0
            vCONCEPTOS.item("21A").Gravado = vCONCEPTOS.item("21A").Total - vCONCEPTOS.item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus (concept 22). The total is the first non-zero of Cap1, Cap2 and Cap3,
    ''' without checking Capturado. If all three are zero, the previous total remains. It is added
    ''' to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS.item("22").Cap1 <> 0 Then
                vCONCEPTOS.item("22").Total = vCONCEPTOS.item("22").Cap1
            ElseIf vCONCEPTOS.item("22").Cap2 <> 0 Then
                vCONCEPTOS.item("22").Total = vCONCEPTOS.item("22").Cap2
            ElseIf vCONCEPTOS.item("22").Cap3 <> 0 Then
                vCONCEPTOS.item("22").Total = vCONCEPTOS.item("22").Cap3
            End If
            vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("22").Total
            vCONCEPTOS.item("22").Exento = 0
            vCONCEPTOS.item("22").Gravado = vCONCEPTOS.item("22").Total - vCONCEPTOS.item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 23 takes a captured Cap1 as its amount. It is added to PGR1 with nothing exempt.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS.item("23").Capturado = True Then
                vCONCEPTOS.item("23").Total = vCONCEPTOS.item("23").Cap1
            End If
            vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("23").Total
            vCONCEPTOS.item("23").Exento = 0
            vCONCEPTOS.item("23").Gravado = vCONCEPTOS.item("23").Total - vCONCEPTOS.item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overpayment discount. The captured Cap1 is stored negated, so 300 becomes -300. Unlike the
    ''' earnings above, it is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS.item("24").Capturado = True Then
                vCONCEPTOS.item("24").Total = vCONCEPTOS.item("24").Cap1 * -1
            End If
            vCONCEPTOS.item("24").Exento = 0
            vCONCEPTOS.item("24").Gravado = vCONCEPTOS.item("24").Total - vCONCEPTOS.item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive (concept 25), built the same way as concept 22: the first non-zero captured value
    ''' wins, and the amount is added to PGR1 as fully taxed.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS.item("25").Cap1 <> 0 Then
                vCONCEPTOS.item("25").Total = vCONCEPTOS.item("25").Cap1
            ElseIf vCONCEPTOS.item("25").Cap2 <> 0 Then
                vCONCEPTOS.item("25").Total = vCONCEPTOS.item("25").Cap2
            ElseIf vCONCEPTOS.item("25").Cap3 <> 0 Then
                vCONCEPTOS.item("25").Total = vCONCEPTOS.item("25").Cap3
            End If
            vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("25").Total
            vCONCEPTOS.item("25").Exento = 0
            vCONCEPTOS.item("25").Gravado = vCONCEPTOS.item("25").Total - vCONCEPTOS.item("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid prorated to the days actually paid. A captured monthly amount in Cap1 is divided
    ''' into a daily rate and multiplied by the paid days.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            ' Paid days are the DVIG, DVAC, SEPD and DPEND totals minus the DIASF, DIASP and DIASS
            ' totals.
            Dim DiasPagados As Double = vCONCEPTOS.item("DVIG").Total + vCONCEPTOS.item("DVAC").Total + vCONCEPTOS.item("SEPD").Total + vCONCEPTOS.item("DPEND").Total
            DiasPagados -= vCONCEPTOS.item("DIASF").Total + vCONCEPTOS.item("DIASP").Total + vCONCEPTOS.item("DIASS").Total

            If vCONCEPTOS.item("27").Capturado = True Then
                ' The daily divisor is 30 for company "008", 15 for CategoriaFactor "C", and
                ' otherwise the length of the month in which the period starts. Example: 3000 over
                ' 15 paid days gives 1500 with 30, 3000 with 15, and about 1551.72 in a 29-day
                ' February.
                If vTRABAJADOR.ClaveCompania.Trim = "008" Then
                    vCONCEPTOS.item("27").Total = (vCONCEPTOS.item("27").Cap1 / 30) * DiasPagados
                Else
                    If vTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        vCONCEPTOS.item("27").Total = (vCONCEPTOS.item("27").Cap1 / 15) * DiasPagados
                    Else
                        vCONCEPTOS.item("27").Total = (vCONCEPTOS.item("27").Cap1 / mDiasMes) * DiasPagados
                    End If
                End If
            End If
            ' Without capture, the existing total is still added to PGR1 and treated as fully
            ' taxed.
            vCONCEPTOS.item("PGR1").Total += vCONCEPTOS.item("27").Total
            vCONCEPTOS.item("27").Exento = 0
            vCONCEPTOS.item("27").Gravado = vCONCEPTOS.item("27").Total - vCONCEPTOS.item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
