' Pieza de CLS_VELNOTRO con las deducciones que llaman sus pasos de cálculo.
' Cada miembro es la forma que comparten la mayoría de las clases de cliente de 002 con el mismo nombre,
' con las claves de concepto de este cliente.
Partial Public Class CLS_VELNOTRO

  ''' <summary>
  ''' Sets 53D from its captured Cap1 or as one thousandth of the 53 total, so 53 must be computed
  ''' first. Example: a 53 total of 1200 gives 1.2. Here, as in every method of this class, an
  ''' exception is only shown in a message box, and totals already written keep their values.
  ''' </summary>
  Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    '1	53D	Vales de despensa
    '2	Titular	ImPS
    '3	P

    Try
      With mCONCEPTOS
        If .Item("53D").Capturado Then
          .Item("53D").Total = .Item("53D").Cap1
        Else
          .Item("53D").Total = .Item("53").Total * 0.001
        End If
      End With

    Catch ex As Exception 'esto es para manejar el error
      MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message) 'imprimimos el error en pantalla
    End Try '-------------

  End Function

    ''' <summary>
    ''' Copies the 42 total into both 54 and 54A, and a capture replaces both with Cap1. 42 must be
    ''' computed before this runs.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then

                        ' A zero Cap1 on a captured 54 writes nothing. The TipoNomina 6 rule below
                        ' applies only to the computed path.
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If

                    Else

                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        If .TipoNomina = 6 Then 'Direccion de recursos humanos: Suspendio Fondo de Ahorro
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 54D gets a total, and otherwise the total keeps its previous value. 56B, 65,
    ''' 65B, 65C, 65F, 67, 68, 68A and 69 below follow the same capture-only rule.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("54D").Capturado Then
                            mCONCEPTOS.Item("54D").Total = mCONCEPTOS.Item("54D").Cap1

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 55 from its capture or from CLS_CONCEPTO.CalculaPensionAlimenticia, with six of the
    ''' arguments fixed at zero. PERC, 51, 51A, 52 and NOGR must hold their totals before this runs.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' Called on every uncaptured calculation, before the amount is
                            ' requested.
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                                mPERIODO.TipoNomina, mPERIODO.Clave,
                                                                mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total,
                                                                mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total,
                                                                0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 56 as the first nonzero capture, or else by TipoCredito, each case prorated by the
    ''' days that count. Types 1 and 4 take a percentage of the integrated salary, type 2 a monthly
    ''' fixed amount, and type 3 a multiple of a minimum over the bimester. Any other TipoCredito
    ''' leaves 56 unchanged. d_66_SEGURO_VIVIENDA_ reads this total, so it has to run after this
    ''' method.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mFonaCuota As Double = 0
        Try

            With mPERIODO
                With mANUALES
                    With mTRABAJADOR
                        ' Workers whose CategoriaFactor is C always use 30 days, and all others
                        ' use the real length of the period's start month. This value divides the
                        ' monthly amount for TipoCredito 2.
                        Dim mDiasMes As Double = IIf(.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                        Dim mFaltasInfonavit As Integer
                        Dim mDias As Double
                        Dim mDiasCalculo As Double
                        Dim mSQL As String
                        Dim mHISFaltas As Integer = 0

                        If mDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And .CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                            mHISFaltas = 1
                        End If

                        With mCONCEPTOS.Item("56")
                            If .Capturado Then
                                If .Cap1 <> 0 Then
                                    .Total = .Cap1
                                ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                                ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            Else
                                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then ' Se excluye a los trabajadores dado de baja no se les calcula el infonavit
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                        If mTRABAJADOR.InfonavitProporcional Then
                                            ' Contar los dias faltados por el trabajador. 
                                            ' Faltas sin goce , siniestro, incapacidad del patron , suspencion temporal IMSS
                                            mDiasCalculo = mTRABAJADOR.DiasCalculoInfonavit
                                            ' Single quotes in the worker key are doubled to keep
                                            ' the filter string well formed. Dates go between #
                                            ' signs, as DataTable.Select expects.
                                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>=#" & Format$(mTRABAJADOR.FechaIniciaCredito, "MM/dd/yyyy") & "# and fha194<=#" & Format$(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) and (tipo IN ('F','O','P','R','S'))"
                                            Dim mDt() As DataRow = gdtFALTAS.Select(mSQL)
                                            mFaltasInfonavit = mDt.Length

                                            ' Incapacities of type I, M and T in the same range
                                            ' are counted the same way, one day per row.
                                            mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>=#" & Format$(mTRABAJADOR.FechaIniciaCredito, "MM/dd/yyyy") & "# and FECHA<=#" & Format$(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) and (tipo in ('I','M','T'))"
                                            mDt = gdtINCAPACIDADES.Select(mSQL)
                                            mFaltasInfonavit = mFaltasInfonavit + mDt.Length

                                            mDiasCalculo = mDiasCalculo - mFaltasInfonavit
                                            If mDiasCalculo <= 0 Then mDiasCalculo = 0
                                        Else
                                            ' Non-proportional credits add up the day totals of
                                            ' DNOM, DVAC, DIASC, DPEND and SEPD instead.
                                            mDiasCalculo = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                                            'BUG_03740 700010 Se agregan los días de septimo cuando el parámetro esta activo, mHISFaltas = 1 cuando parámetro activo.
                                            mDiasCalculo = mDiasCalculo + mHISFaltas
                                        End If

                                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ' Porcentaje
                                            ' Verificar si se otorgo antes del 30/1/1998 para aplicar reduccion de infonavit.
                                            If Not mTRABAJADOR.FechaOtorgamiento > "30/1/1998" Then
                                                Dim mSalarioMinimo As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                Dim mVsmTrabajador As Double
                                                ' The salary is measured in minimums (UMA_Diario
                                                ' when 56 has AplicaUma SI) to pick the row whose
                                                ' range holds it, with the lower bound exclusive and
                                                ' the upper bound inclusive. Example: 400 / 100 = 4
                                                ' picks a row whose Rango_inferior is below 4 and
                                                ' whose Rango_superior is 4 or more.
                                                mVsmTrabajador = mTRABAJADOR.SueldoIntegrado / mSalarioMinimo

                                                Dim mdatos As DataRow()
                                                mdatos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mVsmTrabajador & " AND Rango_superior >= " & mVsmTrabajador)
                                                If mdatos.Length > 0 Then
                                                    ' ValorCredito 20, 25 or 30 selects the matching
                                                    ' column of that row, and any other value is used as
                                                    ' the percentage itself. With no matching row,
                                                    ' mFonaCuota stays zero and so does the total.
                                                    If mTRABAJADOR.ValorCredito = 20 Then
                                                        mFonaCuota = mdatos(0).Item("20%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                        mFonaCuota = mdatos(0).Item("25%")
                                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                        mFonaCuota = mdatos(0).Item("30%")
                                                    Else
                                                        mFonaCuota = mTRABAJADOR.ValorCredito
                                                    End If
                                                End If
                                            Else
                                                ' Credits granted after the cutoff use ValorCredito
                                                ' directly as the percentage.
                                                mFonaCuota = mTRABAJADOR.ValorCredito
                                            End If

                                            ' Example: a 20 percent quota, an integrated salary of
                                            ' 400 and 15 days give 20 * 6000 / 100 = 1200.
                                            .Total = mFonaCuota * (mTRABAJADOR.SueldoIntegrado * mDiasCalculo) / 100
                                            mDias = mTRABAJADOR.SueldoIntegrado * mDiasMes * (mFonaCuota / 100) ' -- REFERENCIA PARA EL REPORTE DE EXCESO.

                                        ElseIf mTRABAJADOR.TipoCredito = 2 Then ' cuota fija
                                            ' The monthly fixed amount is prorated by day.
                                            ' Example: ValorCredito 3000, a 30-day month and 15
                                            ' days give 1500.
                                            .Total = mTRABAJADOR.ValorCredito / mDiasMes * mDiasCalculo
                                            mDias = mTRABAJADOR.ValorCredito
                                            mDias = mDias / 30 * mDiasMes
                                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                            ' A set FactorSubcidio takes the place of the minimum.
                                            ' In both cases the amount is doubled and spread over
                                            ' the period's Dias_Bim. Example: factor 100,
                                            ' ValorCredito 5, Dias_Bim 61 and 15 days give 100 * 5
                                            ' * 2 / 61 * 15, about 245.90.
                                            If gPARAMS02.FactorSubcidio > 0 Then
                                                Dim factorsubsidio As Object
                                                factorsubsidio = gPARAMS02.FactorSubcidio
                                                .Total = ((factorsubsidio * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * mDiasCalculo
                                                mDias = factorsubsidio * mTRABAJADOR.ValorCredito
                                                mDias = mDias / 30 * mDiasMes
                                            Else
                                                Dim mSalarioMinimoCiudad As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                                ' Without a factor, the minimum is UMA_Diario or
                                                ' SalarioMinimoDf, according to AplicaUma on 56.
                                                .Total = mSalarioMinimoCiudad * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * mDiasCalculo
                                                mDias = mSalarioMinimoCiudad * mTRABAJADOR.ValorCredito
                                                mDias = mDias / 30 * mDiasMes
                                            End If
                                        End If

                                    End If
                                Else
                                    .Total = 0
                                End If
                            End If
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        If mCONCEPTOS.Item("56B").Capturado Then
                            mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into 56C without checking Capturado. When
    ''' all three are zero, the total keeps its previous value.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 58 from a capture, from the flat gPARAMS02.CuotaSindicalMonto, or from a per-company
    ''' rule for S-category workers. The per-company rules are separate If blocks, so a later
    ''' matching block overwrites an earlier one. A worker matching none keeps the previous 58
    ''' total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' UMA holds UMA_Diario when 58 has AplicaUma SI, and SalarioMinimoDf otherwise.
                ' Only the 012 rule uses it.
                Dim UMA As Double = IIf(mCONCEPTOS("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' And binds tighter than Or, so the flat amount goes to one of two groups. The
                    ' first is S-category workers with a nonzero CuotaSindicalMonto outside
                    ' companies 001, 002, 003, 004, 006 and 012. The second is any worker of
                    ' company 005 outside sucursal 005, whatever the category or amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                        And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") _
                        Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then

                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        'Hay que capturarla
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                            ' Percentage rules charge SueldoDiario times a rate times days.
                            ' Example: company 001 with SueldoDiario 300 and DNOM 15 gives 300 *
                            ' 0.03 * 15 = 135. For 001 and 002, a TipoTrabajador starting with SM
                            ' is skipped.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If

                            ' Company 003 also counts DVAC and DPEND days and has no worker-type
                            ' exclusion.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                            End If

                            ' Company 004, excluding SMA, pays the flat amount at month start. At
                            ' month end it pays only if no 58 amount has accumulated this month.
                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                            End If

                            ' Company 012 is charged half of UMA in every period, for example 50
                            ' when UMA is 100.
                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                .Item("58").Total = UMA / 2
                            End If

                        End If

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For S-category workers of companies 009 and 012, charges 34.5 per period and at month end
    ''' tops the month up to 69. Example: with 34.5 already accumulated, the month end charges 34.5,
    ''' and with nothing accumulated it charges 69. Any other case charges the flat 34.5. Workers of
    ''' other companies keep the previous 58A total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    Else
                                        If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                            mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58A").Total = 34.5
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
    ''' Same scheme as 58A, with a monthly target of 5 and 2.5 per period. Example: with 2.5
    ''' accumulated at month end the charge is 2.5, and with nothing accumulated it is 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then
                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    Else
                                        If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                            mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                        Else
                                            mCONCEPTOS.Item("58B").Total = 2.5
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
    ''' Resets 59 to zero first. An uncaptured 59, or one with both Cap1 and Cap2 zero, therefore
    ''' ends at zero.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Note: aqui emtra el comedor de empleados

        Try
            With mCONCEPTOS

                .Item("59").Total = 0

                If .Item("59").Capturado Then

                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1

                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a count multiplied by gPARAMS02.Alimentos. Example: Cap2 10 with
                        ' Alimentos 25 gives 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos

                    Else
                        .Item("59").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Because of this reset, 60A can end nonzero only through a capture or the
                    ' 005/005 S-category rule, which sets it to gPARAMS02.SeguroVidaSindicato.
                    mCONCEPTOS.Item("60A").Total = 0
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

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' There is no Capturado check, so the total is recomputed on every call as
                    ' SueldoDiario times Cap1 plus Cap2. Example: SueldoDiario 400, Cap1 3 and
                    ' Cap2 500 give 1700. With both caps at zero, the total is zero.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Uncaptured S-category workers of company 001 who are not SMA get a flat
                        ' 5. Everyone else keeps the previous 65A total.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

   ''' <summary>
   ''' Charges 66 only while 56 has a nonzero total, so d_56_CreditoInfonavit must run first. A zero
   ''' 56 clears 66.
   ''' </summary>
   Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
      Try
         With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' When all three captures are zero, Cap1 is written, which is
                                ' zero.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Spreads gPARAMS02.PolizaSeguroInfonavit over the bimester and
                            ' charges the remainder at bimester end. Example: a 300 policy over 4
                            ' periods charges 75 each, and with 225 accumulated the last period
                            ' charges 75. Once 300 has accumulated, the charge is zero.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                .Item("66").Total = 0
                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
         End With
      Catch ex As Exception
         MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
      End Try
   End Function

    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function

   ''' <summary>
   ''' Same first-nonzero rule as 56C, applied to 56A.
   ''' </summary>
   Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
																			 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.d_56A_AJUSTE_INFONAVIT_
     Try

       With mCONCEPTOS
         If .Item("56A").Cap1 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap1
         ElseIf .Item("56A").Cap2 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap2
         ElseIf .Item("56A").Cap3 <> 0 Then
           .Item("56A").Total = .Item("56A").Cap3
         End If
       End With
     Catch ex As Exception
       MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
     End Try
   End Function

End Class
