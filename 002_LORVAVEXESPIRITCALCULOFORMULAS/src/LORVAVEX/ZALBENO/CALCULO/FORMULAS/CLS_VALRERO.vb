' Computes the amounts of several perception concepts for one worker and period, each keyed by a
' code string in a concepts collection that the caller passes in and that the methods change in
' place. Each method takes its amount from the capture fields (Cap1, Cap2, Cap3 or the Capturado
' flag), or from salary and vacation data on the worker, and writes it to the concept's Total.
' Most methods then split Total into Exento and Gravado and add the taxable part to the running
' concept PGR1, PGR2 or PGR3 with +=, so calling one twice on the same collection adds its share
' twice. Exempt ceilings come from the shared gPARAMS02 (UMA_Diario times 15, or SalarioMinimoZona
' times 30) and, for concepts 21 and 30, are reduced by the year-to-date AcumuladoAnual of the
' matching EX concept in the annual collection. Any exception is shown in a message box and
' swallowed, so values written before the failure stay in the collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Pays concept 21 only when the worker's anniversary in the period's year falls inside the
    ''' calculation window chosen by gPARAMS02.Frecuencia_PrimaVac. It then splits the amount into
    ''' exempt and taxable against a 15 × UMA_Diario ceiling and adds EX21 to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim FechaInicioCalculo As Date
        Dim FechaFinCalculo As Date
        Dim TotalAntiguedadAnios As Double
        Dim lUMAPRIMAVACACIONAL As Double
        Dim AnioInicioAntiguedad As Date
        Dim DiasVacaciones As Integer = 0
        Dim PorcentajePV As Integer = 0
        Dim lbProcede As Boolean = False
        Dim laPrimaVac As CLS_CONCEPTO
        Dim ExentoCalculadoPorc As Double

        Dim laFechaAlta As Date ' Concepto de al fecha alta para quitar el error de la fecha de alta

        Try

            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR1 As Minetra_Logic.CLS_TRABAJADORc 'MODIFICADO PARA MINETRA 2014
            Dim mPERIODO1 As CLS_PERIODO
            Dim mCONCEPTOSANUALES1 As CLS_COLLECTION_CONCEPTOS
            ' CLS_COLLECTION_CONCEPTOS is a reference type (it is tested against Nothing below),
            ' so mCONCEPTOS1 is the caller's own collection and every write through it is seen by
            ' later formulas.
            mCONCEPTOS1 = mCONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTOSANUALES1 = mCONCEPTOSANUALES

            ' Yearly exempt ceiling for this concept; with UMA_Diario = 100 it is 1500.
            lUMAPRIMAVACACIONAL = (gPARAMS02.UMA_Diario * 15)

            ' #12:00:00 AM# is the default Date value, so an unset FechaIngreso falls back to
            ' FechaAlta.
            laFechaAlta = IIf(mTRABAJADOR1.FechaIngreso = #12:00:00 AM#, mTRABAJADOR1.FechaAlta, mTRABAJADOR1.FechaIngreso)


            ' A February 29 start date is moved to February 28 when the period year is not a leap
            ' year. Otherwise the anniversary built below names a day that does not exist, and
            ' New Date throws.
            Dim lbCorrecionFechas1 As Boolean = ((mPERIODO1.IsBisiesto = False) And (laFechaAlta.Day.ToString = "29")) 'problemas con los años bisiestos del 29 de febrero 
            If lbCorrecionFechas1 And laFechaAlta.Month.ToString = "2" Then
                ' The shifted date is also the one used in the hire-date comparison below, so a
                ' Feb 29 hire is treated as hired one day earlier in non-leap period years.
                laFechaAlta = laFechaAlta.AddDays(-1)
            End If
            ' Anniversary of the start date in the fiscal year Ejercicio; an invalid day makes New
            ' Date throw, which the Catch reports and swallows.
            AnioInicioAntiguedad = New Date(mPERIODO1.Ejercicio, laFechaAlta.Month, laFechaAlta.Day)
            ' "PA" uses the period's own dates as the window and lets every period qualify; the
            ' anniversary test below still decides whether anything is paid.
            If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                FechaInicioCalculo = mPERIODO1.FechaInicial
                FechaFinCalculo = mPERIODO1.FechaFinal
                lbProcede = True
            End If
            If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                ' "IM" and "FM" use the whole MesAcumula month, from day 1 to Dias_Mes. The period
                ' qualifies only when it is flagged as the first ("IM") or last ("FM") period of
                ' that month, so the premium is paid once per month window.
                FechaInicioCalculo = New Date(mPERIODO1.Ejercicio, mPERIODO1.MesAcumula, 1)
                FechaFinCalculo = New Date(mPERIODO1.Ejercicio, mPERIODO1.MesAcumula, mPERIODO1.Dias_Mes)
                If mPERIODO1.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                    lbProcede = True
                End If
                If mPERIODO1.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    lbProcede = True
                End If
            End If

            ' f_vaca gives the vacation days and f_pvaca the premium as a whole-number percentage;
            ' both are read whether or not the premium applies.
            DiasVacaciones = mTRABAJADOR1.f_vaca
            PorcentajePV = mTRABAJADOR1.f_pvaca()

            ' The worker must have started before the window opens, and the anniversary must lie
            ' inside it. Example: start 2018-03-10, "PA" period 2024-03-04 to 2024-03-10,
            ' anniversary 2024-03-10, so the premium is paid. When this test fails, concepts 21
            ' and EX21 are left as they were.
            If lbProcede And laFechaAlta < FechaInicioCalculo And FechaInicioCalculo <= AnioInicioAntiguedad And FechaFinCalculo >= AnioInicioAntiguedad Then 'segun por si acaso

                TotalAntiguedadAnios = DateDiff(DateInterval.Day, laFechaAlta, mPERIODO1.FechaInicial.AddMonths(-2)) / 365
                TotalAntiguedadAnios = Decimal.Truncate(New Decimal(TotalAntiguedadAnios))
                TotalAntiguedadAnios = TotalAntiguedadAnios + 1
                ' VB's / yields a Double, so an integer percentage is not truncated. Example: 6
                ' days × 500 × 25/100 = 750.
                mCONCEPTOS1("21").Total = DiasVacaciones * mTRABAJADOR1.SueldoDiario * (PorcentajePV / 100)
                mCONCEPTOS1("21").Cap1 = DiasVacaciones   'dias de vacaciones calculados por el troncal
                ' With an annual collection, the exempt room is the yearly ceiling minus what EX21
                ' has already accumulated this year, except in the year's first period, where the
                ' full ceiling is used.
                If mCONCEPTOSANUALES1 IsNot Nothing Then
                    laPrimaVac = mCONCEPTOSANUALES1("EX21")
                    If mPERIODO1.IsAnioInicio Then
                        ExentoCalculadoPorc = lUMAPRIMAVACACIONAL
                    Else
                        ' The two values are compared by their text, so equal amounts give exactly
                        ' 0 instead of a small floating-point remainder. That 0 then takes the
                        ' 0.01 branch below.
                        If lUMAPRIMAVACACIONAL.ToString().Trim() = laPrimaVac.AcumuladoAnual.ToString().Trim() Then
                            ExentoCalculadoPorc = 0
                        Else
                            ExentoCalculadoPorc = lUMAPRIMAVACACIONAL - laPrimaVac.AcumuladoAnual
                        End If
                    End If
                    ' Accumulated exemption above the ceiling leaves no room rather than a
                    ' negative exemption.
                    If ExentoCalculadoPorc < 0 Then
                        ExentoCalculadoPorc = 0
                    End If
                    ' Room larger than the amount makes all of concept 21 exempt, with Gravado 0.
                    If ExentoCalculadoPorc > mCONCEPTOS1("21").Total Then
                        mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    Else
                        ' Partial room: with room 400 and Total 750, Exento becomes 400 and
                        ' Gravado 350.
                        If ExentoCalculadoPorc > 0 Then
                            mCONCEPTOS1("EX21").Total = ExentoCalculadoPorc
                            mCONCEPTOS1("21").Exento = ExentoCalculadoPorc
                            mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                        Else
                            ' When no exempt room is left, exempt is still recorded as 0.01 rather
                            ' than zero, and taxable, Total minus 0.01 and never below 0, is added
                            ' to PGR1. Removing this changes EX21, which the next period's
                            ' AcumuladoAnual check reads.
                            If ExentoCalculadoPorc = 0 Then
                                mCONCEPTOS1("EX21").Total = 0.01
                                mCONCEPTOS1("21").Exento = 0.01
                                mCONCEPTOS1("21").Gravado = Math.Max(mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento, 0)
                                mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21").Gravado
                            End If
                        End If
                    End If
                Else
                    ' Without an annual collection, the ceiling is applied to this period's amount
                    ' alone. With a ceiling of 1500 and a Total of 2000, 1500 is exempt and 500 is
                    ' taxable and added to PGR1. A Total at or below the ceiling is fully exempt.
                    If (lUMAPRIMAVACACIONAL < mCONCEPTOS1("21").Total And mCONCEPTOS1("21").Total > 0) Then
                        mCONCEPTOS1("EX21").Total = lUMAPRIMAVACACIONAL
                        mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21").Total - lUMAPRIMAVACACIONAL
                        mCONCEPTOS1("21").Exento = lUMAPRIMAVACACIONAL
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    Else

                        mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                        mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                    End If
                End If

            End If
            ' Runs even when the premium did not apply, adding whatever EX21 already holds to
            ' EXEN.
            mCONCEPTOS1("EXEN").Total += mCONCEPTOS1("EX21").Total

        Catch ex As Exception
            ' The function sets no return value; its effect is only the changes to the concepts
            ' collection.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 21's Total is taken as already captured, so no anniversary or frequency test is
    ''' made. Only the exempt/taxable split is done, and EX21 is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim laPrimaVac As CLS_CONCEPTO
        Dim lUMAPRIMAVACACIONAL As Double
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR1 As Minetra_Logic.CLS_TRABAJADORc
            Dim mPERIODO1 As CLS_PERIODO
            Dim mCONCEPTOSANUALES1 As CLS_COLLECTION_CONCEPTOS
            Dim lExentoCalculadoPorc As Double

            mCONCEPTOS1 = mCONCEPTOS
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTOSANUALES1 = mCONCEPTOSANUALES
            lUMAPRIMAVACACIONAL = (gPARAMS02.UMA_Diario * 15)

            If mCONCEPTOSANUALES1 IsNot Nothing Then
                laPrimaVac = mCONCEPTOSANUALES1("EX21")
                If mPERIODO1.IsAnioInicio Then
                    lExentoCalculadoPorc = lUMAPRIMAVACACIONAL
                Else
                    ' Unlike the anniversary version, the remaining room is a plain subtraction,
                    ' with no text-equality check.
                    lExentoCalculadoPorc = lUMAPRIMAVACACIONAL - laPrimaVac.AcumuladoAnual
                End If
                If lExentoCalculadoPorc < 0 Then
                    lExentoCalculadoPorc = 0
                End If
                ' When room equals Total, the Else branch runs and adds 0 to PGR1, giving the same
                ' split.
                If lExentoCalculadoPorc > mCONCEPTOS1("21").Total Then
                    mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                    mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                    mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                Else
                    ' With no room left, Exento is 0 and the whole Total goes to Gravado and PGR1;
                    ' for example, room 0 and Total 750 add 750 to PGR1.
                    mCONCEPTOS1("EX21").Total = lExentoCalculadoPorc
                    mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21").Total - lExentoCalculadoPorc
                    mCONCEPTOS1("21").Exento = lExentoCalculadoPorc

                    mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                End If
            Else
                If (lUMAPRIMAVACACIONAL < mCONCEPTOS1("21").Total And mCONCEPTOS1("21").Total > 0) Then
                    mCONCEPTOS1("EX21").Total = lUMAPRIMAVACACIONAL
                    mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("21").Total - lUMAPRIMAVACACIONAL
                    mCONCEPTOS1("21").Exento = lUMAPRIMAVACACIONAL
                    mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                Else
                    mCONCEPTOS1("EX21").Total = mCONCEPTOS1("21").Total
                    mCONCEPTOS1("21").Exento = mCONCEPTOS1("21").Total
                    mCONCEPTOS1("21").Gravado = mCONCEPTOS1("21").Total - mCONCEPTOS1("21").Exento
                End If
            End If
            mCONCEPTOS1("EXEN").Total += mCONCEPTOS1("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is the first non-zero of Cap1, Cap2 and Cap3. If all are zero, Total keeps its earlier
    ''' value, which is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("22").Cap1 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap1
            ElseIf lCONCEPTOS("22").Cap2 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap2
            ElseIf lCONCEPTOS("22").Cap3 <> 0 Then
                lCONCEPTOS("22").Total = lCONCEPTOS("22").Cap3
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("22").Total
            lCONCEPTOS("22").Exento = 0
            lCONCEPTOS("22").Gravado = lCONCEPTOS("22").Total - lCONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a direct amount, while Cap2 is a 30-day amount prorated by the DNOM day count.
    ''' Example: Cap2 9000 with DNOM 15 gives 4500. DNOM must already hold its value when this runs.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("23").Cap1 <> 0 Then
                lCONCEPTOS("23").Total = lCONCEPTOS("23").Cap1
            ElseIf lCONCEPTOS("23").Cap2 <> 0 Then
                lCONCEPTOS("23").Total = lCONCEPTOS("23").Cap2 / 30 * lCONCEPTOS("DNOM").Total
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("23").Total
            lCONCEPTOS("23").Exento = 0
            lCONCEPTOS("23").Gravado = lCONCEPTOS("23").Total - lCONCEPTOS("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is taken from Cap1 only when the concept is flagged as captured. Otherwise the earlier
    ''' Total is kept, and either way it is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("23A").Capturado Then
                lCONCEPTOS("23A").Total = lCONCEPTOS("23A").Cap1
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("23A").Total
            lCONCEPTOS("23A").Exento = 0
            lCONCEPTOS("23A").Gravado = lCONCEPTOS("23A").Total - lCONCEPTOS("23A").Exento
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is picked like concept 22, but Exento and Gravado are both set to 0 and no
    ''' running concept is updated.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("24").Cap1 <> 0 Then
                lCONCEPTOS("24").Total = lCONCEPTOS("24").Cap1
            ElseIf lCONCEPTOS("24").Cap2 <> 0 Then
                lCONCEPTOS("24").Total = lCONCEPTOS("24").Cap2
            ElseIf lCONCEPTOS("24").Cap3 <> 0 Then
                lCONCEPTOS("24").Total = lCONCEPTOS("24").Cap3
            End If
            lCONCEPTOS("24").Exento = 0
            lCONCEPTOS("24").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is calculated. Cap1 counts days paid at SueldoDiario (3 × 500 =
    ''' 1500), and Cap2 is a direct amount. An uncaptured concept is left untouched and adds nothing
    ''' to PGR1.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("25").Capturado Then

                If lCONCEPTOS("25").Cap1 <> 0 Then
                    lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf lCONCEPTOS("25").Cap2 <> 0 Then
                    lCONCEPTOS("25").Total = lCONCEPTOS("25").Cap2
                End If
                lCONCEPTOS("PGR1").Total += lCONCEPTOS("25").Total
                lCONCEPTOS("25").Exento = 0
                lCONCEPTOS("25").Gravado = lCONCEPTOS("25").Total - lCONCEPTOS("25").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully exempt. Neither PGR1 nor EXEN is updated here.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("26").Capturado Then
                lCONCEPTOS("26").Total = lCONCEPTOS("26").Cap1
            End If
            lCONCEPTOS("26").Exento = lCONCEPTOS("26").Total
            lCONCEPTOS("26").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fully exempt. No running concept is updated.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPeriodo As CLS_PERIODO

        Try
            lCONCEPTOS = mCONCEPTOS
            lPeriodo = mPERIODO

            ' Reset first so that an uncaptured concept ends at 0 rather than keeping a previous
            ' value.
            lCONCEPTOS("27").Total = 0

            If lCONCEPTOS("27").Capturado Then
                lCONCEPTOS("27").Total = lCONCEPTOS("27").Cap1

            End If
            lCONCEPTOS("27").Exento = lCONCEPTOS("27").Total
            lCONCEPTOS("27").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same selection as concept 24; the amount is recorded with zero exempt and zero taxable
    ''' parts.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("28").Cap1 <> 0 Then
                lCONCEPTOS("28").Total = lCONCEPTOS("28").Cap1
            ElseIf lCONCEPTOS("28").Cap2 <> 0 Then
                lCONCEPTOS("28").Total = lCONCEPTOS("28").Cap2
            ElseIf lCONCEPTOS("28").Cap3 <> 0 Then
                lCONCEPTOS("28").Total = lCONCEPTOS("28").Cap3
            End If
            lCONCEPTOS("28").Exento = 0
            lCONCEPTOS("28").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero selection as concept 22, fully taxable into PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("29").Cap1 <> 0 Then
                lCONCEPTOS("29").Total = lCONCEPTOS("29").Cap1
            ElseIf lCONCEPTOS("29").Cap2 <> 0 Then
                lCONCEPTOS("29").Total = lCONCEPTOS("29").Cap2
            ElseIf lCONCEPTOS("29").Cap3 <> 0 Then
                lCONCEPTOS("29").Total = lCONCEPTOS("29").Cap3
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("29").Total
            lCONCEPTOS("29").Exento = 0
            lCONCEPTOS("29").Gravado = lCONCEPTOS("29").Total - lCONCEPTOS("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 23A: Cap1 when captured, the whole Total into PGR1.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("29A").Capturado Then
                lCONCEPTOS("29A").Total = lCONCEPTOS("29A").Cap1
            End If
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("29A").Total
            lCONCEPTOS("29A").Exento = 0
            lCONCEPTOS("29A").Gravado = lCONCEPTOS("29A").Total - lCONCEPTOS("29A").Exento
        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived class may replace this calculation. Exemption is SalarioMinimoZona
    ''' × 30 less the year's EX30 accumulation from mANUALES, which is read without a Nothing check.
    ''' The taxable part goes to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim ExentoCalculado As Double
        Try


            ' For a captured concept, the Cap2 amount takes priority over Cap1 days ×
            ' SueldoDiario, and both zero gives 0. An uncaptured concept always uses Cap1 ×
            ' SueldoDiario.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                ElseIf mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap1 = 0 Then
                    mCONCEPTOS("30").Total = 0
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ExentoCalculado = gPARAMS02.SalarioMinimoZona * 30
            ' A text comparison, as in concept 21, so an exactly used-up ceiling gives 0.
            If CStr(ExentoCalculado) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                ExentoCalculado = 0
            Else
                ExentoCalculado -= mANUALES("EX30").AcumuladoAnual
            End If
            ' No room left is recorded as 0.01 rather than 0, so EX30 never becomes zero. Example:
            ' ceiling 6000, accumulated 4000, room 2000.
            ExentoCalculado = IIf(ExentoCalculado <= 0, 0.01, ExentoCalculado)

            ' With room 2000 and Total 5000, Exento is 2000 and 3000 is added to PGR2 and Gravado.
            If mCONCEPTOS("30").Total > ExentoCalculado Then
                mCONCEPTOS("EX30").Total = ExentoCalculado
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total) - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = ExentoCalculado
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' Total at or below the room is fully exempt and adds 0 to PGR2.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total) - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The exempt ceiling is 15 × UMA_Diario for this payment alone, with no annual accumulation.
    ''' The taxable part goes to PGR3. EX31 is not added to EXEN here.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO1 As CLS_PERIODO
        Dim mTRABAJADOR1 As Minetra_Logic.CLS_TRABAJADORc
        Dim ExentoCalculado As Double
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTOS1 = mCONCEPTOS
            ' A captured concept takes the first non-zero Cap, or 0. An uncaptured one keeps its
            ' earlier Total.
            If mCONCEPTOS1("31").Capturado Then
                If mCONCEPTOS1("31").Cap1 <> 0 Then
                    mCONCEPTOS1("31").Total = mCONCEPTOS1("31").Cap1
                ElseIf mCONCEPTOS1("31").Cap2 <> 0 Then
                    mCONCEPTOS1("31").Total = mCONCEPTOS1("31").Cap2
                ElseIf mCONCEPTOS1("31").Cap3 <> 0 Then
                    mCONCEPTOS1("31").Total = mCONCEPTOS1("31").Cap3
                Else
                    mCONCEPTOS1("31").Total = 0
                End If
            End If
            ExentoCalculado = gPARAMS02.UMA_Diario * 15
            ' Example: with UMA_Diario 100 the ceiling is 1500, and a Total of 4000 splits into
            ' 1500 exempt and 2500 added to PGR3.
            If mCONCEPTOS1("31").Total > ExentoCalculado Then
                mCONCEPTOS1("EX31").Total = ExentoCalculado
                mCONCEPTOS1("PGR3").Total += mCONCEPTOS1("31").Total - mCONCEPTOS1("EX31").Total
                mCONCEPTOS1("31").Exento = ExentoCalculado
                mCONCEPTOS1("31").Gravado = mCONCEPTOS1("31").Total - mCONCEPTOS1("31").Exento
            Else
                mCONCEPTOS1("EX31").Total = mCONCEPTOS1("31").Total
                mCONCEPTOS1("PGR3").Total += mCONCEPTOS1("31").Total - mCONCEPTOS1("EX31").Total
                mCONCEPTOS1("31").Exento = mCONCEPTOS1("31").Total
                mCONCEPTOS1("31").Gravado = mCONCEPTOS1("31").Total - mCONCEPTOS1("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Writes concept 31A, the same code used by the special-gratification method below; that
    ''' method sends the amount to PGR1, while this one sends it to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS1 = mCONCEPTOS
            If mCONCEPTOS1("31A").Capturado Then
                If mCONCEPTOS1("31A").Cap3 <> 0 Then
                    mCONCEPTOS1("31A").Total = mCONCEPTOS1("31A").Cap3
                Else
                    ' Without a Cap3 amount, Total is Cap1 × Cap2; for example, 10 × 300 = 3000.
                    mCONCEPTOS1("31A").Total = mCONCEPTOS1("31A").Cap1 * mCONCEPTOS1("31A").Cap2
                End If
            End If
            mCONCEPTOS1("PGR2").Total += mCONCEPTOS1("31A").Total
            mCONCEPTOS1("31A").Exento = 0
            mCONCEPTOS1("31A").Gravado = mCONCEPTOS1("31A").Total - mCONCEPTOS1("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 becomes Total when captured, and the whole Total is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS1 = mCONCEPTOS
            If mCONCEPTOS1("31A").Capturado Then
                mCONCEPTOS1("31A").Total = mCONCEPTOS1("31A").Cap1
            End If
            mCONCEPTOS1("PGR1").Total += mCONCEPTOS1("31A").Total
            mCONCEPTOS1("31A").Exento = 0
            mCONCEPTOS1("31A").Gravado = mCONCEPTOS1("31A").Total - mCONCEPTOS1("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' mCONCEPTOS1 and mCONCEPTOS name the same collection, so mixing them reads and writes the
    ''' same concept 32B. The first non-zero of Cap1 and Cap2, or 0, is fully taxable into PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As Minetra_Logic.CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Try
            mCONCEPTOS1 = mCONCEPTOS
            If mCONCEPTOS("32B").Capturado Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            mCONCEPTOS1("PGR2").Total += mCONCEPTOS1("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch Ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Ex.Message)
        End Try
    End Function

#End Region

End Class
End Namespace
