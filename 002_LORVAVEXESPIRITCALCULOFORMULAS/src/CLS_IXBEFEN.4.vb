' Calculates several payroll earnings for one worker and period by writing Total, Exento and
' Gravado values into items of a concept collection keyed by code. Items such as "21", "EX21",
' "PGR1", "EXEN", "DNOM", "20" and "20A" are shared state: some are read as inputs and others are
' accumulated into, so call order across the class matters. The vacation premium ("21") goes
' through a dispatcher that either splits a captured amount or picks one of three calculators from
' a global setting. Each calculator caps the exempt part at fifteen times a minimum-wage figure,
' less what the annual collection says was already exempted this year. The other earnings take a
' captured amount, add all of it to "PGR1" and treat it as fully taxed.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES


Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

#Region " Percepciones "

    ''' <summary>
    ''' Entry point for concept "21". A captured item has its total computed here and split into
    ''' exempt and taxed parts. Otherwise the work goes to the calculator chosen by
    ''' gPARAMS02.TipoPrimaVacacional. No value is returned; results are left in the items of
    ''' mCONCEPTOS.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTotal As Double
            Dim cPeriodo As CLS_PERIODO
            With mCONCEPTOS
                Dim TRABj As CLS_TRABAJADORc
                TRABj = mTRABAJADOR
                cPeriodo = mPERIODO
                Dim dMONTOEX As Double
                Dim COLCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                COLCONCEPTOSANUALES = mCONCEPTOSANUALES


                ' The captured path picks its input in order: Cap1 as days at the worker's premium
                ' percentage, else the Cap2 branch, else Cap3 as a fixed amount.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * TRABj.SueldoDiario * (TRABj.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * TRABj.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                    ' Yearly exempt ceiling is fifteen times the minimum-wage value. For example,
                    ' a wage value of 100 gives a cap of 1500.
                    mTotal = GetSalarioMinimo_(TRABj, cPeriodo) * 15
                    ' With annual totals, the exempt room is the cap minus the exempt amount
                    ' already accumulated in "EX21". On the first period of the year the whole cap
                    ' is available.
                    If Not COLCONCEPTOSANUALES Is Nothing Then
                        Dim oConceptoAnual As CLS_CONCEPTO
                        oConceptoAnual = COLCONCEPTOSANUALES.Item("EX21")

                        If cPeriodo.IsAnioInicio Then
                            dMONTOEX = mTotal
                        ElseIf mTotal.ToString = oConceptoAnual.AcumuladoAnual.ToString Then
                            dMONTOEX = 0
                        Else
                            dMONTOEX = mTotal - oConceptoAnual.AcumuladoAnual
                        End If


                        ' Room never goes below zero. For example, cap 1500 with 1600 accumulated
                        ' gives 0, not -100.
                        If dMONTOEX < 0 Then dMONTOEX = 0
                        ' Room larger than a positive total makes the whole total exempt and the
                        ' taxed part zero.
                        If dMONTOEX > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf dMONTOEX > .Item("21").Total And .Item("21").Total < 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total
                        ElseIf dMONTOEX > 0 Then
                            .Item("EX21").Total = dMONTOEX
                            .Item("21").Exento = dMONTOEX
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total
                        End If
                    Else            'Cuando es Credito el total es gravado
                        ' Without annual data, the exempt part is the smaller of the total and the
                        ' full cap. This path writes only items "21" and "EX21" and does not add
                        ' to "EXEN" or "PGR1".
                        If .Item("21").Total > mTotal And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mTotal
                            .Item("21").Exento = mTotal
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Only "P", "A" and "C" are handled. Any other setting leaves all items
                    ' untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABj, cPeriodo, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABj, cPeriodo, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABj, cPeriodo, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    'Cuando el concepto calculado es proporcional
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dMONTOEX As Double
            Dim mTotal As Double
            Dim cPeriodo As CLS_PERIODO
            Dim mDiasVac As Double
            With mCONCEPTOS
                Dim TRABj As CLS_TRABAJADORc
                TRABj = mTRABAJADOR
                cPeriodo = mPERIODO
                Dim COLCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                COLCONCEPTOSANUALES = mCONCEPTOSANUALES

                mTotal = GetSalarioMinimo_(TRABj, cPeriodo) * 15
                ' The days and percentage used are written back into Cap1 and Cap2 of "21", so the
                ' captured inputs reflect what was computed. For example, 6 + 0 days at a daily
                ' wage of 400 and 25% give 600.
                mDiasVac = .Item("20").Cap1 + .Item("20A").Cap1

                .Item("21").Total = mDiasVac * TRABj.SueldoDiario * (TRABj.f_pvaca / 100)
                .Item("21").Cap1 = mDiasVac
                .Item("21").Cap2 = TRABj.f_pvaca

                If Not COLCONCEPTOSANUALES Is Nothing Then
                    Dim oConceptoAnual As CLS_CONCEPTO
                    oConceptoAnual = COLCONCEPTOSANUALES.Item("EX21")

                    If cPeriodo.IsAnioInicio Then
                        dMONTOEX = mTotal
                    ElseIf mTotal.ToString = oConceptoAnual.AcumuladoAnual.ToString Then
                        dMONTOEX = 0
                    Else
                        dMONTOEX = mTotal - oConceptoAnual.AcumuladoAnual
                    End If

                    If dMONTOEX < 0 Then dMONTOEX = 0
                    ' When the room covers the total, everything is exempt. This includes zero or
                    ' negative totals, since room is never negative.
                    If dMONTOEX > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf dMONTOEX > 0 Then
                        .Item("EX21").Total = dMONTOEX
                        ' Only the taxed excess (total minus room) is added to "PGR1". The other
                        ' branches leave "PGR1" unchanged.
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - dMONTOEX)
                        .Item("21").Exento = dMONTOEX
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0.01
                        .Item("21").Exento = 0.01
                        .Item("21").Gravado = .Item("21").Total
                    End If
                Else            'Cuando es Credito el total es gravado
                    If .Item("21").Total > mTotal And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mTotal
                        ' Without annual data, the excess over the full cap goes to "PGR1".
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - mTotal)
                        .Item("21").Exento = mTotal
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' The exempt amount of this concept is added to the running exempt total, so a
                ' second call in the same calculation adds it again.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary mode pays the worker's full premium only when the hire-date anniversary in the
    ''' period's fiscal year falls inside a window set by gPARAMS02.Frecuencia_PrimaVac. "EXEN" is
    ''' increased by the "EX21" total whether or not the premium is paid.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim EsAnivDelEjercicio As Boolean : EsAnivDelEjercicio = False
            Dim FechaFinAnivers As Date
            Dim FechaAnivers As String
            Dim FechaIniAnivers As Date
            Dim dbAntigDias As Double
            Dim COLCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim cPeriodo As CLS_PERIODO
            Dim mDiasVac As Integer = 0
            Dim FechaIngreso As Date
            Dim oConceptoGr1 As CLS_CONCEPTO
            Dim dMontoEx As Double
            Dim COLCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mTotal As Double
            Dim mPVacac As Integer = 0
            Dim TRABj As CLS_TRABAJADORc

            With mCONCEPTOS
                TRABj = mTRABAJADOR
                COLCONCEPTOS = mCONCEPTOS
                cPeriodo = mPERIODO
                COLCONCEPTOSANUALES = mCONCEPTOSANUALES

                mTotal = GetSalarioMinimo_(TRABj, cPeriodo) * 15
                ' A hire date left at Date.MinValue falls back to the registration date.
                FechaIngreso = IIf(TRABj.FechaIngreso = Date.MinValue, TRABj.FechaAlta, TRABj.FechaIngreso)

                ' In a non-leap fiscal year, a 29 February hire date moves back one day. This
                ' keeps the anniversary string a valid date to parse.
                If Not cPeriodo.IsBisiesto And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                    FechaIngreso = FechaIngreso.AddDays(-1)
                End If
                ' The anniversary is built as day/month/year text and later parsed with CDate.
                ' CDate uses the current culture, so day-first ordering must match that culture.
                FechaAnivers = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & cPeriodo.Ejercicio.ToString.Trim

                ' "PA": the window is the period itself, and every period is eligible.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    FechaIniAnivers = cPeriodo.FechaInicial
                    FechaFinAnivers = cPeriodo.FechaFinal
                    EsAnivDelEjercicio = True
                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FechaIniAnivers = CDate("1" & "/" & cPeriodo.MesAcumula & "/" & cPeriodo.Ejercicio)
                    FechaFinAnivers = cPeriodo.Dias_Mes & "/" & cPeriodo.MesAcumula & "/" & cPeriodo.Ejercicio

                    If cPeriodo.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        EsAnivDelEjercicio = True
                    End If

                    If cPeriodo.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        EsAnivDelEjercicio = True
                    End If
                End If


                ' Days and percentage come from the worker record. Both are held in Integer
                ' variables, so fractional values are rounded on assignment.
                mDiasVac = TRABj.f_vaca
                mPVacac = TRABj.f_pvaca

                ' The worker must have been hired before the window starts, and the anniversary
                ' must fall within the window. For example, with a hire date of 15/3/2018, fiscal
                ' year 2024 and "FM" with month 3, the window is 1/3/2024 to 31/3/2024. It
                ' contains 15/3/2024, so the premium is paid in March's last period.
                If EsAnivDelEjercicio And FechaIngreso < FechaIniAnivers And FechaIniAnivers <= CDate(FechaAnivers) And FechaFinAnivers >= CDate(FechaAnivers) Then
                    dbAntigDias = DateDiff(DateInterval.Day, FechaIngreso, cPeriodo.FechaInicial.AddMonths(-2)) / 365
                    dbAntigDias = Math.Truncate(CDec(dbAntigDias))
                    dbAntigDias = dbAntigDias + 1

                    ' For example, 12 days at a daily wage of 500 and 25% give 1500. Cap1 keeps
                    ' the days used.
                    .Item("21").Total = mDiasVac * TRABj.SueldoDiario * (mPVacac / 100)
                    .Item("21").Cap1 = mDiasVac

                    If Not COLCONCEPTOSANUALES Is Nothing Then
                        Dim oConceptoAnual As CLS_CONCEPTO
                        oConceptoAnual = COLCONCEPTOSANUALES.Item("EX21")

                        ' The room is computed as in the other calculators, except the text
                        ' comparison trims both strings first.
                        If cPeriodo.IsAnioInicio Then
                            dMontoEx = mTotal
                        ElseIf mTotal.ToString.Trim = oConceptoAnual.AcumuladoAnual.ToString.Trim Then
                            dMontoEx = 0
                        Else
                            dMontoEx = mTotal - oConceptoAnual.AcumuladoAnual
                        End If

                        If dMontoEx < 0 Then dMontoEx = 0
                        If dMontoEx > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf dMontoEx > 0 Then
                            .Item("EX21").Total = dMontoEx
                            .Item("21").Exento = dMontoEx
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf dMontoEx = 0 Then
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else           'Cuando es Credito el total es gravado
                        If .Item("21").Total > mTotal And .Item("21").Total > 0 Then
                            .Item("EX21").Total = mTotal
                            ' Without annual data, the excess over the cap is added to "PGR1".
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - mTotal)
                            .Item("21").Exento = mTotal
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If

                'Suma el total de conceptos exentos
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured mode does not compute the "21" total. It splits whatever total item "21" already
    ''' holds against the yearly exempt cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim dMONTOEX As Double
            Dim mTotal As Double
            Dim cPeriodo As CLS_PERIODO
            With mCONCEPTOS
                Dim TRABj As CLS_TRABAJADORc
                TRABj = mTRABAJADOR
                cPeriodo = mPERIODO
                Dim COLCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
                COLCONCEPTOSANUALES = mCONCEPTOSANUALES

                mTotal = GetSalarioMinimo_(TRABj, cPeriodo) * 15
                If Not COLCONCEPTOSANUALES Is Nothing Then
                    Dim oConceptoAnual As CLS_CONCEPTO
                    oConceptoAnual = COLCONCEPTOSANUALES.Item("EX21")

                    ' This version has no text-equality shortcut. Room is simply the cap minus the
                    ' accumulated exempt amount, floored at zero on the next line.
                    If cPeriodo.IsAnioInicio Then
                        dMONTOEX = mTotal
                    Else
                        dMONTOEX = mTotal - oConceptoAnual.AcumuladoAnual
                    End If

                    If dMONTOEX < 0 Then dMONTOEX = 0
                    If dMONTOEX > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf dMONTOEX > 0 Then
                        .Item("EX21").Total = dMONTOEX
                        .Item("21").Exento = dMONTOEX
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' With no room, 0.01 is recorded as exempt while the whole total remains
                        ' taxed.
                        .Item("EX21").Total = 0.01
                        .Item("21").Exento = 0.01
                        .Item("21").Gravado = .Item("21").Total
                    End If
                Else            'Cuando es Credito el total es gravado
                    If .Item("21").Total > mTotal And .Item("21").Total > 0 Then
                        .Item("EX21").Total = mTotal
                        ' Without annual data, the excess over the cap is added to "PGR1".
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - mTotal)
                        .Item("21").Exento = mTotal
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                '----Suma el total de conceptos exentos
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus: the first non-zero of Cap1, Cap2 and Cap3 becomes the total. If all
    ''' three are zero, the existing total is kept. The full total is added to "PGR1" and treated as
    ''' fully taxed.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3

                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is taken as a fixed amount, while Cap2 is a monthly amount prorated over 30 days by the
    ''' days in "DNOM". For example, Cap2 3000 with "DNOM" 15 gives 1500. "DNOM" must already be
    ''' computed.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid only when the item is flagged as captured, using Cap1. Otherwise the existing total is
    ''' still added to "PGR1" and marked taxed.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("23A").Capturado Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23A").Total
                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero captured amount becomes the total. All of it is added to "PGR1" and
    ''' treated as taxed.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes the total, which is added in full to
    ''' "PGR1" as taxed income.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid is reset to zero on every call and paid only in the last period of the month. In
    ''' that period the first non-zero captured amount is used.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cPeriodo As CLS_PERIODO
            With mCONCEPTOS
                Dim TRABj As CLS_TRABAJADORc
                TRABj = mTRABAJADOR
                cPeriodo = mPERIODO

                .Item("27").Total = 0
                If cPeriodo.IsMesFin Then
                    If .Item("27").Cap1 <> 0 Then
                        .Item("27").Total = .Item("27").Cap1

                    ElseIf .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2

                    ElseIf .Item("27").Cap3 <> 0 Then
                        .Item("27").Total = .Item("27").Cap3
                    End If
                End If

                ' Outside the month's last period, zero is added to "PGR1", so repeated calls do
                ' not inflate it.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Interest uses the first non-zero captured amount. It is added in full to "PGR1" with no
    ''' exempt part.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other earnings use the first non-zero captured amount. If all three are zero, any prior
    ''' total is kept and still added to "PGR1".
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A salary difference is taken from Cap1 only when the item is flagged as captured. The total,
    ''' old or new, is added to "PGR1" and marked fully taxed.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With
        Catch ex As Exception
            ' As in every method here, an exception is shown in a message box and swallowed. Items
            ' changed before the failure keep their partial values.
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try
    End Function

#End Region


End Class
