' These methods compute payroll deduction concepts for one worker in one period. Each method reads
' the worker, the period and the concept collection, then writes the Total of one concept keyed by
' its code (56, 58, 59 and so on). When a concept is marked Capturado, a captured value Cap1, Cap2
' or Cap3 usually overrides the formula. Some formulas read day counts (DNOM, DVAC, DIASC, DPEND,
' SEPD) or concepts 40 and 41 from the same collection, so those must be computed first. The
' methods also use shared state: gPARAMS02 parameters, global data tables and month accumulations
' in the annual collection. Errors are caught and shown in a message box, and no method sets a
' return value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.ENUMERACIONES
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_IXNOMEX
    Implements I_FORMULARIO
#Region "MIS FUNCIONES PARA CALCULAR CONCEPTOS"
    ''' <summary>
    ''' Computes concept 56 in three ways. A captured value comes first. Otherwise it applies a rate
    ''' on integrated salary for credit types 1 and 4, a fixed monthly amount for type 2, or a
    ''' multiple of the daily UMA or minimum wage for type 3. If Tipo_mov_infonavit is 1, the total
    ''' is zeroed. If the credit type is outside 1 to 4, the total is left as it was.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' ***************************************************************
        '':: COMENTARIOS:form_01_
        '   TODOS LOS TIPOS  DE  TRABAJAORES
        '---------------------------------------------------------------
        Dim mDIAS, mDIAS_BIM As Double
        Dim I As Integer

        Dim mConcepto56 As CLS_CONCEPTO
        Dim mSAL_INT As Double
        Dim atFALTAS As System.Data.DataRow()
        Dim atINCAPACIDADES As System.Data.DataRow()

        Dim sqlSTR As String

        Dim rwCreditos As System.Data.DataRow()
        Dim tasa As Double
        Dim mImportePagadoTotal As Double
        Dim SalarioMinimoZona As Double
        Dim SBC As Double
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' Despite its name, mDIAS_BIM holds the number of days in the month of the period's
            ' start date, for example 31 for a period starting in March. It is the divisor and
            ' multiplier for the monthly amounts below.
            mDIAS_BIM = System.DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)

            'Dias Sobre Los Que se Calcula el CREDITO

            ' AGREGADO 11/09/2014

            Dim mDAY_FOR_FAV As Integer = 0
            Dim mSE_PAGA_DIA_FAVOR As Boolean

            mSE_PAGA_DIA_FAVOR = (mDIAS_BIM = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin() And TRABAJADOR.CategoriaFactor() = "C" And gPARAMS02.PagoConfianza = True)
            If mSE_PAGA_DIA_FAVOR = True Then
                mDAY_FOR_FAV = 1
            End If
            ' AGREGADO 11/09/2014

            mConcepto56 = mCONCEPTOS("56")

            ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or zero if all
            ' three are zero. No formula runs in that case.
            If mConcepto56.Capturado = True Then

                If mConcepto56.Cap1 <> 0 Then
                    mConcepto56.Total = mConcepto56.Cap1
                Else
                    If mConcepto56.Cap2 <> 0 Then
                        mConcepto56.Total = mConcepto56.Cap2
                    Else
                        If mConcepto56.Cap3 <> 0 Then
                            mConcepto56.Total = mConcepto56.Cap3
                        Else
                            mConcepto56.Total = 0
                        End If
                    End If
                End If
            Else

                If mTRABAJADOR.Tipo_mov_infonavit() <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode, the day count starts from the worker's own
                            ' credit-day calculation. Each absence and each incapacity row found
                            ' below then takes away one day.
                            mDIAS = mTRABAJADOR.DiasCalculoInfonavit()

                            ' Selects absence rows of types F, O, P, R or S for this worker, dated
                            ' from the credit start date through the period end date. Every
                            ' matching row counts as one day.
                            sqlSTR = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            atFALTAS = gdtFALTAS.Select(sqlSTR)
                            I = atFALTAS.Length

                            ' Incapacity rows of types I, M or T in the same date window are added
                            ' to the count. For example, 2 absences plus 1 incapacity take 3 days
                            ' off.
                            sqlSTR = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            atINCAPACIDADES = gdtINCAPACIDADES.Select(sqlSTR)
                            I = I + atINCAPACIDADES.Length

                            mDIAS = mDIAS - I
                            ' Clamps the day count at zero, so a worker with more absences than
                            ' days gets no deduction rather than a negative one.
                            If mDIAS <= 0 Then mDIAS = 0
                        Else
                            ' In non-proportional mode, the days are the sum of the day-count
                            ' concepts already computed for this period. Those concepts must
                            ' therefore be calculated before concept 56.
                            mDIAS = mCONCEPTOS("DNOM").Total _
                             + mCONCEPTOS("DVAC").Total _
                             + mCONCEPTOS("DIASC").Total _
                             + mCONCEPTOS("DPEND").Total _
                             + mCONCEPTOS("SEPD").Total
                            mDIAS = mDIAS + mDAY_FOR_FAV
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credits granted on or before the fixed cutoff date take their rate
                            ' from the discount table instead of using ValorCredito directly.
                            If TRABAJADOR.FechaOtorgamiento <= New DateTime(1998, 1, 30) Then
                                SalarioMinimoZona = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                                ' Expresses integrated salary in multiples of the zone minimum
                                ' wage. The table row is chosen where lower bound < ratio <= upper
                                ' bound. For example, 300 / 100 = 3 selects a row covering (2, 3].
                                mSAL_INT = TRABAJADOR.SueldoIntegrado() / SalarioMinimoZona
                                rwCreditos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & CStr(mSAL_INT) & " AND Rango_superior >= " & CStr(mSAL_INT))

                                'ESTO SE INSERTO PARA LOS CREDITOS ANTERIORES A Enero de 1998.


                                If rwCreditos.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 picks the matching column of
                                    ' the table row; any other value is used as the rate itself.
                                    ' If no table row matches, tasa keeps its zero default and the
                                    ' total becomes zero.
                                    If TRABAJADOR.ValorCredito() = 20 Then
                                        tasa = rwCreditos(0).Item("20%")
                                    ElseIf TRABAJADOR.ValorCredito() = 25 Then
                                        tasa = rwCreditos(0).Item("25%")
                                    ElseIf TRABAJADOR.ValorCredito() = 30 Then
                                        tasa = rwCreditos(0).Item("30%")
                                    Else
                                        tasa = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                tasa = mTRABAJADOR.ValorCredito
                            End If

                            ' Rate applied as a percentage to integrated salary times days. For
                            ' example, a rate of 20, a salary of 300 and 15 days give 20 * 4500 /
                            ' 100 = 900.
                            mConcepto56.Total = (tasa * (mTRABAJADOR.SueldoIntegrado() * mDIAS)) / 100
                            mImportePagadoTotal = mTRABAJADOR.SueldoIntegrado() * mDIAS_BIM * (tasa / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then 'formula para calcular Cred.infonavit fijo
                            ' For type 2, the monthly amount is prorated by the month's days. For
                            ' example, 600 / 30 * 15 days = 300.
                            mConcepto56.Total = (mTRABAJADOR.ValorCredito / mDIAS_BIM) * mDIAS
                            mImportePagadoTotal = mTRABAJADOR.ValorCredito
                            mImportePagadoTotal = (mImportePagadoTotal / 30) * mDIAS_BIM
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            'UMA
                            SBC = IIf(TRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' For type 3, the base is the daily UMA when Aplica_Uma is "SI",
                            ' otherwise the minimum wage. Base times ValorCredito times 2, divided
                            ' by the period's Dias_Bim, gives a daily amount that is then
                            ' multiplied by the days. For example, 100 * 10 * 2 / 60 * 15 = 500.
                            mConcepto56.Total = (SBC * mTRABAJADOR.ValorCredito() * 2 / PERIODO.Dias_Bim) * mDIAS
                            mImportePagadoTotal = SBC * mTRABAJADOR.ValorCredito()
                            mImportePagadoTotal = (mImportePagadoTotal / 30) * mDIAS_BIM
                            'UMA
                        End If
                    End If
                Else
                    mConcepto56.Total = 0
                End If
            End If

        Catch ex As Exception
            ' The exception is swallowed after the message, so concept 56 keeps whatever Total it
            ' had when the failure occurred.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    'REEMBOLSO INFONAVIT 
    Public Function d_56B_REEMBOLSO_INFONAVIT_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Only a captured value is applied. When the concept is not captured, its Total is
                ' left untouched.
                If .Item("56B").Capturado() Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Takes the first non-zero captured field in the order Cap1, Cap2, Cap3. If all
                ' three are zero, the Total stays as it was rather than being reset to zero.
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same precedence as concept 56A: the first non-zero of Cap1, Cap2 and Cap3 wins,
                ' and an all-zero capture leaves the Total unchanged.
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
    ''' Computes concept 58 as a captured amount, a flat parameter amount, or a percentage of daily
    ''' salary, depending on the company code, branch and period position in the month.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' This minimum wage comes straight from the parameters, unlike concept 56, which
                ' obtains it through GetSalarioMinimo_.
                Dim SalarioMinimoZona As Double = gPARAMS02.SalarioMinimoZona

                If .Item("58").Capturado() Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' In VB, And binds tighter than Or, so this condition groups as (category S
                    ' and a non-zero flat amount and a company outside the listed codes) Or
                    ' (company 005 with a branch other than 005). The second part does not check
                    ' the category or the amount.
                    If TRABAJADOR.CategoriaFactor.Trim() = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                        And (TRABAJADOR.ClaveCompania().Trim() <> "001" _
                        And TRABAJADOR.ClaveCompania().Trim() <> "002" _
                        And TRABAJADOR.ClaveCompania().Trim() <> "003" _
                        And TRABAJADOR.ClaveCompania().Trim() <> "004" _
                        And TRABAJADOR.ClaveCompania().Trim() <> "006" _
                        And TRABAJADOR.ClaveCompania().Trim() <> "012") _
                        Or (TRABAJADOR.ClaveCompania().Trim() = "005" And TRABAJADOR.ClaveSucursal.Trim() <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    Else
                        If TRABAJADOR.CategoriaFactor.Trim() = "S" Then
                            ' These checks are separate Ifs rather than ElseIf, but each tests a
                            ' different company code, so at most one applies in practice. If none
                            ' applies, the Total is left unchanged.
                            If TRABAJADOR.ClaveCompania.Trim() = "001" And Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                                ' For example, a daily salary of 200 and 15 paid days give 200 *
                                ' 0.03 * 15 = 90. Worker types starting with SM are excluded.
                                .Item("58").Total = TRABAJADOR.SueldoDiario() * 0.03 * .Item("DNOM").Total()
                            End If
                            If TRABAJADOR.ClaveCompania.Trim() = "002" And Mid(TRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                                .Item("58").Total = TRABAJADOR.SueldoDiario() * 0.02 * .Item("DNOM").Total()
                            End If
                            If TRABAJADOR.ClaveCompania.Trim() = "003" Then
                                ' Company 003 also counts vacation and pending days in the base,
                                ' and applies no worker-type exclusion.
                                .Item("58").Total = TRABAJADOR.SueldoDiario() * 0.03 * (.Item("DNOM").Total() + .Item("DVAC").Total() + .Item("DPEND").Total())
                            End If
                            If TRABAJADOR.ClaveCompania.Trim() = "004" And _
                            TRABAJADOR.TipoTrabajador.Trim() <> "SMA" And PERIODO.IsMesInicio Then
                                ' Company 004 charges the flat amount in the first period of the
                                ' month.
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            'a partir de mayo 2017 a esta compañia se le cobra cuota sindical en sequnda quincena
                            If TRABAJADOR.ClaveCompania.Trim() = "004" And _
                           TRABAJADOR.TipoTrabajador.Trim() <> "SMA" And ANUALES("58").AcumuladoMensual = 0 _
                           And PERIODO.IsMesFin() Then
                                ' At month end, company 004 charges again only when nothing has
                                ' been accumulated for concept 58 this month.
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If TRABAJADOR.ClaveCompania.Trim() = "005" And TRABAJADOR.ClaveSucursal.Trim() = "005" And PERIODO.IsMesFin() Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If

                            If TRABAJADOR.ClaveCompania.Trim() = "006" Then
                                .Item("58").Total = TRABAJADOR.SueldoDiario() * 0.02 * .Item("DNOM").Total()
                            End If

                            If TRABAJADOR.ClaveCompania.Trim() = "012" Then
                                ' Company 012 pays half of one day of the zone minimum wage,
                                ' whatever the days worked.
                                .Item("58").Total = SalarioMinimoZona / 2
                            End If

                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_( _
                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' Applies only to category S workers of companies 009 and 012. Everyone else keeps
                ' the current Total.
                If TRABAJADOR.ClaveCompania.Trim() = "009" Or TRABAJADOR.ClaveCompania.Trim() = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        'de acuerdo al memo A-0832-11/11/2008 se coloca para que solo salgan antes de finalizar el meses.
                        If .Item("58A").Capturado() Then
                            .Item("58A").Total = .Item("58A").Cap1
                        ElseIf PERIODO.IsMesFin() And ANUALES("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - ANUALES("58A").AcumuladoMensual
                        Else
                            .Item("58A").Total = 34.5
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function


    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_( _
                                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If TRABAJADOR.ClaveCompania.Trim() = "009" Or TRABAJADOR.ClaveCompania.Trim() = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim() = "S" Then
                        'de acuerdo al memo A-0832-11/11/2008 se coloca para que solo salgan antes de finalizar el meses.
                        If .Item("58B").Capturado() Then
                            .Item("58B").Total = .Item("58B").Cap1
                        ElseIf PERIODO.IsMesFin() And ANUALES("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - ANUALES("58B").AcumuladoMensual
                        Else
                            .Item("58B").Total = 2.5
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim SalarioMinimoDf As Double = gPARAMS02.SalarioMinimoDf
                Dim LimiteExento As Double
                LimiteExento = SalarioMinimoDf * 2 * 1.2 'DOS DIAS de  salario minimo
                ' Resets the Total first, so a worker matching no branch ends with zero rather
                ' than a value left from earlier.
                .Item("59").Total = 0
                If .Item("59").Capturado() Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a quantity priced at the Alimentos parameter. For example, 10
                        ' units at 25 give 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        ' For category C workers, the deduction equals the sum of concepts 40 and
                        ' 41, which must already hold this period's totals.
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                ' The reset to zero means only a captured value or the company 005 and branch 005
                ' rule leaves a non-zero amount.
                .Item("60A").Total = 0
                If .Item("60A").Capturado() Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If TRABAJADOR.ClaveCompania().Trim() = "005" And TRABAJADOR.ClaveSucursal.Trim() = "005" Then
                            .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                ' Cap1 is taken as a number of days at the daily salary, and Cap2 as an extra
                ' fixed amount. For example, 200 * 3 + 100 = 700. This runs whether or not the
                ' concept is captured, so empty captures give zero.
                .Item("61").Total = TRABAJADOR.SueldoDiario() * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado() Then
                    ' Captured amount only; without a capture, the Total is not changed.
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado() Then
                    ' Captured amount only; without a capture, the Total is not changed.
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_( _
                                             ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("65A").Capturado() Then
                    .Item("65A").Total = .Item("65A").Cap1
                Else
                    ' Comparisons evaluate left to right, so (TipoTrabajador = "SMA") = False
                    ' means the worker is not of type SMA. Category S workers of company 001 get a
                    ' fixed 5.
                    If TRABAJADOR.CategoriaFactor.Trim() = "S" And TRABAJADOR.ClaveCompania.Trim() = "001" And TRABAJADOR.TipoTrabajador.Trim() = "SMA" = False Then
                        .Item("65A").Total = 5
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado() Then
                    ' Captured amount only; without a capture, the Total is not changed.
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    'd_65C_DescuentoLlamadas_
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado() Then
                    ' Captured amount only; without a capture, the Total is not changed.
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    '65F. REPOSICIÓN DE LA TARJETA DE LA LÓGICA
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado() Then
                    ' Captured amount only; without a capture, the Total is not changed.
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function


#End Region
End Class
