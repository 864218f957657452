' Computes payroll deduction concepts for one worker and period. Each method writes the Total of
' one entry in the concept collection, keyed by code such as "56" or "58". When an entry is marked
' Capturado, its captured values (Cap1, or the first nonzero of Cap1 to Cap3) become the total.
' Otherwise a rule based on the worker's category factor, company key, branch, credit data and the
' period's month-start or month-end flags computes it. Several rules read totals of other concepts
' (DNOM, DVAC, 40, 41) or monthly accumulators in the annual collection, so those must be filled
' before these methods run. Any exception is shown in a message box prefixed with the method name,
' and the entry keeps whatever total it had when the failure occurred.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_PROCESO
Imports LORVAVEX.ESPIRIT.MOD_CALCU
Imports LORVAVEX.ESPIRIT.MOD_FORMULA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms

Imports System.Data.OleDb


Partial Public Class CLS_CRYSTAL_SELMERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 56. Captured values win in Cap1, Cap2, Cap3 order. Otherwise, when
    ''' Tipo_mov_infonavit is not 1, credit types 1 to 4 are charged by days worked: types 1 and 4
    ''' take a percentage of the integrated salary, type 2 prorates ValorCredito over the month's
    ''' days, and type 3 multiplies a UMA or minimum-wage base. Any other credit type leaves the
    ''' total as it was.
    ''' </summary>
    Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   mSALDOS As CLS_SALDOS_COLLECTION, _
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO

                ' Calendar days in the month of the period's start date, e.g. 31 for a period
                ' starting in March. Used as the divisor for type 2 proration.
                Dim Dias As Double = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                Dim _diasIngreso As Integer = 0

                ' True only when every condition holds: a 31-day month, a category beginning with
                ' Q or M, a month-end period, category factor C, and PagoConfianza on. VB And/Or
                ' evaluate every operand, so Categoria and CategoriaFactor are always read.
                Dim gf As Boolean = Dias = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza
                If gf = True Then
                    ' The extra day is added only in the non-proportional day count, making a
                    ' 15-day half of a 31-day month count as 16.
                    _diasIngreso = 1
                End If

                Dim importeinfonavit As Double
                Dim porcentajeVcred As Double
                Dim filasDesINF As System.Data.DataRow()
                Dim salariomin As Double

                Dim Condicion As String
                Dim filasF As System.Data.DataRow()
                Dim filasI As System.Data.DataRow()
                Dim UMA As Double

                With mCONCEPTOS("56")


                    ' Captured branch: the first nonzero capture becomes the total; if all three
                    ' are zero the total is reset to 0.
                    If .Capturado = True Then
                        If Not .Cap1 = 0 Then
                            .Total = .Cap1
                        ElseIf Not .Cap2 = 0 Then
                            .Total = .Cap2
                        ElseIf Not .Cap3 = 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0.0
                        End If
                    Else
                        ' A Tipo_mov_infonavit of 1 forces the total to 0, whatever the credit
                        ' type.
                        If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                                Dim Dias_trabajados As Double

                                ' Proportional mode starts from DiasCalculoInfonavit and subtracts
                                ' one day per absence row and per incapacity row dated from the
                                ' credit start through the period end.
                                If mTRABAJADOR.InfonavitProporcional = True Then
                                    Dim FALTAS As Integer = 0


                                    Dias_trabajados = mTRABAJADOR.DiasCalculoInfonavit

                                    ' Absence types F, O, P, R and S are matched; each matching
                                    ' row counts as one day.
                                    Condicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                                    filasF = gdtFALTAS.Select(Condicion)
                                    FALTAS = filasF.Length


                                    Condicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"


                                    ' Incapacity types I, M and T are added to the same day count
                                    ' as the absences.
                                    filasI = gdtINCAPACIDADES.Select(Condicion)
                                    FALTAS += filasI.Length

                                    Dias_trabajados -= FALTAS

                                    ' Clamps at zero, so 15 days with 18 matching rows gives 0
                                    ' rather than -3 and the charge can never turn into a credit.
                                    If Dias_trabajados <= 0 Then Dias_trabajados = 0

                                Else
                                    ' Non-proportional mode sums the already computed day totals
                                    ' of DNOM, DVAC, DIASC, DPEND and SEPD, so those concepts must
                                    ' be calculated before this one.
                                    Dias_trabajados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                    Dias_trabajados += _diasIngreso
                                End If


                                'COBRA EN DIAS 
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                    ' Credits granted on or before the fixed cutoff date get their
                                    ' percentage from the discount table. Later credits use
                                    ' ValorCredito directly as the percentage.
                                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                        salariomin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        ' Ratio of integrated salary to minimum wage, e.g. 450 /
                                        ' 150 = 3.0. This selects the table row where
                                        ' Rango_inferior < 3.0 <= Rango_superior.
                                        Dim smR As Double = mTRABAJADOR.SueldoIntegrado / salariomin

                                        filasDesINF = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & smR & " AND Rango_superior >= " & smR)

                                        ' If no row matches, porcentajeVcred keeps its Double
                                        ' default of 0, so the total for this credit becomes 0.
                                        If filasDesINF.Length > 0 Then
                                            ' ValorCredito 20, 25 or 30 selects the matching
                                            ' column of the table row. Any other value is used
                                            ' directly as the percentage.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                porcentajeVcred = CDbl(filasDesINF(0).Item("20%"))
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                porcentajeVcred = CDbl(filasDesINF(0).Item("25%"))
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                porcentajeVcred = CDbl(filasDesINF(0).Item("30%"))
                                            Else
                                                porcentajeVcred = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        porcentajeVcred = mTRABAJADOR.ValorCredito
                                    End If
                                    ' Example: percentage 20, integrated salary 300 and 15 days
                                    ' give 20 * (300 * 15) / 100 = 900.
                                    .Total = porcentajeVcred * (mTRABAJADOR.SueldoIntegrado * Dias_trabajados) / 100

                                    ' Full-month amount for the same percentage, using the
                                    ' calendar days of the month rather than the days worked.
                                    importeinfonavit = mTRABAJADOR.SueldoIntegrado * Dias * (porcentajeVcred / 100)

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    'COBRA EN PESOS

                                    .Total = mTRABAJADOR.ValorCredito / Dias * Dias_trabajados

                                    ' Type 2 prorates the total just above by calendar days: 1,000
                                    ' in a 31-day month with 15 days gives about 483.87.
                                    ' importeinfonavit instead scales the amount to a 30-day base,
                                    ' 1,000 / 30 * 31 ≈ 1,033.33.
                                    importeinfonavit = mTRABAJADOR.ValorCredito
                                    importeinfonavit = importeinfonavit / 30 * Dias

                                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                    ' UMA_Diario is used only when Aplica_Uma is exactly "SI";
                                    ' anything else falls back to SalarioMinimoDf. IIf evaluates
                                    ' both arguments.
                                    UMA = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    ' The base times ValorCredito is doubled and spread over the
                                    ' bimester's days. Example: base 100, ValorCredito 15,
                                    ' Dias_Bim 61 and 15 days give 100 * 15 * 2 / 61 * 15 ≈
                                    ' 737.70.
                                    .Total = UMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * Dias_trabajados

                                    importeinfonavit = UMA * mTRABAJADOR.ValorCredito
                                    importeinfonavit = importeinfonavit / 30 * Dias
                                End If


                            End If
                        Else
                            .Total = 0.0
                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            ' Execution continues after the message, so concept 56 keeps any total assigned before
            ' the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 56B is only ever copied from Cap1 when captured. An uncaptured entry keeps its
    ''' existing total.
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("56B").Capturado = True Then mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike concept 56, Capturado is not checked here: the first nonzero of Cap1 to Cap3 is
    ''' taken. If all three are zero, the total is left as it was rather than reset.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not .Item("56A").Cap1 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf Not .Item("56A").Cap2 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf Not .Item("56A").Cap3 = 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero-capture rule as concept 56A, applied to concept 56C; with no captures,
    ''' the total stays unchanged.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        mSALDOS As CLS_SALDOS_COLLECTION, _
                                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If Not .Item("56C").Cap1 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf Not .Item("56C").Cap2 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf Not .Item("56C").Cap3 = 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Zone minimum wage, used only by the company 012 rule.
            Dim mSMZ As Double = gPARAMS02.SalarioMinimoZona

            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR

                        ' A captured union fee takes Cap1 as is, skipping every company rule.
                        If mCONCEPTOS.Item("58").Capturado = True Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1

                        ElseIf (.CategoriaFactor.Trim = "S") And gPARAMS02.CuotaSindicalMonto <> 0 And _
                                    (.ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And _
                                    .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012") Or _
                                   (.ClaveCompania.Trim = "005") And .ClaveSucursal.Trim <> "005" Then

                            ' And binds tighter than Or in the condition above. The fixed fee
                            ' applies either to factor S with a nonzero CuotaSindicalMonto outside
                            ' companies 001-004, 006 and 012, or to company 005 outside branch 005
                            ' regardless of factor or amount.
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto

                        Else
                            ' Company-specific rules for factor S workers. A company not matched
                            ' below leaves the total unchanged.
                            If .CategoriaFactor.Trim = "S" Then
                                If .ClaveCompania.Trim = "001" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    ' 3% of daily salary per nominal day, e.g. 200 * 0.03 * 15 =
                                    ' 90. Worker types starting with SM are excluded, as they are
                                    ' for 002.
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total)
                                ElseIf .ClaveCompania.Trim = "002" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total)
                                ElseIf .ClaveCompania.Trim = "003" Then
                                    ' Company 003 also counts vacation and pending days and
                                    ' applies to every worker type.
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total))
                                ElseIf .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                ' Month-end fallback for 004: charges only when nothing for 58 was
                                ' accumulated this month, so a charge already taken at month start
                                ' is not repeated.
                                ElseIf .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                ElseIf .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                ElseIf .ClaveCompania.Trim = "006" Then
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total)
                                ElseIf .ClaveCompania.Trim = "012" Then
                                    ' Company 012 pays half the zone minimum wage every period,
                                    ' e.g. 150 / 2 = 75.
                                    mCONCEPTOS.Item("58").Total = (mSMZ / 2)
                                End If
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A applies only to companies 009 or 012 with factor S. Uncaptured, it charges half
    ''' of 69 per period, and at month end it charges whatever tops the month up to 69.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado = True Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        ' Example: 34.5 already accumulated at month end gives 69
                                        ' - 34.5 = 34.5. With 69 or more accumulated, the else
                                        ' branch charges 34.5 again.
                                        If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69.0 Then
                                            mCONCEPTOS.Item("58A").Total = 69.0 - mANUALES.Item("58A").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58A").Total = 69.0 / 2
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 58A with a monthly amount of 5: 2.5 per period, or at month end the
    ''' remainder up to 5 when less than 5 has accumulated.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, _
                                              mPERIODO As CLS_PERIODO, _
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado = True Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        ' Example: 2.5 already accumulated at month end gives 5 -
                                        ' 2.5 = 2.5.
                                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5.0 Then
                                            mCONCEPTOS.Item("58B").Total = 5.0 - mANUALES.Item("58B").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58B").Total = 5.0 / 2
                                        End If
                                    End If
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 59 is reset to 0 first, so an uncaptured worker whose factor is not C ends at 0.
    ''' Cap1 is an amount; Cap2 is a quantity priced at gPARAMS02.Alimentos.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mSMDF As Double = gPARAMS02.SalarioMinimoDf
                    Dim mTOPE50 As Double = (mSMDF * 2) * 1.2
                    .Item("59").Total = 0.0

                    If .Item("59").Capturado = True Then
                        If Not .Item("59").Cap1 = 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        ElseIf Not .Item("59").Cap2 = 0.0 Then
                            ' Example: Cap2 of 10 with Alimentos at 25 gives 250.
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0.0
                        End If
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                            ' Uncaptured factor C workers are charged the combined totals of
                            ' concepts 40 and 41, which must already be computed.
                            .Item("59").Total = .Item("40").Total + .Item("41").Total
                        End If
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60A is reset to 0 first. Captured entries take Cap1, even when it is 0. Uncaptured
    ''' factor S workers of company 005, branch 005 get SeguroVidaSindicato; everyone else stays at
    ''' 0.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0.0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    Else
                        If .CategoriaFactor.Trim = "S" Then
                            If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                                mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computed on every call, regardless of Capturado: Cap1 counts days at the daily salary and
    ''' Cap2 adds a flat amount, e.g. 250 * 3 + 100 = 850. Both zero gives 0.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                   mPERIODO As CLS_PERIODO, _
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 63 copies Cap1 only when captured; otherwise its total is left unchanged.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                    mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65 copies Cap1 only when captured; otherwise its total is left unchanged.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 wins. Otherwise factor S workers of company 001 whose type is not SMA pay a
    ''' fixed 5.0, and every other worker keeps the existing total.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, _
                                     mPERIODO As CLS_PERIODO, _
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                        mCONCEPTOS.Item("65A").Total = 5.0
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65B copies Cap1 only when captured; otherwise its total is left unchanged.
    ''' </summary>
    Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, _
                                        mPERIODO As CLS_PERIODO, _
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65C copies Cap1 only when captured; otherwise its total is left unchanged.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 65F copies Cap1 only when captured; otherwise its total is left unchanged.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, _
                                      mPERIODO As CLS_PERIODO, _
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

End Class
