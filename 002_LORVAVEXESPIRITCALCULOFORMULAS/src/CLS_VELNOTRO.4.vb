' Fills in the amount, exempt part and taxable part of one payroll perception each, reading and
' writing concept entries in the shared mCONCEPTOS collection by code. Three versions of concept
' 21 compare the amount against an exemption cap of 15 times the value from GetSalarioMinimo_,
' reduced by the EX21 amount already used in the year when annual data is supplied. Taxable parts
' may be added to the running PGR1 entry and every exempt part of 21 to EXEN, so each function
' must run once per calculation. Concepts 20 and 20A must already be computed before the
' proportional version of 21 runs. Any exception is only shown in a message box, so fields already
' written before the failure stay as they are.
Imports System.Windows.Forms

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Exemption cap for the whole year; for example, if GetSalarioMinimo_ returns 200 the
            ' cap is 3000.
            Dim ldblMonto As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            ' A captured entry takes the first non-zero field: Cap1 as days priced at SueldoDiario
            ' and f_pvaca percent (6 days at 500 with 25% gives 750), Cap2 as a fixed amount, or
            ' Cap3 as a percent of concepts 20 plus 20A.
            If mCONCEPTOS("21").Capturado Then
                If mCONCEPTOS("21").Cap1 <> 0 Then
                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                ElseIf mCONCEPTOS("21").Cap2 <> 0 Then
                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap2
                ElseIf mCONCEPTOS("21").Cap3 <> 0 Then
                    mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mCONCEPTOS("21").Cap3 / 100)
                Else
                    mCONCEPTOS("21").Total = 0
                End If
            Else
                ' Without a capture the prima is f_pvaca percent of the 20 and 20A totals, and
                ' Cap1 records the sum of their Cap1 values.
                mCONCEPTOS("21").Total = (mCONCEPTOS("20").Total + mCONCEPTOS("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                mCONCEPTOS("21").Cap1 = mCONCEPTOS("20").Cap1 + mCONCEPTOS("20A").Cap1
            End If

            ' The remaining exemption is the full cap in the first period of the year; otherwise
            ' it is the cap minus the EX21 amount already accumulated in the year.
            If Not mCONCEPTOSANUALES Is Nothing Then 'VALIDA CUANDO EXISTEN MOVIMIENTOS EN CONCEPTOSANUALES
                Dim mEXENTO As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")

                Dim lvdblVariable As Double
                If mPERIODO.IsAnioInicio Then
                    lvdblVariable = ldblMonto
                Else
                    ' The two amounts are compared by their string forms; equal text gives no
                    ' remaining exemption.
                    If ldblMonto.ToString = mEXENTO.AcumuladoAnual.ToString Then
                        lvdblVariable = 0
                    Else
                        lvdblVariable = ldblMonto - mEXENTO.AcumuladoAnual
                    End If
                End If

                ' Keeps the remaining exemption from going below zero when the year's exempt
                ' amount already passed the cap.
                If lvdblVariable < 0 Then lvdblVariable = 0

                ' The remaining exemption covers the whole amount, so all of it is exempt and
                ' Gravado ends at zero.
                If lvdblVariable > mCONCEPTOS("21").Total Then
                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                Else
                    ' Partial exemption: with Total 750 and 500 remaining, Exento is 500, Gravado
                    ' 250, and the 250 is added to PGR1.
                    If lvdblVariable > 0 Then
                        mCONCEPTOS("EX21").Total = lvdblVariable

                        Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
                        mPGR1.Total += mCONCEPTOS("21").Total - lvdblVariable

                        mCONCEPTOS("21").Exento = lvdblVariable
                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                    Else 'ENVIA 1 m.n DEL EXCENTO
                        mCONCEPTOS("EX21").Total = 0.01
                        mCONCEPTOS("21").Exento = 0.01
                        ' Gravado keeps the full Total here, so Exento plus Gravado is 0.01 above
                        ' Total.
                        mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total
                    End If
                End If
            Else
                ' Without annual data the cap is applied to this period alone; a positive Total
                ' under the cap is fully exempt.
                If ldblMonto > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then
                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total

                    Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
                    mPGR1.Total += mCONCEPTOS("21").Total - mCONCEPTOS("EX21").Total

                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                Else
                    ' Covers a Total at or above the cap and a zero Total: with Total 4000 and cap
                    ' 3000, Exento is 3000 and Gravado 1000; PGR1 is not increased in this branch.
                    mCONCEPTOS("EX21").Total = Math.Min(ldblMonto, mCONCEPTOS("21").Total)
                    mCONCEPTOS("21").Exento = mCONCEPTOS("EX21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                End If
            End If

            Dim mEXEN As CLS_CONCEPTO = mCONCEPTOS("EXEN")
            ' EXEN collects the exempt part whichever branch ran.
            mEXEN.Total += mCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the prima only in the period whose window, chosen by Frecuencia_PrimaVac, contains the
    ''' worker's anniversary in the exercise year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lintDias As Double = 0
            Dim ldteFRM_DO As Date
            Dim ldteFHA_AO As Date
            Dim ldteFHA_DO As Date
            Dim ldteFHA_AF As Date
            Dim lbolMENOR = 0
            Dim ldblMonto As Double
            Dim lintREGION As Integer = 0
            Dim lintREGION_PROP As Integer = 0
            Dim lintREGION_PROPER = 0
            Dim lbolFLAG_MES As Boolean = False

            ' Company 003 with CategoriaFactor S is handed to the proportional calculation, which
            ' adds EX21 to EXEN itself, so this branch skips that addition.
            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES) 'SE CALCULA IGUAL QUE LA PROPORCIONAL
            Else
                ldblMonto = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' Uses FechaAlta when FechaIngreso holds the empty Date value.
                ldteFRM_DO = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' The anniversary date below is built in the exercise year. Moving 29 February
                ' to the 28th keeps it valid in a non-leap exercise year.
                If mPERIODO.IsBisiesto = False And ldteFRM_DO.Day.ToString = "29" And ldteFRM_DO.Month.ToString = "2" Then 'TRABAJDOR NACIO 29 de FEBRERO : Y El año no es bisiesto
                    ldteFRM_DO = ldteFRM_DO.AddDays(-1)
                End If

                ' The date is built from its parts, so the current culture plays no part.
                ldteFHA_AO = New Date(mPERIODO.Ejercicio, ldteFRM_DO.Month, ldteFRM_DO.Day)

                ' PA uses the period's own dates as the window and always allows payment.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    ldteFHA_DO = mPERIODO.FechaInicial  ' Si El periodo es P A GO DE VACACIONES
                    ldteFHA_AF = mPERIODO.FechaFinal  ' Si El periodo es P A GO DE VACACIONES
                    lbolFLAG_MES = True
                End If

                ' IM and FM use the whole accumulation month but allow payment only in the first
                ' or the last period of that month respectively; any other frequency value leaves
                ' the flag False, so nothing is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' The window is the whole accumulation month, from 1/MesAcumula to
                    ' Dias_Mes/MesAcumula of Ejercicio, for example 1/5 to 31/5.
                    ldteFHA_DO = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, 1)
                    ldteFHA_AF = New Date(mPERIODO.Ejercicio, mPERIODO.MesAcumula, mPERIODO.Dias_Mes)
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then lbolFLAG_MES = True
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then lbolFLAG_MES = True
                End If

                ' f_vaca gives the days paid and f_pvaca the percent applied to them.
                lintREGION_PROPER = mTRABAJADOR.f_vaca
                lintREGION_PROP = mTRABAJADOR.f_pvaca

                'SI PAGO DE GRATIFICACION ES ANUAL Y LA FECHA DE ALTA ES ANTERIOR A LA DECLARADA EN PARAMETROS
                If lbolFLAG_MES = True And ldteFRM_DO < ldteFHA_DO And ldteFHA_DO <= ldteFHA_AO And ldteFHA_AF >= ldteFHA_AO Then

                    ' Reached only when the hire date is before the window start and the
                    ' anniversary lies inside the window. Full years run from the hire date to two
                    ' months before the period start, truncated and plus one: hired 15/5/2015 with
                    ' the period starting 1/5/2024 gives 3212 days, 8.8 years, truncated to 8,
                    ' then 9.
                    lintDias = DateDiff(DateInterval.Day, ldteFRM_DO, mPERIODO.FechaInicial.AddMonths(-2)) / 365

                    lintDias = Math.Truncate(CDec(lintDias))
                    lintDias += 1

                    ' Overwrites any captured value: 12 days at 500 with 25% gives 1500, and Cap1
                    ' records the 12 days.
                    mCONCEPTOS("21").Total = lintREGION_PROPER * mTRABAJADOR.SueldoDiario * (lintREGION_PROP / 100)
                    mCONCEPTOS("21").Cap1 = lintREGION_PROPER

                    If Not mCONCEPTOSANUALES Is Nothing Then 'VALIDA CUANDO EXISTEN MOVIMIENTOS EN CONCEPTOSANUALES
                        Dim mEXENTO As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")

                        Dim lvdblVariable As Double
                        If mPERIODO.IsAnioInicio Then
                            lvdblVariable = ldblMonto
                        Else
                            ' Same remaining-exemption rule as the proportional version, comparing
                            ' the trimmed string forms.
                            If ldblMonto.ToString.Trim = mEXENTO.AcumuladoAnual.ToString.Trim Then
                                lvdblVariable = 0
                            Else
                                lvdblVariable = ldblMonto - mEXENTO.AcumuladoAnual
                            End If
                        End If

                        If lvdblVariable < 0 Then lvdblVariable = 0

                        If lvdblVariable > mCONCEPTOS("21").Total Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            ' Unlike the proportional version, the taxable part is not added to
                            ' PGR1 here.
                            If lvdblVariable > 0 Then
                                mCONCEPTOS("EX21").Total = lvdblVariable
                                mCONCEPTOS("21").Exento = lvdblVariable
                                mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                            Else
                                ' After the clamp above the value here is zero, and Gravado
                                ' becomes Total minus the 0.01 recorded as exempt.
                                If lvdblVariable = 0 Then
                                    mCONCEPTOS("EX21").Total = 0.01
                                    mCONCEPTOS("21").Exento = 0.01
                                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                                End If

                            End If
                        End If
                    Else
                        ' Same per-period cap rule as the proportional version, without any PGR1
                        ' addition.
                        If ldblMonto > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = Math.Min(ldblMonto, mCONCEPTOS("21").Total)
                            mCONCEPTOS("21").Exento = mCONCEPTOS("EX21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    End If
                End If
                ' Runs for every worker outside the 003/S case, including periods where the window
                ' condition failed; EX21 then adds whatever Total it already held.
                Dim mEXEN As CLS_CONCEPTO = mCONCEPTOS("EXEN")
                mEXEN.Total += mCONCEPTOS("EX21").Total
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices a captured prima, or keeps the Total already in concept 21 when it is not captured,
    ''' then splits it against the exemption cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim ldblMonto As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

            ' Cap1 is days priced like the proportional version, and Cap2 is overwritten with the
            ' percent used; a zero Cap1 takes Cap3 as a fixed amount.
            If mCONCEPTOS("21").Capturado Then
                If mCONCEPTOS("21").Cap1 <> 0 Then
                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    mCONCEPTOS("21").Cap2 = mTRABAJADOR.f_pvaca
                Else
                    mCONCEPTOS("21").Total = mCONCEPTOS("21").Cap3
                End If
            End If

            If Not mCONCEPTOSANUALES Is Nothing Then 'VALIDA CUANDO EXISTEN MOVIMIENTOS EN CONCEPTOSANUALES

                Dim mEXENTO As CLS_CONCEPTO = mCONCEPTOSANUALES("EX21")

                Dim lvdblVariable As Double
                If mPERIODO.IsAnioInicio Then
                    lvdblVariable = ldblMonto
                Else
                    ' No string comparison here; the remaining exemption is the plain difference.
                    lvdblVariable = ldblMonto - mEXENTO.AcumuladoAnual
                End If

                If lvdblVariable < 0 Then lvdblVariable = 0

                ' A remaining exemption above Total makes the whole amount exempt.
                If lvdblVariable > mCONCEPTOS("21").Total Then
                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                Else
                    ' This branch also takes a zero remaining exemption: EX21 becomes 0 and the
                    ' full Total goes to PGR1, with no 0.01 entry.
                    mCONCEPTOS("EX21").Total = lvdblVariable
                    Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
                    mPGR1.Total += mCONCEPTOS("21").Total - lvdblVariable
                    mCONCEPTOS("21").Exento = lvdblVariable
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                End If
            Else
                ' Per-period cap when annual data is missing; the PGR1 line adds zero because EX21
                ' equals Total here.
                If ldblMonto > mCONCEPTOS("21").Total And mCONCEPTOS("21").Total > 0 Then
                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                    Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
                    mPGR1.Total += mCONCEPTOS("21").Total - mCONCEPTOS("EX21").Total
                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                Else
                    ' At or above the cap, or at zero, the exempt part is the smaller of cap and
                    ' Total, with no PGR1 addition.
                    mCONCEPTOS("EX21").Total = Math.Min(ldblMonto, mCONCEPTOS("21").Total)
                    mCONCEPTOS("21").Exento = mCONCEPTOS("EX21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                End If
            End If

            Dim mEXEN As CLS_CONCEPTO = mCONCEPTOS("EXEN")
            mEXEN.Total += mCONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            ' A captured Cap1 replaces the Total; otherwise the Total already held is kept.
            If mCONCEPTOS("21A").Capturado Then
                mCONCEPTOS("21A").Total = mCONCEPTOS("21A").Cap1
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            ' The whole amount is taxable and added to PGR1.
            mPGR1.Total += mCONCEPTOS("21A").Total

            mCONCEPTOS("21A").Exento = 0
            mCONCEPTOS("21A").Gravado = mCONCEPTOS("21A").Total - mCONCEPTOS("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado; if all
            ' are zero the earlier Total stays and is still added to PGR1.
            If mCONCEPTOS("22").Cap1 <> 0 Then
                mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap1
            ElseIf mCONCEPTOS("22").Cap2 <> 0 Then
                mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap2
            ElseIf mCONCEPTOS("22").Cap3 <> 0 Then
                mCONCEPTOS("22").Total = mCONCEPTOS("22").Cap3
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("22").Total

            mCONCEPTOS("22").Exento = 0
            mCONCEPTOS("22").Gravado = mCONCEPTOS("22").Total - mCONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only a captured entry sets Total; the amount is fully taxable.
            If mCONCEPTOS("23").Capturado Then
                mCONCEPTOS("23").Total = mCONCEPTOS("23").Cap1
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("23").Total

            mCONCEPTOS("23").Exento = 0
            mCONCEPTOS("23").Gravado = mCONCEPTOS("23").Total - mCONCEPTOS("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Same first-non-zero choice of Cap1, Cap2 or Cap3 as concept 22.
            If mCONCEPTOS("24").Cap1 <> 0 Then
                mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap1
            ElseIf mCONCEPTOS("24").Cap2 <> 0 Then
                mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap2
            ElseIf mCONCEPTOS("24").Cap3 <> 0 Then
                mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap3
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("24").Total

            mCONCEPTOS("24").Exento = 0
            mCONCEPTOS("24").Gravado = mCONCEPTOS("24").Total - mCONCEPTOS("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Same first-non-zero choice; the chosen amount is fully taxable.
            If mCONCEPTOS("25").Cap1 <> 0 Then
                mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap1
            ElseIf mCONCEPTOS("25").Cap2 <> 0 Then
                mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap2
            ElseIf mCONCEPTOS("25").Cap3 <> 0 Then
                mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap3
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("25").Total

            mCONCEPTOS("25").Exento = 0
            mCONCEPTOS("25").Gravado = mCONCEPTOS("25").Total - mCONCEPTOS("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Days in the calendar month of the period start, for example 29 for February 2024.
            Dim lintDIASMAXIMO = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            Dim ldblDIAS As Double

            ' Paid days are the DVIG, DVAC, SEPD and DPEND totals minus the DIASF, DIASP and DIASS
            ' totals, so those entries must be filled first.
            ldblDIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
            ldblDIAS -= mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASP").Total + mCONCEPTOS("DIASS").Total
            ' Cap1 is a monthly amount prorated by paid days; company 008 is checked before
            ' category C. With Cap1 3000, a 31-day month and 28 paid days the Total is 2709.68.
            If mCONCEPTOS("27").Capturado Then
                If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                    mCONCEPTOS("27").Total = (mCONCEPTOS("27").Cap1 / 30) * ldblDIAS
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTOS("27").Total = (mCONCEPTOS("27").Cap1 / 15) * ldblDIAS
                Else
                    mCONCEPTOS("27").Total = (mCONCEPTOS("27").Cap1 / lintDIASMAXIMO) * ldblDIAS
                End If
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("27").Total

            mCONCEPTOS("27").Exento = 0
            mCONCEPTOS("27").Gravado = mCONCEPTOS("27").Total - mCONCEPTOS("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A captured Cap1 replaces the Total; the amount is fully taxable.
            If mCONCEPTOS("27B").Capturado Then
                mCONCEPTOS("27B").Total = mCONCEPTOS("27B").Cap1
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("27B").Total

            mCONCEPTOS("27B").Exento = 0
            mCONCEPTOS("27B").Gravado = mCONCEPTOS("27B").Total - mCONCEPTOS("27B").Exento
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Resetting first makes an uncaptured entry pay zero instead of keeping an earlier
            ' Total.
            mCONCEPTOS("27D").Total = 0
            If mCONCEPTOS("27D").Capturado Then
                mCONCEPTOS("27D").Total = mCONCEPTOS("27D").Cap1
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("27D").Total

            mCONCEPTOS("27D").Exento = 0
            mCONCEPTOS("27D").Gravado = mCONCEPTOS("27D").Total - mCONCEPTOS("27D").Exento
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Same reset-then-capture rule as concept 27D.
            mCONCEPTOS("27E").Total = 0
            If mCONCEPTOS("27E").Capturado Then
                mCONCEPTOS("27E").Total = mCONCEPTOS("27E").Cap1
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("27E").Total

            mCONCEPTOS("27E").Exento = 0
            mCONCEPTOS("27E").Gravado = mCONCEPTOS("27E").Total - mCONCEPTOS("27E").Exento
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reset first, so only a captured Cap1 gives a non-zero amount.
            mCONCEPTOS("28").Total = 0
            If mCONCEPTOS("28").Capturado Then
                mCONCEPTOS("28").Total = mCONCEPTOS("28").Cap1
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("28").Total

            mCONCEPTOS("28").Exento = 0
            mCONCEPTOS("28").Gravado = mCONCEPTOS("28").Total - mCONCEPTOS("28").Exento
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Shares key 29 with p_29_OTRAS_PERCEPCIONES_, so whichever runs later decides the
            ' Total; this one never adds to PGR1.
            mCONCEPTOS("29").Total = 0
            If mCONCEPTOS("29").Capturado Then
                mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap1
            End If

            mCONCEPTOS("29").Exento = 0
            mCONCEPTOS("29").Gravado = mCONCEPTOS("29").Total - mCONCEPTOS("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reset first; the captured Cap1 is fully taxable and added to PGR1.
            mCONCEPTOS("29B").Total = 0
            If mCONCEPTOS("29B").Capturado Then
                mCONCEPTOS("29B").Total = mCONCEPTOS("29B").Cap1
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("29B").Total

            mCONCEPTOS("29B").Exento = 0
            mCONCEPTOS("29B").Gravado = mCONCEPTOS("29B").Total - mCONCEPTOS("29B").Exento
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Without a reset, key 29 keeps its earlier Total when all three fields are zero, and
            ' that Total is still added to PGR1.
            If mCONCEPTOS("29").Cap1 <> 0 Then
                mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap1
            ElseIf mCONCEPTOS("29").Cap2 <> 0 Then
                mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap2
            ElseIf mCONCEPTOS("29").Cap3 <> 0 Then
                mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap3
            End If

            Dim mPGR1 As CLS_CONCEPTO = mCONCEPTOS("PGR1")
            mPGR1.Total += mCONCEPTOS("29").Total

            mCONCEPTOS("29").Exento = 0
            mCONCEPTOS("29").Gravado = mCONCEPTOS("29").Total - mCONCEPTOS("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
