' Computes one worker's earning concepts for one pay period: Sunday premium, vacation pay, advance
' and seventh-day vacation pay, vacation premium, productivity award, other earnings and the
' year-end bonus. Each routine reads and writes entries of the shared concept collection, keyed by
' code. Results go into Total, Exento and Gravado and into companion exempt entries such as EX19,
' EX21 and EX30, rather than into a return value. Some routines read totals that other routines
' fill, so order matters: vacation pay (20, 20A) must be computed before the proportional vacation
' premium uses them. Exempt limits come from gPARAMS02, using either the UMA daily value or the
' minimum-wage parameter, depending on each concept's Exento_UMA flag.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits the Sunday premium into exempt and taxable parts. Cap2 is a count of Sundays applied
    ''' directly, while Cap1 is a count that first passes the exclusion rules below. Errors are
    ''' caught and shown, so a failure leaves the concept partly written while the rest of the run
    ''' continues.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mMONTO As Double


            ' Nothing is computed unless a count was entered or the concept is flagged as
            ' captured. A captured concept with both counts at zero passes this test but matches
            ' neither branch below, so it keeps its prior values.
            If mCONS("19").Cap1 <> 0 Or mCONS("19").Cap2 <> 0 Or mCONS("19").Capturado = True Then
            Else
                Exit Function
            End If

            ' Cap2 takes priority over Cap1 and skips the worker-type, department, job and
            ' rest-day exclusions.
            If mCONS("19").Cap2 <> 0 Then
                mCONS("19").Total = mCONS("19").Cap2 * mTRA.SueldoDiario * gPARAMS02.PrimaDominical
                ' Daily exempt unit, multiplied below by the number of Sundays. Example: 2
                ' Sundays, daily wage 500, PrimaDominical 0.25 give Total 250. With a unit of 100
                ' the cap is 200, so Exento is 200 and Gravado is 50.
                mMONTO = IIf(mCONS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The cap scales with the Sunday count. EX19 mirrors the exempt amount so other
                ' code can read it as its own concept.
                If (mCONS("19").Total > (mMONTO * mCONS("19").Cap2)) Then
                    mCONS("EX19").Total = (mMONTO * mCONS("19").Cap2)
                    mCONS("19").Exento = (mMONTO * mCONS("19").Cap2)
                    mCONS("19").Gravado = mCONS("19").Total - mCONS("19").Exento
                Else
                    mCONS("EX19").Total = (mCONS("19").Total)
                    mCONS("19").Exento = (mCONS("19").Total)
                    mCONS("19").Gravado = mCONS("19").Total - mCONS("19").Exento
                End If
            ElseIf mCONS("19").Cap1 <> 0 Then
                ' The exclusion lists are matched as ",key," against the whole parameter string.
                ' The list must therefore begin and end with commas (for example ",03,07,") or its
                ' first and last keys never match. A match clears Capturado and leaves Total
                ' untouched.
                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRA.TipoTrabajador.Trim & ",") <> 0 Then
                    mCONS("19").Capturado = False
                    Exit Function
                End If
                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRA.ClaveDepartamento.Trim & ",") <> 0 Then
                    mCONS("19").Capturado = False
                    Exit Function
                End If
                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRA.ClavePuesto.Trim & ",") <> 0 Then
                    mCONS("19").Capturado = False
                    Exit Function
                End If
                'Validar que el trabajador NO obtenga el DOMINGO regular de descanso
                If mTRA.Descanso1.Trim = "DOMINGO" Or mTRA.Descanso2.Trim = "DOMINGO" Then
                    mCONS("19").Capturado = False
                    Exit Function
                End If

                ' Same exempt split as the Cap2 branch, reached only when the worker is not
                ' excluded and does not rest on Sunday.
                mCONS("19").Total = mCONS("19").Cap1 * mTRA.SueldoDiario * gPARAMS02.PrimaDominical
                mMONTO = IIf(mCONS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If (mCONS("19").Total > (mMONTO * mCONS("19").Cap1)) Then
                    mCONS("EX19").Total = (mMONTO * mCONS("19").Cap1)
                    mCONS("19").Exento = (mMONTO * mCONS("19").Cap1)
                    mCONS("19").Gravado = mCONS("19").Total - mCONS("19").Exento
                Else
                    mCONS("EX19").Total = (mCONS("19").Total)
                    mCONS("19").Exento = (mCONS("19").Total)
                    mCONS("19").Gravado = mCONS("19").Total - mCONS("19").Exento
                End If
            End If

        Catch mEx As Exception
            ' The message names the routine so the failing concept can be told apart in the run.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & mEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation pay, always fully taxable. A captured day count Cap1 is paid at the daily wage and
    ''' copied into DVAC.Cap1. A captured concept without days takes Cap2 as a fixed amount.
    ''' Otherwise the day total already held in DVAC drives the payment.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Captured input wins over the DVAC day balance.
            If mCONS("20").Capturado = True Then
                If mCONS("20").Cap1 <> 0 Then
                    mCONS("20").Total = mCONS("20").Cap1 * mTRA.SueldoDiario
                    ' Keeps the DVAC day entry in step with the days actually paid here.
                    mCONS("DVAC").Cap1 = mCONS("20").Cap1
                Else
                    mCONS("20").Total = mCONS("20").Cap2
                End If
            Else
                ' With no capture and no positive DVAC total, Total keeps whatever value it
                ' already had. Cap1 is back-filled with the day count so later routines, such as
                ' the proportional premium, can read days from 20.Cap1.
                If mCONS("DVAC").Total > 0 Then
                    mCONS("20").Total = mTRA.SueldoDiario * mCONS("DVAC").Total
                    mCONS("20").Cap1 = mCONS("DVAC").Total
                End If
            End If
            ' No exemption applies, so Gravado always equals Total.
            mCONS("20").Exento = 0
            mCONS("20").Gravado = mCONS("20").Total - mCONS("20").Exento

        Catch mEx As Exception
            MessageBox.Show("p_20_VACACIONES_: " & mEx.Message)

        End Try
    End Function
    ''' <summary>
    ''' Advance vacation pay, with the same rules as p_20_VACACIONES_, applied to concept 20F and
    ''' its day entry DVAA.
    ''' </summary>
    Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Cap1 is a day count paid at the daily wage, otherwise Cap2 is a fixed amount.
            If mCONS("20F").Capturado = True Then
                If mCONS("20F").Cap1 <> 0 Then
                    mCONS("20F").Total = mCONS("20F").Cap1 * mTRA.SueldoDiario
                    mCONS("DVAA").Cap1 = mCONS("20F").Cap1
                Else
                    mCONS("20F").Total = mCONS("20F").Cap2
                End If
            Else
                ' With no capture, the days come from DVAA.Total. A zero or negative balance
                ' leaves 20F.Total unchanged.
                If mCONS("DVAA").Total > 0 Then
                    mCONS("20F").Total = mTRA.SueldoDiario * mCONS("DVAA").Total
                    mCONS("20F").Cap1 = mCONS("DVAA").Total
                End If
            End If
            mCONS("20F").Exento = 0
            mCONS("20F").Gravado = mCONS("20F").Total - mCONS("20F").Exento

        Catch mEx As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & mEx.Message)

        End Try
    End Function
    ''' <summary>
    ''' Vacation seventh-day pay, fully taxable. Only the worker and concept collection are used;
    ''' the period, annual, balance and overtime arguments are not read.
    ''' </summary>
    Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO


            ' When captured, Cap1 is taken as an amount, not as days, unlike the other vacation
            ' concepts.
            If mCONS("20C").Capturado = True Then
                mCONS("20C").Total = mCONS("20C").Cap1
            Else
                ' Otherwise SEPVA.Total supplies the days. For example, 1.5 days at a daily wage
                ' of 400 gives 600, and 1.5 is stored in Cap1.
                Dim mVACASS As Double = mCONS("SEPVA").Total
                mCONS("20C").Cap1 = mVACASS
                mCONS("20C").Total = mVACASS * mTRA.SueldoDiario
            End If
            mCONS("20C").Exento = 0
            mCONS("20C").Gravado = mCONS("20C").Total - mCONS("20C").Exento

        Catch mEx As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & mEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Entry point for the vacation premium. Captured values are computed here against a per-period
    ''' exempt cap of 15 daily units. Otherwise the work is handed to one of three strategies chosen
    ''' by gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mMONTO As Double
            ' Example: a daily unit of 100 gives a cap of 1500. This branch does not reduce the
            ' cap by what was already exempt during the year.
            mMONTO = IIf(mCONS("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
            ' Cap1 is days at the worker's premium percentage f_pvaca. Example: 6 days × 500 ×
            ' 25/100 = 750, below 1500, so all 750 is exempt.
            If mCONS("21").Capturado = True Then
                If mCONS("21").Cap1 <> 0 Then
                    mCONS("21").Total = mCONS("21").Cap1 * mTRA.SueldoDiario * (mTRA.f_pvaca / 100)
                ElseIf mCONS("21").Cap2 <> 0 Then
                    mCONS("21").Total = mCONS("21").Cap2
                Else
                    mCONS("21").Total = 0
                End If
                ' EX21 is reset before the split, so a zero Total leaves it at zero.
                mCONS("EX21").Total = 0
                If mCONS("21").Total <> 0 Then
                    If mMONTO > mCONS("21").Total Then
                        mCONS("EX21").Total = mCONS("21").Total
                        mCONS("21").Exento = (mCONS("21").Total)
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    Else
                        mCONS("EX21").Total = mMONTO
                        mCONS("21").Exento = mMONTO
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    End If
                End If
            Else
                ' "P" is proportional to vacation pay, "A" is paid on the hiring anniversary, and
                ' "C" uses captured days and percent. Any other value computes nothing.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    '---------------PRIMA VACACIONAL PROPORCIONAL--------------
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, mCONS, mANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    '--------PRIMA VACACIONAL EN EL ANIVERSARIO LABORAL--------
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRA, mPER, mCONS, mANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    '-----------PRIMA VACACIONAL EN DIAS CAPTURADOS-----------
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRA, mPER, mCONS, mANUALES)
                End If
            End If
        Catch mEx As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & mEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional premium. It is a percentage of vacation pay already computed in concepts 20 and
    ''' 20A, or a captured value. The exemption is limited to whatever remains of the 15-unit yearly
    ''' cap after the annual EX21 accumulation. The exempt part is added into EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '---------------PRIMA VACACIONAL PROPORCIONAL--------------
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mEX As CLS_CONCEPTO
            Dim mMONTO As Double
            Dim mMONTO2 As Double
            ' Yearly exempt cap of 15 daily units, reduced below by what was already exempted this
            ' year.
            mMONTO = IIf(mCONS("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
            If mCONS("21").Capturado = True Then
                If mCONS("21").Cap1 <> 0 Then
                    mCONS("21").Total = mCONS("21").Cap1 * mTRA.SueldoDiario * (mTRA.f_pvaca / 100)
                ElseIf mCONS("21").Cap2 <> 0 Then
                    mCONS("21").Total = mCONS("21").Cap2
                ElseIf mCONS("21").Cap3 <> 0 Then
                    ' Here Cap3 is a percentage of vacation pay. Example: vacation totals 3000
                    ' with Cap3 25 give 750.
                    mCONS("21").Total = (mCONS("20").Total + mCONS("20A").Total) * (mCONS("21").Cap3 / 100)
                Else
                    mCONS("21").Total = 0
                End If
            Else
                ' Requires p_20_VACACIONES_ and the 20A routine to have run first. Example: 20 and
                ' 20A totalling 3000 with f_pvaca 25 give 750. Cap1 records the combined days.
                mCONS("21").Total = (mCONS("20").Total + mCONS("20A").Total) * (mTRA.f_pvaca / 100)
                mCONS("21").Cap1 = mCONS("20").Cap1 + mCONS("20A").Cap1
            End If

            ' With an annual collection, the cap is whatever the year has left. Without one, the
            ' full 15-unit cap is applied to this period alone.
            If Not mANUALES Is Nothing Then
                mEX = mANUALES("EX21")   ' Buscar el concepto EX21
                ' In the period that opens the year, the prior accumulation is ignored and the
                ' full cap is available.
                If mPER.IsAnioInicio = True Then
                    mMONTO2 = mMONTO
                Else
                    ' If the year's EX21 accumulation already equals the cap (compared through
                    ' string forms), nothing remains exempt. Example: cap 1500 and accumulation
                    ' 1000 leave 500. A Total of 750 then splits into 500 exempt and 250 taxable.
                    If mMONTO.ToString = mEX.AcumuladoAnual.ToString() Then
                        mMONTO2 = 0
                    Else
                        mMONTO2 = mMONTO - mEX.AcumuladoAnual 'Buscar el Importe
                    End If
                End If
                ' An accumulation above the cap would give a negative remainder, so it is floored
                ' at zero and the whole Total becomes taxable.
                If mMONTO2 < 0 Then mMONTO2 = 0
                If mMONTO2 > mCONS("21").Total Then
                    mCONS("EX21").Total = mCONS("21").Total
                    mCONS("21").Exento = (mCONS("21").Total)
                    mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                Else
                    If mMONTO2 > 0 Then
                        mCONS("EX21").Total = mMONTO2
                        mCONS("21").Exento = mMONTO2
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    Else
                        mCONS("EX21").Total = 0
                        mCONS("21").Exento = 0
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    End If
                End If
            Else
                ' When Total is below the cap, the expression added to PGR1 is Total minus the
                ' cap, a value that is zero or less.
                If mMONTO > mCONS("21").Total And mCONS("21").Total >= 0 Then
                    mCONS("EX21").Total = mCONS("21").Total
                    mCONS("PGR1").Total += mCONS("21").Total - mMONTO
                    mCONS("21").Exento = (mCONS("21").Total)
                    mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                Else
                    mCONS("EX21").Total = mMONTO
                    mCONS("21").Exento = mMONTO
                    mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                End If
            End If
            ' EXEN collects exempt amounts across concepts. It is incremented, so it must be reset
            ' elsewhere before each worker's run.
            mCONS("EXEN").Total += mCONS("EX21").Total

        Catch mEx As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & mEx.Message)

        End Try
    End Function
    ''' <summary>
    ''' Anniversary premium. It pays f_vaca days at the daily wage times f_pvaca percent, but only
    ''' in the payment window that contains the hiring anniversary within the period's year. The
    ''' exempt split is the same as in the proportional strategy. EXEN is incremented whether or not
    ''' the premium was paid.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '--------PRIMA VACACIONAL EN EL ANIVERSARIO LABORAL--------
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' Tratar de Asignar los datos del trabajador
            Dim mMESVAC As Integer = 0
            Dim mDIAVAC As Integer = 0
            Dim mANIVER2 As Double
            Dim mMONTO As Double
            Dim mMONTO2 As Double
            Dim mEX As CLS_CONCEPTO
            Dim mANIVER As DateTime
            Dim mBUSCO() As DataRow
            mMONTO = IIf(mCONS("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
            ' FechaIngreso is preferred, with FechaAlta used when it is empty.
            mANIVER = IIf(mTRA.FechaIngreso = Nothing, mTRA.FechaAlta, mTRA.FechaIngreso)
            ' In a non-leap period year, a 29 February anniversary moves to the 28th. Without
            ' this, the date built below would not be valid.
            If mPER.IsBisiesto = False And mANIVER.Day.ToString = "29" And mANIVER.Month.ToString = "2" Then mANIVER = mANIVER.AddDays(-1)
            ' The anniversary in the period's year, built from year, month and day, so it does
            ' not depend on the culture's date order.
            Dim mFECHAPAGO As Date = New Date(mPER.Ejercicio, mANIVER.Month, mANIVER.Day)
            Dim mFECHAINI As Date
            Dim mFECHAFIN As Date
            Dim mBANDERA As Boolean = False
            ' "PA" uses the pay period itself as the window, and every period qualifies.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                mFECHAINI = mPER.FechaInicial
                mFECHAFIN = mPER.FechaFinal
                mBANDERA = True
            End If
            ' "IM" and "FM" use the whole accumulation month. Only the first ("IM") or last ("FM")
            ' period of that month may pay, so the anniversary is paid once per month window.
            ' Dias_Mes must be a valid last day for MesAcumula, or the Date constructor throws.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                mFECHAINI = New Date(mPER.Ejercicio, mPER.MesAcumula, 1)
                mFECHAFIN = New Date(mPER.Ejercicio, mPER.MesAcumula, mPER.Dias_Mes)
                If mPER.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    mBANDERA = True
                End If
                If mPER.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mBANDERA = True
                End If
            End If
            ' f_vaca supplies the day count and f_pvaca the percentage.
            mMESVAC = mTRA.f_vaca
            mDIAVAC = mTRA.f_pvaca
            ' The hiring date must precede the window start, which excludes a worker hired inside
            ' the current window. This year's anniversary must fall between the window start and
            ' end inclusive. If no recognised frequency sets the flag, nothing is paid.
            If mBANDERA = True And mANIVER < mFECHAINI And mFECHAINI <= CDate(mFECHAPAGO) And mFECHAFIN >= CDate(mFECHAPAGO) Then
                '--------------------------------------------------------------------------PRIMA VACACIONAL--
                mANIVER2 = DateDiff(DateInterval.Day, mANIVER, mPER.FechaInicial.AddMonths(-2)) / 365
                mANIVER2 = Decimal.Truncate(mANIVER2)
                mANIVER2 = mANIVER2 + 1
                ' Example: 12 days × daily wage 500 × 25/100 = 1500, then split against the
                ' remaining yearly cap.
                mCONS("21").Total = mMESVAC * mTRA.SueldoDiario * (mDIAVAC / 100)
                mCONS("21").Cap1 = mMESVAC
                ' Remaining-cap logic, identical to the proportional strategy, using the annual
                ' EX21 accumulation.
                If Not mANUALES Is Nothing Then
                    mEX = mANUALES("EX21")   ' Buscar el concepto EX21
                    If mPER.IsAnioInicio = True Then
                        mMONTO2 = mMONTO
                    Else
                        If mMONTO.ToString.Trim = mEX.AcumuladoAnual.ToString.Trim Then
                            mMONTO2 = 0
                        Else
                            mMONTO2 = mMONTO - mEX.AcumuladoAnual 'Buscar el Importe
                        End If
                    End If
                    If mMONTO2 < 0 Then mMONTO2 = 0
                    If mMONTO2 > mCONS("21").Total Then
                        mCONS("EX21").Total = mCONS("21").Total
                        mCONS("21").Exento = (mCONS("21").Total)
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    Else
                        If mMONTO2 > 0 Then
                            mCONS("EX21").Total = mMONTO2
                            mCONS("21").Exento = mMONTO2
                            mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                        Else
                            mCONS("EX21").Total = 0
                            mCONS("21").Exento = 0
                            mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                        End If
                    End If
                Else
                    ' Without annual data, only this period's 15-unit cap applies. When the cap is
                    ' exceeded, the taxable excess is added into PGR1.
                    If mMONTO > mCONS("21").Total And mCONS("21").Total >= 0 Then
                        mCONS("EX21").Total = mCONS("21").Total
                        mCONS("21").Exento = mCONS("21").Total
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    Else
                        mCONS("EX21").Total = mMONTO
                        mCONS("PGR1").Total += mCONS("21").Total - mMONTO
                        mCONS("21").Exento = (mMONTO)
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    End If
                End If
            End If
            mCONS("EXEN").Total += mCONS("EX21").Total
        Catch mEx As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & mEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured-days premium. Days and percent come straight from the concept's captured fields
    ''' rather than from worker data, then the same yearly exempt-cap split is applied and added
    ''' into EXEN.
    ''' </summary>
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '-----------PRIMA VACACIONAL EN DIAS CAPTURADOS-----------
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mMONTO As Double
            Dim mMONTO2 As Double
            Dim mEX As CLS_CONCEPTO
            mMONTO = IIf(mCONS("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
            ' A non-zero Cap3 triggers computation even when the concept is not flagged as
            ' captured. If neither holds, Total keeps its prior value.
            If mCONS("21").Capturado = True Or mCONS("21").Cap3 <> 0 Then
                If mCONS("21").Cap1 <> 0 AndAlso mCONS("21").Cap2 <> 0 Then
                    ' Cap1 is days and Cap2 is percent. Example: 10 × 400 × 30/100 = 1200.
                    mCONS("21").Total = mCONS("21").Cap1 * mTRA.SueldoDiario * (mCONS("21").Cap2 / 100)
                Else
                    ' When days or percent is missing, Cap3 is taken as a fixed amount, unlike the
                    ' proportional strategy, where Cap3 is a percent.
                    mCONS("21").Total = mCONS("21").Cap3
                End If
            End If
            If Not mANUALES Is Nothing Then
                mEX = mANUALES("EX21")   ' Buscar el concepto EX21
                If mPER.IsAnioInicio = True Then
                    mMONTO2 = mMONTO
                Else
                    ' The remainder is computed directly, with no string-equality shortcut. A
                    ' negative result is floored just below.
                    mMONTO2 = mMONTO - mEX.AcumuladoAnual
                End If
                If mMONTO2 < 0 Then mMONTO2 = 0
                If mMONTO2 > mCONS("21").Total Then
                    mCONS("EX21").Total = mCONS("21").Total
                    mCONS("21").Exento = (mCONS("21").Total)
                    mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                Else
                    If mMONTO2 > 0 Then
                        mCONS("EX21").Total = mMONTO2
                        mCONS("21").Exento = mMONTO2
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    Else
                        mCONS("EX21").Total = 0
                        mCONS("21").Exento = 0
                        mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                    End If
                End If
            Else
                If mMONTO > mCONS("21").Total And mCONS("21").Total >= 0 Then
                    mCONS("EX21").Total = mCONS("21").Total
                    mCONS("21").Exento = (mCONS("21").Total)
                    mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                Else
                    mCONS("EX21").Total = (mMONTO)
                    mCONS("21").Exento = (mMONTO)
                    mCONS("21").Gravado = mCONS("21").Total - mCONS("21").Exento
                End If
            End If
            mCONS("EXEN").Total += mCONS("EX21").Total
        Catch mEx As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & mEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity award, fully taxable. A captured Cap1 is taken as the amount; otherwise the
    ''' existing Total is kept.
    ''' </summary>
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When not captured, Total must already have been filled elsewhere.
            If mCONS("22").Capturado = True Then mCONS("22").Total = mCONS("22").Cap1
            mCONS("22").Exento = 0
            mCONS("22").Gravado = mCONS("22").Total - mCONS("22").Exento
        Catch mEx As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & mEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other earnings, handled exactly like the productivity award: captured Cap1 becomes Total,
    ''' and everything is taxable.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONS("29").Capturado = True Then mCONS("29").Total = mCONS("29").Cap1
            mCONS("29").Exento = 0
            mCONS("29").Gravado = mCONS("29").Total - mCONS("29").Exento
        Catch mEx As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & mEx.Message)
        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus. It is exempt up to 30 daily units per year, less the annual EX30
    ''' accumulation. The taxable excess is added into PGR2. It is Overridable, so a derived formula
    ''' class can replace it. mANUALES is read without a Nothing check, so a missing annual
    ''' collection ends in the error message.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' Uncaptured or captured, Cap1 is days at the daily wage. The captured branch also
                ' accepts a Cap2 amount.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            Dim mMONTO As Double
            ' Example: a daily unit of 100 gives a yearly cap of 3000.
            mMONTO = IIf(mCONCEPTOS("30").Exento_UMA = True, (gPARAMS02.UMA_Diario * 30), (gPARAMS02.SalarioMinimoDf * 30))
            ' The string comparison treats an exactly exhausted cap as zero. Otherwise the year's
            ' accumulation is subtracted: 3000 − 1000 leaves 2000.
            If CStr(mMONTO) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                mMONTO = 0
            Else
                mMONTO -= mANUALES("EX30").AcumuladoAnual 'Buscar el Importe
            End If
            ' An over-used cap gives no exemption rather than a negative one.
            mMONTO = IIf(mMONTO <= 0, 0, mMONTO)
            ' Example: 15 days × 500 = 7500 exceeds 2000, so Exento is 2000, Gravado is 5500, and
            ' PGR2 grows by 5500.
            If mCONCEPTOS("30").Total > mMONTO Then
                mCONCEPTOS("EX30").Total = mMONTO
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = (mMONTO)
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' When Total fits within the remaining cap, the amount added to PGR2 is zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch mEx As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & mEx.Message)
        End Try
    End Function
End Class
