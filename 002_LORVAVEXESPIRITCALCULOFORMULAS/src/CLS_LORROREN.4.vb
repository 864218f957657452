' Computes individual payroll concepts of CLS_LORROREN. Each method reads captured inputs
' (Capturado, Cap1 to Cap3) and worker and period data, then writes Total, Exento and Gravado on
' the concept with the matching key in mCONCEPTOS. Concept 21 is dispatched by
' p_21_PRIMA_VACACIONAL_ to a proportional, anniversary or captured variant chosen by
' gPARAMS02.TipoPrimaVacacional. Those variants cap Exento at fifteen times GetSalarioMinimo_,
' tracked through concept EX21 and, when an annual collection is given, through its
' AcumuladoAnual. Most methods add into the shared accumulator concepts PGR1 and EXEN with +=, so
' each must run once per calculation and after any concept it reads, such as 20, 20A and the day
' counters. Every method traps its own exceptions and reports them in a MessageBox, leaving
' whatever it had already written.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports TIPO_CAMPO_CALCULO = LORVAVEX.ESPIRIT.MOD_GLOBAL.TIPO_CAMPO

Partial Public Class CLS_LORROREN
  Implements I_FORMULARIO

#Region "CALCULO DE LOS CONCEPTOS"
  ''' <summary>
  ''' Entry point for concept 21. When the concept is captured, it computes Total from Cap1 days ×
  ''' SueldoDiario × f_pvaca percent, or takes Cap2 as a fixed amount. It then caps Exento at
  ''' fifteen times GetSalarioMinimo_ for this period alone, with no annual accumulation and no
  ''' change to EXEN. Otherwise it hands all the work to the variant picked by
  ''' gPARAMS02.TipoPrimaVacacional, and any other code leaves the concept untouched.
  ''' </summary>
  Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
    Try

      With mCONCEPTOS
        Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIOD As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        Dim _15UMAS As Double
        ' Per-period exempt ceiling, computed the same way in all three variants below. For
        ' example, if GetSalarioMinimo_ returns 100, the ceiling is 1500.
        _15UMAS = GetSalarioMinimo_(mTRABAJ, mPERIOD) * 15

        If mCONCEPTOS("21").Capturado = True Then
          If mCONCEPTOS("21").Cap1 <> 0 Then
            ' Example: Cap1 = 12, SueldoDiario = 500 and f_pvaca = 25 give 12 × 500 × 0.25 = 1500.
            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJ.SueldoDiario * (mTRABAJ.f_pvaca / 100)

          ElseIf mCONCEPTOS("21").Cap2 <> 0 Then
            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap2

          Else
            mCONCEPTOS("21").Total = 0
          End If

          ' A zero Total skips the split, so EX21, Exento and Gravado keep whatever values they
          ' held before.
          If mCONCEPTOS("21").Total <> 0 Then
            ' When Total is under the ceiling, all of it is Exento and Gravado comes out 0.
            ' Otherwise Exento is the ceiling and the rest is Gravado, e.g. Total 1800 with
            ' ceiling 1500 gives Exento 1500 and Gravado 300.
            If _15UMAS > mCONCEPTOS("21").Total Then
              mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
              'EXCEDENTE INDEBIDO
              mCONCEPTOS("PGR1").Total += mCONCEPTOS("21").Total - _15UMAS
              mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
              mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

            Else
              mCONCEPTOS("EX21").Total = _15UMAS
              mCONCEPTOS("21").Exento = _15UMAS
              mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
            End If
          End If

        Else

          ' Non-captured path: the chosen variant does its own capping and adds EX21 into EXEN.
          If gPARAMS02.TipoPrimaVacacional = "P" Then
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJ, mPERIOD, mCONCEPTOS, mCONCEPTOSANUAL)
          ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJ, mPERIOD, mCONCEPTOS, mCONCEPTOSANUAL)

          ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJ, mPERIOD, mCONCEPTOS, mCONCEPTOSANUAL)

          End If

        End If
      End With

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Proportional variant: concept 21 is a percentage of concepts 20 and 20A, so those must already
  ''' hold their Totals for this period. The exempt part is limited by the ceiling still unused this
  ''' year, read from the annual EX21 AcumuladoAnual, and the amount above it is added to PGR1.
  ''' </summary>
  Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                               , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
    Try

      With mCONCEPTOS

        Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIOD As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        Dim _15UMAS As Double
        _15UMAS = GetSalarioMinimo_(mTRABAJ, mPERIOD) * 15

        Dim DifExcedente As Double

        ' Captured inputs are tried in order: Cap1 (days at SueldoDiario × f_pvaca percent), then
        ' Cap2 (fixed amount), then Cap3 (percent applied to 20 + 20A). If all are zero, Total is
        ' 0.
        If mCONCEPTOS("21").Capturado = True Then
          If mCONCEPTOS("21").Cap1 <> 0 Then
            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJ.SueldoDiario * (mTRABAJ.f_pvaca / 100)

          ElseIf mCONCEPTOS("21").Cap2 <> 0 Then
            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap2

          ElseIf mCONCEPTOS("21").Cap3 <> 0 Then
            mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mCONCEPTOS("21").Cap3 / 100)

          Else
            mCONCEPTOS("21").Total = 0
          End If

        Else
          ' Example: concept 20 Total 3000, 20A Total 0 and f_pvaca 25 give 750. Cap1 is
          ' overwritten with the sum of the Cap1 values of 20 and 20A, so the concept carries the
          ' day count it was based on.
          mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mTRABAJ.f_pvaca / 100)
          mCONCEPTOS("21").Cap1 = mCONCEPTOS("20").Cap1 + mCONCEPTOS("20A").Cap1
        End If


        ' With an annual collection, the ceiling is reduced by what EX21 has already accumulated
        ' this year. When IsAnioInicio is set, the full ceiling is used regardless of the
        ' accumulator.
        If Not mCONCEPTOSANUAL Is Nothing Then
          Dim cptoEX21 As CLS_CONCEPTO
          cptoEX21 = mCONCEPTOSANUAL("EX21")

          If mPERIOD.IsAnioInicio = True Then
            DifExcedente = _15UMAS

          ElseIf _15UMAS.ToString = cptoEX21.AcumuladoAnual.ToString Then
            DifExcedente = 0

          Else
            DifExcedente = _15UMAS - cptoEX21.AcumuladoAnual
          End If

          If DifExcedente < 0 Then DifExcedente = 0

          ' Example with ceiling 1500, accumulated 1000 and Total 1500: 500 remains, so EX21 and
          ' Exento are 500, Gravado is 1000 and PGR1 grows by 1000. If the remaining amount
          ' exceeds Total, all of Total is Exento.
          If DifExcedente > mCONCEPTOS("21").Total Then
            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

          ElseIf DifExcedente > 0 Then
            mCONCEPTOS("EX21").Total = DifExcedente
            'EXCEDENTE INDEBIDO 
            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - DifExcedente)
            mCONCEPTOS("21").Exento = DifExcedente
            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

          Else
            ' When nothing of the ceiling remains, Gravado takes the full Total while EX21 and
            ' Exento are set to 0.01 rather than 0.
            mCONCEPTOS("EX21").Total = 0.01
            mCONCEPTOS("21").Exento = 0.01
            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total
          End If

        Else

          ' Without an annual collection, the split uses only this period's ceiling through
          ' Math.Min.
          If _15UMAS > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then
            'EXCEDENTE INDEBIDO
            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - _15UMAS)
          End If
          mCONCEPTOS("EX21").Total = Math.Min(_15UMAS, mCONCEPTOS("21").Total)
          mCONCEPTOS("21").Exento = mCONCEPTOS("EX21").Total
          mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
        End If

        ' EXEN accumulates EX21 after every path, including a zero Total.
        mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total

      End With

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Anniversary variant: concept 21 is paid only in the payment window that contains the worker's
  ''' anniversary in the period's Ejercicio year, as f_vaca days × SueldoDiario × f_pvaca percent.
  ''' Outside that window, Total and EX21 keep their prior values and only EX21 is added to EXEN.
  ''' </summary>
  Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

    Dim DifExcedente As Double
    ' pgr1 and Diaslab are Integers, so any fractional f_vaca or f_pvaca is rounded when assigned
    ' to them.
    Dim pgr1 As Integer = 0
    Dim Diaslab As Integer = 0
    Dim EsPagoQuincen As Boolean = False
    Dim FechaFin As Date
    Dim FechaFinAniversario As String
    Dim FechaInicial As Date
    Dim FechaInicialAniversario As Date

    Try

      With mCONCEPTOS
        Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIOD As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        ' For ClaveCompania "003" with CategoriaFactor "S", the proportional variant does all the
        ' work, including its EXEN update, and this method returns before running its own.
        If mTRABAJ.ClaveCompania.Trim = "003" And mTRABAJ.CategoriaFactor = "S" Then
          p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJ, mPERIOD, mCONCEPTOS, mCONCEPTOSANUAL)
          Exit Function
        End If

        Dim _15UMAS As Double
        _15UMAS = GetSalarioMinimo_(mTRABAJ, mPERIOD) * 15

        ' A FechaIngreso equal to the default midnight date counts as unset, so FechaAlta is used
        ' as the anniversary base instead.
        FechaInicialAniversario = IIf(mTRABAJ.FechaIngreso = CDate("00:00:00"), mTRABAJ.FechaAlta, mTRABAJ.FechaIngreso)

        ' Feb 29 cannot be rebuilt in a non-leap Ejercicio, so the base moves to Feb 28. For
        ' example, 29/2/2016 in a 2023 period becomes 28/2/2016 and the anniversary string becomes
        ' 28/2/2023.
        If mPERIOD.IsBisiesto = False And FechaInicialAniversario.Day.ToString = "29" And FechaInicialAniversario.Month.ToString = "2" Then
          FechaInicialAniversario = FechaInicialAniversario.AddDays(-1)
        End If

        ' Built as a day/month/year string and turned into a Date later with CDate, which parses
        ' it under the current culture.
        FechaFinAniversario = FechaInicialAniversario.Day.ToString & "/" & FechaInicialAniversario.Month.ToString & "/" & mPERIOD.Ejercicio.ToString.Trim

        ' With PA, the window is the period itself and every period is eligible.
        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
          FechaInicial = mPERIOD.FechaInicial
          FechaFin = mPERIOD.FechaFinal
          EsPagoQuincen = True
        End If

        ' IM and FM widen the window to the whole accumulation month (MesAcumula), but only the
        ' first period of that month (IM) or the last (FM) is eligible. With any other frequency,
        ' EsPagoQuincen stays False and nothing is paid here.
        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
          FechaInicial = "1/" & mPERIOD.MesAcumula & "/" & mPERIOD.Ejercicio
          FechaFin = mPERIOD.Dias_Mes & "/" & mPERIOD.MesAcumula & "/" & mPERIOD.Ejercicio

          If mPERIOD.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
            EsPagoQuincen = True
          End If

          If mPERIOD.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
            EsPagoQuincen = True
          End If

        End If

        pgr1 = mTRABAJ.f_vaca
        Diaslab = mTRABAJ.f_pvaca

        ' The worker must have started before the window, and this year's anniversary must fall
        ' between FechaInicial and FechaFin inclusive. Example with PA and a period 1/3 to 15/3:
        ' an anniversary on 10/3 qualifies, one on 20/3 does not.
        If EsPagoQuincen = True And FechaInicialAniversario < FechaInicial And FechaInicial <= CDate(FechaFinAniversario) _
          And FechaFin >= CDate(FechaFinAniversario) Then

          Dim DiferenciaDias As Double
          DiferenciaDias = DateDiff(DateInterval.Day, FechaInicialAniversario, mPERIOD.FechaInicial.AddMonths(-2)) / 365
          DiferenciaDias = Decimal.Truncate(DiferenciaDias)

          DiferenciaDias = DiferenciaDias + 1

          ' Example: f_vaca 10, SueldoDiario 400 and f_pvaca 25 give 1000, and Cap1 records the 10
          ' days.
          mCONCEPTOS("21").Total = pgr1 * mTRABAJ.SueldoDiario * (Diaslab / 100)
          mCONCEPTOS("21").Cap1 = pgr1

          ' Same annual ceiling logic as the proportional variant, except that the part above the
          ' remaining ceiling goes only to Gravado and is not added to PGR1.
          If Not mCONCEPTOSANUAL Is Nothing Then
            Dim cptoEX21 As CLS_CONCEPTO
            cptoEX21 = mCONCEPTOSANUAL("EX21")

            If mPERIOD.IsAnioInicio = True Then
              DifExcedente = _15UMAS

            ElseIf _15UMAS.ToString.Trim = cptoEX21.AcumuladoAnual.ToString.Trim Then
              DifExcedente = 0

            Else
              DifExcedente = _15UMAS - cptoEX21.AcumuladoAnual
            End If

            If DifExcedente < 0 Then DifExcedente = 0

            If DifExcedente > mCONCEPTOS("21").Total Then
              mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
              mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
              mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

            ElseIf DifExcedente > 0 Then
              mCONCEPTOS("EX21").Total = DifExcedente
              mCONCEPTOS("21").Exento = DifExcedente
              mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

            ElseIf DifExcedente = 0 Then
              ' With nothing left of the ceiling, EX21 and Exento are 0.01 and Gravado is Total
              ' minus 0.01.
              mCONCEPTOS("EX21").Total = 0.01
              mCONCEPTOS("21").Exento = 0.01
              mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
            End If

          Else

            If _15UMAS > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then
              'EXCEDENTE INDEBIDO
              mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - _15UMAS)
            End If
            mCONCEPTOS("EX21").Total = Math.Min(_15UMAS, mCONCEPTOS("21").Total)
            mCONCEPTOS("21").Exento = mCONCEPTOS("EX21").Total
            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

          End If

        End If

        mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total
      End With

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Captured variant: Total comes from the captured days or from Cap3, and then the annual ceiling
  ''' splits it. If the concept is not captured, Total keeps its existing value and only the split
  ''' runs.
  ''' </summary>
  Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
    Try

      With mCONCEPTOS
        Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
        Dim mPERIOD As CLS_PERIODO = mPERIODO
        Dim mCONCEPTOSANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

        Dim _15UMAS As Double
        _15UMAS = GetSalarioMinimo_(mTRABAJ, mPERIOD) * 15

        Dim DifExcedente As Double

        If mCONCEPTOS("21").Capturado = True Then
          ' With days in Cap1, Cap2 is overwritten with f_pvaca so the percentage used is stored
          ' on the concept. Without days, Cap3 is taken as the amount.
          If mCONCEPTOS("21").Cap1 <> 0 Then
            mCONCEPTOS("21").Cap2 = mTRABAJ.f_pvaca
            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJ.SueldoDiario * (mCONCEPTOS("21").Cap2 / 100)

          Else
            mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3
          End If
        End If

        If Not mCONCEPTOSANUAL Is Nothing Then
          Dim cptoEX21 As CLS_CONCEPTO
          cptoEX21 = mCONCEPTOSANUAL("EX21")

          ' Unlike the other variants, there is no string-equality test and no 0.01 floor: once
          ' the ceiling is used up, EX21 and Exento are 0 and the whole Total goes to Gravado and
          ' PGR1. A remaining amount exactly equal to Total also lands in the second branch,
          ' giving Gravado 0 and adding nothing to PGR1.
          If mPERIOD.IsAnioInicio = True Then
            DifExcedente = _15UMAS

          Else
            DifExcedente = _15UMAS - cptoEX21.AcumuladoAnual
          End If

          If DifExcedente < 0 Then DifExcedente = 0

          If DifExcedente > mCONCEPTOS("21").Total Then
            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento

          Else
            mCONCEPTOS("EX21").Total = DifExcedente
            'EXCEDENTE INDEBIDO
            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - DifExcedente)
            mCONCEPTOS("21").Exento = DifExcedente
            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
          End If

        Else

          If _15UMAS > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then
            'EXCEDENTE INDEBIDO
            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - _15UMAS)
          End If
          mCONCEPTOS("EX21").Total = Math.Min(_15UMAS, mCONCEPTOS("21").Total)
          mCONCEPTOS("21").Exento = mCONCEPTOS("EX21").Total
          mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
        End If

        mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total

      End With

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 21A: a captured Cap1 becomes Total, otherwise Total is left as loaded. The whole
  ''' amount is Gravado and is added to PGR1.
  ''' </summary>
  Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS

        If mCONCEPTOS("21A").Capturado = True Then
          mCONCEPTOS("21A").Total = mCONCEPTOS("21A").Cap1
        End If

        mCONCEPTOS("PGR1").Total += mCONCEPTOS("21A").Total
        mCONCEPTOS("21A").Exento = 0
        mCONCEPTOS("21A").Gravado = mCONCEPTOS("21A").Total - mCONCEPTOS("21A").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' The first non-zero of Cap1, Cap2 and Cap3 becomes Total. When all three are zero, Total is
  ''' left unchanged but is still added to PGR1, all of it Gravado.
  ''' </summary>
  Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS

        If mCONCEPTOS("22").Cap1 <> 0 Then
          mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap1
        ElseIf mCONCEPTOS("22").Cap2 <> 0 Then
          mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap2
        ElseIf mCONCEPTOS("22").Cap3 <> 0 Then
          mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap3
        End If

        mCONCEPTOS("PGR1").Total += mCONCEPTOS("22").Total
        mCONCEPTOS("22").Exento = 0
        mCONCEPTOS("22").Gravado = mCONCEPTOS("22").Total - mCONCEPTOS("22").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same pattern as 21A for concept 23: the captured Cap1 or the existing Total is fully Gravado
  ''' and added to PGR1.
  ''' </summary>
  Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS

        If mCONCEPTOS("23").Capturado = True Then
          mCONCEPTOS("23").Total = mCONCEPTOS("23").Cap1
        End If

        mCONCEPTOS("PGR1").Total += mCONCEPTOS("23").Total
        mCONCEPTOS("23").Exento = 0
        mCONCEPTOS("23").Gravado = mCONCEPTOS("23").Total - mCONCEPTOS("23").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Cap1 is negated, so a captured 200 yields a Total and Gravado of -200. This result is not
  ''' added to PGR1.
  ''' </summary>
  Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS

        If mCONCEPTOS("24").Capturado = True Then
          mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap1 * -1
        End If

        mCONCEPTOS("24").Exento = 0
        mCONCEPTOS("24").Gravado = mCONCEPTOS("24").Total - mCONCEPTOS("24").Exento

      End With

    Catch ex As Exception
      MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same selection as concept 22: the first non-zero capture wins, otherwise the existing Total
  ''' stays.
  ''' </summary>
  Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS

        If mCONCEPTOS("25").Cap1 <> 0 Then
          mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap1
        ElseIf mCONCEPTOS("25").Cap2 <> 0 Then
          mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap2
        ElseIf mCONCEPTOS("25").Cap3 <> 0 Then
          mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap3
        End If

        mCONCEPTOS("PGR1").Total += mCONCEPTOS("25").Total
        mCONCEPTOS("25").Exento = 0
        mCONCEPTOS("25").Gravado = mCONCEPTOS("25").Total - mCONCEPTOS("25").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' The day count is DVIG + DVAC + SEPD + DPEND minus DIASF + DIASP + DIASS, all read from concept
  ''' Totals that must already be computed for this period.
  ''' </summary>
  Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        Dim mPERIOD As CLS_PERIODO = mPERIODO
        Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR

        Dim totdiaslabLocales As Double
        Dim _30DIAS As Integer
        ' _30DIAS holds the actual length of the month of FechaInicial, from 28 to 31.
        _30DIAS = System.DateTime.DaysInMonth(mPERIOD.FechaInicial.Year, mPERIOD.FechaInicial.Month)
        totdiaslabLocales = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
        totdiaslabLocales = totdiaslabLocales - (mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASS").Total)

        ' The divisor depends on the worker: 30 for ClaveCompania "008", 15 for CategoriaFactor
        ' "C", otherwise the month length. Example: Cap1 3000 with 15 days in a period starting in
        ' February 2023 gives 3000 / 28 × 15 ≈ 1607.14. An uncaptured concept keeps its existing
        ' Total.
        If mCONCEPTOS("27").Capturado = True Then
          If mTRABAJ.ClaveCompania.Trim = "008" Then
            mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap1 / 30 * totdiaslabLocales
          Else

            If mTRABAJ.CategoriaFactor.Trim = "C" Then
              mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap1 / 15 * totdiaslabLocales
            Else
              mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap1 / _30DIAS * totdiaslabLocales
            End If
          End If

        End If

        mCONCEPTOS("PGR1").Total += mCONCEPTOS("27").Total
        mCONCEPTOS("27").Exento = 0
        mCONCEPTOS("27").Gravado = mCONCEPTOS("27").Total - mCONCEPTOS("27").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Captured Cap1 or existing Total, fully Gravado and added to PGR1.
  ''' </summary>
  Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS

        If mCONCEPTOS("27B").Capturado = True Then
          mCONCEPTOS("27B").Total = mCONCEPTOS("27B").Cap1
        End If

        mCONCEPTOS("PGR1").Total += mCONCEPTOS("27B").Total
        mCONCEPTOS("27B").Exento = 0
        mCONCEPTOS("27B").Gravado = mCONCEPTOS("27B").Total - mCONCEPTOS("27B").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Concept 27D pays 18 for each day of a 13-day span not counted in DAUS.
  ''' </summary>
  Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        Dim mPERIOD As CLS_PERIODO = mPERIODO

        Dim Diaslab As Double
        ' DAUS is capped at 13 so _13DIAS never goes below 0. For example, DAUS 3 leaves 10 days
        ' and a Total of 180, while DAUS of 13 or more leaves 0.
        Diaslab = IIf(mCONCEPTOS("DAUS").Total > 13, 13, mCONCEPTOS("DAUS").Total)

        Dim _13DIAS As Integer
        ' Assigning the Double difference to an Integer rounds it, with halves going to the even
        ' number, so DAUS 2.5 gives 10.5 and then 10.
        _13DIAS = 13 - Diaslab

        ' Reset first so that a CEN worker without a capture ends at 0 rather than at a previous
        ' value. The result is not added to PGR1.
        mCONCEPTOS("27D").Total = 0

        If mCONCEPTOS("27D").Capturado = True Then
          mCONCEPTOS("27D").Total = mCONCEPTOS("27D").Cap1
        Else
          'NO CALCULA PARA EL DEPTO CENTRAL
          If mTRABAJADOR.TipoTrabajador.Trim <> "CEN" Then
            mCONCEPTOS("27D").Total = 18 * _13DIAS
          End If
        End If


        mCONCEPTOS("27D").Exento = 0
        mCONCEPTOS("27D").Gravado = mCONCEPTOS("27D").Total - mCONCEPTOS("27D").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
    End Try
  End Function

  Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        Dim mPERIOD As CLS_PERIODO = mPERIODO

        ' Total is reset before the capture check, so without a capture it is 0 and adds nothing
        ' to PGR1.
        mCONCEPTOS("27E").Total = 0
        If mCONCEPTOS("27E").Capturado = True Then
          mCONCEPTOS("27E").Total = mCONCEPTOS("27E").Cap1
        End If

        mCONCEPTOS("PGR1").Total += mCONCEPTOS("27E").Total
        mCONCEPTOS("27E").Exento = 0
        mCONCEPTOS("27E").Gravado = mCONCEPTOS("27E").Total - mCONCEPTOS("27E").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
    End Try
  End Function

  Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        Dim mPERIOD As CLS_PERIODO = mPERIODO

        ' Same reset-then-capture pattern as 27E: the amount is fully Gravado and added to PGR1.
        mCONCEPTOS("28").Total = 0
        If mCONCEPTOS("28").Capturado = True Then
          mCONCEPTOS("28").Total = mCONCEPTOS("28").Cap1
        End If

        mCONCEPTOS("PGR1").Total += mCONCEPTOS("28").Total
        mCONCEPTOS("28").Exento = 0
        mCONCEPTOS("28").Gravado = mCONCEPTOS("28").Total - mCONCEPTOS("28").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
    End Try
  End Function
#End Region

End Class
