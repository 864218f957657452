' Deduction formulas for a payroll calculation. Each one writes the Total of one concept in a
' shared concept collection keyed by code strings such as "66" or "AJUS". Most methods apply only
' a manually captured amount: they copy Cap1 into Total when Capturado is set and otherwise leave
' Total as it arrived. A few compute amounts instead: a bimonthly insurance charge checked against
' accumulated amounts, union dues by company, unworked hours, an overdraft lookup, and two net-pay
' adjustments that move a fraction from TOTA or CHEQ into DEDU. No return value is assigned, so
' results travel only through the collection. The net-pay adjustments rely on TOTA, CHEQ and DEDU
' already being filled.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.Modular

Partial Public Class CLS_RENBERO : Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 66 from the current concepts and from mANUALES, whose entry "66" supplies
    ''' AcumuladoBimestral, the amount already charged in the bimester. Precedence is: no amount in
    ''' 56 forces zero, then a captured amount, then the pro-rated gPARAMS02.PolizaSeguroInfonavit
    ''' charge.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Any exception raised inside, such as from a lookup or from arithmetic, is shown in a
        ' message box prefixed with the method name and then swallowed. The caller goes on with
        ' whatever Totals were set before the failure. Every method here uses this same pattern.
        Try
            Dim T = mTRABAJADOR
            Dim P = mPERIODO
            Dim c = mCONCEPTOS
            Dim a = mANUALES

            ' This check runs before the captured branch, so a captured amount for 66 is discarded
            ' whenever concept 56 totals zero.
            If c("56").Total = 0 Then
                c("66").Total = 0
                Exit Function
            End If

            ' The captured values are tried in the order Cap1, Cap2, Cap3, and the first non-zero
            ' one wins; e.g. Cap1 0, Cap2 120 and Cap3 50 give 120.
            If c("66").Capturado = True Then
                If c("66").Cap1 <> 0 Then
                    c("66").Total = c("66").Cap1
                    Exit Function
                End If

                If c("66").Cap2 <> 0 Then
                    c("66").Total = c("66").Cap2
                    Exit Function
                End If

                If c("66").Cap3 <> 0 Then
                    c("66").Total = c("66").Cap3
                    Exit Function
                End If
                ' Reached only when all three captured values are zero, so Total becomes zero and
                ' the computed charge below is skipped.
                c("66").Total = c("66").Cap1
                Exit Function
            End If

            ' Once the accumulated amount reaches or passes the policy amount, nothing more is
            ' charged this period.
            If a("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                ' On the last period of the bimester the shortfall is charged, so the bimester
                ' adds up to the policy amount. For example, policy 100 with 75 accumulated
                ' charges 25, and with only 50 accumulated it charges 50.
                If P.IsBimestreFin = True Then
                    c("66").Total = gPARAMS02.PolizaSeguroInfonavit - a("66").AcumuladoBimestral
                Else
                    ' Before the last period a flat share is charged regardless of the accumulated
                    ' amount; e.g. policy 100 over PeriodosBimestre 4 gives 25 per period.
                    c("66").Total = gPARAMS02.PolizaSeguroInfonavit / P.PeriodosBimestre
                End If
            Else
                c("66").Total = 0
            End If

        Catch ex As Exception : MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Like most methods here, only a captured amount is applied. An uncaptured concept keeps its
    ''' incoming Total instead of being reset to zero.
    ''' </summary>
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            ' Cap2 and Cap3 are ignored, and a captured Cap1 of zero still sets Total to zero.
            If c("67").Capturado Then : c("67").Total = c("67").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("68").Capturado Then : c("68").Total = c("68").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("68A").Capturado Then : c("68A").Total = c("68A").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 69, the same entry that d_69_NotasConsumo_ writes.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("69").Capturado Then : c("69").Total = c("69").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("70").Capturado Then : c("70").Total = c("70").Cap1 : Exit Function : End If


        Catch ex As Exception : MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                     , ByVal mPERIODO As CLS_PERIODO _
                                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("71D").Capturado Then : c("71D").Total = c("71D").Cap1 : Exit Function : End If


        Catch ex As Exception : MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("72").Capturado Then : c("72").Total = c("72").Cap1 : Exit Function : End If


        Catch ex As Exception : MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 73, the same entry that d_73_CuotaEMME_ writes.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                      , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("73").Capturado Then : c("73").Total = c("73").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("74").Capturado Then : c("74").Total = c("74").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("75").Capturado Then : c("75").Total = c("75").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 77, which d_77_HrsNoLaboradas_ also writes, so whichever of the two runs
    ''' later determines the Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS
            Dim T = mTRABAJADOR

            ' A captured amount takes precedence over the company formulas below.
            If c("77").Capturado Then : c("77").Total = c("77").Cap1 : Exit Function : End If

            ' Applies only to workers whose trimmed TipoTrabajador starts with "SM". Mid on a
            ' shorter string returns the characters there are rather than failing.
            If Mid(T.TipoTrabajador.Trim, 1, 2) = "SM" Then
                ' Companies 001 and 002 pay 5% of the daily wage per unit of DNOM; e.g.
                ' SueldoDiario 400 and DNOM 7 give 400 × 0.05 × 7 = 140.
                If T.ClaveCompania.Trim = "001" Or T.ClaveCompania.Trim = "002" Then c("77").Total = T.SueldoDiario * 0.05 * c("DNOM").Total
                ' Company 004 gets a flat 284. For other company codes, and for workers outside
                ' "SM", Total is left as it came in.
                If T.ClaveCompania.Trim = "004" Then c("77").Total = 284
            End If

        Catch ex As Exception : MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                               , ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("78").Capturado Then : c("78").Total = c("78").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                       , ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("78A").Capturado Then : c("78A").Total = c("78A").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                      , ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("79").Capturado Then : c("79").Total = c("79").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                             , ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("80").Capturado Then : c("80").Total = c("80").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                 , ByVal mPERIODO As CLS_PERIODO _
                                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("81").Capturado Then : c("81").Total = c("81").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("82").Capturado Then : c("82").Total = c("82").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                         , ByVal mPERIODO As CLS_PERIODO _
                                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("83").Capturado Then : c("83").Total = c("83").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                   , ByVal mPERIODO As CLS_PERIODO _
                                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("84").Capturado Then : c("84").Total = c("84").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("84A").Capturado Then : c("84A").Total = c("84A").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured rule on concept 69 as d_69_DESCUENTO_TIENDA_, so both methods write the same
    ''' entry.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("69").Capturado Then : c("69").Total = c("69").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured rule on concept 73 as d_73_CUOTA_REPOSICION_EQ_, so both methods write the
    ''' same entry.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                              , ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("73").Capturado Then : c("73").Total = c("73").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS
            Dim T = mTRABAJADOR

            ' Reset first, so an uncaptured concept ends at zero, unlike the captured-only
            ' methods.
            c("77").Total = 0
            If c("77").Capturado Then
                ' Cap1 holds hours, charged at an hourly rate of SueldoDiario / 8; e.g. a daily
                ' wage of 400 and 3 hours give 50 × 3 = 150.
                If c("77").Cap1 <> 0 Then : c("77").Total = (T.SueldoDiario / 8) * c("77").Cap1 : End If
                ' Checked after Cap1, so a non-zero Cap2 amount overrides the hours calculation;
                ' Cap1 3 with Cap2 200 gives 200.
                If c("77").Cap2 <> 0 Then : c("77").Total = c("77").Cap2 : End If
            End If


        Catch ex As Exception : MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("85").Capturado Then : c("85").Total = c("85").Cap1 : Exit Function : End If

        Catch ex As Exception : MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("86").Capturado Then : c("86").Total = c("86").Cap1 : Exit Function : End If


        Catch ex As Exception : MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("87").Capturado Then : c("87").Total = c("87").Cap1 : Exit Function : End If
        Catch ex As Exception : MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("90").Capturado Then : c("90").Total = c("90").Cap1 : Exit Function : End If


        Catch ex As Exception : MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured rule as d_90_DESC_ANTICIPO_NOMINA_, but on concept 91.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            If c("91").Capturado Then : c("91").Total = c("91").Cap1 : Exit Function : End If


        Catch ex As Exception : MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado. The overdraft amount is fetched on every call and written into Cap1,
    ''' overwriting any captured value.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                          , ByVal mPERIODO As CLS_PERIODO _
                                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS


            ' Looked up by the worker's trimmed Clave, the period's SecuenciaActual and the period
            ' Clave.
            c("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim _
                                                         , mPERIODO.SecuenciaActual _
                                                         , mPERIODO.Clave)


            ' Total mirrors the fetched value, so a zero lookup gives a zero deduction.
            c("99").Total = c("99").Cap1


        Catch ex As Exception : MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds AJUSTE_anterior to net pay, keeps the whole part as pay, and books the remaining
    ''' fraction as AJUS added into DEDU.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                       , ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim c = mCONCEPTOS
            ' U is an Integer, so a net amount outside the Integer range makes the assignment
            ' throw, and the handler below reports it.
            Dim U As Integer

            ' TipoPago is trimmed and upper-cased before comparing, so "efectivo" or " Efectivo "
            ' take this branch. Every other payment type adjusts CHEQ instead of TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Decimal.Truncate drops the fraction toward zero. For example, TOTA 1234.56 and
                ' AJUSTE_anterior 0.30 give U = 1234, AJUS 0.86, TOTA 1234, and DEDU raised by
                ' 0.86. A negative sum such as -10.40 truncates to -10, leaving AJUS at -0.40.
                U = Decimal.Truncate(c("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)
                c("AJUS").Total = c("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - U
                c("TOTA").Total = U
                ' Adds the fraction removed from net pay to DEDU, so the lowered net amount and
                ' the raised deductions move together.
                c("DEDU").Total += c("AJUS").Total
            Else
                ' The same truncation, applied to CHEQ for non-cash payments.
                U = Decimal.Truncate(c("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)
                c("AJUS").Total = c("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - U
                c("CHEQ").Total = U
                c("DEDU").Total += c("AJUS").Total
            End If



        Catch ex As Exception : MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rounds cash net pay to a whole unit and books the difference as REDO in DEDU. Other payment
    ''' types are left alone, and REDO is not written for them.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim c = mCONCEPTOS

            ' u and v are Double, so the difference is computed in floating point.
            Dim u, v As Double

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round without a MidpointRounding argument rounds halves to even; e.g.
                ' 1234.56 gives 1235 and 1234.50 gives 1234.
                u = Math.Round(c("TOTA").Total, 0)
                ' The difference can be negative: 1234.56 - 1235 gives -0.44, which then lowers
                ' DEDU.
                v = c("TOTA").Total - u
                ' Rounding to cents removes the floating-point residue left by the Double
                ' subtraction.
                v = Math.Round(v, 2)
                c("REDO").Total = v
                c("TOTA").Total = u
                ' If d_AJUS_AJUSTES_ has already made TOTA whole, REDO comes out as zero here.
                c("DEDU").Total += c("REDO").Total
            End If

        Catch ex As Exception : MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

End Class
