' Computes individual payroll earnings for one worker and one period by reading and writing
' entries of a shared CLS_COLLECTION_CONCEPTOS keyed by concept code. Most methods follow one
' path: take the Total from captured values (Cap1, Cap2, Cap3) or from a formula, add it to a
' group total such as PGR1 or PGR2 with +=, then split it so that Gravado = Total - Exento. The
' bonus and PTU methods cap the exempt part using minimum-wage values from gPARAMS02 and, for the
' aguinaldo, the year's EX30 accumulation in mANUALES. Day counts such as DNOM, DPEND, DVIG, DAUS
' and DIAST must already be filled in before the methods that read them run. Because group totals
' only ever grow, each method should run once per calculation. Any exception is shown in a message
' box and swallowed, which can leave a concept partly updated.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.CompilerServices
Imports Lorvavex.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO
    ''' <summary>
    ''' Fully taxable captured earning. Total is cleared first, so an uncaptured concept adds
    ''' nothing. For example, Capturado with Cap1 = 350 gives Total 350, PGR1 +350, Exento 0 and
    ''' Gravado 350.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS, PERIODO As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS : PERIODO = mPERIODO
            ' Resetting here keeps a Total from an earlier run from leaking into PGR1 when the
            ' concept is no longer captured.
            CONCEPTOS("27E").Total = 0
            If CONCEPTOS("27E").Capturado = True Then CONCEPTOS("27E").Total = CONCEPTOS("27E").Cap1
            ' PGR1 is accumulated rather than assigned, so calling this twice in one calculation
            ' adds the amount twice.
            CONCEPTOS("PGR1").Total += CONCEPTOS("27E").Total

            CONCEPTOS("27E").Exento = 0
            CONCEPTOS("27E").Gravado = CONCEPTOS("27E").Total - CONCEPTOS("27E").Exento

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture, PGR1 and fully-taxable split as p_27E_UTILES_ESCOLARES_, applied to
    ''' concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS, PERIODO As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS : PERIODO = mPERIODO
            CONCEPTOS("28").Total = 0
            If CONCEPTOS("28").Capturado = True Then CONCEPTOS("28").Total = CONCEPTOS("28").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("28").Total

            CONCEPTOS("28").Exento = 0
            CONCEPTOS("28").Gravado = CONCEPTOS("28").Total - CONCEPTOS("28").Exento

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept 29. p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and adds it to
    ''' PGR1, so each of the two calls adds it once more.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS, PERIODO As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS : PERIODO = mPERIODO
            CONCEPTOS("29").Total = 0
            If CONCEPTOS("29").Capturado = True Then CONCEPTOS("29").Total = CONCEPTOS("29").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("29").Total
            CONCEPTOS("29").Exento = 0
            CONCEPTOS("29").Gravado = CONCEPTOS("29").Total - CONCEPTOS("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture and fully-taxable pattern for concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS, PERIODO As CLS_PERIODO
        Try
            CONCEPTOS = mCONCEPTOS : PERIODO = mPERIODO
            CONCEPTOS("29B").Total = 0
            If CONCEPTOS("29B").Capturado = True Then CONCEPTOS("29B").Total = CONCEPTOS("29B").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("29B").Total
            CONCEPTOS("29B").Exento = 0
            CONCEPTOS("29B").Gravado = CONCEPTOS("29B").Total - CONCEPTOS("29B").Exento
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. For example, Cap1 = 0,
    ''' Cap2 = 500 and Cap3 = 200 give 500. If all three are zero, Total is not reset and its
    ''' current value is added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("29").Cap1 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap1
            ElseIf CONCEPTOS("29").Cap2 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap2
            ElseIf CONCEPTOS("29").Cap3 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap3
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("29").Total
            CONCEPTOS("29").Exento = 0
            CONCEPTOS("29").Gravado = CONCEPTOS("29").Total - CONCEPTOS("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ' always define the procedure as virtual so others can overwrite it.
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' When captured, Cap1 counts days paid at SueldoDiario, Cap2 is a flat amount used only
        ' when Cap1 is 0, and otherwise the result is 0. When not captured, Cap1 days times
        ' SueldoDiario is used directly. The exempt limit is 30 minimum wages less what EX30 has
        ' already accumulated this year.
        Try
            Dim EXENTOACUMULADO As Double
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' Example: SalarioMinimoZona 100 gives a limit of 3000. With an EX30 AcumuladoAnual of
            ' 1000, 2000 remains exempt.
            EXENTOACUMULADO = gPARAMS02.SalarioMinimoZona * 30
            ' The comparison is made on the string forms of both numbers. An exact match means the
            ' year's exemption is used up, so the remaining limit is 0.
            If CStr(EXENTOACUMULADO) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                EXENTOACUMULADO = 0
            Else
                EXENTOACUMULADO -= mANUALES("EX30").AcumuladoAnual
            End If
            ' A remaining limit of zero or less becomes 0.01. With the cap exhausted, 0.01 of the
            ' payment is therefore still treated as exempt.
            EXENTOACUMULADO = IIf(EXENTOACUMULADO <= 0, 0.01, EXENTOACUMULADO)
            ' Example: Total 2500 against a limit of 2000 gives EX30 2000, PGR2 +500, Exento 2000
            ' and Gravado 500. In the else branch the whole Total is exempt and PGR2 grows by 0.
            If mCONCEPTOS("30").Total > EXENTOACUMULADO Then
                mCONCEPTOS("EX30").Total = EXENTOACUMULADO
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = EXENTOACUMULADO
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like p_30_AGUINALDO_, this method takes the 30-minimum-wage cap less the year's EX30
    ''' accumulation from mANUALES, floored at 0. It updates 30 and EX30 but no PGR total.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' PF is the share of the year's aguinaldo days earned per worked day. xBIS adds one extra
        ' day in the 31-day-month case below.
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS, mTRA As CLS_TRABAJADORc, mPRD As CLS_PERIODO, PF As Double, ANTIGUEDAD As Integer, xBIS As Integer = 0, MESDIAS As Integer, DIASAGUINALDO As Integer, rowX() As DataRow
        Dim EXENTOACUMULADO As Double, SMINIMO As Double
        Try
            CONCEPTOS = mCONCEPTOS : mTRA = mTRABAJADOR : mPRD = mPERIODO
            SMINIMO = gPARAMS02.SalarioMinimoZona : EXENTOACUMULADO = SMINIMO * 30 - mANUALES("EX30").AcumuladoAnual
            If EXENTOACUMULADO < 0 Then EXENTOACUMULADO = 0
            ' MESDIAS is the number of days in the month of the period's start date. It is used
            ' only in the extra-day test.
            MESDIAS = Date.DaysInMonth(Year(mPRD.FechaInicial), Month(mPRD.FechaInicial))
            ' BIRMES DIC FIN DE MES PARA TC
            If CONCEPTOS("30").Capturado = True Then
                ' 26-01-2008 SE PAGA EL AGUINALDO A LA PERCEPCION CAPTURADA
                CONCEPTOS("30").Total = CONCEPTOS("30").Cap1
                ' Strictly greater: when the limit equals Total, the else branch gives the same
                ' result, Exento = Total and Gravado 0.
                If EXENTOACUMULADO > CONCEPTOS("30").Total Then
                    CONCEPTOS("30").Exento = CONCEPTOS("30").Total
                    CONCEPTOS("30").Gravado = 0
                Else
                    CONCEPTOS("30").Exento = EXENTOACUMULADO
                    CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - EXENTOACUMULADO
                End If
                ' EX30 records this period's exempt part, which feeds the annual EX30 accumulation
                ' read at the top.
                CONCEPTOS("EX30").Total = CONCEPTOS("30").Exento

            Else
                ' The extra day applies only in a 31-day month, for a category starting with Q, at
                ' month end, for a worker type starting with C, and when PagoConfianza is set. VB
                ' And evaluates every operand, so TipoTrabajador is trimmed even when the month is
                ' shorter.
                If MESDIAS = 31 And Mid(mPRD.Categoria, 1, 1) = "Q" And mPRD.IsMesFin() And Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    xBIS = 1
                End If
                ' Completed years plus one: a worker hired late in one year gets a seniority of 1
                ' early in the next year.
                ANTIGUEDAD = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Quotes in the worker type are doubled to keep the DataTable.Select filter well
                ' formed. Seniority is compared as a quoted string.
                rowX = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                ' With no matching row, PF stays 0, so Total, Exento and Gravado all come out 0.
                If rowX.Length > 0 Then
                    DIASAGUINALDO = rowX(0)("dias_aguinaldo")
                    ' Floating division: 15 aguinaldo days gives PF = 15/365, about 0.0411.
                    PF = DIASAGUINALDO / 365
                End If
                ' The computed factor overwrites Cap1, so the stored capture value becomes the
                ' factor rather than user input.
                CONCEPTOS("30").Cap1 = PF
                ' Example: PF = 15/365, DNOM 15, DPEND 0, xBIS 1 and SueldoDiario 365 give 15/365
                ' × 16 × 365 = 240.
                CONCEPTOS("30").Total = PF * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + xBIS) * mTRA.SueldoDiario
                If EXENTOACUMULADO > CONCEPTOS("30").Total Then
                    CONCEPTOS("30").Exento = CONCEPTOS("30").Total
                    CONCEPTOS("30").Gravado = 0
                Else
                    CONCEPTOS("30").Exento = EXENTOACUMULADO
                    CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - EXENTOACUMULADO
                End If
                CONCEPTOS("EX30").Total = CONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured PTU gets a new Total: the first nonzero of Cap1, Cap2 and Cap3, or 0. An
    ''' uncaptured concept keeps its existing Total. The exempt limit is 15 times GetSalarioMinimo_
    ''' for this worker and period, and it is not reduced by any annual accumulation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS, PERIODO As CLS_PERIODO, mTRA As CLS_TRABAJADORc
        Dim EXENTOACUMULADO As Double
        Try
            mTRA = mTRABAJADOR : PERIODO = mPERIODO : CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("31").Capturado = True Then
                If CONCEPTOS("31").Cap1 <> 0 Then
                    CONCEPTOS("31").Total = CONCEPTOS("31").Cap1
                ElseIf CONCEPTOS("31").Cap2 <> 0 Then
                    CONCEPTOS("31").Total = CONCEPTOS("31").Cap2
                ElseIf CONCEPTOS("31").Cap3 <> 0 Then
                    CONCEPTOS("31").Total = CONCEPTOS("31").Cap3
                Else
                    CONCEPTOS("31").Total = 0
                End If
            End If
            EXENTOACUMULADO = GetSalarioMinimo_(mTRA, PERIODO) * 15
            ' Example: a minimum of 100 gives a limit of 1500. A Total of 2000 gives EX31 1500,
            ' PGR2 +500, Exento 1500 and Gravado 500. A Total at or under the limit is fully
            ' exempt and adds 0 to PGR2.
            If CONCEPTOS("31").Total > EXENTOACUMULADO Then
                CONCEPTOS("EX31").Total = EXENTOACUMULADO
                CONCEPTOS("PGR2").Total += (CONCEPTOS("31").Total - CONCEPTOS("EX31").Total)
                CONCEPTOS("31").Exento = EXENTOACUMULADO
                CONCEPTOS("31").Gravado = CONCEPTOS("31").Total - CONCEPTOS("31").Exento
            Else
                CONCEPTOS("EX31").Total = CONCEPTOS("31").Total
                CONCEPTOS("PGR2").Total += (CONCEPTOS("31").Total - CONCEPTOS("EX31").Total)
                CONCEPTOS("31").Exento = CONCEPTOS("31").Total
                CONCEPTOS("31").Gravado = CONCEPTOS("31").Total - CONCEPTOS("31").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is set only when captured, from Cap1. Otherwise its existing value is added to PGR1 as
    ''' it stands, and the whole amount is taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("31A").Capturado = True Then CONCEPTOS("31A").Total = CONCEPTOS("31A").Cap1
            CONCEPTOS("PGR1").Total += CONCEPTOS("31A").Total
            CONCEPTOS("31A").Exento = 0
            CONCEPTOS("31A").Gravado = CONCEPTOS("31A").Total - CONCEPTOS("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CONCEPTOS and mCONCEPTOS refer to the same collection. If captured, Total takes Cap1, then
    ''' Cap2 if Cap1 is 0, else 0. Unlike most earnings here, the full amount goes to PGR2 and none
    ''' of it is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS("32B").Capturado = True Then
                If mCONCEPTOS("32B").Cap1 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                    mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                Else
                    mCONCEPTOS("32B").Total = 0
                End If
            End If
            CONCEPTOS("PGR2").Total += CONCEPTOS("32B").Total
            mCONCEPTOS("32B").Exento = 0
            mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds to no group total. A captured value takes the first nonzero Cap. Otherwise the amount
    ''' depends on CategoriaFactor "C" versus any other value. A rate mode (Cp or Sp) pays that
    ''' fraction of SalarioMinimoDf per day present (DVIG minus DAUS). A fixed mode uses Cc as a
    ''' flat amount, or Sc prorated per 15 days. If no parameter is above 0, Total is left as it
    ''' was.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc, concepto As CLS_CONCEPTO, smo As Double, smf As Double
        Dim SMIMSS As Double, DNOM As Double
        Try
            TRABAJADOR = mTRABAJADOR : smf = gPARAMS02.SalarioMinimoDf : smo = gPARAMS02.SalarioMinimoZona
            ' SMIMSS is the ceiling for a calculated premium: SalarioMinimoDf times the payroll
            ' days in DNOM.
            DNOM = mCONCEPTOS("DNOM").Total : SMIMSS = smf * DNOM : concepto = mCONCEPTOS("40")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioPuntualidadCp > 0 Then
                        concepto.Total = smf * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    Else
                        If gPARAMS02.PremioPuntualidadCc > 0 Then
                            concepto.Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    End If
                Else
                    If gPARAMS02.PremioPuntualidadSp > 0 Then
                        ' Example: smf 100, Sp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 = 130.
                        concepto.Total = smf * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    Else
                        If gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Example: Sc 300 with 13 days present gives 300 / 15 × 13 = 260.
                            concepto.Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If
                    End If
                End If
                ' The cap applies only to calculated amounts, never to captured ones. With smf 100
                ' and DNOM 15, anything at or above 1500 becomes 1500.
                If concepto.Total >= SMIMSS Then : concepto.Total = SMIMSS : End If
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

#Region " FUNCIONES PRIMAS DOMINICALES"

    ''' <summary>
    ''' Captured values use Cap1. Otherwise fixed amounts are assigned by company and position
    ''' prefix, and only matching workers get a new Total. Others keep their existing Total, which
    ''' is still added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS, TRABAJADOR As CLS_TRABAJADORc, DIF As Double
        Try
            CONCEPTOS = mCONCEPTOS : TRABAJADOR = mTRABAJADOR
            If CONCEPTOS("40B").Capturado = True Then
                CONCEPTOS("40B").Total = CONCEPTOS("40B").Cap1
            Else
                ' DIF is absence days beyond DIAST, floored at 0. For example, DAUS 3 and DIAST 1
                ' give 2.
                DIF = (CONCEPTOS("DAUS").Total - CONCEPTOS("DIAST").Total)
                DIF = IIf(DIF < 0, 0, DIF)
                If TRABAJADOR.ClaveCompania.Trim = "001" And Mid(TRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                    CONCEPTOS("40B").Total = 300
                End If
                If TRABAJADOR.ClaveCompania.Trim = "001" And Mid(TRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                    CONCEPTOS("40B").Total = 200
                End If
                If TRABAJADOR.ClaveCompania.Trim = "001" And Mid(TRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                    CONCEPTOS("40B").Total = 200
                End If
                ' For company 001 positions starting with 188, 187 or 32, any DIF above 0 clears
                ' the amount set above, for example 300 becomes 0.
                If TRABAJADOR.ClaveCompania.Trim = "001" And (Mid(TRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(TRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(TRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                    If DIF > 0 Then
                        CONCEPTOS("40B").Total = 0
                    End If
                End If
                ' Company 005, branch 012, position 188 gets 100 regardless of DIF. This runs
                ' last, so it wins over earlier assignments.
                If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "012" And Mid(TRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                    CONCEPTOS("40B").Total = 100
                End If
            End If
            CONCEPTOS("PGR1").Total += CONCEPTOS("40B").Total

            CONCEPTOS("40B").Exento = 0
            CONCEPTOS("40B").Gravado = CONCEPTOS("40B").Total - CONCEPTOS("40B").Exento

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Same capture, rate and fixed modes and SMIMSS cap as p_40_PremioPuntualidad, using the
    ''' PremioAsistencia parameters. For non-C categories, the per-15-day Sc amount is tested before
    ''' the Sp rate, the reverse of p_40. So when both are above 0, Sc decides.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc, concepto As CLS_CONCEPTO, smo As Double, smf As Double
        Dim SMIMSS As Double, DNOM As Double, CALCULADO As Double
        Try
            TRABAJADOR = mTRABAJADOR : smf = gPARAMS02.SalarioMinimoDf : smo = gPARAMS02.SalarioMinimoZona
            DNOM = mCONCEPTOS("DNOM").Total : SMIMSS = smf * DNOM : concepto = mCONCEPTOS("41")
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        concepto.Total = smf * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    Else
                        If gPARAMS02.PremioAsistenciaCc > 0 Then
                            concepto.Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    End If
                Else
                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                        concepto.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                    Else
                        If gPARAMS02.PremioAsistenciaSp > 0 Then
                            concepto.Total = smf * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If
                    End If
                End If
                ' Example: smf 100 and DNOM 15 give SMIMSS 1500. A calculated 1600 becomes 1500,
                ' and a captured value is never capped.
                If concepto.Total >= SMIMSS Then : concepto.Total = SMIMSS : End If
            End If
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function




End Class
