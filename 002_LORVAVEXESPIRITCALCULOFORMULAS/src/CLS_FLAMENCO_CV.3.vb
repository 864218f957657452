' Computes payroll perception concepts for one worker and period, each method reading and writing
' entries of the concept collection it is given, keyed by concept code. Each method sets a
' concept's Total, either from the captured fields Cap1, Cap2, Cap3 or from a formula, then splits
' it into Exento and Gravado. Some methods also add to the accumulator concepts PGR1, PGR2, PGR3
' or EXEN with +=, so calling one of them twice for the same collection adds its amount twice.
' Exempt ceilings come from the global gPARAMS02, and seniority entitlements come from the
' dbTIPOSINTEGRACION table. Any exception is shown in a message box and swallowed, which leaves
' the collection partly updated.
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_PROCESOS
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO


#Region "   PRIMAS   "


    ''' <summary>
    ''' Computes concept 21 only when the worker's hire anniversary falls inside the paying window
    ''' set by gPARAMS02.Frecuencia_PrimaVac, unless a captured amount overrides it. It then splits
    ''' the result into exempt and taxable parts, using a 15-day ceiling reduced by what EX21 has
    ''' already accumulated this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mDiaAntiguedad As Integer = 0, mPorcPrima As Integer = 0
            Dim mAntiguedad As Double


            Dim mTotalPercepcionesPrima As Double
            Dim mExentoAnual As Double

            Dim mCONCEPTO_EX As CLS_CONCEPTO

            ' Exempt ceiling of 15 days, counted in UMA_Diario when the concept has Exento_UMA set
            ' and in SalarioMinimoDf otherwise; for example, a daily UMA of 100 gives 1500.
            mTotalPercepcionesPrima = IIf(mCONCEPTOS_("21").Exento_UMA = True, _
                                           gPARAMS02.UMA_Diario * 15, _
                                           gPARAMS02.SalarioMinimoDf * 15)


            ' When FechaIngreso was never set (still Date.MinValue), FechaAlta is used as the hire
            ' date for both the anniversary and the seniority count.
            Dim Fecha_Ingreso As Date = IIf(mTRABAJADOR_.FechaIngreso = Date.MinValue, mTRABAJADOR_.FechaAlta, mTRABAJADOR_.FechaIngreso)

            ' A 29 February hire date is moved to the 28th in a non-leap year so that the
            ' anniversary is a valid date. The moved date is also used for the seniority
            ' count.
            If mPERIODO_.IsBisiesto = False And Fecha_Ingreso.Day.ToString = "29" And Fecha_Ingreso.Month.ToString = "2" Then
                Fecha_Ingreso = Fecha_Ingreso.AddDays(-1)
            End If


            ' The anniversary is built from its parts, whatever the culture.
            Dim Fecha_Aniversario As Date = New Date(mPERIODO_.Ejercicio, Fecha_Ingreso.Month, Fecha_Ingreso.Day)

            Dim mFECHA_INICIO As Date
            Dim mFECHA_FIN As Date

            Dim mFREC_PRIMA As Boolean = False


            ' Frequency "PA" uses the payroll period itself as the window, and any period may pay.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                mFECHA_INICIO = mPERIODO_.FechaInicial
                mFECHA_FIN = mPERIODO_.FechaFinal
                mFREC_PRIMA = True
            End If


            ' Frequencies "IM" and "FM" use the whole accumulation month MesAcumula as the window,
            ' from day 1 to Dias_Mes, but pay only in the month's first period (IM) or last period
            ' (FM). Any other frequency value leaves mFREC_PRIMA False, so no amount is
            ' calculated.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                mFECHA_INICIO = New Date(mPERIODO_.Ejercicio, mPERIODO_.MesAcumula, 1)
                mFECHA_FIN = New Date(mPERIODO_.Ejercicio, mPERIODO_.MesAcumula, mPERIODO_.Dias_Mes)

                If mPERIODO_.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    mFREC_PRIMA = True
                End If

                If mPERIODO_.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mFREC_PRIMA = True
                End If
            End If

            ' A captured concept skips the anniversary rule entirely and takes Cap2 as its Total.
            If mCONCEPTOS_("21").Capturado Then
                mCONCEPTOS_("21").Total = mCONCEPTOS_("21").Cap2
            Else
                ' Pays only when the hire date is before the window start and the anniversary lies
                ' within the window, both ends included. A worker hired inside the current window
                ' is excluded. When the test fails, Total keeps whatever value the collection
                ' already held.
                If mFREC_PRIMA = True And (Fecha_Ingreso < mFECHA_INICIO And mFECHA_INICIO <= Fecha_Aniversario And _
                    mFECHA_FIN >= Fecha_Aniversario) Then


                    ' Seniority is counted in days up to two months before the period start, then
                    ' divided by 365, truncated and raised by one, giving the service year being
                    ' completed. Example: hired 2019-03-10, period starting 2024-03-01, reference
                    ' date 2024-01-01, 1758 days, 4.816, truncated to 4, result 5.
                    mAntiguedad = DateDiff(DateInterval.Day, Fecha_Ingreso, mPERIODO_.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

                    mAntiguedad = (mAntiguedad / 365)

                    mAntiguedad = Decimal.Truncate(mAntiguedad)

                    mAntiguedad += 1


                    ' Looks up the entitlement row by worker type and seniority, both compared as
                    ' text; CStr of a whole Double such as 5 gives "5". If no row matches, days
                    ' and percentage stay 0 and the Total computed below is 0.
                    Dim rowConceptos As DataRow() = _
                        dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(mAntiguedad) & "'")

                    If rowConceptos.Length > 0 Then
                        mDiaAntiguedad = rowConceptos(0).Item("dias_vacaciones")
                        mPorcPrima = rowConceptos(0).Item("porcentaje_prima")
                    End If


                    ' Days times daily salary times percentage; the / operator yields a Double, so
                    ' an Integer percentage is not truncated. Example: 12 days, salary 450 and 25
                    ' percent give 1350.
                    mCONCEPTOS_("21").Total = mDiaAntiguedad * mTRABAJADOR_.SueldoDiario * (mPorcPrima / 100)

                End If
            End If

            '' EXENTO
            If mCONCEPTOS_("21").Total <> 0 Then
                ' With annual accumulations, the exempt room is the full ceiling in the year's
                ' first period; after that it is the ceiling minus EX21's AcumuladoAnual. The two
                ' are compared as strings to detect an exact match, which gives zero room.
                If Not mCONCEPTOSANUALES_ Is Nothing Then
                    mCONCEPTO_EX = mCONCEPTOSANUALES_("EX21")
                    If mPERIODO_.IsAnioInicio Then
                        mExentoAnual = mTotalPercepcionesPrima
                    Else
                        If mTotalPercepcionesPrima.ToString.Trim = mCONCEPTO_EX.AcumuladoAnual.ToString.Trim Then
                            mExentoAnual = 0
                        Else
                            mExentoAnual = mTotalPercepcionesPrima - mCONCEPTO_EX.AcumuladoAnual
                        End If
                    End If

                    ' An accumulation larger than the ceiling would give negative room, so the
                    ' room is clamped to zero.
                    If mExentoAnual < 0 Then mExentoAnual = 0

                    ' Room larger than the Total makes the whole amount exempt. Otherwise exactly
                    ' the room is exempt: with room 1500 and Total 2000, Exento is 1500 and
                    ' Gravado is 500. Room equal to the Total falls to the second branch and also
                    ' yields Gravado 0.
                    If mExentoAnual > mCONCEPTOS_("21").Total Then
                        mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                        mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                        mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                    Else
                        If mExentoAnual > 0 Then
                            mCONCEPTOS_("EX21").Total = mExentoAnual
                            mCONCEPTOS_("21").Exento = mExentoAnual
                            mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                        Else
                            If mExentoAnual = 0 Then
                                mCONCEPTOS_("EX21").Total = 0
                                mCONCEPTOS_("21").Exento = 0
                                mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                            End If
                        End If
                    End If
                Else
                    ' Without annual accumulations, only this payment is compared with the
                    ' ceiling. The else branch also covers a negative Total, which is marked fully
                    ' exempt.
                    If (mTotalPercepcionesPrima < mCONCEPTOS_("21").Total And mCONCEPTOS_("21").Total > 0) Then
                        mCONCEPTOS_("EX21").Total = mTotalPercepcionesPrima
                        mCONCEPTOS_("21").Exento = mTotalPercepcionesPrima
                        mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                    Else
                        mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                        mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                        mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                    End If
                End If
            End If
            ' Runs on every call, whatever branch was taken, so EXEN grows by EX21's current Total
            ' each time this method is invoked.
            mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("EX21").Total
        Catch ex As Exception
            ' The error is only displayed, and the method returns without rethrowing, so later
            ' concepts still run on a partly updated collection.
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 21A is calculated only from captured data. When both Cap1 and Cap2 are nonzero, Cap1
    ''' is taken as days and Cap2 as a percentage of the daily salary: 10 days at 400 with 25 gives
    ''' 1000. Otherwise a nonzero Cap3 is taken as a flat amount. The whole amount is taxable and is
    ''' added to PGR1, including a Total left over when nothing was captured.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            If mCONCEPTOS_("21A").Capturado Then
                If mCONCEPTOS_("21A").Cap1 <> 0 AndAlso mCONCEPTOS_("21A").Cap2 <> 0 Then
                    mCONCEPTOS_("21A").Total = mCONCEPTOS_("21A").Cap1 * mTRABAJADOR_.SueldoDiario * (mCONCEPTOS_("21A").Cap2 / 100)
                Else
                    If mCONCEPTOS_("21A").Cap3 <> 0 Then
                        mCONCEPTOS_("21A").Total = mCONCEPTOS_("21A").Cap3
                    End If
                End If
            End If
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("21A").Total
            mCONCEPTOS_("21A").Exento = 0
            mCONCEPTOS_("21A").Gravado = mCONCEPTOS_("21A").Total - mCONCEPTOS_("21A").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 22 takes the first nonzero value among Cap1, Cap2 and Cap3 as its Total, without
    ''' checking Capturado. When all three are zero, the prior Total is kept. The amount is fully
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("22").Cap1 <> 0 Then
                mCONCEPTOS_("22").Total = mCONCEPTOS_("22").Cap1
            Else
                If mCONCEPTOS_("22").Cap2 <> 0 Then
                    mCONCEPTOS_("22").Total = mCONCEPTOS_("22").Cap2
                Else
                    If mCONCEPTOS_("22").Cap3 <> 0 Then
                        mCONCEPTOS_("22").Total = mCONCEPTOS_("22").Cap3
                    End If
                End If
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("22").Total

            mCONCEPTOS_("22").Exento = 0
            mCONCEPTOS_("22").Gravado = mCONCEPTOS_("22").Total - mCONCEPTOS_("22").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 23 follows the same precedence as concept 22: the first nonzero value of Cap1, Cap2
    ''' and Cap3, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("23").Cap1 <> 0 Then
                mCONCEPTOS_("23").Total = mCONCEPTOS_("23").Cap1
            Else
                If mCONCEPTOS_("23").Cap2 <> 0 Then
                    mCONCEPTOS_("23").Total = mCONCEPTOS_("23").Cap2
                Else
                    If mCONCEPTOS_("23").Cap3 <> 0 Then
                        mCONCEPTOS_("23").Total = mCONCEPTOS_("23").Cap3
                    End If
                End If
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("23").Total

            mCONCEPTOS_("23").Exento = 0
            mCONCEPTOS_("23").Gravado = mCONCEPTOS_("23").Total - mCONCEPTOS_("23").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 24 uses the same first-nonzero rule over Cap1, Cap2 and Cap3; the amount is fully
    ''' taxable and accumulated into PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("24").Cap1 <> 0 Then
                mCONCEPTOS_("24").Total = mCONCEPTOS_("24").Cap1
            Else
                If mCONCEPTOS_("24").Cap2 <> 0 Then
                    mCONCEPTOS_("24").Total = mCONCEPTOS_("24").Cap2
                Else
                    If mCONCEPTOS_("24").Cap3 <> 0 Then
                        mCONCEPTOS_("24").Total = mCONCEPTOS_("24").Cap3
                    End If
                End If
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("24").Total

            mCONCEPTOS_("24").Exento = 0
            mCONCEPTOS_("24").Gravado = mCONCEPTOS_("24").Total - mCONCEPTOS_("24").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 24A uses the same first-nonzero rule over Cap1, Cap2 and Cap3; the amount is fully
    ''' taxable and accumulated into PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("24A").Cap1 <> 0 Then
                mCONCEPTOS_("24A").Total = mCONCEPTOS_("24A").Cap1
            Else
                If mCONCEPTOS_("24A").Cap2 <> 0 Then
                    mCONCEPTOS_("24A").Total = mCONCEPTOS_("24A").Cap2
                Else
                    If mCONCEPTOS_("24A").Cap3 <> 0 Then
                        mCONCEPTOS_("24A").Total = mCONCEPTOS_("24A").Cap3
                    End If
                End If
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("24A").Total

            mCONCEPTOS_("24A").Exento = 0
            mCONCEPTOS_("24A").Gravado = mCONCEPTOS_("24A").Total - mCONCEPTOS_("24A").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Concept 27 uses the same first-nonzero rule over Cap1, Cap2 and Cap3; the amount is fully
    ''' taxable and accumulated into PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("27").Cap1 <> 0 Then
                mCONCEPTOS_("27").Total = mCONCEPTOS_("27").Cap1
            Else
                If mCONCEPTOS_("27").Cap2 <> 0 Then
                    mCONCEPTOS_("27").Total = mCONCEPTOS_("27").Cap2
                Else
                    If mCONCEPTOS_("27").Cap3 <> 0 Then
                        mCONCEPTOS_("27").Total = mCONCEPTOS_("27").Cap3
                    End If
                End If
            End If

            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("27").Total

            mCONCEPTOS_("27").Exento = 0
            mCONCEPTOS_("27").Gravado = mCONCEPTOS_("27").Total - mCONCEPTOS_("27").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 28I takes Cap1 when captured and is marked wholly exempt. It is not added to PGR1 or
    ''' EXEN here, so any accumulation of it must happen elsewhere.
    ''' </summary>
    Public Function p_28I_Concepto28I_(mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("28I").Capturado Then
                mCONCEPTOS_("28I").Total = mCONCEPTOS_("28I").Cap1
            End If
            mCONCEPTOS_("28I").Exento = mCONCEPTOS_("28I").Total
            mCONCEPTOS_("28I").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_28I_Concepto28I_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 29 uses the same first-nonzero rule over Cap1, Cap2 and Cap3; the amount is fully
    ''' taxable and accumulated into PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("29").Cap1 <> 0 Then
                mCONCEPTOS_("29").Total = mCONCEPTOS_("29").Cap1
            Else
                If mCONCEPTOS_("29").Cap2 <> 0 Then
                    mCONCEPTOS_("29").Total = mCONCEPTOS_("29").Cap2
                Else
                    If mCONCEPTOS_("29").Cap3 <> 0 Then
                        mCONCEPTOS_("29").Total = mCONCEPTOS_("29").Cap3
                    End If
                End If
            End If
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("29").Total

            mCONCEPTOS_("29").Exento = 0
            mCONCEPTOS_("29").Gravado = mCONCEPTOS_("29").Total - mCONCEPTOS_("29").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 30 is Cap1 days times the daily salary. When captured, a zero Cap1 falls back to
    ''' Cap2 as a flat amount, then to 0; an uncaptured concept always uses Cap1 times salary.
    ''' mANUALES must contain EX30, because it is read unconditionally.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS("30").Cap2 <> 0 Then
                        mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                    Else
                        mCONCEPTOS("30").Total = 0
                    End If
                End If
            Else
                'PUESTO CALCULADO EN 2010          
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt ceiling here is 30 days of UMA_Diario or SalarioMinimoDf, chosen by
            ' Exento_UMA in the same way as for concept 21.
            Dim mEX30 As Double = IIf(mCONCEPTOS("30").Exento_UMA = True, _
                                      gPARAMS02.UMA_Diario * 30, _
                                      gPARAMS02.SalarioMinimoDf * 30)

            ' Subtracts the exempt amount already accumulated this year; an exact textual match
            ' counts as zero room. Example: ceiling 3000 and accumulated 1000 leave 2000.
            If CStr(mEX30) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                mEX30 = 0
            Else
                mEX30 -= mANUALES("EX30").AcumuladoAnual
            End If

            ' Clamps negative room to zero, so an over-accumulated year leaves the whole payment
            ' taxable.
            mEX30 = IIf(mEX30 <= 0, 0, mEX30)

            ' Only the excess over the room goes to PGR2: a Total of 5000 with room 2000 makes
            ' Exento 2000 and adds 3000 to Gravado and PGR2. In the else branch the addition to
            ' PGR2 is always zero.
            If mCONCEPTOS("30").Total > mEX30 Then
                mCONCEPTOS("EX30").Total = mEX30
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mEX30
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 31, when captured, takes the first nonzero value among Cap1, Cap2 and Cap3, or 0.
    ''' When not captured, Total keeps its prior value. Unlike concepts 21 and 30, no annual
    ''' accumulation is subtracted from the ceiling.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            If mCONCEPTOS_("31").Capturado Then
                If mCONCEPTOS_("31").Cap1 <> 0 Then
                    mCONCEPTOS_("31").Total = mCONCEPTOS_("31").Cap1
                Else
                    If mCONCEPTOS_("31").Cap2 <> 0 Then
                        mCONCEPTOS_("31").Total = mCONCEPTOS_("31").Cap2
                    Else
                        If mCONCEPTOS_("31").Cap3 <> 0 Then
                            mCONCEPTOS_("31").Total = mCONCEPTOS_("31").Cap3
                        Else
                            mCONCEPTOS_("31").Total = 0
                        End If
                    End If
                End If

            End If

            ' The ceiling is 15 days of UMA_Diario or SalarioMinimoDf, chosen by Exento_UMA.
            Dim mEX31 As Double = IIf(mCONCEPTOS_("31").Exento_UMA = True, _
                                      gPARAMS02.UMA_Diario * 15, _
                                      gPARAMS02.SalarioMinimoDf * 15)

            ' The taxable excess goes to PGR3: a ceiling of 1500 with a Total of 4000 gives Exento
            ' 1500 and adds 2500 to PGR3.
            If mCONCEPTOS_("31").Total > mEX31 Then
                mCONCEPTOS_("EX31").Total = mEX31
                mCONCEPTOS_("PGR3").Total += (mCONCEPTOS_("31").Total - mCONCEPTOS_("EX31").Total)
                mCONCEPTOS_("31").Exento = mEX31
                mCONCEPTOS_("31").Gravado = mCONCEPTOS_("31").Total - mCONCEPTOS_("31").Exento
            Else
                mCONCEPTOS_("EX31").Total = mCONCEPTOS_("31").Total
                mCONCEPTOS_("PGR3").Total += (mCONCEPTOS_("31").Total - mCONCEPTOS_("EX31").Total)
                mCONCEPTOS_("31").Exento = mCONCEPTOS_("31").Total
                mCONCEPTOS_("31").Gravado = mCONCEPTOS_("31").Total - mCONCEPTOS_("31").Exento
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31A uses the first-nonzero rule over Cap1, Cap2 and Cap3 with no Capturado check;
    ''' the amount is fully taxable and accumulated into PGR1, not PGR3.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("31A").Cap1 <> 0 Then
                mCONCEPTOS_("31A").Total = mCONCEPTOS_("31A").Cap1
            Else
                If mCONCEPTOS_("31A").Cap2 <> 0 Then
                    mCONCEPTOS_("31A").Total = mCONCEPTOS_("31A").Cap2
                Else
                    If mCONCEPTOS_("31A").Cap3 <> 0 Then
                        mCONCEPTOS_("31A").Total = mCONCEPTOS_("31A").Cap3
                    End If
                End If
            End If
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("31A").Total

            mCONCEPTOS_("31A").Exento = 0
            mCONCEPTOS_("31A").Gravado = mCONCEPTOS_("31A").Total - mCONCEPTOS_("31A").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31B uses the same first-nonzero rule over Cap1, Cap2 and Cap3; the amount is fully
    ''' taxable and accumulated into PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(mTRABAJADOR As CLS_TRABAJADORc, _
  ByVal mPERIODO As CLS_PERIODO, _
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("31B").Cap1 <> 0 Then
                mCONCEPTOS_("31B").Total = mCONCEPTOS_("31B").Cap1
            Else
                If mCONCEPTOS_("31B").Cap2 <> 0 Then
                    mCONCEPTOS_("31B").Total = mCONCEPTOS_("31B").Cap2
                Else
                    If mCONCEPTOS_("31B").Cap3 <> 0 Then
                        mCONCEPTOS_("31B").Total = mCONCEPTOS_("31B").Cap3
                    End If
                End If
            End If
            mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("31B").Total

            mCONCEPTOS_("31B").Exento = 0
            mCONCEPTOS_("31B").Gravado = mCONCEPTOS_("31B").Total - mCONCEPTOS_("31B").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31C takes Cap1 when captured and is fully taxable. It is added to no accumulator in
    ''' this method.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("31C").Capturado Then
                mCONCEPTOS_("31C").Total = mCONCEPTOS_("31C").Cap1
            End If
            mCONCEPTOS_("31C").Exento = 0
            mCONCEPTOS_("31C").Gravado = mCONCEPTOS_("31C").Total - mCONCEPTOS_("31C").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function

#Region "   32B   "
    ''' <summary>
    ''' Concept 32B only copies Cap1 into Total when captured. Exento, Gravado and the accumulators
    ''' are left as they were.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOS_("32B").Capturado Then
                mCONCEPTOS_("32B").Total = mCONCEPTOS_("32B").Cap1
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
