' Computes payroll concepts for one worker in one period. Each method reads the worker, the period
' and a shared concept collection keyed by concept code, then writes the result into that item's
' Total and sometimes its Cap1. Most methods copy a manually captured amount from Cap1 when the
' item is flagged Capturado. The rest derive a value from the worker's wage or global parameters,
' or count rows in global absence and incapacity tables over a date window. Some methods read
' totals that others fill, such as DNOM, TOTA and DEDU, so the order of calls decides the outcome.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.DB
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    ''' <summary>
    ''' Union dues rule for concept 77. A captured amount is copied as is; otherwise only workers
    ''' whose trimmed TipoTrabajador starts with "SM" get a value, and only for companies 001, 002
    ''' or 004. For 001 and 002 it is 5% of the daily wage times the DNOM total, e.g. SueldoDiario
    ''' 500 and DNOM 7 give 500 × 0.05 × 7 = 175; company 004 gets a flat 284. Any other case leaves
    ''' Total untouched, keeping its prior value. Like every method here it declares no return type
    ''' and returns Nothing; results live in mCONCEPTOS.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The inner With on mTRABAJADOR hides the outer one, so every dot-prefixed member
                ' below belongs to the worker, and concept items must be reached through
                ' mCONCEPTOS by name.
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes the first two characters after trimming; a type shorter than
                        ' two characters yields a shorter string and cannot match.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            ' DNOM must already hold its total when this runs, since it feeds the
                            ' multiplication. The two company checks are separate Ifs, but their
                            ' keys do not overlap, so at most one of them assigns.
                            If (.ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002") Then mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            If .ClaveCompania.Trim = "004" Then mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The message carries the method name so the failing formula can be identified. The
            ' exception is not rethrown, so the caller carries on with whatever was written before
            ' the failure.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only rule: Total takes Cap1 when the item is flagged Capturado, and nothing happens
    ''' otherwise, so an uncaptured item keeps its prior Total. The methods for 78A, 79, 80, 81, 82,
    ''' 83, 84, 84A, 69, 73, 85, 86, 87, 90 and 91 apply the same rule, each to its own code.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid-hours rule that also writes concept 77, so when both this and the union dues method
    ''' run, the later call decides its Total. Total is reset to 0 first, so an uncaptured item ends
    ''' at zero rather than keeping an old value. Cap1 is read as hours priced at one eighth of the
    ''' daily wage: SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150, but a Cap2 of 200 makes the
    ''' Total 200.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        ' Cap2 is tested after Cap1, which is why a direct amount takes precedence
                        ' when both are filled.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function


    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Shares the name stem of the previous method but reads and writes concept 91, not 90.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 99 ignores the Capturado flag. Cap1 is always replaced by the value from
    ''' CLS_CONCEPTO.GetSobreGiro and then copied to Total, so any manually captured value is
    ''' overwritten.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside With mPERIODO, .SecuenciaActual and .Clave are the period's,
                        ' while the worker key is named explicitly and trimmed.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash rounding applies only when the trimmed TipoPago is "EFECTIVO" in any letter case. TOTA
    ''' and DEDU must already hold their final values, because the net is rounded to a whole unit
    ''' and the difference is moved into REDO and added to DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round without a mode rounds halves to the even integer, e.g. 1234.56
                    ' gives 1235 and 1234.5 gives 1234.
                    Dim vTOTAL As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the original minus the rounded net, so rounding up yields
                    ' a negative REDO: 1234.56 − 1235 = −0.44, which lowers DEDU by 0.44, while
                    ' 1234.40 gives +0.40.
                    Dim vREDO As Double = .Item("TOTA").Total - vTOTAL
                    ' Rounding to two decimals removes binary floating-point residue left by the
                    ' subtraction, so REDO stores a whole cent amount.
                    vREDO = Math.Round(vREDO, 2)
                    .Item("REDO").Total = vREDO
                    .Item("TOTA").Total = vTOTAL
                    ' A second call finds TOTA already whole, sets REDO to 0 and adds nothing to
                    ' DEDU.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept DAGU uses the captured-only rule; the innermost With is mCONCEPTOS, so the dot
    ''' members are concept items.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DAGU").Capturado Then
                            .Item("DAGU").Total = .Item("DAGU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept DPTU follows the same captured-only rule as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DPTU").Capturado Then
                            .Item("DPTU").Total = .Item("DPTU").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts days for concept DIASF. A captured Cap1 wins; otherwise counting happens only when
    ''' gPARAMS02.PagoVigencia is "NO", and under any other setting the item is left untouched. Each
    ''' matching row in gdtFALTAS counts as one day, and the result is written to both Cap1 and
    ''' Total. The method is Overridable, so a derived class can replace the rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDIASF As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim vFILTRO As String
                                Dim vROW() As DataRow
                                Dim vFECHAI As Date
                                Dim vFECHAF As Date
                                ' The innermost With is mPERIODO, so the dot members are period
                                ' dates: the cut-off window when TipoCorteAusentismo is "A", and
                                ' the period's own start and end otherwise.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFECHAI = .FechaCorteInicial
                                    vFECHAF = .FechaCorteFinal
                                Else
                                    vFECHAI = .FechaInicial
                                    vFECHAF = .FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts from that date, so earlier absences are ignored. For
                                ' example, a movement on day 10 of a day 1–15 window leaves days
                                ' 10 to 15; a movement outside the window leaves it whole.
                                If mTRABAJADOR.FechaUltimoMov >= vFECHAI And mTRABAJADOR.FechaUltimoMov <= vFECHAF Then
                                    vFECHAI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter matches the trimmed worker key in cve146, an fha194
                                ' date between both ends inclusive, and tipo 'F'. The dates are
                                ' written into the expression as dd/MM/yyyy text.
                                vFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFECHAI, "dd/MM/yyyy") _
                                    & "' and fha194<='" & Format(vFECHAF, "dd/MM/yyyy") & "') and (tipo ='F')"
                                vROW = gdtFALTAS.Select(vFILTRO)
                                vDIASF = vROW.Length
                                ' Only payroll type "1" is capped: 8 matching rows become 6, while
                                ' other types keep the full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIASF > 6 Then vDIASF = 6
                                mCONCEPTOS.Item("DIASF").Cap1 = vDIASF
                                mCONCEPTOS.Item("DIASF").Total = vDIASF
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts days for concept DPXP the same way, from gdtAUSENTISMOSc rows with tipo 'PP'. Unlike
    ''' DIASF it does not check PagoVigencia, so counting happens under every setting when nothing
    ''' is captured. No cap is applied.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDPXP As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim vFILTRO As String
                            Dim vROW() As DataRow
                            Dim vFECHAI As Date
                            Dim vFECHAF As Date
                            ' The window follows the absence cut-off setting, TipoCorteAusentismo,
                            ' as in DIASF, and is shortened by the last movement date in the same
                            ' way.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                vFECHAI = .FechaCorteInicial
                                vFECHAF = .FechaCorteFinal
                            Else
                                vFECHAI = .FechaInicial
                                vFECHAF = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vFECHAI And mTRABAJADOR.FechaUltimoMov <= vFECHAF Then
                                vFECHAI = mTRABAJADOR.FechaUltimoMov
                            End If
                            vFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFECHAI, "dd/MM/yyyy") _
                                & "' and fha194<='" & Format(vFECHAF, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            vROW = gdtAUSENTISMOSc.Select(vFILTRO)
                            vDPXP = vROW.Length
                            mCONCEPTOS.Item("DPXP").Cap1 = vDPXP
                            mCONCEPTOS.Item("DPXP").Total = vDPXP
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts days for concept DINCAP from gdtINCAPACIDADES rows of tipo 'I' and clasificacion 'E',
    ''' keyed by the CLAVE_TRABAJADOR and FECHA columns. It runs only when nothing is captured and
    ''' PagoVigencia is "NO", and its window follows TipoCorteIncapacidades rather than the absence
    ''' setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDINCAP As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim vFILTRO As String
                                Dim vROW() As DataRow
                                Dim vFECHAI As Date
                                Dim vFECHAF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vFECHAI = .FechaCorteInicial
                                    vFECHAF = .FechaCorteFinal
                                Else
                                    vFECHAI = .FechaInicial
                                    vFECHAF = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= vFECHAI And mTRABAJADOR.FechaUltimoMov <= vFECHAF Then
                                    vFECHAI = mTRABAJADOR.FechaUltimoMov
                                End If
                                vFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFECHAI, "dd/MM/yyyy") _
                                    & "' and FECHA<='" & Format(vFECHAF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                vROW = gdtINCAPACIDADES.Select(vFILTRO)
                                vDINCAP = vROW.Length
                                ' Because the innermost With is mPERIODO, .Categoria here is read
                                ' from the period object, not the worker. A first letter "S" caps
                                ' the count at 6.
                                If Mid(.Categoria, 1, 1) = "S" And vDINCAP > 6 Then vDINCAP = 6
                                ' A first letter "Q" caps the count at 15 only when the worker's
                                ' CategoriaFactor is "C" and gPARAMS02.PagoConfianza is true. For
                                ' example, 20 rows give 6 under "S", 15 under this rule and 20
                                ' otherwise. VB's And evaluates every operand, with no
                                ' short-circuit.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vDINCAP > 15 Then vDINCAP = 15
                                mCONCEPTOS.Item("DINCAP").Cap1 = vDINCAP
                                mCONCEPTOS.Item("DINCAP").Total = vDINCAP
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting and caps as DINCAP, for concept DIASM and rows with clasificacion 'M'. The two
    ''' methods share the incapacity table and cut-off setting but count disjoint rows.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDIASM As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim vFILTRO As String
                                Dim vROW() As DataRow
                                Dim vFECHAI As Date
                                Dim vFECHAF As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vFECHAI = .FechaCorteInicial
                                    vFECHAF = .FechaCorteFinal
                                Else
                                    vFECHAI = .FechaInicial
                                    vFECHAF = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= vFECHAI And mTRABAJADOR.FechaUltimoMov <= vFECHAF Then
                                    vFECHAI = mTRABAJADOR.FechaUltimoMov
                                End If
                                vFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFECHAI, "dd/MM/yyyy") _
                                    & "' and FECHA<='" & Format(vFECHAF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                vROW = gdtINCAPACIDADES.Select(vFILTRO)
                                vDIASM = vROW.Length
                                ' As in DINCAP, .Categoria resolves to mPERIODO through the
                                ' innermost With.
                                If Mid(.Categoria, 1, 1) = "S" And vDIASM > 6 Then vDIASM = 6
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vDIASM > 15 Then vDIASM = 15
                                mCONCEPTOS.Item("DIASM").Cap1 = vDIASM
                                mCONCEPTOS.Item("DIASM").Total = vDIASM
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
End Class
