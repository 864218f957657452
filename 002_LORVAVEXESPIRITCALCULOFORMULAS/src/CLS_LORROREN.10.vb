' Computes payroll deduction concepts for one worker in one period, with each method reading and
' writing entries of a concept collection keyed by code strings such as "66", "77", "TOTA" or
' "DEDU". The methods return nothing useful. Their result is the Total, and sometimes the Cap1,
' that they store back into the shared collection, so later methods see earlier writes. Most
' follow one pattern: when an entry is marked Capturado, its Total is taken from Cap1, and
' otherwise it is left as it was. A few compute amounts from salary, the period's place in a
' bimester, annual accumulations or a stored overdraft lookup, and the last two move the
' fractional part of the net pay into an adjustment or rounding concept and add it to DEDU. Every
' method catches any exception, shows its message in a message box prefixed with a method name,
' and carries on.
Imports System.Security.Cryptography
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.DBACCESS
Imports LORVAVEX.LOGIC_STATEMENT
Imports System.Net.Mail
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb

Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

    '************************************************************************************************************
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 66 depends on the Total of concept 56 already held in the collection, so 56 must
        ' be calculated before this method runs. When 56 is zero, 66 is forced to zero and nothing
        ' else is evaluated.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            If CONCEPTOS("56").Total = 0 Then
                CONCEPTOS("66").Total = 0
                Exit Function
            End If
            ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3, in that order. If
            ' all three are zero, the final branch stores Cap1, which gives zero.
            If CONCEPTOS("66").Capturado Then
                If CONCEPTOS("66").Cap1 <> 0 Then
                    CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                ElseIf CONCEPTOS("66").Cap2 <> 0 Then
                    CONCEPTOS("66").Total = CONCEPTOS("66").Cap2
                ElseIf CONCEPTOS("66").Cap3 <> 0 Then
                    CONCEPTOS("66").Total = CONCEPTOS("66").Cap3
                Else
                    CONCEPTOS("66").Total = CONCEPTOS("66").Cap1
                End If
            Else

                ' Without a capture, the amount comes from the policy value in gPARAMS02 and from
                ' what ANUALES already holds for this concept in the current bimester. Once that
                ' accumulation reaches the policy value, nothing more is charged.
                If ANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    ' On the last period of the bimester only the remaining difference is charged,
                    ' so the bimester sums exactly to the policy. For example, a policy of 300
                    ' with 225 accumulated gives 75, and with 260 accumulated gives 40.
                    If PERIODO.IsBimestreFin Then
                        CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES("66").AcumuladoBimestral
                    Else
                        ' Earlier periods charge an even share that ignores the accumulation. For
                        ' example, a policy of 300 over 4 periods gives 75 per period.
                        CONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit / PERIODO.PeriodosBimestre
                    End If
                Else
                    CONCEPTOS("66").Total = 0
                End If

            End If
        Catch ex As Exception
            ' Any failure, such as a key missing from either collection, is shown and swallowed,
            ' and Totals written before the failure stay in place.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function
    '************************************************************************************************************
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured entry copies Cap1 into Total. If the entry is not captured, Total is not
        ' touched here and keeps whatever value the collection already had. The methods below
        ' repeat this rule for their own codes.
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("67").Capturado Then CONCEPTOS("67").Total = CONCEPTOS("67").Cap1
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same Cap1 copy rule, applied to key 68 only.
            If CONCEPTOS("68").Capturado Then CONCEPTOS("68").Total = CONCEPTOS("68").Cap1
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' 68A is a key separate from 68 and gets its own copy of the rule.
            If CONCEPTOS("68A").Capturado Then CONCEPTOS("68A").Total = CONCEPTOS("68A").Cap1
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Key 69 is also written by d_69_NotasConsumo_ with the identical rule, so either
            ' method produces the same Total.
            If CONCEPTOS("69").Capturado Then CONCEPTOS("69").Total = CONCEPTOS("69").Cap1
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("70").Capturado Then CONCEPTOS("70").Total = CONCEPTOS("70").Cap1
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("71D").Capturado Then CONCEPTOS("71D").Total = CONCEPTOS("71D").Cap1
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same Cap1 copy rule for key 72.
            If CONCEPTOS("72").Capturado Then CONCEPTOS("72").Total = CONCEPTOS("72").Cap1
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Key 73 is also written by d_73_CuotaEMME_ with the identical rule.
            If CONCEPTOS("73").Capturado Then CONCEPTOS("73").Total = CONCEPTOS("73").Cap1
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("74").Capturado Then CONCEPTOS("74").Total = CONCEPTOS("74").Cap1
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("75").Capturado Then CONCEPTOS("75").Total = CONCEPTOS("75").Cap1
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' A capture overrides the automatic calculation completely.
            If CONCEPTOS("77").Capturado Then
                CONCEPTOS("77").Total = CONCEPTOS("77").Cap1
            Else
                ' The automatic amount applies only to worker types whose trimmed text starts with
                ' SM. For any other type, or for an SM worker in a company other than 001, 002 or
                ' 004, Total is left untouched.
                If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "002" Then
                        ' The amount is 5% of the daily salary times the Total of DNOM already in
                        ' the collection, so DNOM must be computed first. For example, a salary of
                        ' 400 with DNOM 7 gives 400 * 0.05 * 7 = 140.
                        CONCEPTOS("77").Total = TRABAJADOR.SueldoDiario * 0.05 * CONCEPTOS("DNOM").Total
                    End If
                    If TRABAJADOR.ClaveCompania.Trim = "004" Then
                        ' Company 004 gets a fixed amount of 284, regardless of salary or DNOM.
                        CONCEPTOS("77").Total = 284
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("78").Capturado Then CONCEPTOS("78").Total = CONCEPTOS("78").Cap1
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same Cap1 copy rule for key 78A, which is kept apart from key 78.
            If CONCEPTOS("78A").Capturado Then CONCEPTOS("78A").Total = CONCEPTOS("78A").Cap1
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("79").Capturado Then CONCEPTOS("79").Total = CONCEPTOS("79").Cap1
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("80").Capturado Then CONCEPTOS("80").Total = CONCEPTOS("80").Cap1
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same Cap1 copy rule for key 81.
            If CONCEPTOS("81").Capturado Then CONCEPTOS("81").Total = CONCEPTOS("81").Cap1
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("82").Capturado Then CONCEPTOS("82").Total = CONCEPTOS("82").Cap1
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("83").Capturado Then CONCEPTOS("83").Total = CONCEPTOS("83").Cap1
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same Cap1 copy rule for key 84. Key 84A is handled by the next method.
            If CONCEPTOS("84").Capturado Then CONCEPTOS("84").Total = CONCEPTOS("84").Cap1
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("84A").Capturado Then CONCEPTOS("84A").Total = CONCEPTOS("84A").Cap1
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    '---------------------------
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Writes key 69, the same entry as d_69_DESCUENTO_TIENDA_.
            If CONCEPTOS("69").Capturado Then CONCEPTOS("69").Total = CONCEPTOS("69").Cap1
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Writes key 73, the same entry as d_73_CUOTA_REPOSICION_EQ_.
            If CONCEPTOS("73").Capturado Then CONCEPTOS("73").Total = CONCEPTOS("73").Cap1
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************

    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Total is reset first, so an uncaptured entry, or a capture with both Cap1 and Cap2
            ' zero, yields zero rather than an earlier value. This differs from the Cap1 copy
            ' methods, which leave Total alone. Key 77 is shared with
            ' d_77_CUOTA_SINDICAL_MUSICOS_.
            CONCEPTOS("77").Total = 0
            If CONCEPTOS("77").Capturado Then
                If CONCEPTOS("77").Cap1 <> 0 Then
                    ' Cap1 counts hours, each charged at one eighth of the daily salary. For
                    ' example, a salary of 400 and 3 hours give 50 * 3 = 150.
                    CONCEPTOS("77").Total = (TRABAJADOR.SueldoDiario / 8) * CONCEPTOS("77").Cap1
                End If
                ' Cap2 is a direct amount. Because it is checked second, it replaces the
                ' hour-based value when both are nonzero.
                If CONCEPTOS("77").Cap2 <> 0 Then
                    CONCEPTOS("77").Total = CONCEPTOS("77").Cap2
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    '-------------------------

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("85").Capturado Then CONCEPTOS("85").Total = CONCEPTOS("85").Cap1
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same Cap1 copy rule for key 86.
            If CONCEPTOS("86").Capturado Then CONCEPTOS("86").Total = CONCEPTOS("86").Cap1
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("87").Capturado Then CONCEPTOS("87").Total = CONCEPTOS("87").Cap1
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same Cap1 copy rule for key 90. The next method applies it to key 91.
            If CONCEPTOS("90").Capturado Then CONCEPTOS("90").Total = CONCEPTOS("90").Cap1
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************


    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("91").Capturado Then CONCEPTOS("91").Total = CONCEPTOS("91").Cap1
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ua As Double
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' The stored overdraft for this worker key, current sequence and period key is fetched
            ' through CLS_CONCEPTO and written into both Cap1 and Total. This happens
            ' unconditionally, so any captured value for 99 is overwritten on every run.
            CONCEPTOS("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, PERIODO.Clave)
            CONCEPTOS("99").Total = CONCEPTOS("99").Cap1
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim otmp As Integer
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Cash payments adjust TOTA, and all other payment types adjust CHEQ. The comparison
            ' is made after trimming and is case-insensitive.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Net pay plus the worker's carried-over AJUSTE_anterior is truncated toward zero
                ' to whole units. For example, 1234.56 + 0.30 = 1234.86 gives 1234. A sum outside
                ' the Integer range makes CInt throw before any Total is written, so nothing
                ' changes.
                otmp = CInt(Decimal.Truncate(CDec(CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                ' The dropped fraction, 0.86 in the example, becomes AJUS and is added to DEDU, so
                ' the deductions absorb exactly what was cut from the net. For a negative sum such
                ' as -5.4, truncation gives -5 and AJUS is -0.4.
                CONCEPTOS("AJUS").Total = CONCEPTOS("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - otmp
                CONCEPTOS("TOTA").Total = otmp
                CONCEPTOS("DEDU").Total += CONCEPTOS("AJUS").Total
            Else
                ' The same truncate, split and add-to-DEDU steps, applied to CHEQ.
                otmp = CInt(Decimal.Truncate(CDec(CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                CONCEPTOS("AJUS").Total = CONCEPTOS("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - otmp
                CONCEPTOS("CHEQ").Total = otmp
                CONCEPTOS("DEDU").Total += CONCEPTOS("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' NO holds the rounded net and SE the amount removed from it.
        Dim NO As Double
        Dim SE As Double
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only cash payments are rounded, and for other payment types no Total changes.
            ' Because d_AJUS_AJUSTES_ also leaves the cash TOTA whole, running it before this
            ' method leaves REDO at zero.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with no mode rounds halves to the even neighbor. For example, 1234.56
                ' gives 1235, 1234.50 gives 1234 and 1235.50 gives 1236.
                NO = Math.Round(CONCEPTOS("TOTA").Total, 0)
                SE = CONCEPTOS("TOTA").Total - NO
                ' The difference is rounded to two places to drop binary fraction noise. For
                ' 1234.56 it is -0.44, so REDO is negative when TOTA was rounded up, and adding it
                ' to DEDU mirrors exactly the amount removed from TOTA.
                SE = Math.Round(SE, 2)
                CONCEPTOS("REDO").Total = SE
                CONCEPTOS("TOTA").Total = NO
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
            End If
        Catch ex As Exception
            ' A failure is shown and swallowed. Because TOTA is written only after REDO is set, an
            ' exception thrown earlier in the block leaves both unchanged.
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    '***********************************************************************************************************

End Class
