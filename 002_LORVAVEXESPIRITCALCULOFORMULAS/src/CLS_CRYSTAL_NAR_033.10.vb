' Payroll formulas for one section of a partial class that implements I_FORMULARIO. Every method
' takes the same three arguments (worker, period, concept collection) and works only by reading
' and writing concept items looked up by key: their Capturado flag, the Cap1 and Cap2 inputs, and
' the Total result. Most deductions just copy a manually captured amount into Total. A few
' calculate a value instead: the union fee for SM workers, unpaid hours, an overdraft lookup,
' rounding of cash pay, and day counts taken from the global absence and incapacity tables over a
' date range. Some methods read totals that other formulas must already have produced (DNOM for
' the union fee, TOTA and DEDU for rounding), so they have to run after those formulas. Each
' method catches its own exceptions, shows them in a MessageBox and returns Nothing, so a failing
' formula leaves its concept unchanged and does not stop the run.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CRYSTAL_NAR_033 : Implements I_FORMULARIO
#Region " Formulas "
    ''' <summary>
    ''' A captured amount always takes precedence; otherwise the fee is calculated only for workers
    ''' whose TipoTrabajador starts with "SM". For companies 001 and 002 it is 5% of the daily wage
    ''' times the DNOM total, for example 400 * 0.05 * 15 = 300. Company 004 pays a flat 284. Any
    ''' other company leaves Total at whatever value it already held. d_77_HrsNoLaboradas_ also
    ''' writes concept "77", so whichever of the two runs later decides the final Total.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes the first two characters of the trimmed type, so "SMX" matches
                        ' and "S" does not.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With : End With
        Catch ex As Exception : MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' Captured-only deduction: Total is copied from Cap1 when Capturado is set, and is left
    ''' untouched otherwise. The following single-line formulas down to d_91 use the same pattern,
    ''' each with its own concept key.
    ''' </summary>
    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message) : End Try
    End Function

    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message) : End Try
    End Function

    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message) : End Try
    End Function

    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message) : End Try
    End Function

    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message) : End Try
    End Function

    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message) : End Try
    End Function

    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message) : End Try
    End Function

    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message) : End Try
    End Function

    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern for concept "69"; this formula never calculates a value of its
    ''' own.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message) : End Try
    End Function

    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' Total is cleared first, so an uncaptured concept always ends at 0 instead of keeping a value
    ''' from an earlier run. Cap1 is a number of hours charged at one eighth of the daily wage, for
    ''' example 400 / 8 * 3 = 150. A nonzero Cap2 is a direct amount that replaces the hours result.
    ''' If both are zero, Total stays 0 even when the concept is captured.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If
                End With : End With
        Catch ex As Exception : MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message) : End Try
    End Function

    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message) : End Try
    End Function

    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message) : End Try
    End Function

    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' Concepts 90 and 91 have identical logic but separate keys, so each one is captured
    ''' independently.
    ''' </summary>
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message) : End Try
    End Function

    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception : MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' The captured flag is ignored. On every run Cap1 is overwritten with the value returned by
    ''' CLS_CONCEPTO.GetSobreGiro, and Total then copies Cap1, so any manual capture for "99" is
    ''' replaced.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS : With mTRABAJADOR : With mPERIODO
                        Dim mdiferencia As Double

                        ' Inside the innermost With, .SecuenciaActual and .Clave are read from the
                        ' period. The worker's key is qualified explicitly.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)

                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With : End With : End With
        Catch ex As Exception : MessageBox.Show("d_99_SobreGiro_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' Applies only when the worker's TipoPago, after trimming, is "EFECTIVO" in any letter case;
    ''' for other pay types REDO is not touched. It assumes TOTA and DEDU have already been
    ''' calculated for this run, so it must be called after them.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try : With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim mtot As Double
                    Dim mxred As Double

                    ' Math.Round with no mode rounds a midpoint to the even integer: 1234.50
                    ' becomes 1234 and 1235.50 becomes 1236.
                    mtot = Round(.Item("TOTA").Total, 0) ''redondeo

                    ' The remainder is rounded to two decimals to remove floating-point noise from
                    ' the subtraction. For example, with TOTA 1234.56 the rounded value is 1235
                    ' and the remainder is -0.44; with TOTA 1234.40 the remainder is 0.40.
                    mxred = .Item("TOTA").Total - mtot
                    mxred = Round(mxred, 2)

                    .Item("REDO").Total = mxred      ''descuento y/o percepcion
                    .Item("TOTA").Total = mtot

                    ' The signed remainder is added to DEDU, so rounding up lowers the deductions
                    ' (-0.44) and rounding down raises them (+0.40). This keeps DEDU consistent
                    ' with the new whole-number TOTA.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If : End With
        Catch ex As Exception : MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message) : End Try
    End Function
#End Region

#Region " DIAS "
    ''' <summary>
    ''' Aguinaldo days come only from capture; when not captured, DAGU keeps its existing Total.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR : With mPERIODO : With mCONCEPTOS
                    If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
                End With : End With : End With
        Catch ex As Exception : MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' PTU days follow the same rule: Cap1 when captured, otherwise the Total is left unchanged.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR : With mPERIODO : With mCONCEPTOS
                    If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
                End With : End With : End With
        Catch ex As Exception : MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' A captured value wins. Otherwise the days are counted only when gPARAMS02.PagoVigencia is
    ''' "NO"; for any other setting the concept is left unchanged.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR : With mCONCEPTOS : With mPERIODO
                        Dim mdias As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mfiltro As String
                                Dim mf As Data.DataRow()
                                Dim mFechaIni As Date
                                Dim mFechaFin As Date
                                ' TipoCorteAusentismo "A" counts over the period's cut-off dates;
                                ' any other value uses the period's own start and end dates. In
                                ' this nesting the unqualified dates are read from mPERIODO.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaIni = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaIni = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If
                                ' If the worker's last movement falls inside the range, counting
                                ' starts on that date instead. For example, with a range of 01/03
                                ' to 15/03 and a movement on 10/03, the range becomes 10/03 to
                                ' 15/03. A movement outside the range changes nothing.
                                If (mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                                    mFechaIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Selects the worker's rows in gdtFALTAS of type 'F' whose fha194
                                ' lies between the two dates, inclusive. Both dates are written
                                ' into the filter as dd/MM/yyyy text.
                                mfiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                mf = gdtFALTAS.Select(mfiltro)
                                ' The result is the number of matching rows, so an empty selection
                                ' gives 0 days.
                                mdias = mf.Length
                                ' Workers whose ClaveTipoNomina is "1" are capped at 6 days; for
                                ' example, 8 matching rows become 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mdias > 6 Then
                                    mdias = 6
                                End If
                                ' Both Cap1 and Total receive the count, but Capturado is not set,
                                ' so the next run recounts from the table.
                                mCONCEPTOS.Item("DIASF").Cap1 = mdias
                                mCONCEPTOS.Item("DIASF").Total = mdias
                            End If
                        End If
                    End With : End With : End With
        Catch ex As Exception : MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' Same counting as the unjustified-absence formula, with three differences: there is no
    ''' PagoVigencia check, rows come from gdtAUSENTISMOSc with tipo 'PP', and the count is not
    ''' capped.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR : With mCONCEPTOS : With mPERIODO
                        Dim mdias As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mfiltro As String
                            Dim mf As Data.DataRow()
                            Dim mFechaIni As Date
                            Dim mFechaFin As Date
                            ' Uses the absence cut-off setting, the same one the
                            ' unjustified-absence formula uses.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaIni = .FechaCorteInicial
                                mFechaFin = .FechaCorteFinal
                            Else
                                mFechaIni = .FechaInicial
                                mFechaFin = .FechaFinal
                            End If
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                                mFechaIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            mfiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            mf = gdtAUSENTISMOSc.Select(mfiltro)
                            ' Each matching row adds one day, and the count is stored in both Cap1
                            ' and Total.
                            mdias = mf.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = mdias
                            mCONCEPTOS.Item("DPXP").Total = mdias
                        End If
                    End With : End With : End With
        Catch ex As Exception : MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' Counts general incapacity days (tipo 'I', clasificacion 'E') in gdtINCAPACIDADES. It uses
    ''' the incapacity cut-off setting instead of the absence one, and counts only when PagoVigencia
    ''' is "NO".
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR : With mCONCEPTOS : With mPERIODO
                        Dim mdias As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mfiltro As String
                                Dim mf As Data.DataRow()
                                Dim mFechaIni As Date
                                Dim mFechaFin As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaIni = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaIni = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If
                                ' As in the other counts, a last movement inside the range moves
                                ' the start date forward to that movement.
                                If (mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                                    mFechaIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' This table uses different column names (CLAVE_TRABAJADOR, FECHA)
                                ' from the absence table.
                                mfiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                mf = gdtINCAPACIDADES.Select(mfiltro)
                                mdias = mf.Length
                                ' .Categoria here resolves to mPERIODO, the innermost With target.
                                ' A category starting with "S" is capped at 6 days.
                                If Mid(.Categoria, 1, 1) = "S" And mdias > 6 Then
                                    mdias = 6
                                End If
                                ' A category starting with "Q" is capped at 15 days only when the
                                ' worker's CategoriaFactor is "C" and PagoConfianza is set. For
                                ' example, 20 matching rows become 15; if either condition fails,
                                ' all 20 are kept.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mdias > 15 Then
                                    mdias = 15
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = mdias
                                mCONCEPTOS.Item("DINCAP").Total = mdias
                            End If
                        End If
                    End With : End With : End With
        Catch ex As Exception : MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity (clasificacion 'M') uses the same range, filter and caps as the general
    ''' incapacity count. The one difference is that the 15-day cap for "Q" categories does not
    ''' check the worker's CategoriaFactor.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR : With mCONCEPTOS : With mPERIODO
                        Dim mdias As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mfiltro As String
                                Dim mf As Data.DataRow()
                                Dim mFechaIni As Date
                                Dim mFechaFin As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaIni = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaIni = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If
                                If (mTRABAJADOR.FechaUltimoMov >= mFechaIni And mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                                    mFechaIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                mfiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                mf = gdtINCAPACIDADES.Select(mfiltro)
                                mdias = mf.Length
                                ' Categoria is again read from the period because of the With
                                ' nesting; the 6-day cap applies to categories starting with "S".
                                If Mid(.Categoria, 1, 1) = "S" And mdias > 6 Then
                                    mdias = 6
                                End If
                                If Mid(.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza And mdias > 15 Then
                                    mdias = 15
                                End If
                                ' The capped count is stored in both Cap1 and Total, and Capturado
                                ' is left unset, so the next run recounts from the table.
                                mCONCEPTOS.Item("DIASM").Cap1 = mdias
                                mCONCEPTOS.Item("DIASM").Total = mdias
                            End If
                        End If
                    End With : End With : End With
        Catch ex As Exception : MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message) : End Try
    End Function
#End Region

End Class
