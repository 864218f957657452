' Computes vacation premium and several other earning concepts for one worker and period by
' reading and writing concept objects fetched by key from a shared concepts collection, filling
' Total, Exento and Gravado. Taxable amounts are added to concept PGR1 and exempt vacation premium
' to EXEN, so these running totals depend on each function running once per calculation. The
' vacation premium entry point picks a variant from gPARAMS02.TipoPrimaVacacional. Those variants
' cap the exemption at 15 times the daily UMA or minimum wage, reduced by the year's accumulated
' EX21 when an annual collection is given. Every function catches its own errors, shows them in a
' message box and returns, leaving any values already written in place.
Imports ESPIRIT_VB
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_ASPELSYC
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS_VB
Imports LORVAVEX.ESPIRIT.MOD_CLS_MODULO_PER_DED_VB
Imports LORVAVEX.ESPIRIT.MOD_CLS_MODULO_IMSS_VB

Imports System.Data.SqlClient
Imports System.Data.OleDb


Partial Public Class CLS_TORLERA
Implements I_FORMULARIO


   '-------- Prima Vacacional
   Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
       ' Results travel back only by changing the concept objects inside the collection; nothing
       ' is returned.
       Try

           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

           ' Exemption cap: 15 times the daily UMA when the concept is flagged Exento_UMA,
           ' otherwise 15 times the daily minimum wage. With a daily UMA of 100 the cap is 1500.
           Dim ExentoConcepto21 As Double = IIf(mCONCEPTOS_("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
           ' Captured values take priority in order: Cap1 is treated as days at SueldoDiario times
           ' the f_pvaca percentage, then Cap2 as a fixed amount. Example: Cap1 = 6, SueldoDiario
           ' = 500 and f_pvaca = 25 give 750.
           If mCONCEPTOS_("21").Capturado = True Then
               If mCONCEPTOS_("21").Cap1 <> 0 Then
                   mCONCEPTOS_("21").Total = mCONCEPTOS_("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
               ElseIf mCONCEPTOS_("21").Cap2 <> 0 Then
                   mCONCEPTOS_("21").Total = mCONCEPTOS_("21").Cap2
               Else
                   mCONCEPTOS_("21").Total = 0
               End If
               ' EX21 is cleared first so a zero total leaves no exemption. In this captured path
               ' the full cap is used without checking the annual accumulation, and EXEN and PGR1
               ' are not updated.
               mCONCEPTOS_("EX21").Total = 0
               If mCONCEPTOS_("21").Total <> 0 Then
                   ' Split against the cap: a total of 750 under a cap of 1500 is wholly exempt
                   ' with Gravado 0, while a total of 2000 gives Exento 1500 and Gravado 500.
                   If ExentoConcepto21 > mCONCEPTOS_("21").Total Then
                       mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                       mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                       mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                   Else
                       mCONCEPTOS_("EX21").Total = ExentoConcepto21
                       mCONCEPTOS_("21").Exento = ExentoConcepto21
                       mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                   End If
               End If
           Else
               ' A type other than P, A or C leaves concept 21 untouched.
               If gPARAMS02.TipoPrimaVacacional = "P" Then
                   p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
               ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                   p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
               ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                   p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
               End If
           End If
       Catch ex As Exception
           ' The error is swallowed, so the caller continues with whatever was already written.
           MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
       End Try

   End Function

   '------ Prima Vacacional Proporcional
   Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
       Try

           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

           Dim mCONCEPTO As CLS_CONCEPTO
           Dim mTipo As String
           Dim mPosicionTipo As Integer
           Dim mBaseFiscal As Double

           Dim ExentoConcepto21 As Double = IIf(mCONCEPTOS_("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
           If mCONCEPTOS_("21").Capturado = True Then
               If mCONCEPTOS_("21").Cap1 <> 0 Then
                   mCONCEPTOS_("21").Total = mCONCEPTOS_("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
               ElseIf mCONCEPTOS_("21").Cap2 <> 0 Then
                   mCONCEPTOS_("21").Total = mCONCEPTOS_("21").Cap2
               ElseIf mCONCEPTOS_("21").Cap3 <> 0 Then
                   ' Cap3 is a percentage of the vacation pay in concepts 20 and 20A, so those
                   ' must already hold their totals. Example: 20 = 3000, 20A = 0 and Cap3 = 25
                   ' give 750.
                   mCONCEPTOS_("21").Total = (mCONCEPTOS_("20").Total + mCONCEPTOS_("20A").Total) * (mCONCEPTOS_("21").Cap3 / 100)
               Else
                   mCONCEPTOS_("21").Total = 0
               End If
           Else
               ' When the amount is not captured, f_pvaca percent of the 20 plus 20A vacation pay
               ' is used. Cap1 is then overwritten with the sum of their Cap1 values.
               mCONCEPTOS_("21").Total = (mCONCEPTOS_("20").Total + mCONCEPTOS_("20A").Total) * (mTRABAJADOR_.f_pvaca / 100)
               mCONCEPTOS_("21").Cap1 = mCONCEPTOS_("20").Cap1 + mCONCEPTOS_("20A").Cap1
           End If
           ' With an annual collection, the cap is reduced by what EX21 has already exempted this
           ' year. In the first period of the year the full cap is used.
           If mCONCEPTOSANUALES_ IsNot Nothing Then
               ''Monto Total de Prima Vacacional Anual
               mCONCEPTO = mCONCEPTOSANUALES_("EX21")
               If mPERIODO_.IsAnioInicio Then
                   mBaseFiscal = ExentoConcepto21
               Else
                   If ExentoConcepto21.ToString = mCONCEPTO.AcumuladoAnual.ToString Then 'SI YA SE EXENTO TODO EN EL AÑO SE PONE EN 0 PARA QUE NO EXENTE DE MAS
                       mBaseFiscal = 0
                   Else 'SINO SE LE DESCUENTA TODO EXENTO ACUMULADO ANTERIOR
                       ' Example: a cap of 1500 with 900 already exempt leaves 600. An
                       ' accumulation above the cap makes this negative, which the next check
                       ' clamps to 0.
                       mBaseFiscal = ExentoConcepto21 - mCONCEPTO.AcumuladoAnual
                   End If
               End If
               If mBaseFiscal < 0 Then
                   mBaseFiscal = 0
               End If
               ' If the remaining exemption exceeds the total, the whole premium is exempt.
               If mBaseFiscal > mCONCEPTOS_("21").Total Then
                   mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                   mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                   mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
               Else
                   If mBaseFiscal > 0 Then
                       mCONCEPTOS_("EX21").Total = mBaseFiscal
                       ' Only the part above the remaining exemption is added to the taxable total
                       ' PGR1. Example: a total of 750 with 600 remaining adds 150.
                       mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("21").Total - mBaseFiscal
                       mCONCEPTOS_("21").Exento = mBaseFiscal
                       mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                   Else
                       mCONCEPTOS_("EX21").Total = 0
                       mCONCEPTOS_("21").Exento = 0
                       mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                   End If
               End If
           Else
               ' Without annual data, the full cap is compared against this single total.
               If ExentoConcepto21 > mCONCEPTOS_("21").Total And mCONCEPTOS_("21").Total >= 0 Then
                   mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                   mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("21").Total - mCONCEPTOS_("EX21").Total
                   mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                   mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
               Else
                   mCONCEPTOS_("EX21").Total = ExentoConcepto21
                   mCONCEPTOS_("21").Exento = ExentoConcepto21
                   mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
               End If
           End If

           ' EXEN accumulates exempt amounts across concepts, so this must run once per
           ' calculation.
           mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("EX21").Total
       Catch ex As Exception
           MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
       End Try

   End Function


   '------ Prima Vacacional Aniversario

   Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

           Dim mCONCEPTO As CLS_CONCEPTO
           Dim mDia As System.DateTime
           Dim mAntiguedad As Double
           Dim mRowT() As DataRow
           Dim Vacaciones As Integer = 0
           Dim Porcentaje As Integer = 0
           Dim mBaseFiscal As Double
           Dim ExentoConcepto21 As Double
           Dim mFechaAniversario As System.DateTime
           Dim mFechaInicio As System.DateTime
           Dim mFechaFin As System.DateTime
           Dim mPagaAguinaldo As Boolean = False
           ' For company code "003" with CategoriaFactor "S", the proportional variant is used
           ' instead. The EXEN update at the end of the else branch is then skipped here because
           ' the proportional code already does it.
           If mTRABAJADOR_.ClaveCompania.Trim() = "003" And mTRABAJADOR_.CategoriaFactor = "S" Then
               p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPERIODO_, mCONCEPTOS_, mCONCEPTOSANUALES_)
           Else
               ' Same cap as the other variants. The following lines take the hire date from
               ' FechaIngreso, falling back to FechaAlta when FechaIngreso is unset.
               ExentoConcepto21 = IIf(mCONCEPTOS_("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
               ' Se saca el día de la fecha de ingreso para saber cuándo se pagará
               mDia = IIf(mTRABAJADOR_.FechaIngreso = Nothing, mTRABAJADOR_.FechaAlta, mTRABAJADOR_.FechaIngreso)
               ' A hire date of 29 February is moved to the 28th in non-leap periods, because the
               ' anniversary built below must be a real date in the period's year.
               If mPERIODO_.IsBisiesto = False And mDia.Day.ToString = "29" And mDia.Month.ToString = "2" Then
                   mDia = mDia.AddDays(-1)
               End If
               ' The anniversary in the period's year and the month window below are built from
               ' their parts, so they do not depend on the culture.
               mFechaAniversario = New Date(CInt(mPERIODO_.Ejercicio.ToString.Trim), mDia.Month, mDia.Day)
               ' With frequency PA, the payment window is the period itself and payment is allowed
               ' in any period.
               If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then
                   mFechaInicio = mPERIODO_.FechaInicial
                   mFechaFin = mPERIODO_.FechaFinal
                   mPagaAguinaldo = True
               End If
               ' With IM or FM, the window is the whole accumulation month, from day 1 to
               ' Dias_Mes. Payment is allowed only in the month's first period (IM) or last period
               ' (FM). Any other frequency leaves mPagaAguinaldo False, so nothing is computed.
               If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                   mFechaInicio = New Date(CInt(mPERIODO_.Ejercicio.ToString.Trim), CInt(mPERIODO_.MesAcumula), 1)
                   mFechaFin = New Date(CInt(mPERIODO_.Ejercicio.ToString.Trim), CInt(mPERIODO_.MesAcumula), CInt(mPERIODO_.Dias_Mes))
                   If mPERIODO_.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                       mPagaAguinaldo = True
                   End If
                   If mPERIODO_.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                       mPagaAguinaldo = True
                   End If
               End If
               'verificamos si le toca pago total pero tomando en cuenta todos los dias de vacaciones si no cumplio un aniversario completo
               If mPagaAguinaldo = True And mDia < mFechaInicio And mFechaInicio <= mFechaAniversario And mFechaFin >= mFechaAniversario Then
                   ' Seniority counts days from hire to two months before the period start,
                   ' divided by 365, truncated, plus one. Example: hire on 10 March 2015 and a
                   ' period starting 1 March 2024 give 3218 days, 8.82 years, truncated to 8, plus
                   ' one gives 9.
                   mAntiguedad = DateDiff(DateInterval.Day, mDia, mPERIODO_.FechaInicial.AddMonths(-2)) / 365

                   ' Truncamos si tiene decimales
                   mAntiguedad = Convert.ToDouble(Decimal.Truncate(mAntiguedad))
                   mAntiguedad += 1
                   ' Looks up vacation days and premium percentage by worker type and seniority.
                   ' Single quotes are doubled so the type text stays inside the filter literal.
                   ' When no row matches, both stay 0 and the premium is 0.
                   mRowT = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")
                   If mRowT.Length > 0 Then
                       Vacaciones = mRowT(0)("dias_vacaciones")
                       Porcentaje = mRowT(0)("porcentaje_prima")
                   End If
                   ' Premium equals days times daily wage times percentage. Example: 12 days at
                   ' 500 with 25 percent gives 1500. Cap1 keeps the days.
                   mCONCEPTOS_("21").Total = Vacaciones * mTRABAJADOR_.SueldoDiario * (Porcentaje / 100)
                   mCONCEPTOS_("21").Cap1 = Vacaciones
                   ' Same annual reduction as the proportional variant, but the taxable excess is
                   ' not added to PGR1 here.
                   If mCONCEPTOSANUALES_ IsNot Nothing Then
                       mCONCEPTO = mCONCEPTOSANUALES_("EX21")
                       If mPERIODO_.IsAnioInicio Then
                           mBaseFiscal = ExentoConcepto21
                       Else
                           If ExentoConcepto21.ToString.Trim = mCONCEPTO.AcumuladoAnual.ToString.Trim Then
                               mBaseFiscal = 0
                           Else
                               mBaseFiscal = ExentoConcepto21 - mCONCEPTO.AcumuladoAnual
                           End If
                       End If
                       If mBaseFiscal < 0 Then
                           mBaseFiscal = 0
                       End If
                       If mBaseFiscal > mCONCEPTOS_("21").Total Then
                           mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                           mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                           mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                       Else
                           If mBaseFiscal > 0 Then
                               mCONCEPTOS_("EX21").Total = mBaseFiscal
                               mCONCEPTOS_("21").Exento = mBaseFiscal
                               mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                           ElseIf mBaseFiscal = 0 Then
                               mCONCEPTOS_("EX21").Total = 0
                               mCONCEPTOS_("21").Exento = 0
                               mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                           End If
                       End If
                   Else
                       ' Without annual data, amounts above the full cap are split. A zero or
                       ' smaller total goes to the else branch and is fully exempt.
                       If ExentoConcepto21 < mCONCEPTOS_("21").Total And mCONCEPTOS_("21").Total > 0 Then
                           mCONCEPTOS_("EX21").Total = ExentoConcepto21
                           mCONCEPTOS_("21").Exento = ExentoConcepto21
                           mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                       Else
                           mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                           mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                           mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
                       End If
                   End If
               End If
               ' Runs whether or not a payment was computed in this period.
               mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("EX21").Total
           End If
       Catch ex As Exception
           MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
       End Try

   End Function

   '------- Prima Vacacional Capturada
   Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

           Dim mCONCEPTO As CLS_CONCEPTO
           Dim ExentoConcepto21 As Double = IIf(mCONCEPTOS_("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
           ' Recomputes when the amount is captured or Cap3 is set. Cap1 counts as days at the
           ' daily wage and f_pvaca percent, and Cap2 then stores that percentage. Otherwise Cap3
           ' is taken as the amount. When neither condition holds, the existing Total is kept.
           If mCONCEPTOS_("21").Capturado = True Or mCONCEPTOS_("21").Cap3 <> 0 Then
               If mCONCEPTOS_("21").Cap1 <> 0 Then
                   mCONCEPTOS_("21").Total = mCONCEPTOS_("21").Cap1 * mTRABAJADOR_.SueldoDiario * (mTRABAJADOR_.f_pvaca / 100)
                   mCONCEPTOS_("21").Cap2 = mTRABAJADOR_.f_pvaca
               Else
                   mCONCEPTOS_("21").Total = mCONCEPTOS_("21").Cap3
               End If

           End If
           Dim mBaseFiscal As Double
           If mCONCEPTOSANUALES_ IsNot Nothing Then
               mCONCEPTO = mCONCEPTOSANUALES_("EX21")
               If mPERIODO_.IsAnioInicio Then
                   mBaseFiscal = ExentoConcepto21
               Else
                   ' Unlike the other variants, there is no equality shortcut; the difference is
                   ' simply clamped at 0 below.
                   mBaseFiscal = ExentoConcepto21 - mCONCEPTO.AcumuladoAnual
               End If
               If mBaseFiscal < 0 Then
                   mBaseFiscal = 0
               End If
               If mBaseFiscal > mCONCEPTOS_("21").Total Then
                   mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                   mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                   mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
               Else
                   ' This branch also covers a remaining exemption of 0, in which case the whole
                   ' total is taxable and goes to PGR1.
                   mCONCEPTOS_("EX21").Total = mBaseFiscal
                   mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("21").Total - mBaseFiscal
                   mCONCEPTOS_("21").Exento = mBaseFiscal
                   mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
               End If
           Else
               ' Without annual data, the full cap applies to this single total.
               If ExentoConcepto21 > mCONCEPTOS_("21").Total And mCONCEPTOS_("21").Total >= 0 Then
                   mCONCEPTOS_("EX21").Total = mCONCEPTOS_("21").Total
                   mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("21").Total - mCONCEPTOS_("EX21").Total
                   mCONCEPTOS_("21").Exento = mCONCEPTOS_("21").Total
                   mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
               Else
                   mCONCEPTOS_("EX21").Total = ExentoConcepto21
                   mCONCEPTOS_("21").Exento = ExentoConcepto21
                   mCONCEPTOS_("21").Gravado = mCONCEPTOS_("21").Total - mCONCEPTOS_("21").Exento
               End If
           End If

           mCONCEPTOS_("EXEN").Total += mCONCEPTOS_("EX21").Total
       Catch ex As Exception
           MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
       End Try

   End Function

   ''' <summary>
   ''' Captured Cap1 becomes the amount, and the whole amount is taxable and added to PGR1. When not
   ''' captured, the existing Total is kept and still added.
   ''' </summary>
   Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

           If mCONCEPTOS_("21A").Capturado = True Then
               mCONCEPTOS_("21A").Total = mCONCEPTOS_("21A").Cap1
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("21A").Total
           mCONCEPTOS_("21A").Exento = 0
           mCONCEPTOS_("21A").Gravado = mCONCEPTOS_("21A").Total - mCONCEPTOS_("21A").Exento
       Catch ex As Exception
           MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
       End Try

   End Function

   ''' <summary>
   ''' Uses the first nonzero of Cap1, Cap2 and Cap3. If all are zero, the existing Total is kept.
   ''' The amount is wholly taxable and added to PGR1.
   ''' </summary>
   Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

           If mCONCEPTOS_("22").Cap1 <> 0 Then
               mCONCEPTOS_("22").Total = mCONCEPTOS_("22").Cap1
           ElseIf mCONCEPTOS_("22").Cap2 <> 0 Then
               mCONCEPTOS_("22").Total = mCONCEPTOS_("22").Cap2
           ElseIf mCONCEPTOS_("22").Cap3 <> 0 Then
               mCONCEPTOS_("22").Total = mCONCEPTOS_("22").Cap3
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("22").Total
           mCONCEPTOS_("22").Exento = 0
           mCONCEPTOS_("22").Gravado = mCONCEPTOS_("22").Total - mCONCEPTOS_("22").Exento
       Catch ex As Exception
           MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
       End Try

   End Function

   ''' <summary>
   ''' Captured Cap1 becomes the amount, otherwise the existing Total is kept. The amount is fully
   ''' taxable and accumulated in PGR1.
   ''' </summary>
   Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           If mCONCEPTOS_("23").Capturado Then
               mCONCEPTOS_("23").Total = mCONCEPTOS_("23").Cap1
           End If

           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("23").Total
           mCONCEPTOS_("23").Exento = 0
           mCONCEPTOS_("23").Gravado = mCONCEPTOS_("23").Total - mCONCEPTOS_("23").Exento

       Catch ex As Exception
           MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' Uses the first nonzero of Cap1, Cap2 and Cap3, keeping the existing Total if all are zero.
   ''' The amount is fully taxable and added to PGR1.
   ''' </summary>
   Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           If mCONCEPTOS_("24").Cap1 <> 0 Then
               mCONCEPTOS_("24").Total = mCONCEPTOS_("24").Cap1
           ElseIf mCONCEPTOS_("24").Cap2 <> 0 Then
               mCONCEPTOS_("24").Total = mCONCEPTOS_("24").Cap2
           ElseIf mCONCEPTOS_("24").Cap3 <> 0 Then
               mCONCEPTOS_("24").Total = mCONCEPTOS_("24").Cap3
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("24").Total
           mCONCEPTOS_("24").Exento = 0
           mCONCEPTOS_("24").Gravado = mCONCEPTOS_("24").Total - mCONCEPTOS_("24").Exento
       Catch ex As Exception
           MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
       End Try
   End Function
   ''' <summary>
   ''' Same selection as the fixed fund: the first nonzero capture wins, and the amount is wholly
   ''' taxable and added to PGR1.
   ''' </summary>
   Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           If mCONCEPTOS_("25").Cap1 <> 0 Then
               mCONCEPTOS_("25").Total = mCONCEPTOS_("25").Cap1
           ElseIf mCONCEPTOS_("25").Cap2 <> 0 Then
               mCONCEPTOS_("25").Total = mCONCEPTOS_("25").Cap2
           ElseIf mCONCEPTOS_("25").Cap3 <> 0 Then
               mCONCEPTOS_("25").Total = mCONCEPTOS_("25").Cap3
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("25").Total
           mCONCEPTOS_("25").Exento = 0
           mCONCEPTOS_("25").Gravado = mCONCEPTOS_("25").Total - mCONCEPTOS_("25").Exento
       Catch ex As Exception
           MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
       End Try
   End Function
   ''' <summary>
   ''' Prorates a captured monthly amount by days worked. The day concepts read below must be
   ''' computed before this runs.
   ''' </summary>
   Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
           ' Calendar days in the month of the period's start date, used as the divisor for most
           ' workers.
           Dim mDiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO_.FechaInicial), DateAndTime.Month(mPERIODO_.FechaInicial))
           Dim mDiasLaborados As Double
           '' Se calculan los Dias Laborados
           mDiasLaborados = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DVAC").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total
           ' Days worked equal the sum of DVIG, DVAC, SEPD and DPEND minus DIASF, DIASP and DIASS.
           mDiasLaborados -= mCONCEPTOS_("DIASF").Total + mCONCEPTOS_("DIASP").Total + mCONCEPTOS_("DIASS").Total
           ' Company code "008" divides by 30, CategoriaFactor "C" by 15, and all others by the
           ' calendar month's days. Example: Cap1 = 3000 in a 31-day month with 15 days worked
           ' gives 1451.61. When not captured, the existing Total is kept.
           If mCONCEPTOS_("27").Capturado Then
               If mTRABAJADOR_.ClaveCompania.Trim() = "008" Then
                   mCONCEPTOS_("27").Total = mCONCEPTOS_("27").Cap1 / 30 * mDiasLaborados
               Else
                   If mTRABAJADOR_.CategoriaFactor.Trim() = "C" Then
                       mCONCEPTOS_("27").Total = mCONCEPTOS_("27").Cap1 / 15 * mDiasLaborados
                   Else
                       mCONCEPTOS_("27").Total = mCONCEPTOS_("27").Cap1 / mDiasMes * mDiasLaborados
                   End If
               End If
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("27").Total
           mCONCEPTOS_("27").Exento = 0
           mCONCEPTOS_("27").Gravado = mCONCEPTOS_("27").Total - mCONCEPTOS_("27").Exento
       Catch ex As Exception
           MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' Captured Cap1 becomes the amount, otherwise the existing Total is kept. The amount is fully
   ''' taxable and added to PGR1.
   ''' </summary>
   Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           If mCONCEPTOS_("27B").Capturado Then
               mCONCEPTOS_("27B").Total = mCONCEPTOS_("27B").Cap1
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("27B").Total
           mCONCEPTOS_("27B").Exento = 0
           mCONCEPTOS_("27B").Gravado = mCONCEPTOS_("27B").Total - mCONCEPTOS_("27B").Exento
       Catch ex As Exception
           MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' Total is cleared first, so an uncaptured concept contributes 0 rather than a leftover value.
   ''' A captured Cap1 is fully taxable and added to PGR1.
   ''' </summary>
   Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           mCONCEPTOS_("27D").Total = 0
           If mCONCEPTOS_("27D").Capturado Then
               mCONCEPTOS_("27D").Total = mCONCEPTOS_("27D").Cap1
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("27D").Total
           mCONCEPTOS_("27D").Exento = 0
           mCONCEPTOS_("27D").Gravado = mCONCEPTOS_("27D").Total - mCONCEPTOS_("27D").Exento
       Catch ex As Exception
           MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' Cleared first, then set from Cap1 when captured. The whole amount is taxable and added to
   ''' PGR1.
   ''' </summary>
   Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           mCONCEPTOS_("27E").Total = 0
           If mCONCEPTOS_("27E").Capturado Then
               mCONCEPTOS_("27E").Total = mCONCEPTOS_("27E").Cap1
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("27E").Total
           mCONCEPTOS_("27E").Exento = 0
           mCONCEPTOS_("27E").Gravado = mCONCEPTOS_("27E").Total - mCONCEPTOS_("27E").Exento
       Catch ex As Exception
           MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
       End Try
   End Function

   ''' <summary>
   ''' Cleared first, then set from Cap1 when captured. The whole amount is taxable and added to
   ''' PGR1.
   ''' </summary>
   Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           mCONCEPTOS_("28").Total = 0
           If mCONCEPTOS_("28").Capturado Then
               mCONCEPTOS_("28").Total = mCONCEPTOS_("28").Cap1
           End If
           mCONCEPTOS_("PGR1").Total += mCONCEPTOS_("28").Total
           mCONCEPTOS_("28").Exento = 0
           mCONCEPTOS_("28").Gravado = mCONCEPTOS_("28").Total - mCONCEPTOS_("28").Exento
       Catch ex As Exception
           MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
       End Try
   End Function
   ''' <summary>
   ''' Cleared first, then set from Cap1 when captured. The amount is marked fully taxable, but this
   ''' function leaves PGR1 untouched.
   ''' </summary>
   Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
       Try
           Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
           Dim mPERIODO_ As CLS_PERIODO = mPERIODO
           mCONCEPTOS_("29").Total = 0
           If mCONCEPTOS_("29").Capturado Then
               mCONCEPTOS_("29").Total = mCONCEPTOS_("29").Cap1
           End If
           mCONCEPTOS_("29").Exento = 0
           mCONCEPTOS_("29").Gravado = mCONCEPTOS_("29").Total - mCONCEPTOS_("29").Exento
       Catch ex As Exception
           MessageBox.Show("p_29_BONO_ : " & ex.Message)
       End Try
   End Function
End Class
