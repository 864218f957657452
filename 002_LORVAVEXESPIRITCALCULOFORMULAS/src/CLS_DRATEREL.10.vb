' Payroll deduction and absence-day formulas: each function receives a worker, a period and the
' concept collection, looks up concept entries by string key, and writes their Total and sometimes
' Cap1. Most deductions copy a manually captured amount, Cap1, into Total when the entry is marked
' Capturado, and leave Total as it was otherwise. A few derive values from worker data, from other
' concepts' totals (DNOM, TOTA, CHEQ, DEDU) or from the global tables gdtFALTAS, gdtAUSENTISMOSc
' and gdtINCAPACIDADES filtered by a cut window of the period. Those source totals and tables must
' be filled before these formulas run. Every function catches any exception, shows its message in
' a MessageBox prefixed by a function name, and returns no value.
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 71D takes its captured Cap1 as Total; when 71D is not Capturado, its Total keeps
    ''' whatever value the entry already had.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("71D").Capturado Then
                mCONC("71D").Total = mCONC("71D").Cap1
            End If

        Catch exc As Exception
            ' The error is shown and swallowed, so the calculation goes on, and the Total of the
            ' concept stays as it was before the failure.
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 72 follows the captured-copy rule: Total becomes Cap1 only when the entry is
    ''' Capturado.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("72").Capturado Then
                mCONC("72").Total = mCONC("72").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 73 takes its captured Cap1 as Total. d_73_CuotaEMME_ writes the same key with the
    ''' same rule, so either one gives the same result.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("73").Capturado Then
                mCONC("73").Total = mCONC("73").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 74 follows the captured-copy rule; with no capture its Total is not touched.
    ''' </summary>
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("74").Capturado Then
                mCONC("74").Total = mCONC("74").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 75 follows the captured-copy rule; with no capture its Total is not touched.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("75").Capturado Then
                mCONC("75").Total = mCONC("75").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union fee for concept 77. A captured Cap1 takes precedence; otherwise the fee is computed
    ''' only for workers whose type starts with SM, by company key.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos
            ' The worker is read here for its type, company key and daily salary.
            mTRABAJADORc = mTRABAJADOR 'inicializo trabajador con informacion necesaria


            'Si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("77").Capturado Then
                ' The manual amount wins, and none of the automatic rules below are checked.
                mCONC("77").Total = mCONC("77").Cap1
            Else

                'Si son trabajadores de sindicato de musicos
                If Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 2) = "SM" Then

                    'Si son las demas compañias
                    If mTRABAJADORc.ClaveCompania.Trim = "001" Or mTRABAJADORc.ClaveCompania.Trim = "002" Then
                        ' The fee is 5% of the daily salary times the Total of DNOM, which must
                        ' already be computed. For example, SueldoDiario 400 and DNOM 15 give 400
                        ' × 0.05 × 15 = 300. This applies only to the trimmed company keys 001 and
                        ' 002.
                        mCONC("77").Total = mTRABAJADORc.SueldoDiario * _
                                            0.05 * _
                                            mCONC("DNOM").Total
                    End If

                    'Si es la compañia 004
                    If mTRABAJADORc.ClaveCompania.Trim = "004" Then
                        ' Company 004 gets a flat 284 whatever the salary or DNOM. For any other
                        ' company, or a worker type whose first two characters are not SM, Total
                        ' is not written and keeps its prior value.
                        mCONC("77").Total = 284
                    End If

                End If

            End If

        Catch exc As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 78 follows the captured-copy rule.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("78").Capturado Then
                mCONC("78").Total = mCONC("78").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 78A follows the captured-copy rule.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("78A").Capturado Then
                mCONC("78A").Total = mCONC("78A").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 79 follows the captured-copy rule.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("79").Capturado Then
                mCONC("79").Total = mCONC("79").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 80 follows the captured-copy rule.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("80").Capturado Then
                mCONC("80").Total = mCONC("80").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 81 follows the captured-copy rule.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("81").Capturado Then
                mCONC("81").Total = mCONC("81").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 82 follows the captured-copy rule.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("82").Capturado Then
                mCONC("82").Total = mCONC("82").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 83 follows the captured-copy rule.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("83").Capturado Then
                mCONC("83").Total = mCONC("83").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 84 follows the captured-copy rule.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("84").Capturado Then
                mCONC("84").Total = mCONC("84").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 84A follows the captured-copy rule.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("84A").Capturado Then
                mCONC("84A").Total = mCONC("84A").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 69 follows the captured-copy rule.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("69").Capturado Then
                mCONC("69").Total = mCONC("69").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' This writes the same key 73, with the same rule, as d_73_CUOTA_REPOSICION_EQ_.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("73").Capturado Then
                mCONC("73").Total = mCONC("73").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 77 is computed as pay for hours not worked, from captured hours in Cap1 or a
    ''' captured amount in Cap2. It uses the same key as d_77_CUOTA_SINDICAL_MUSICOS_.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos
            mTRABAJADORc = mTRABAJADOR
            ' Total is reset to zero first. An entry that is not Capturado, or that has both
            ' captures at zero, therefore ends at 0 and not at a leftover value. Any value stored
            ' earlier under key 77 is also overwritten.
            mCONC("77").Total = 0 'Inicializo total del concepto

            'si encuentro el concepto asignado
            If mCONC("77").Capturado Then

                'Si existe la captura 1
                If mCONC("77").Cap1 <> 0 Then
                    ' Cap1 counts hours: the daily salary is split over an 8-hour day and
                    ' multiplied by the hours. For example, SueldoDiario 400 and Cap1 3 give 400 /
                    ' 8 × 3 = 150.
                    mCONC("77").Total = mTRABAJADORc.SueldoDiario / 8 * mCONC("77").Cap1
                End If

                'Si existe la captura 2
                If mCONC("77").Cap2 <> 0 Then
                    ' A nonzero Cap2 is a direct amount. Because it is checked second, it replaces
                    ' the hourly result: with Cap1 3 and Cap2 200, Total is 200.
                    mCONC("77").Total = mCONC("77").Cap2
                End If
            End If

        Catch exc As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 85 follows the captured-copy rule.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("85").Capturado Then
                mCONC("85").Total = mCONC("85").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 86 follows the captured-copy rule.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("86").Capturado Then
                mCONC("86").Total = mCONC("86").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 87 follows the captured-copy rule.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("87").Capturado Then
                mCONC("87").Total = mCONC("87").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 90 follows the captured-copy rule.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("90").Capturado Then
                mCONC("90").Total = mCONC("90").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 91 follows the captured-copy rule.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'si existe csptos capturados y encontramos el asignado inicializamos
            If mCONC("91").Capturado Then
                mCONC("91").Total = mCONC("91").Cap1
            End If

        Catch exc As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 ignores Capturado and fetches the worker's overdraft for the period on every run.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Try
            mCONC = mCONCEPTOS ' inicializo la coleccion de conceptos

            'Obtenemos el sobregiro del trabajador en el periodo

            mCONC("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, _
                                                         mPERIODO.SecuenciaActual, _
                                                         mPERIODO.Clave)

            ' The fetched overdraft is looked up by the trimmed worker key, the current sequence
            ' of the period and the period key. It is stored as Cap1 and mirrored into Total, so
            ' any manual value in Cap1 is replaced on every run.
            mCONC("99").Total = mCONC("99").Cap1

        Catch exc As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Drops the fractional part of the pay amount, including the adjustment carried from the
    ''' previous payroll, and moves that fraction into concept AJUS and into deductions.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim ajuste As Integer

        Try
            mCONC = mCONCEPTOS
            ' Cash payments adjust the net total TOTA; every other payment type adjusts CHEQ. The
            ' comparison trims the value and ignores case.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' The carried-over AJUSTE_anterior is added and only the whole part is kept,
                ' truncating toward zero. Storing it in an Integer limits it to the Integer range;
                ' a larger value raises an overflow that ends in the error handler.
                ajuste = Decimal.Truncate(mCONC("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                ' The fraction left over becomes AJUS. For example, TOTA 1234.56 with
                ' AJUSTE_anterior 0.30 sums to 1234.86, with whole part 1234 and AJUS 0.86. A sum
                ' of -10.40 truncates to -10 and leaves AJUS at -0.40.
                mCONC("AJUS").Total = mCONC("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - ajuste
                ' TOTA now holds only the whole amount. AJUS must be computed before this line,
                ' because it reads the untruncated TOTA.
                mCONC("TOTA").Total = ajuste
                ' Adding the fraction to DEDU makes deductions grow by exactly what was cut from
                ' net pay, so the totals stay consistent.
                mCONC("DEDU").Total += mCONC("AJUS").Total
            Else
                ' These are the same truncation steps applied to CHEQ for non-cash workers, with
                ' the same effect on AJUS and DEDU.
                ajuste = Decimal.Truncate(mCONC("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                mCONC("AJUS").Total = mCONC("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - ajuste
                mCONC("CHEQ").Total = ajuste
                mCONC("DEDU").Total += mCONC("AJUS").Total
            End If

        Catch exc As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the cash net pay to whole units and records the difference as concept REDO. Non-cash
    ''' workers are left untouched, including REDO and DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim redondeo As Double
        Dim redondeo2 As Double

        Try
            mCONC = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                ' Math.Round without a rounding mode rounds midpoints to the nearest even number,
                ' so 1234.5 becomes 1234 and 1235.5 becomes 1236.
                redondeo2 = Math.Round(mCONC("TOTA").Total, 0)
                ' The difference is the original amount minus the rounded one, so it is negative
                ' when rounding goes up: 1234.56 rounds to 1235 and gives -0.44.
                redondeo = mCONC("TOTA").Total - redondeo2
                ' The difference is rounded to cents to remove floating-point residue from the
                ' Double subtraction.
                redondeo = Math.Round(redondeo, 2)

                mCONC("REDO").Total = redondeo
                mCONC("TOTA").Total = redondeo2

                ' Adding REDO to DEDU keeps deductions in step with the changed net pay. Rounding
                ' up lowers DEDU, for example by 0.44; rounding down raises it.
                mCONC("DEDU").Total += mCONC("REDO").Total
            End If

        Catch exc As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's unjustified absence days within a cut window of the period and stores
    ''' the count in DIASF. A captured Cap1 takes precedence over the count.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim gdtFAL As DataRow()
        Dim strFiltro As String
        Dim dblDIAS As Integer
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim dteFecIniCorte, dteFecFinCorte As Date
        Dim mPERIODOc As CLS_PERIODO

        Try
            mTRABAJADORc = mTRABAJADOR
            mCONC = mCONCEPTOS
            mPERIODOc = mPERIODO
            ' The count starts at zero, and each matching table row adds one day.
            dblDIAS = 0

            If mCONC("DIASF").Capturado Then 'si contamos con ajuste manual

                mCONC("DIASF").Total = mCONC("DIASF").Cap1

            Else

                ' Counting happens only when PagoVigencia is exactly NO. Otherwise DIASF is not
                ' written and keeps its previous Cap1 and Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' A means an accumulated cut: the window comes from the cut dates of the
                    ' period instead of its own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then 'Si el corte es acumulado
                        dteFecIniCorte = mPERIODOc.FechaCorteInicial
                        dteFecFinCorte = mPERIODOc.FechaCorteFinal
                    Else
                        dteFecIniCorte = mPERIODOc.FechaInicial
                        dteFecFinCorte = mPERIODOc.FechaFinal
                    End If

                    'Si la fecha de ultimo movimiento se encuentra dentro del periodo
                    If (mTRABAJADORc.FechaUltimoMov >= dteFecIniCorte) And _
                        (mTRABAJADORc.FechaUltimoMov <= dteFecFinCorte) Then
                        ' A worker whose last movement falls inside the window is counted only
                        ' from that date on. For example, a window from day 1 to day 15 with the
                        ' last movement on day 10 counts days 10 to 15.
                        dteFecIniCorte = mTRABAJADORc.FechaUltimoMov
                    End If

                    'Obtenemos las faltas injustificadas del trabajador
                    strFiltro = "(cve146='" & mTRABAJADORc.Clave.Trim & "') and " & _
                                "(fha194>='" & Format(dteFecIniCorte, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(dteFecFinCorte, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='F')"


                    ' The filter matches rows by worker key in cve146, by date in fha194 within
                    ' the window with both bounds inclusive and written as dd/MM/yyyy text, and by
                    ' tipo F.
                    gdtFAL = gdtFALTAS.Select(strFiltro)
                    ' Each matching row counts as one day, so two rows on the same date count as
                    ' two days, and no rows give 0.
                    dblDIAS = gdtFAL.Length 'Se obtiene el total de los dias de falta

                    ' For payroll type 1 the count is capped at 6: 8 matching rows give 6, and 4
                    ' rows give 4.
                    If mTRABAJADORc.ClaveTipoNomina.Trim = "1" And dblDIAS > 6 Then
                        dblDIAS = 6
                    End If

                    ' The count goes into Cap1 as well as Total, so after this run Cap1 holds the
                    ' computed count while Capturado stays false.
                    mCONC("DIASF").Cap1 = dblDIAS
                    mCONC("DIASF").Total = dblDIAS

                End If

            End If

        Catch exc As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paternity leave days from gdtAUSENTISMOSc the same way unjustified absences are
    ''' counted, but with no PagoVigencia check and no cap of 6.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim gdtPPX As DataRow()
        Dim strFiltro As String
        Dim dblDIAS As Integer
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim dteFecIniCorte, dteFecFinCorte As Date
        Dim mPERIODOc As CLS_PERIODO

        Try
            mTRABAJADORc = mTRABAJADOR
            mCONC = mCONCEPTOS
            mPERIODOc = mPERIODO
            dblDIAS = 0

            If mCONC("DPXP").Capturado Then 'si contamos con ajuste manual
                ' A manual capture wins, and no table is read.
                mCONC("DPXP").Total = mCONC("DPXP").Cap1
            Else

                ' The window choice follows the absence cut setting, the same one used for
                ' unjustified absence days.
                If gPARAMS02.TipoCorteAusentismo = "A" Then 'Si el corte es acumulado
                    dteFecIniCorte = mPERIODOc.FechaCorteInicial
                    dteFecFinCorte = mPERIODOc.FechaCorteFinal
                Else
                    dteFecIniCorte = mPERIODOc.FechaInicial
                    dteFecFinCorte = mPERIODOc.FechaFinal
                End If

                'Si la fecha de ultimo movimiento se encuentra dentro del periodo
                If (mTRABAJADORc.FechaUltimoMov >= dteFecIniCorte) And _
                    (mTRABAJADORc.FechaUltimoMov <= dteFecFinCorte) Then
                    ' Days before the last movement of the worker are excluded, as in the
                    ' unjustified-absence count.
                    dteFecIniCorte = mTRABAJADORc.FechaUltimoMov
                End If

                strFiltro = "(cve146='" & mTRABAJADORc.Clave.Trim & "') and " & _
                            "(fha194>='" & Format(dteFecIniCorte, "dd/MM/yyyy") & "' and " & _
                            "fha194<='" & Format(dteFecFinCorte, "dd/MM/yyyy") & "') and " & _
                            "(tipo ='PP')" 'PP = Permiso por paternidad

                ' Rows with tipo PP for this worker inside the window are selected, and each row
                ' counts as one day.
                gdtPPX = gdtAUSENTISMOSc.Select(strFiltro)
                dblDIAS = gdtPPX.Length

                ' Cap1 and Total both receive the count, so a later run recomputes it unless
                ' Capturado is set.
                mCONC("DPXP").Cap1 = dblDIAS
                mCONC("DPXP").Total = dblDIAS

            End If

        Catch exc As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days and stores them in DINCAP. It uses the same manual
    ''' override, PagoVigencia gate, last-movement window and cap of 6 as the unjustified-absence
    ''' count.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim gdtFAL As DataRow()
        Dim strFiltro As String
        Dim dblDIAS As Integer
        Dim mTRABAJADORc As CLS_TRABAJADORc
        Dim dteFecIniCorte, dteFecFinCorte As Date
        Dim mPERIODOc As CLS_PERIODO

        Try
            mTRABAJADORc = mTRABAJADOR
            mCONC = mCONCEPTOS
            mPERIODOc = mPERIODO
            dblDIAS = 0

            If mCONC("DINCAP").Capturado Then 'si contamos con ajuste manual
                mCONC("DINCAP").Total = mCONC("DINCAP").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The window choice follows the incapacity cut setting, which is separate from
                    ' the absence setting and can differ from it.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then 'Si el corte es acumulado
                        dteFecIniCorte = mPERIODOc.FechaCorteInicial
                        dteFecFinCorte = mPERIODOc.FechaCorteFinal
                    Else
                        dteFecIniCorte = mPERIODOc.FechaInicial
                        dteFecFinCorte = mPERIODOc.FechaFinal
                    End If

                    'Si la fecha de ultimo movimiento se encuentra dentro del periodo
                    If (mTRABAJADORc.FechaUltimoMov >= dteFecIniCorte) And _
                        (mTRABAJADORc.FechaUltimoMov <= dteFecFinCorte) Then
                        dteFecIniCorte = mTRABAJADORc.FechaUltimoMov
                    End If

                    'Obtenemos las incapacidades por enfermedad general del trabajador
                    strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADORc.Clave.Trim & "') and " & _
                                "(FECHA>='" & Format(dteFecIniCorte, "dd/MM/yyyy") & "' and " & _
                                "FECHA<='" & Format(dteFecFinCorte, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='I') and " & _
                                "(clasificacion = 'E')"

                    gdtFAL = gdtINCAPACIDADES.Select(strFiltro)
                    dblDIAS = gdtFAL.Length 'Se obtiene el total de los dias de incapacidad

                    ' Payroll type 1 is capped at 6 incapacity days here too, so 9 matching rows
                    ' give 6.
                    If mTRABAJADORc.ClaveTipoNomina.Trim = "1" And dblDIAS > 6 Then
                        dblDIAS = 6
                    End If

                    ' The capped count goes into Cap1 and Total. When PagoVigencia is not NO,
                    ' neither is written.
                    mCONC("DINCAP").Cap1 = dblDIAS
                    mCONC("DINCAP").Total = dblDIAS

                End If

            End If

        Catch exc As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & exc.Message)
        End Try
    End Function

End Class
