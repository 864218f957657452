' Computes payroll deduction concepts for one worker and one period. Each method writes the Total
' of a concept, and sometimes a capture field, in the shared concept collection it receives. The
' usual pattern is that a captured amount in Cap1, Cap2 or Cap3 wins; otherwise a formula fills
' Total from worker data, the global parameters in gPARAMS02, or global DataTables. Several
' methods read totals that must already be filled, such as the day counters DVIG, DPEND, SEPD and
' DAUS, and d_66 reads the Total of concept 56, so call order matters. Annual and monthly
' accumulations come in a separate collection. Results travel only through the changed concept
' objects, and each method catches its own exceptions and shows them in a message box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULO_NOMINA
Imports LORVAVEX.ESPIRIT.EXTENSIONES
Imports System.Windows.Forms
Imports System.Math

Imports MINETRA.APPLICATION
Imports MINETRA.APPLICATION.MODULE_APP
Imports MINETRA.APPLICATION.MODULE_DB
Imports MINETRA.APPLICATION.MODULE_CVS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills Total of concept 56. When it is captured, the first nonzero of Cap1, Cap2 and Cap3 is
    ''' used, or 0 if all are zero. When it is not captured and Tipo_mov_infonavit is not 1, credit
    ''' types 1 to 4 get a formula. When Tipo_mov_infonavit is 1, Total is forced to 0. Any other
    ''' credit type leaves Total as it was.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasDelMes As Double = System.DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)
            Dim aDias As Double
            Dim mSalarioMinimo As Double
            Dim valor As Double = 0
            Dim DiasPagados As Double
            Dim drA As DataRow()
            Dim drI As DataRow()
            Dim Dias As Integer
            Dim Sql As String
            Dim mResto As Double
            Dim mTope As Double
            Dim c56 As CLS_CONCEPTO = mCONCEPTOS.Item("56")
            Dim Base__ As Double

            If c56.Capturado Then
                If c56.Cap1 <> 0 Then
                    c56.Total = c56.Cap1
                ElseIf c56.Cap2 <> 0 Then
                    c56.Total = c56.Cap2
                ElseIf c56.Cap3 <> 0 Then
                    c56.Total = c56.Cap3
                Else
                    c56.Total = 0
                End If
            ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                ' Credit types outside 1 to 4 fall through all the branches below without touching
                ' c56.Total.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    If mTRABAJADOR.InfonavitProporcional Then
                        ' Proportional mode starts from the worker's own day count and subtracts
                        ' one day per matching row. Absence rows of types F, O, P, R and S count,
                        ' and so do incapacity rows of types I, M and T, dated from the credit
                        ' start to the period end. For example, 30 days with 2 absences and 1
                        ' incapacity gives 27.
                        aDias = mTRABAJADOR.DiasCalculoInfonavit
                        ' The date bounds use # literals, which is how DataTable.Select filter
                        ' expressions compare dates; the worker key is trimmed before matching.
                        Sql = "(cve146='" & tra.Clave.Trim & "') and (fha194>=#" & Format(tra.FechaIniciaCredito, "MM/dd/yyyy") & "# and fha194<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','O','P','R','S'))"
                        drA = gdtFALTAS.Select(Sql)
                        Dias = drA.Length
                        Sql = "(CLAVE_TRABAJADOR='" & tra.Clave.Trim & "') and (FECHA>=#" & Format(tra.FechaIniciaCredito, "MM/dd/yyyy") & "# and FECHA<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) and (tipo in ('I','M','T'))"
                        drA = gdtINCAPACIDADES.Select(Sql)
                        Dias += drA.Length
                        aDias -= Dias
                        ' Floors the count at zero so more absence rows than days cannot produce a
                        ' negative deduction.
                        If aDias <= 0 Then aDias = 0
                    Else
                        ' Non-proportional mode counts paid days from the period's day concepts
                        ' and subtracts DAUS. Unlike the proportional branch, this count is not
                        ' floored at zero.
                        aDias = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                        aDias -= mCONCEPTOS.Item("DAUS").Total
                    End If

                    ' DiasTopeInfonavit feeds only the cap (mTope); the deduction itself uses
                    ' aDias.
                    DiasPagados = mTRABAJADOR.DiasTopeInfonavit
                    ' Types 1 and 4 charge a percentage of the integrated daily salary for each
                    ' counted day.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' For credits granted on or before the cutoff date, the percentage comes
                        ' from a range table. Later credits use ValorCredito directly as the
                        ' percentage.
                        If (tra.FechaOtorgamiento <= New Date(1998, 1, 30)) Then
                            mSalarioMinimo = GetSalarioMinimo_(tra, mPER)
                            ' Expresses the integrated salary in minimum wages. For example, 300 /
                            ' 100 = 3, which selects the row where Rango_inferior < 3 and
                            ' Rango_superior >= 3.
                            Base__ = tra.SueldoIntegrado / mSalarioMinimo
                            drI = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Base__ & " AND Rango_superior >= " & Base__)
                            ' If no range row matches, valor stays 0, so this credit yields a zero
                            ' Total.
                            If drI.Length > 0 Then
                                ' ValorCredito values of 20, 25 and 30 pick the matching percent
                                ' column of the row. Any other value is taken as the percentage
                                ' itself.
                                If tra.ValorCredito = 20 Then
                                    valor = drI(0)("20%")
                                ElseIf tra.ValorCredito = 25 Then
                                    valor = drI(0)("25%")
                                ElseIf tra.ValorCredito = 30 Then
                                    valor = drI(0)("30%")
                                Else
                                    valor = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            valor = mTRABAJADOR.ValorCredito
                        End If
                        ' Percentage of salary times days. For example, valor 20, SueldoIntegrado
                        ' 300 and aDias 15 give 20 × 4500 / 100 = 900.
                        c56.Total = (valor * (mTRABAJADOR.SueldoIntegrado * aDias) / 100)
                        mTope = mTRABAJADOR.SueldoIntegrado * DiasPagados * (valor / 100)
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 treats ValorCredito as a fixed monthly amount and always charges
                        ' half of it, 15/30, whatever aDias is. For example, 3000 gives 1500.
                        c56.Total = ((mTRABAJADOR.ValorCredito / 30) * 15)
                        mTope = mTRABAJADOR.ValorCredito
                        mTope = mTope / 30 * DiasPagados
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        ' Type 3 treats ValorCredito as a number of monthly minimum wages,
                        ' prorated per day. For example, a minimum of 100 and a ValorCredito of 15
                        ' give 1500 a month, or 50 a day, so 15 days give 750.
                        mSalarioMinimo = gPARAMS02.SalarioMinimoDf
                        c56.Total = mSalarioMinimo * mTRABAJADOR.ValorCredito / 30 * aDias
                        ' The monthly amount is prorated by DiasTopeInfonavit; with 30 days and
                        ' the figures above, the cap is 1500.
                        mTope = mSalarioMinimo * mTRABAJADOR.ValorCredito
                        mTope = mTope / 30 * DiasPagados
                        ' At month end, once the month's DVIG and SEPD days reach 30, the month's
                        ' charges are topped up to the cap. Accumulated plus current DVIG and SEPD
                        ' together must reach 30, and the current Total must be positive.
                        If mPER.IsMesFin Then
                            If anuales.Item("DVIG").AcumuladoMensual + anuales.Item("SEPD").AcumuladoMensual + mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total >= 30 Then
                                If c56.Total > 0 Then
                                    'Calcular Diferencia
                                    mResto = mTope - (anuales.Item("56").AcumuladoMensual + c56.Total)
                                    If mResto > 0 Then
                                        c56.Cap3 = mResto
                                        c56.Total += mResto
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                ' Tipo_mov_infonavit = 1 always yields no deduction, whatever the credit data
                ' says.
                c56.Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into Total of 56A. With all three zero there
    ''' is no Else branch, so Total keeps its prior value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONC.Item("56A").Cap1 <> 0 Then
                mCONC.Item("56A").Total = mCONC.Item("56A").Cap1
            ElseIf mCONC.Item("56A").Cap2 <> 0 Then
                mCONC.Item("56A").Total = mCONC.Item("56A").Cap2
            ElseIf mCONC.Item("56A").Cap3 <> 0 Then
                mCONC.Item("56A").Total = mCONC.Item("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture precedence as 56A, applied to concept 56C; when all captures are zero, Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONC.Item("56C").Cap1 <> 0 Then
                mCONC.Item("56C").Total = mCONC.Item("56C").Cap1
            ElseIf mCONC.Item("56C").Cap2 <> 0 Then
                mCONC.Item("56C").Total = mCONC.Item("56C").Cap2
            ElseIf mCONC.Item("56C").Cap3 <> 0 Then
                mCONC.Item("56C").Total = mCONC.Item("56C").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58 takes Cap1, or 0 when Cap1 is zero. Otherwise only workers whose trimmed
    ''' CategoriaFactor is "S" get the fixed CuotaSindicalMonto, and other workers' Total is left
    ''' untouched.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO

            If mCONC.Item("58").Capturado Then
                If mCONC.Item("58").Cap1 <> 0 Then
                    mCONC.Item("58").Total = mCONC.Item("58").Cap1
                Else
                    mCONC.Item("58").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then mCONC.Item("58").Total = gPARAMS02.CuotaSindicalMonto
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58A takes Cap1 or 0. The automatic fee applies only to category "S" workers while
    ''' the annual accumulation of PERC is still zero, so it stops once any perceptions are
    ''' accumulated for the year.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONC.Item("58A").Capturado Then
                If mCONC.Item("58A").Cap1 <> 0 Then
                    mCONC.Item("58A").Total = mCONC.Item("58A").Cap1
                Else
                    mCONC.Item("58A").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then mCONC.Item("58A").Total = gPARAMS02.InscripcionSindical
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0 first, so 58B is nonzero only when it is captured with a nonzero Cap1.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO

            mCONC.Item("58B").Total = 0
            If mCONC.Item("58B").Capturado Then
                If mCONC.Item("58B").Cap1 <> 0 Then
                    mCONC.Item("58B").Total = mCONC.Item("58B").Cap1
                Else
                    mCONC.Item("58B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Meal deduction 59. A captured value takes Cap1 or 0. Otherwise it charges
    ''' gPARAMS02.Alimentos per day when three things hold: the global switch is on, PERC is
    ''' positive, and the worker's uso_comedor does not start with "N".
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim CD As CLS_PERIODO = mPERIODO
            Dim uso_comedor As String
            Dim Dias As Double
            Dim mSalarioMinimo As Double
            Dim drA As DataRow()
            Dim Tope As Double

            mSalarioMinimo = gPARAMS02.SalarioMinimoDf
            Tope = mSalarioMinimo * 2 * 1.2

            If mCONC.Item("59").Capturado Then
                If mCONC.Item("59").Cap1 <> 0 Then
                    mCONC.Item("59").Total = mCONC.Item("59").Cap1
                Else
                    mCONC.Item("59").Total = 0
                End If
            Else
                ' Starting from an empty string means a worker without a row in gdtDATOsEXTRAS, or
                ' with a null uso_comedor, is treated as using the dining service.
                uso_comedor = ""

                ' Only the first matching row is read.
                drA = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & tra.Clave.Trim & "'")
                If drA.Length > 0 Then uso_comedor = IIf(Not IsDBNull(drA(0)("uso_comedor")), drA(0)("uso_comedor"), "")
                ' Mid on an empty string returns an empty string, which differs from "N", so a
                ' missing flag still passes this test; the comparison ignores case because of
                ' ToUpper.
                If gPARAMS02.DescuentoComedor And mCONC.Item("PERC").Total > 0 And Mid(uso_comedor.Trim.ToUpper, 1, 1) <> "N" Then
                    'Trae numero de dias de pago del periodo
                    Dias = mCONC.Item("DVIG").Total + mCONC.Item("DPEND").Total + mCONC.Item("SEPD").Total

                    'Restamos dias de Ausentismo
                    Dias -= mCONC.Item("DAUS").Total

                    'Evitamos el Valor Negativo	
                    Dias = IIf(Dias < 0, 0, Dias)

                    ' These subtractions come after the zero floor, so Dias can turn negative
                    ' here; the IIf below then yields 0. For example, DVIG 7 and DAUS 1 give 6,
                    ' and TipoNomina 1 makes it 5; with Alimentos 20 the charge is 100.
                    If CD.TipoNomina = 1 Then Dias -= 1
                    If CD.TipoNomina = 2 Then Dias -= 2

                    mCONC.Item("59").Total = IIf(Dias > 0, gPARAMS02.Alimentos * Dias, 0)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is reset to 0, so 60A comes only from a captured, nonzero Cap1.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONC.Item("60A").Total = 0
            If mCONC.Item("60A").Capturado Then
                If mCONC.Item("60A").Cap1 <> 0 Then
                    mCONC.Item("60A").Total = mCONC.Item("60A").Cap1
                Else
                    mCONC.Item("60A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recalculated on every call without checking Capturado: Cap1 is a number of days at
    ''' SueldoDiario, and Cap2 is a fixed amount. For example, 2 × 250 + 100 = 600.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONC.Item("61").Total = (tra.SueldoDiario * mCONC.Item("61").Cap1) + mCONC.Item("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture precedence as 56A for concept 65; with all captures zero, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONC.Item("65").Cap1 <> 0 Then
                mCONC.Item("65").Total = mCONC.Item("65").Cap1
            ElseIf mCONC.Item("65").Cap2 <> 0 Then
                mCONC.Item("65").Total = mCONC.Item("65").Cap2
            ElseIf mCONC.Item("65").Cap3 <> 0 Then
                mCONC.Item("65").Total = mCONC.Item("65").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 65A takes Cap1 or 0. When it is not captured, Total is not reset and keeps its
    ''' previous value.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONC.Item("65A").Capturado Then
                If mCONC.Item("65A").Cap1 <> 0 Then
                    mCONC.Item("65A").Total = mCONC.Item("65A").Cap1
                Else
                    mCONC.Item("65A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same day-plus-amount formula as concept 61: Cap1 days at SueldoDiario plus Cap2.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONC.Item("65B").Total = (mCONC.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + mCONC.Item("65B").Cap2
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 straight into Total on every call, so a zero Cap1 clears the deduction.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONC.Item("65C").Total = mCONC.Item("65C").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 straight into Total on every call.
    ''' </summary>
    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONC.Item("65E").Total = mCONC.Item("65E").Cap1
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Insurance 66 is charged only when concept 56 already has a nonzero Total, so d_56 must run
    ''' first. Captured values follow the Cap1, Cap2, Cap3 precedence. Otherwise the policy amount
    ''' is charged until the bimonthly accumulation reaches PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim anuales As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mCONC.Item("56").Total <> 0 Then
                If mCONC.Item("66").Capturado Then
                    If mCONC.Item("66").Cap1 <> 0 Then
                        mCONC.Item("66").Total = mCONC.Item("66").Cap1
                    ElseIf mCONC.Item("66").Cap2 <> 0 Then
                        mCONC.Item("66").Total = mCONC.Item("66").Cap2
                    ElseIf mCONC.Item("66").Cap3 <> 0 Then
                        mCONC.Item("66").Total = mCONC.Item("66").Cap3
                    Else
                        ' Reached only when Cap1 is zero, so this sets Total to 0.
                        mCONC.Item("66").Total = mCONC.Item("66").Cap1
                    End If
                ElseIf anuales.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    ' Outside the bimester start, only the unpaid part is charged; for example, a
                    ' policy of 15 with 5 accumulated gives 10. At the bimester start, the full
                    ' policy is charged regardless of the accumulation.
                    If Periodo.IsBimestreFin Then
                        mCONC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - anuales.Item("66").AcumuladoBimestral
                    ElseIf Periodo.IsBimestreInicio Then
                        mCONC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        mCONC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - anuales.Item("66").AcumuladoBimestral
                    End If
                Else
                    ' Once the bimonthly accumulation reaches the policy amount, nothing more is
                    ' charged.
                    mCONC.Item("66").Total = 0
                End If
            Else
                mCONC.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total on every call.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCONC.Item("69").Total = mCONC.Item("69").Cap1
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed amount of 33 for category "S" workers and 0 for everyone else, reset on every call.
    ''' </summary>
    Public Function d_73_SeguroCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONC.Item("73").Total = 0
            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then mCONC.Item("73").Total = 33
        Catch ex As Exception
            MessageBox.Show("d_73_SeguroCroc_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed amount of 2.5 for category "S" workers and 0 for everyone else, reset on every call.
    ''' </summary>
    Public Function d_77_ServiCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONC.Item("77").Total = 0
            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then mCONC.Item("77").Total = 2.5
        Catch ex As Exception
            MessageBox.Show("d_77_SeguroCroc_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total on every call.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCONC.Item("85").Total = mCONC.Item("85").Cap1
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total on every call.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCONC.Item("86").Total = mCONC.Item("86").Cap1
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is overwritten with the value from CLS_CONCEPTO.GetSobreGiro, looked up by trimmed
    ''' worker key, the period's current sequence and the period key, so any captured Cap1 is
    ''' replaced before Total is set.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim Per As CLS_PERIODO = mPERIODO
            mCONC.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(tra.Clave.Trim, Per.SecuenciaActual, Per.Clave)
            mCONC.Item("99").Total = mCONC.Item("99").Cap1
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

End Class
