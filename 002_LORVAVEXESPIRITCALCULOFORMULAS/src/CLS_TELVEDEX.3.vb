' Computes payroll amounts for a group of perception concepts: worked rest day, Sunday premium,
' vacations and their extras, and the vacation premium. Each method reads capture fields and
' worker data and writes back into the shared concept collection, which is keyed by code. Taxable
' shares are added to the running PGR1 total, and the Sunday premium and the vacation premium
' helpers also add their exempt share to EXEN through a matching EX concept; exemption caps are
' multiples of gPARAMS02.UMA_Diario. Some methods read what others wrote: 20B and the proportional
' vacation premium use the day counts left in 20 and 20A, and 20 and 20A take day counts from
' DVAC, so those two must run first in a period. p_21_PRIMA_VACACIONAL_ picks one of three premium
' helpers by gPARAMS02.TipoPrimaVacacional. Each method catches any exception and shows it in a
' message box, and totals it had already changed stay as they were.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.Datos
Imports System.data.SqlTypes
Imports System.Data.SqlClient
Imports LORVAVEX.Verificacion

Imports LORVAVEX.Datos.CLS_SQL_CONSOFT
Imports Calculos.DAO
Imports consoft.consoft
Imports Calculos.Receptores
Imports Calculos.I_FORMULARIO
Imports Calculos.Tablas.Proposito.Rutinas_Generales
Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Pays Cap1 units at twice the daily wage, plus the amount in Cap2. Half of that total is then
    ''' exempt, up to 5 daily UMA when Cap1 is below 2, or up to 10 UMA otherwise. Example: Cap1 =
    ''' 1, SueldoDiario = 300, Cap2 = 0 and UMA 100 give Total 600; half of that is 300, which is
    ''' under the 500 cap, so Exento is 300 and Gravado is 300.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim mUMA As Double = gPARAMS02.UMA_Diario

            lCONCEPTOS("18").Total = CDbl(lCONCEPTOS("18").Cap1) * lTRABAJADOR.SueldoDiario * 2 + CDbl(lCONCEPTOS("18").Cap2)
            ' PGR1 receives the full total here; the exempt part is taken off once computed below.
            lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("18").Total) 'SE SUMAN LOS PERCEPCIONES GRAVADAS T.

            lCONCEPTOS("18").Exento = 0
            If CDbl(lCONCEPTOS("18").Cap1) < 2 Then
                If CDbl(lCONCEPTOS("18").Total) / 2 > mUMA * 5 Then
                    lCONCEPTOS("18").Exento = mUMA * 5
                Else
                    lCONCEPTOS("18").Exento = CDbl(lCONCEPTOS("18").Total) / 2
                End If
            Else
                If CDbl(lCONCEPTOS("18").Total) / 2 > mUMA * 10 Then
                    lCONCEPTOS("18").Exento = mUMA * 10
                Else
                    lCONCEPTOS("18").Exento = CDbl(lCONCEPTOS("18").Total) / 2
                End If
            End If
            lCONCEPTOS("EX18").Total = CDbl(lCONCEPTOS("18").Exento)


            lCONCEPTOS("18").Gravado = CDbl(lCONCEPTOS("18").Total) - CDbl(lCONCEPTOS("18").Exento)
            ' Taking the exempt part off again leaves PGR1 raised by Gravado only. In the example,
            ' PGR1 gains 600 and then loses 300.
            lCONCEPTOS("PGR1").Total -= CDbl(lCONCEPTOS("18").Exento)

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only for a captured concept 19. Cap2 wins over Cap1: when Cap2 is non-zero it is the
    ''' count used, otherwise Cap1 is used after the exclusion checks. Total is count × daily wage ×
    ''' gPARAMS02.PrimaDominical, and the exempt part is capped at one daily UMA per counted day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("19").Capturado Then


                If CDbl(lCONCEPTOS("19").Cap1) <> 0 Then
                    ' Each exclusion list is searched for the trimmed value wrapped in commas, so
                    ' a list must begin and end with a comma for its first and last entries to
                    ' match. A match zeroes Cap1 only and leaves Cap2 alone.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & lTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then lCONCEPTOS("19").Cap1 = 0
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & lTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then lCONCEPTOS("19").Cap1 = 0
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & lTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then lCONCEPTOS("19").Cap1 = 0
                    ' Workers whose first or second rest day is DOMINGO get no premium through
                    ' Cap1.
                    If lTRABAJADOR.Descanso1.Trim = "DOMINGO" Or lTRABAJADOR.Descanso2.Trim = "DOMINGO" Then lCONCEPTOS("19").Cap1 = 0
                End If

                If CDbl(lCONCEPTOS("19").Cap2) <> 0 Then
                    lCONCEPTOS("19").Total = CDbl(lCONCEPTOS("19").Cap2) * lTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim mUMA As Double = gPARAMS02.UMA_Diario
                    ' Example: Cap2 = 2, SueldoDiario = 500 and PrimaDominical 0.25 give Total
                    ' 250. With UMA 100 the cap is 200, so EX19 and Exento are 200 and the extra
                    ' 50 goes to PGR1 as Gravado. With a wage of 300 the total is 150, which is
                    ' under the cap, so all of it is exempt.
                    If CDbl(lCONCEPTOS("19").Total) > mUMA * CDbl(lCONCEPTOS("19").Cap2) Then
                        lCONCEPTOS("EX19").Total = mUMA * CDbl(lCONCEPTOS("19").Cap2)
                        lCONCEPTOS("PGR1").Total += (CDbl(lCONCEPTOS("19").Total) - mUMA * CDbl(lCONCEPTOS("19").Cap2))
                        lCONCEPTOS("19").Exento = mUMA * CDbl(lCONCEPTOS("19").Cap2)
                        lCONCEPTOS("19").Gravado = CDbl(lCONCEPTOS("19").Total) - CDbl(lCONCEPTOS("19").Exento)
                    Else
                        lCONCEPTOS("EX19").Total = CDbl(lCONCEPTOS("19").Total)
                        lCONCEPTOS("19").Exento = CDbl(lCONCEPTOS("19").Total)
                        lCONCEPTOS("19").Gravado = CDbl(lCONCEPTOS("19").Total) - CDbl(lCONCEPTOS("19").Exento)
                    End If
                Else
                    If CDbl(lCONCEPTOS("19").Cap1) <> 0 Then
                        lCONCEPTOS("19").Total = CDbl(lCONCEPTOS("19").Cap1) * lTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim mUMA As Double = gPARAMS02.UMA_Diario
                        If CDbl(lCONCEPTOS("19").Total) > mUMA * CDbl(lCONCEPTOS("19").Cap1) Then
                            lCONCEPTOS("EX19").Total = mUMA * CDbl(lCONCEPTOS("19").Cap1)
                            lCONCEPTOS("PGR1").Total += (CDbl(lCONCEPTOS("19").Total) - mUMA * CDbl(lCONCEPTOS("19").Cap1))
                            lCONCEPTOS("19").Exento = mUMA * CDbl(lCONCEPTOS("19").Cap1)
                            lCONCEPTOS("19").Gravado = CDbl(lCONCEPTOS("19").Total) - CDbl(lCONCEPTOS("19").Exento)
                        Else
                            lCONCEPTOS("EX19").Total = CDbl(lCONCEPTOS("19").Total)
                            lCONCEPTOS("19").Exento = CDbl(lCONCEPTOS("19").Total)
                            lCONCEPTOS("19").Gravado = CDbl(lCONCEPTOS("19").Total) - CDbl(lCONCEPTOS("19").Exento)
                        End If
                    End If
                End If
            End If
            ' Runs on every call, even when 19 is not captured or both counts are zero, so it adds
            ' whatever EX19.Total already holds.
            lCONCEPTOS("EXEN").Total += CDbl(lCONCEPTOS("EX19").Total) 'SE SUMAN LOS PERCEPCIONES EXCENTAS.

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills concept 20 from one of three sources. Captured days in Cap1 are paid at the daily wage
    ''' and copied into DVAC Cap1 and Total; otherwise a captured amount in Cap2 is used. When 20 is
    ''' not captured, the day count already in DVAC.Total is used. The whole amount is taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lFactor As Double = 0
            Dim lAcumulado As Double = 0


            If lCONCEPTOS("20").Capturado Then
                If CDbl(lCONCEPTOS("20").Cap1) <> 0 Then
                    lCONCEPTOS("20").Total = CDbl(lCONCEPTOS("20").Cap1) * lTRABAJADOR.SueldoDiario
                    lCONCEPTOS("DVAC").Cap1 = CDbl(lCONCEPTOS("20").Cap1)
                    lCONCEPTOS("DVAC").Total = CDbl(lCONCEPTOS("20").Cap1)
                Else
                    ' When 20 is captured with both Cap1 and Cap2 zero, Total keeps whatever value
                    ' it had before this call.
                    If CDbl(lCONCEPTOS("20").Cap2) <> 0 Then
                        lCONCEPTOS("20").Total = CDbl(lCONCEPTOS("20").Cap2)
                    End If
                End If
            Else
                If CDbl(lCONCEPTOS("DVAC").Total) > 0 Then
                    lAcumulado = CDbl(lCONCEPTOS("DVAC").Total)
                    ' Both branches store the same values, since lFactor is 0 in each: Total is
                    ' days × daily wage, Cap1 holds the days and Cap2 is zero. Example: DVAC.Total
                    ' 6 and a wage of 300 give Total 1800.
                    If Mid(lPERIODO.Categoria, 1, 1) = "S" Then
                        lCONCEPTOS("20").Total = lTRABAJADOR.SueldoDiario * lAcumulado
                        lCONCEPTOS("20").Cap1 = lAcumulado
                        lCONCEPTOS("20").Cap2 = lFactor
                    Else
                        lFactor = 0
                        lCONCEPTOS("20").Total = lTRABAJADOR.SueldoDiario * lAcumulado
                        lCONCEPTOS("20").Cap1 = lAcumulado
                        lCONCEPTOS("20").Cap2 = lFactor
                    End If
                Else
                    ' With no accumulated days the concept is cleared, so no earlier amount
                    ' reaches PGR1.
                    lCONCEPTOS("20").Total = 0
                    lCONCEPTOS("20").Cap1 = 0
                    lCONCEPTOS("20").Cap2 = 0
                End If
            End If

            lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("20").Total) 'SE SUMAN LOS PERCEPCIONES GRAVADAS. 

            lCONCEPTOS("20").Exento = 0
            lCONCEPTOS("20").Gravado = CDbl(lCONCEPTOS("20").Total) - CDbl(lCONCEPTOS("20").Exento)

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as concept 20: captured days times the daily wage, or the days in
    ''' DVAC.Total when not captured. A captured zero clears Total and copies the zero into
    ''' DVAC.Cap1. All of the amount is taxable.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("20A").Capturado Then
                If CDbl(lCONCEPTOS("20A").Cap1) <> 0 Then
                    lCONCEPTOS("20A").Total = CDbl(lCONCEPTOS("20A").Cap1) * mTRABAJADOR.SueldoDiario
                    lCONCEPTOS("DVAC").Cap1 = CDbl(lCONCEPTOS("20A").Cap1)
                Else
                    lCONCEPTOS("20A").Total = 0
                    lCONCEPTOS("DVAC").Cap1 = CDbl(lCONCEPTOS("20A").Cap1)
                End If
            Else
                lCONCEPTOS("20A").Total = mTRABAJADOR.SueldoDiario * CDbl(lCONCEPTOS("DVAC").Total)
                lCONCEPTOS("20A").Cap1 = CDbl(lCONCEPTOS("DVAC").Total)
            End If

            lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("20A").Total) 'SE SUMAN LOS PERCEPCIONES GRAVADAS 

            lCONCEPTOS("20A").Exento = 0
            lCONCEPTOS("20A").Gravado = CDbl(lCONCEPTOS("20A").Total) - CDbl(lCONCEPTOS("20A").Exento)

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers whose TipoFactor is SA or SE; for others Total stays 0 and PGR1 is
    ''' untouched. A captured Cap1 is taken as the amount. Otherwise the amount is 6 per vacation
    ''' day from 20 and 20A, so those must already be computed. Example: 20.Cap1 = 5 and 20A.Cap1 =
    ''' 1 give 36.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Reset first so that a worker outside the listed types ends with 0 rather than an
            ' earlier amount.
            lCONCEPTOS("20B").Total = 0
            ' The type must match a whole entry of the list, so the list and the value are
            ' wrapped in commas.
            If InStr(",SA,SE,", "," & lTRABAJADOR.TipoFactor.Trim & ",") <> 0 Then

                If lCONCEPTOS("20B").Capturado Then
                    lCONCEPTOS("20B").Total = lCONCEPTOS("20B").Cap1
                Else
                    lCONCEPTOS("20B").Total = 6 * (lCONCEPTOS("20").Cap1 + lCONCEPTOS("20A").Cap1)
                End If

                lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("20B").Total) 'SE SUMAN LOS PERCEPCIONES GRAVADAS 

                lCONCEPTOS("20B").Exento = 0
                lCONCEPTOS("20B").Gravado = CDbl(lCONCEPTOS("20B").Total) - CDbl(lCONCEPTOS("20B").Exento)

            End If
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only in periods whose Categoria starts with S. A captured Cap1 is used as the amount.
    ''' Otherwise Cap1 and Total are set from lDiasNoGen, which is 0 here, so nothing is paid and
    ''' SEPD gains 0. The amount is fully taxable.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            If Mid(lPERIODO.Categoria, 1, 1) = "S" Then

                If lCONCEPTOS("20C").Capturado Then
                    lCONCEPTOS("20C").Total = lCONCEPTOS("20C").Cap1
                Else
                    Dim lDiasNoGen As Double

                    lDiasNoGen = 0
                    lCONCEPTOS("20C").Cap1 = lDiasNoGen
                    lCONCEPTOS("20C").Total = lDiasNoGen * lTRABAJADOR.SueldoDiario
                    lCONCEPTOS("SEPD").Total += CDbl(lDiasNoGen)
                End If

                lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("20C").Total) 'SE SUMAN LOS PERCEPCIONES GRAVADAS 

                lCONCEPTOS("20C").Exento = 0
                lCONCEPTOS("20C").Gravado = CDbl(lCONCEPTOS("20C").Total) - CDbl(lCONCEPTOS("20C").Exento)
            End If
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try

        'RUTINAS****************************************************************************************************************


    End Function
    ''' <summary>
    ''' A captured concept 21 is priced here in one of three ways: from days (Cap1 × wage × the
    ''' worker's f_pvaca percent), as a percent of the vacation amounts (Cap2), or as a plain amount
    ''' (Cap3). It is then exempt up to 15 daily UMA for this call alone. When 21 is not captured,
    ''' the work goes to the helper chosen by TipoPrimaVacacional; any value other than P, A or C
    ''' leaves 21 as it was.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            If lCONCEPTOS("21").Capturado Then
                ' Example: Cap1 = 6, a wage of 300 and f_pvaca 25 give 6 × 300 × 0.25 = 450.
                If CDbl(lCONCEPTOS("21").Cap1) <> 0 Then
                    lCONCEPTOS("21").Total = CDbl(lCONCEPTOS("21").Cap1) * lTRABAJADOR.SueldoDiario * (lTRABAJADOR.f_pvaca / 100)
                Else
                    ' With only Cap2 (a percent) captured, the premium is that percent of the
                    ' vacation amounts, as p_21_PRIMA_VACACIONAL_PROPORCIONAL_ does without days.
                    If CDbl(lCONCEPTOS("21").Cap2) <> 0 Then
                        lCONCEPTOS("21").Total = (CDbl(lCONCEPTOS("20").Total) + CDbl(lCONCEPTOS("20A").Total)) * (CDbl(lCONCEPTOS("21").Cap2) / 100)
                    Else
                        lCONCEPTOS("21").Total = CDbl(lCONCEPTOS("21").Cap3)
                    End If
                End If
                Dim mUMA As Double
                mUMA = gPARAMS02.UMA_Diario * 15

                ' Example with UMA 100: the cap is 1500. A total of 2000 makes EX21 and Exento
                ' 1500 and adds 500 to PGR1, while a total of 1200 is wholly exempt.
                If CDbl(lCONCEPTOS("21").Total) > mUMA And CDbl(lCONCEPTOS("21").Total) > 0 Then
                    lCONCEPTOS("EX21").Total = mUMA
                    lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("21").Total) - mUMA 'SE SUMAN LOS PERCEPCIONES GRAVADAS 
                    lCONCEPTOS("21").Total = CDbl(lCONCEPTOS("21").Total)
                    lCONCEPTOS("21").Exento = mUMA
                    lCONCEPTOS("21").Gravado = CDbl(lCONCEPTOS("21").Total) - CDbl(lCONCEPTOS("21").Exento)


                Else

                    lCONCEPTOS("EX21").Total = CDbl(lCONCEPTOS("21").Total)
                    lCONCEPTOS("21").Exento = CDbl(lCONCEPTOS("21").Total)
                    lCONCEPTOS("21").Gravado = CDbl(lCONCEPTOS("21").Total) - CDbl(lCONCEPTOS("21").Exento)


                End If

            Else

                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    'TIPO DE PRIMA VACACIONAL CAPTURADA
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(lTRABAJADOR, lPERIODO, lCONCEPTOS, lCONCEPTOSANUALES)
                End If

            End If
            ' DPVA records the days from 21.Cap1 whenever a premium was produced, whichever path
            ' set it.
            If CDbl(lCONCEPTOS("21").Total) <> 0 Then
                lCONCEPTOS("DPVA").Total = CDbl(lCONCEPTOS("21").Cap1)
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bases the premium on the vacation days in 20.Cap1 plus 20A.Cap1, at the worker's f_pvaca
    ''' percent. With no days, it takes that percent of the 20 and 20A totals and keeps that base in
    ''' Cap3. When the yearly concept collection is present, the exemption is what is left of 15
    ''' daily UMA after the year's accumulated EX21; without it, 15 UMA is the cap for this call.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            Dim mUMA As Double
            Dim lDias As Double

            mUMA = gPARAMS02.UMA_Diario * 15
            ' Example: 5 days in 20 and 1 in 20A, a wage of 300 and f_pvaca 25 give Total 6 × 300
            ' × 0.25 = 450.
            lDias = lCONCEPTOS("20").Cap1 + lCONCEPTOS("20A").Cap1
            If lDias <> 0 Then
                lCONCEPTOS("21").Total = lDias * lTRABAJADOR.SueldoDiario * (lTRABAJADOR.f_pvaca / 100)
                lCONCEPTOS("21").Cap1 = lDias 'NO TIENE .
                lCONCEPTOS("21").Cap2 = lTRABAJADOR.f_pvaca 'LLEVA PORCENTAJE . 
                lCONCEPTOS("21").Cap3 = 0 'LLEVA DIAS 

            Else

                lCONCEPTOS("21").Total = (lCONCEPTOS("20").Total + lCONCEPTOS("20A").Total) * (lTRABAJADOR.f_pvaca / 100)
                lCONCEPTOS("21").Cap1 = 0 'NO TIENE 
                lCONCEPTOS("21").Cap2 = lTRABAJADOR.f_pvaca 'LLEVA PORCENTAJE
                lCONCEPTOS("21").Cap3 = lCONCEPTOS("20").Total + lCONCEPTOS("20A").Total 'LLEVA DIAS 

            End If


            If Not IsNothing(lCONCEPTOSANUALES) Then

                Dim lEX21 As CLS_CONCEPTO = lCONCEPTOSANUALES("EX21")
                Dim lEx As Double

                ' At the start of the year the full 15 UMA is available. Otherwise the remaining
                ' limit is the cap minus EX21.AcumuladoAnual; the text comparison treats an
                ' exactly used limit as 0, and a negative remainder is clamped to 0 just after.
                ' Example: a cap of 1500 with 1200 accumulated leaves 300; with Total 450, EX21
                ' and Exento become 300 and 150 goes to PGR1.
                If lPERIODO.IsAnioInicio Then
                    lEx = mUMA
                Else
                    If mUMA.ToString = lEX21.AcumuladoAnual.ToString Then
                        lEx = 0
                    Else
                        lEx = mUMA - lEX21.AcumuladoAnual
                    End If
                End If
                If lEx < 0 Then
                    lEx = 0
                End If
                ' A remainder larger than the total makes the whole premium exempt and adds
                ' nothing to PGR1. A remainder equal to the total goes to the next branch, which
                ' adds 0 to PGR1.
                If lEx > lCONCEPTOS("21").Total Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    If lEx > 0 Then
                        lCONCEPTOS("EX21").Total = lEx
                        lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("21").Total) - lEx
                        lCONCEPTOS("21").Exento = lEx
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento

                    Else
                        ' When no yearly exemption is left, 0.01 is recorded as exempt and the rest
                        ' of the total, never below 0, is taxable and added to PGR1.
                        lCONCEPTOS("EX21").Total = 0.01
                        lCONCEPTOS("21").Exento = 0.01
                        lCONCEPTOS("21").Gravado = Math.Max(lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento, 0)
                        lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("21").Gravado)

                    End If
                End If
            Else


                If lCONCEPTOS("21").Total > mUMA And lCONCEPTOS("21").Total > 0 Then
                    lCONCEPTOS("EX21").Total = mUMA
                    lCONCEPTOS("PGR1").Total += (CDbl(lCONCEPTOS("21").Total) - mUMA) 'SE SUMAN LOS PERCEPCIONES GRAVADAS 
                    lCONCEPTOS("21").Exento = mUMA
                    lCONCEPTOS("21").Gravado = CDbl(lCONCEPTOS("21").Total) - CDbl(lCONCEPTOS("21").Exento)
                Else
                    lCONCEPTOS("EX21").Total = CDbl(lCONCEPTOS("21").Total)
                    lCONCEPTOS("21").Exento = CDbl(lCONCEPTOS("21").Total)
                    lCONCEPTOS("21").Gravado = CDbl(lCONCEPTOS("21").Total) - CDbl(lCONCEPTOS("21").Exento)
                End If
            End If

            ' EXEN takes the exempt amount from whichever branch ran.
            lCONCEPTOS("EXEN").Total += CDbl(lCONCEPTOS("EX21").Total) 'SE SUMAN LOS PERCEPCIONES EXCENTAS. 


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the full yearly premium (f_vaca days × wage × f_pvaca percent) only in the period in
    ''' which the worker's service anniversary falls, as chosen by gPARAMS02.Frecuencia_PrimaVac. It
    ''' then applies the same yearly exemption rules as the proportional helper.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mPeriodo_2 As String
            Dim lFechaAcumulado As Date
            Dim lFechaFinAcumulado As Date
            Dim lFechaLimite As Date

            Dim lMesesDisfruta As Double
            Dim mUma As Double
            Dim lPagarPV As Boolean = False
            Dim lDiasDisfru As Integer = 0
            Dim lPorcPrimaVacac As Integer = 0

            mUma = gPARAMS02.UMA_Diario * 15
            ' #12:00:00 AM# is the default Date value, so a worker with no FechaIngreso is
            ' measured from FechaAlta.
            lFechaAcumulado = IIf(lTRABAJADOR.FechaIngreso = #12:00:00 AM#, lTRABAJADOR.FechaAlta, lTRABAJADOR.FechaIngreso)


            ' A 29 February start is moved to the 28th when the period year is not a leap year, so
            ' the anniversary string below forms a real date.
            If Not lPERIODO.IsBisiesto And lFechaAcumulado.Day.ToString = "29" And lFechaAcumulado.Month.ToString = "2" Then
                lFechaAcumulado = lFechaAcumulado.AddDays(-1)
            End If
            ' The anniversary in the period's year is built as day/month/year text. CDate later
            ' reads it with the current culture, which must put the day first. Example: a start of
            ' 15/3/2015 and Ejercicio 2024 give 15/3/2024.
            mPeriodo_2 = lFechaAcumulado.Day.ToString & "/" & lFechaAcumulado.Month.ToString & "/" & lPERIODO.Ejercicio.ToString.Trim

            ' PA makes the window the period's own dates and allows payment in any period.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                lFechaFinAcumulado = lPERIODO.FechaInicial
                lFechaLimite = lPERIODO.FechaFinal
                lPagarPV = True

            End If

            ' IM and FM use the whole accumulation month as the window, from day 1 to Dias_Mes,
            ' and pay only in the month's first period for IM or its last period for FM. Any other
            ' frequency leaves lPagarPV False, so nothing is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                ' Option Strict Off lets this text be assigned to a Date; it is converted using
                ' the current culture.
                lFechaFinAcumulado = "1/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio
                lFechaLimite = lPERIODO.Dias_Mes & "/" & lPERIODO.MesAcumula & "/" & lPERIODO.Ejercicio

                If lPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    lPagarPV = True
                End If

                If lPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    lPagarPV = True
                End If
            End If

            lDiasDisfru = lTRABAJADOR.f_vaca
            ' Both values are held as Integer, so any fraction in f_vaca or f_pvaca is rounded on
            ' assignment.
            lPorcPrimaVacac = lTRABAJADOR.f_pvaca

            ' Pays when the worker started before the window and the anniversary lies between the
            ' window start and lFechaLimite, inclusive. Example: a start of 15/3/2015 and a PA
            ' period from 11/3/2024 to 17/3/2024 place the anniversary 15/3/2024 inside the
            ' window, so the premium is paid.
            If lPagarPV And lFechaAcumulado < lFechaFinAcumulado And lFechaFinAcumulado <= CDate(mPeriodo_2) And lFechaLimite >= CDate(mPeriodo_2) Then
                ' Counts years of service up to two months before the period start, truncated and
                ' then plus one. Example: from 15/3/2015 to 11/1/2024 is 3224 days, or 8.83 years,
                ' which gives 9.
                lMesesDisfruta = (DateDiff(DateInterval.Day, lFechaAcumulado, lPERIODO.FechaInicial.AddMonths(-2)) / 365)
                lMesesDisfruta = Decimal.Truncate(lMesesDisfruta)
                lMesesDisfruta = lMesesDisfruta + 1

                ' Example: 12 days, a wage of 300 and 25 percent give 900.
                lCONCEPTOS("21").Total = lDiasDisfru * lTRABAJADOR.SueldoDiario * (lPorcPrimaVacac / 100)
                lCONCEPTOS("21").Cap1 = lDiasDisfru

                If Not IsNothing(lCONCEPTOSANUALES) Then

                    Dim lEX21 As CLS_CONCEPTO = lCONCEPTOSANUALES("EX21")
                    Dim lEx As Double

                    If lPERIODO.IsAnioInicio Then
                        lEx = mUma
                    Else
                        ' The remaining exemption works as in the proportional helper; this
                        ' comparison also trims the text of both values.
                        If mUma.ToString.Trim = lEX21.AcumuladoAnual.ToString.Trim Then
                            lEx = 0
                        Else
                            lEx = mUma - lEX21.AcumuladoAnual
                        End If
                    End If
                    If lEx < 0 Then
                        lEx = 0
                    End If
                    If lEx > lCONCEPTOS("21").Total Then
                        lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                        lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                    Else
                        If lEx > 0 Then
                            lCONCEPTOS("EX21").Total = lEx
                            lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("21").Total) - lEx
                            lCONCEPTOS("21").Exento = lEx
                            lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento

                        Else
                            ' With nothing left of the yearly limit, 0.01 is recorded as exempt
                            ' and the rest of the total, never below 0, is taxable and added to
                            ' PGR1.
                            If lEx = 0 Then
                                lCONCEPTOS("EX21").Total = 0.01
                                lCONCEPTOS("21").Exento = 0.01
                                lCONCEPTOS("21").Gravado = Math.Max(lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento, 0)
                                lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("21").Gravado)

                            End If

                        End If
                    End If
                Else

                    If lCONCEPTOS("21").Total > mUma And lCONCEPTOS("21").Total > 0 Then
                        lCONCEPTOS("EX21").Total = mUma
                        lCONCEPTOS("PGR1").Total += (CDbl(lCONCEPTOS("21").Total) - mUma)
                        lCONCEPTOS("21").Exento = mUma
                        lCONCEPTOS("21").Gravado = CDbl(lCONCEPTOS("21").Total) - CDbl(lCONCEPTOS("21").Exento)
                    Else
                        lCONCEPTOS("EX21").Total = CDbl(lCONCEPTOS("21").Total)
                        lCONCEPTOS("21").Exento = CDbl(lCONCEPTOS("21").Total)
                        lCONCEPTOS("21").Gravado = CDbl(lCONCEPTOS("21").Total) - CDbl(lCONCEPTOS("21").Exento)
                    End If
                End If
            End If
            ' Runs even when no premium was paid this period, adding whatever EX21.Total already
            ' holds.
            lCONCEPTOS("EXEN").Total += lCONCEPTOS("EX21").Total 'SE SUMAN LOS PERCEPCIONES EXCENTAS. 

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Does not compute concept 21; it takes the Total already in 21 and only splits it into exempt
    ''' and taxable parts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim lEX21 As CLS_CONCEPTO

            Dim mUMA As Double
            Dim lEx As Double
            mUMA = gPARAMS02.UMA_Diario * 15
            If Not IsNothing(lCONCEPTOSANUALES) Then

                lEX21 = lCONCEPTOSANUALES("EX21")
                If lPERIODO.IsAnioInicio Then
                    lEx = mUMA
                Else
                    ' Unlike the other helpers, this one has no text equality test and no 0.01
                    ' minimum: a remaining limit of 0 after clamping makes EX21 0 and the whole
                    ' total taxable. Example: a cap of 1500 with 1600 accumulated clamps to 0, so
                    ' a Total of 400 all goes to PGR1.
                    lEx = mUMA - lEX21.AcumuladoAnual
                End If
                If lEx < 0 Then
                    lEx = 0
                End If
                If lEx > lCONCEPTOS("21").Total Then
                    lCONCEPTOS("EX21").Total = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Exento = lCONCEPTOS("21").Total
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento
                Else
                    lCONCEPTOS("EX21").Total = lEx
                    lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("21").Total) - lEx
                    lCONCEPTOS("21").Exento = lEx
                    lCONCEPTOS("21").Gravado = lCONCEPTOS("21").Total - lCONCEPTOS("21").Exento

                End If
            Else
                ' Without yearly data the cap applies to this call alone, as in the other paths.
                If lCONCEPTOS("21").Total > mUMA And lCONCEPTOS("21").Total > 0 Then
                    lCONCEPTOS("EX21").Total = mUMA
                    lCONCEPTOS("PGR1").Total += CDbl(lCONCEPTOS("21").Total) - mUMA
                    lCONCEPTOS("21").Exento = mUMA
                    lCONCEPTOS("21").Gravado = CDbl(lCONCEPTOS("21").Total) - CDbl(lCONCEPTOS("21").Exento)
                Else
                    lCONCEPTOS("EX21").Total = CDbl(lCONCEPTOS("21").Total)
                    lCONCEPTOS("21").Exento = CDbl(lCONCEPTOS("21").Total)
                    lCONCEPTOS("21").Gravado = CDbl(lCONCEPTOS("21").Total) - CDbl(lCONCEPTOS("21").Exento)
                End If
            End If
            lCONCEPTOS("EXEN").Total += CDbl(lCONCEPTOS("EX21").Total) 'SE SUMAN LOS PERCEPCIONES EXCENTAS. 
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

End Class
