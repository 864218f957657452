' Payroll formula routines for one worker and one period, each filling in one concept of the
' shared concept collection, which is keyed by concept code. Results are written into that
' collection in place rather than returned. Most routines copy a manually captured amount (Cap1)
' into Total. Others compute amounts from the worker's salary, from a sobregiro lookup, or from
' counts of absence and incapacity rows in global DataTables filtered by a date window. AJUS and
' REDO read TOTA, CHEQ and DEDU, so they only make sense after those totals have been computed.
' Every routine catches its own exceptions, shows the message with the routine name, and leaves
' any unwritten totals as they were.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.LOGIC
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.OPERACION
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CAPTURA.LOGIC
Imports LORVAVEX.ESPIRIT.CAPTURA.CLASES
Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pattern for a captured deduction: when concept 75 was captured, Total becomes Cap1. When it
    ''' was not captured, nothing is written, so Total keeps whatever value it already had. The
    ''' worker and period arguments are not read.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            ' A failure here, such as a lookup or property error, is caught below, so the run
            ' continues with Total unchanged.
            If mvarCONCEPTOS.Item("75").Capturado Then
                mvarCONCEPTOS.Item("75").Total = mvarCONCEPTOS.Item("75").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 77 is also written by d_77_HrsNoLaboradas_, so if both run, the later one decides
    ''' the final Total.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_Local As CLS_TRABAJADORc
        Try
            mvarCONCEPTOS = mCONCEPTOS
            mTRABAJADOR_Local = mTRABAJADOR

            If mvarCONCEPTOS.Item("77").Capturado Then
                mvarCONCEPTOS.Item("77").Total = mvarCONCEPTOS.Item("77").Cap1
            Else
                ' Mid takes the first two characters of the trimmed type. A type shorter than two
                ' characters simply fails to match "SM".
                If Mid(mTRABAJADOR_Local.TipoTrabajador.Trim, 1, 2) = "SM" Then

                    ' Percentage case: 5% of the daily salary times the DNOM total. For example,
                    ' SueldoDiario 300 and DNOM 7 give 300 * 0.05 * 7 = 105. DNOM must already be
                    ' computed for this to be meaningful.
                    If mTRABAJADOR_Local.ClaveCompania.Trim = "001" Or mTRABAJADOR_Local.ClaveCompania.Trim = "002" Then
                        mvarCONCEPTOS.Item("77").Total = mTRABAJADOR_Local.SueldoDiario * 0.05 * mvarCONCEPTOS.Item("DNOM").Total
                    End If

                    ' Company 004 gets a fixed amount regardless of salary or days. SM workers of
                    ' any other company get no assignment, and neither do non-SM workers, so their
                    ' Total is left untouched.
                    If mTRABAJADOR_Local.ClaveCompania.Trim = "004" Then
                        mvarCONCEPTOS.Item("77").Total = 284
                    End If

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_78 through d_84A follow the concept-75 pass-through, each on its own key, which is the
    ''' code embedded in the method name.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("78").Capturado Then
                mvarCONCEPTOS.Item("78").Total = mvarCONCEPTOS.Item("78").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Key "78A" is separate from "78", so the two concepts never overwrite each other.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("78A").Capturado Then
                mvarCONCEPTOS.Item("78A").Total = mvarCONCEPTOS.Item("78A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("79").Capturado Then
                mvarCONCEPTOS.Item("79").Total = mvarCONCEPTOS.Item("79").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("80").Capturado Then
                mvarCONCEPTOS.Item("80").Total = mvarCONCEPTOS.Item("80").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("81").Capturado Then
                mvarCONCEPTOS.Item("81").Total = mvarCONCEPTOS.Item("81").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("82").Capturado Then
                mvarCONCEPTOS.Item("82").Total = mvarCONCEPTOS.Item("82").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("83").Capturado Then
                mvarCONCEPTOS.Item("83").Total = mvarCONCEPTOS.Item("83").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("84").Capturado Then
                mvarCONCEPTOS.Item("84").Total = mvarCONCEPTOS.Item("84").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("84A").Capturado Then
                mvarCONCEPTOS.Item("84A").Total = mvarCONCEPTOS.Item("84A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pass-through for concept 69.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("69").Capturado Then
                mvarCONCEPTOS.Item("69").Total = mvarCONCEPTOS.Item("69").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same captured-only pass-through for concept 73.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("73").Capturado Then
                mvarCONCEPTOS.Item("73").Total = mvarCONCEPTOS.Item("73").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Hours-not-worked version of concept 77, sharing the key with the union-dues routine above.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Hrs No Laboradas

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_Local As CLS_TRABAJADORc

        Try
            mvarCONCEPTOS = mCONCEPTOS
            mTRABAJADOR_Local = mTRABAJADOR
            ' Reset first, so an uncaptured concept ends at 0 here instead of keeping an earlier
            ' value.
            mvarCONCEPTOS.Item("77").Total = 0
            If mvarCONCEPTOS.Item("77").Capturado Then
                ' Cap1 is read as hours and priced at one eighth of the daily salary. For example,
                ' SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                If mvarCONCEPTOS.Item("77").Cap1 <> 0 Then
                    mvarCONCEPTOS.Item("77").Total = mTRABAJADOR_Local.SueldoDiario / 8 * mvarCONCEPTOS.Item("77").Cap1
                End If
                ' Cap2 is a direct amount. It is assigned after the hours calculation, so when
                ' both are non-zero Cap2 wins: Cap1 3 and Cap2 90 end with Total 90.
                If mvarCONCEPTOS.Item("77").Cap2 <> 0 Then
                    mvarCONCEPTOS.Item("77").Total = mvarCONCEPTOS.Item("77").Cap2
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' d_85 through d_91 are again captured-only pass-throughs. d_90 and d_91 share wording in
    ''' their names but write different keys.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("85").Capturado Then
                mvarCONCEPTOS.Item("85").Total = mvarCONCEPTOS.Item("85").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("86").Capturado Then
                mvarCONCEPTOS.Item("86").Total = mvarCONCEPTOS.Item("86").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("87").Capturado Then
                mvarCONCEPTOS.Item("87").Total = mvarCONCEPTOS.Item("87").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("90").Capturado Then
                mvarCONCEPTOS.Item("90").Total = mvarCONCEPTOS.Item("90").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If mvarCONCEPTOS.Item("91").Capturado Then
                mvarCONCEPTOS.Item("91").Total = mvarCONCEPTOS.Item("91").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sobregiro is always recomputed, even when concept 99 was captured, so any captured Cap1 is
    ''' replaced. The With blocks add nothing, since every member is fully qualified.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ua As Double
        Try
            mvarCONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                With mPERIODO
                    ' The lookup is keyed by the trimmed worker key plus the period's current
                    ' sequence and key. Its result is stored in Cap1 and then mirrored into Total.
                    mvarCONCEPTOS.Item("99").Cap1 _
                    = CLS_CONCEPTO.GetSobreGiro( _
                                    mTRABAJADOR.Clave.Trim, _
                                    mPERIODO.SecuenciaActual, _
                                    mPERIODO.Clave)
                    mvarCONCEPTOS.Item("99").Total = mvarCONCEPTOS.Item("99").Cap1

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Carries the fractional part of the net pay forward as an adjustment, leaving a whole-number
    ''' net. The previous adjustment is added back first.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Total As Integer

        Try
            mvarCONCEPTOS = mCONCEPTOS

            ' Trim then UCase, so " efectivo " also matches. Any other pay type, including empty,
            ' takes the CHEQ branch.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Decimal.Truncate drops the fraction toward zero. For example, TOTA 1234.75 plus
                ' a previous adjustment of 0.10 gives 1234.85, so Total becomes 1234. For -3.4 it
                ' gives -3. Values outside the Int32 range make Convert.ToInt32 throw, and that
                ' error is caught below.
                Total = Convert.ToInt32(Decimal.Truncate(CDec(mvarCONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                ' The fraction that was removed becomes AJUS: 1234.85 - 1234 = 0.85, or -0.4 in
                ' the negative case.
                mvarCONCEPTOS.Item("AJUS").Total = (mvarCONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior) - Total

                mvarCONCEPTOS.Item("TOTA").Total = Total
                ' The amount taken off the net is added to DEDU, so net plus deductions keep the
                ' same sum.
                mvarCONCEPTOS.Item("DEDU").Total += mvarCONCEPTOS.Item("AJUS").Total
            Else
                ' Same truncation for non-cash pay, applied to CHEQ instead of TOTA. For example,
                ' CHEQ 980.30 with no previous adjustment becomes 980 with AJUS 0.30.
                Total = Convert.ToInt32(Decimal.Truncate(CDec(mvarCONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                mvarCONCEPTOS.Item("AJUS").Total = (mvarCONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior) - Total

                mvarCONCEPTOS.Item("CHEQ").Total = Total
                mvarCONCEPTOS.Item("DEDU").Total += mvarCONCEPTOS.Item("AJUS").Total
            End If


        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds cash net pay to whole units and books the difference as REDO. Non-cash workers are
    ''' left untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mvarREDONDEO As Double
        Dim Total As Double

        Try
            mvarCONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with no mode uses banker's rounding, so 1234.5 rounds to 1234 while
                ' 1235.5 rounds to 1236.
                Total = Math.Round(mvarCONCEPTOS.Item("TOTA").Total, 0)
                ' The difference can be negative. For example, TOTA 1234.56 rounds to 1235, giving
                ' REDO -0.44, and that amount is added to DEDU. If TOTA is already whole, for
                ' instance after AJUS, REDO is 0.
                mvarREDONDEO = mvarCONCEPTOS.Item("TOTA").Total - Total
                mvarREDONDEO = Math.Round(mvarREDONDEO, 2)
                mvarCONCEPTOS.Item("REDO").Total = mvarREDONDEO
                mvarCONCEPTOS.Item("TOTA").Total = Total
                mvarCONCEPTOS.Item("DEDU").Total += mvarCONCEPTOS.Item("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified-absence rows for the worker in the relevant date window, unless the
    ''' amount was captured. When PagoVigencia is not "NO", nothing is written at all.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lFECHAINICIAL As Date
        Dim lFECHAFINAL As Date
        Dim vNumeroDias As Integer
        Dim mvarPERIODO As CLS_PERIODO
        Dim drFALTAS() As DataRow
        Dim vFiltro As String
        Dim mTRABAJADOR_LOCAL As CLS_TRABAJADORc

        Try
            mTRABAJADOR_LOCAL = mTRABAJADOR
            mvarCONCEPTOS = mCONCEPTOS
            mvarPERIODO = mPERIODO
            vNumeroDias = 0
            If mvarCONCEPTOS.Item("DIASF").Capturado Then
                mvarCONCEPTOS.Item("DIASF").Total = mvarCONCEPTOS.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteAusentismo "A" uses the period's cut-off dates. Any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFECHAINICIAL = mvarPERIODO.FechaCorteInicial
                        lFECHAFINAL = mvarPERIODO.FechaCorteFinal
                    Else
                        lFECHAINICIAL = mvarPERIODO.FechaInicial
                        lFECHAFINAL = mvarPERIODO.FechaFinal
                    End If
                    ' When the worker's last movement falls inside the window, counting starts
                    ' there. For example, a window from 01/03 to 15/03 with a movement on 10/03
                    ' counts only 10/03 to 15/03. A movement outside the window leaves the window
                    ' unchanged.
                    If mTRABAJADOR_LOCAL.FechaUltimoMov >= lFECHAINICIAL And _
                        mTRABAJADOR_LOCAL.FechaUltimoMov <= lFECHAFINAL Then
                        lFECHAINICIAL = mTRABAJADOR_LOCAL.FechaUltimoMov
                    End If

                    ' DataTable.Select expression on the worker key, the date column (with dates
                    ' written as dd/MM/yyyy literals) and type F. Each matching row adds one to
                    ' the count.
                    vFiltro = "(cve146='" & mTRABAJADOR_LOCAL.Clave.Trim & _
                                "') and (fha194>='" & Format(lFECHAINICIAL, "dd/MM/yyyy") & _
                                "' and fha194<='" & Format(lFECHAFINAL, "dd/MM/yyyy") & _
                                "') and (tipo ='F')"
                    drFALTAS = gdtFALTAS.Select(vFiltro)
                    vNumeroDias = drFALTAS.Length
                    ' Payroll type "1" is capped at 6. For example, 8 matching rows give 6, while
                    ' 4 rows stay 4. Other payroll types are uncapped.
                    If mTRABAJADOR_LOCAL.ClaveTipoNomina.Trim = "1" And _
                       vNumeroDias > 6 Then
                        vNumeroDias = 6
                    End If
                    ' Both Cap1 and Total hold the count, so later formulas can read either.
                    mvarCONCEPTOS.Item("DIASF").Cap1 = vNumeroDias
                    mvarCONCEPTOS.Item("DIASF").Total = vNumeroDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paternity-leave days come from the absences table with type PP. Unlike the other counters,
    ''' this routine has no PagoVigencia gate and no cap of 6.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lFECHAINICIAL As Date
        Dim lFECHAFINAL As Date
        Dim vNumeroDias As Integer
        Dim mvarPERIODO As CLS_PERIODO
        Dim drFALTAS() As DataRow
        Dim vFiltro As String
        Dim mTRABAJADOR_LOCAL As CLS_TRABAJADORc

        Try
            mTRABAJADOR_LOCAL = mTRABAJADOR
            mvarCONCEPTOS = mCONCEPTOS
            mvarPERIODO = mPERIODO
            vNumeroDias = 0
            If mvarCONCEPTOS.Item("DPXP").Capturado Then
                mvarCONCEPTOS.Item("DPXP").Total = mvarCONCEPTOS.Item("DPXP").Cap1
            Else
                ' Uses the same absence cut-off setting as DIASF, not the incapacity one.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lFECHAINICIAL = mvarPERIODO.FechaCorteInicial
                    lFECHAFINAL = mvarPERIODO.FechaCorteFinal
                Else
                    lFECHAINICIAL = mvarPERIODO.FechaInicial
                    lFECHAFINAL = mvarPERIODO.FechaFinal
                End If
                If mTRABAJADOR_LOCAL.FechaUltimoMov >= lFECHAINICIAL And _
                    mTRABAJADOR_LOCAL.FechaUltimoMov <= lFECHAFINAL Then
                    lFECHAINICIAL = mTRABAJADOR_LOCAL.FechaUltimoMov
                End If

                vFiltro = "(cve146='" & mTRABAJADOR_LOCAL.Clave.Trim & _
                            "') and (fha194>='" & Format(lFECHAINICIAL, "dd/MM/yyyy") & _
                            "' and fha194<='" & Format(lFECHAFINAL, "dd/MM/yyyy") & _
                            "') and (tipo ='PP')"
                ' An empty result gives Length 0, so an uncaptured concept ends at 0 days.
                drFALTAS = gdtAUSENTISMOSc.Select(vFiltro)
                vNumeroDias = drFALTAS.Length
                mvarCONCEPTOS.Item("DPXP").Cap1 = vNumeroDias
                mvarCONCEPTOS.Item("DPXP").Total = vNumeroDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' General-illness incapacity days are counted from gdtINCAPACIDADES, which uses different
    ''' column names from the absences table.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lFECHAINICIAL As Date
        Dim lFECHAFINAL As Date
        Dim vNumeroDias As Integer
        Dim mvarPERIODO As CLS_PERIODO
        Dim drFALTAS() As DataRow
        Dim vFiltro As String
        Dim mTRABAJADOR_LOCAL As CLS_TRABAJADORc

        Try
            mTRABAJADOR_LOCAL = mTRABAJADOR
            mvarCONCEPTOS = mCONCEPTOS
            mvarPERIODO = mPERIODO
            vNumeroDias = 0
            If mvarCONCEPTOS.Item("DINCAP").Capturado Then
                mvarCONCEPTOS.Item("DINCAP").Total = mvarCONCEPTOS.Item("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The window choice follows TipoCorteIncapacidades, not TipoCorteAusentismo.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        lFECHAINICIAL = mvarPERIODO.FechaCorteInicial
                        lFECHAFINAL = mvarPERIODO.FechaCorteFinal
                    Else
                        lFECHAINICIAL = mvarPERIODO.FechaInicial
                        lFECHAFINAL = mvarPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR_LOCAL.FechaUltimoMov >= lFECHAINICIAL And _
                        mTRABAJADOR_LOCAL.FechaUltimoMov <= lFECHAFINAL Then
                        lFECHAINICIAL = mTRABAJADOR_LOCAL.FechaUltimoMov
                    End If

                    vFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_LOCAL.Clave.Trim & _
                                "') and (FECHA>='" & Format(lFECHAINICIAL, "dd/MM/yyyy") & _
                                "' and FECHA<='" & Format(lFECHAFINAL, "dd/MM/yyyy") & _
                                "') and (tipo ='I') and (clasificacion = 'E')"
                    drFALTAS = gdtINCAPACIDADES.Select(vFiltro)
                    vNumeroDias = drFALTAS.Length

                    ' Same cap of 6 for payroll type "1" as in DIASF.
                    If mTRABAJADOR_LOCAL.ClaveTipoNomina.Trim = "1" And _
                       vNumeroDias > 6 Then
                        vNumeroDias = 6
                    End If

                    mvarCONCEPTOS.Item("DINCAP").Cap1 = vNumeroDias
                    mvarCONCEPTOS.Item("DINCAP").Total = vNumeroDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity counterpart of DINCAP. It is identical except for classification 'M', so both must
    ''' stay in step if the window or cap rules change.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mvarCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lFECHAINICIAL As Date
        Dim lFECHAFINAL As Date
        Dim vNumeroDias As Integer
        Dim mvarPERIODO As CLS_PERIODO
        Dim drFALTAS() As DataRow
        Dim vFiltro As String
        Dim mTRABAJADOR_LOCAL As CLS_TRABAJADORc

        Try
            mTRABAJADOR_LOCAL = mTRABAJADOR
            mvarCONCEPTOS = mCONCEPTOS
            mvarPERIODO = mPERIODO
            vNumeroDias = 0
            If mvarCONCEPTOS.Item("DIASM").Capturado Then
                mvarCONCEPTOS.Item("DIASM").Total = mvarCONCEPTOS.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        lFECHAINICIAL = mvarPERIODO.FechaCorteInicial
                        lFECHAFINAL = mvarPERIODO.FechaCorteFinal
                    Else
                        lFECHAINICIAL = mvarPERIODO.FechaInicial
                        lFECHAFINAL = mvarPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR_LOCAL.FechaUltimoMov >= lFECHAINICIAL And _
                        mTRABAJADOR_LOCAL.FechaUltimoMov <= lFECHAFINAL Then
                        lFECHAINICIAL = mTRABAJADOR_LOCAL.FechaUltimoMov
                    End If

                    ' Classification M selects the maternity rows from the same incapacity table.
                    vFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR_LOCAL.Clave.Trim & _
                                "') and (FECHA>='" & Format(lFECHAINICIAL, "dd/MM/yyyy") & _
                                "' and FECHA<='" & Format(lFECHAFINAL, "dd/MM/yyyy") & _
                                "') and (tipo ='I') and (clasificacion = 'M')"
                    drFALTAS = gdtINCAPACIDADES.Select(vFiltro)
                    vNumeroDias = drFALTAS.Length

                    ' The cap also applies here, so a type "1" worker with 10 maternity rows in
                    ' the window records 6.
                    If mTRABAJADOR_LOCAL.ClaveTipoNomina.Trim = "1" And _
                       vNumeroDias > 6 Then
                        vNumeroDias = 6
                    End If


                    mvarCONCEPTOS.Item("DIASM").Cap1 = vNumeroDias
                    mvarCONCEPTOS.Item("DIASM").Total = vNumeroDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
