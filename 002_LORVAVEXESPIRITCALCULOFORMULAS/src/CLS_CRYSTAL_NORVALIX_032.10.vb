' Payroll concept formulas: each method takes a worker, a period and the concept collection, and
' writes its result into the collection entry keyed by its concept code; no Return is assigned, so
' each call yields Nothing. Most deductions copy the captured amount Cap1 into Total when the
' entry is flagged Capturado. Others derive values: an hourly charge from the daily salary, an
' overdraft from CLS_CONCEPTO.GetSobreGiro, a cash rounding that rewrites TOTA and DEDU, and day
' counts filtered from global tables under gPARAMS02 switches. The rounding reads TOTA and DEDU,
' so it must run after both are built. Each method shows its own exceptions in a message box.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements FORMULAS.I_FORMULARIO

#Region "Funciones Cedulas Vr. 2.1"

#Region "Otras Deducciones "

    ''' <summary>
    ''' Concept 78 passes its captured amount through unchanged. When Capturado is False nothing is
    ''' written, so Total keeps whatever value the entry already held before this call.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Any exception raised while reading or writing the entry is caught below and only shown
        ' to the user, so it never propagates to the caller and the concept is left as it was at
        ' the point of failure.
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With

        Catch ex As Exception
            ' The message is prefixed with the method name so the user can tell which concept
            ' failed when several formulas run in sequence.
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pass-through rule as concept 78, applied to entry "78A": Cap1 is copied into Total only
    ''' for a captured entry.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Pass-through for entry "79": with Capturado set and Cap1 = 500, Total becomes 500; with
    ''' Capturado cleared, Total is not touched.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Pass-through for entry "80"; the worker and period arguments are accepted to match the
    ''' common formula signature but are not read.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Pass-through for entry "81": captured Cap1 becomes Total, and an uncaptured entry is left
    ''' alone.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Pass-through for entry "82", using the same copy-if-captured rule as the other deductions in
    ''' this region.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' <summary>
    ''' Pass-through for entry "83"; a captured Cap1 of 0 writes a Total of 0.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' <summary>
    ''' Pass-through for entry "84": the captured amount is copied into Total without any scaling or
    ''' limit.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Pass-through for entry "84A", keyed separately from "84" so each keeps its own Capturado
    ''' flag and amounts.
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

#End Region

    ''' <summary>
    ''' Pass-through for entry "69", outside the "Otras Deducciones" region but following the same
    ''' copy-if-captured rule.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' <summary>
    ''' Pass-through for entry "73": Total mirrors Cap1 only when the entry was captured.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Charges entry "77" either by hours or by a direct amount. Unlike the plain pass-throughs,
    ''' Total is reset to 0 first, so an uncaptured entry, or one with both Cap1 and Cap2 at 0,
    ''' always ends at 0.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                End With
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        ' Cap1 is read as hours, priced at one eighth of the daily salary.
                        ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                    End If
                    ' This check runs after the hours branch, so a nonzero Cap2 overrides the
                    ' hourly result. Example: Cap1 3 and Cap2 90 leave Total at 90, not 150.
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pass-through for entry "85": a captured Cap1 is copied into Total, otherwise Total stays as
    ''' it was.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' <summary>
    ''' Pass-through for entry "86", using the same copy-if-captured rule as "85".
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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

    ''' <summary>
    ''' Pass-through for entry "87": Total equals Cap1 when captured.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' <summary>
    ''' Pass-through for entry "90"; keyed independently of "91", so the two entries hold separate
    ''' captured amounts.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Pass-through for entry "91", with the same rule as "90".
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Fills entry "99" from an external lookup on every call, regardless of Capturado, so any
    ''' value captured by hand in Cap1 is overwritten.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                End With

                ' The lookup uses the trimmed worker key together with the period's current
                ' sequence and period key. Its result is stored in Cap1 first, and Total is then
                ' set to mirror it.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total to whole units for workers paid in cash and records the leftover as
    ''' entry "REDO". Other payment types leave TOTA, DEDU and REDO untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' The payment type is trimmed and upper-cased, so "efectivo " also matches.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even: 1234.5 gives 1234, but 1235.5
                    ' gives 1236.
                    Dim lentero As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' Example: TOTA 1234.56 gives lentero 1235 and a difference of -0.44, which
                    ' becomes REDO. TOTA is then set to 1235 and DEDU changes by -0.44.
                    Dim ldiferencia As Double = .Item("TOTA").Total - lentero
                    ' Rounding to two decimals removes binary floating-point residue left by the
                    ' subtraction, so REDO holds a clean cent value.
                    ldiferencia = Math.Round(ldiferencia, 2)
                    .Item("REDO").Total = ldiferencia
                    .Item("TOTA").Total = lentero
                    ' DEDU absorbs the rounding difference so the deductions reflect the
                    ' adjustment that was applied to TOTA. A second call finds TOTA already whole
                    ' and adds 0.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#Region "SUJETOS A IMSS"


    ''' <summary>
    ''' Pass-through for entry "DAGU": a captured Cap1 is copied into Total. The empty With blocks
    ''' above read nothing.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With

            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through for entry "DPTU", following the same copy-if-captured rule as "DAGU".
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With

            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unexcused absence days for entry "DIASF". A captured value wins. Otherwise the count
    ''' is taken from gdtFALTAS, but only when gPARAMS02.PagoVigencia is "NO"; for any other setting
    ''' an uncaptured entry is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With

            ' Starts at 0, so a window with no matching rows stores a count of 0.
            Dim lResultados As Integer = 0
            With mCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFechaInicial As DateTime
                        Dim lFechaFinal As DateTime
                        ' A TipoCorteAusentismo of "A" counts over the period's cutoff dates; any
                        ' other value counts over the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            lFechaInicial = mPERIODO.FechaCorteInicial
                            lFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            lFechaInicial = mPERIODO.FechaInicial
                            lFechaFinal = mPERIODO.FechaFinal
                        End If
                        ' If the worker's last movement date falls inside the window, counting
                        ' starts from that date, so days before it are excluded. Example: a window
                        ' of 1–15 with a movement on the 10th counts only days 10–15.
                        If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                            lFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Matches rows for the trimmed worker key in column cve146 with tipo 'F'
                        ' and fha194 inside the window. Both ends are inclusive, and the dates are
                        ' written into the expression as dd/MM/yyyy text.
                        Dim LfilterAusentismos As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        Dim rowAusentismos() As DataRow = gdtFALTAS.Select(LfilterAusentismos)
                        ' Each matching row counts as one day, so the row count becomes the number
                        ' of days.
                        lResultados = rowAusentismos.Length

                        ' For payroll type "1" the count is capped at 6. Example: 8 matching rows
                        ' store 6.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lResultados > 6 Then
                            lResultados = 6
                        End If

                        ' The count is written to both Cap1 and Total, so later formulas reading
                        ' either field see the same number of days.
                        .Item("DIASF").Cap1 = lResultados
                        .Item("DIASF").Total = lResultados
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity-leave days for entry "DPXP" from gdtAUSENTISMOSc. Unlike the other
    ''' counters, it has no PagoVigencia gate and no cap, so an uncaptured entry is always
    ''' recounted.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With

            Dim lResultados As Integer = 0
            With mCONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim lFechaInicial As DateTime
                    Dim lFechaFinal As DateTime
                    ' The window follows the same absence cutoff switch used for unexcused
                    ' absences.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lFechaInicial = mPERIODO.FechaCorteInicial
                        lFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        lFechaInicial = mPERIODO.FechaInicial
                        lFechaFinal = mPERIODO.FechaFinal
                    End If
                    ' A last movement date inside the window moves the start forward to that date.
                    If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                        lFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If
                    ' Filters rows with tipo 'PP' for this worker over the inclusive date window,
                    ' and the row count becomes the number of days.
                    Dim LfilterAusentismos As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    Dim rowAusentismos() As DataRow = gdtAUSENTISMOSc.Select(LfilterAusentismos)
                    lResultados = rowAusentismos.Length

                    .Item("DPXP").Cap1 = lResultados
                    .Item("DPXP").Total = lResultados

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness disability days for entry "DINCAP" from gdtINCAPACIDADES. It runs
    ''' only when PagoVigencia is "NO" and the entry was not captured.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With

            Dim lResultados As Integer = 0
            With mCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFechaInicial As DateTime
                        Dim lFechaFinal As DateTime
                        ' Disability counters use their own switch, TipoCorteIncapacidades, rather
                        ' than the absence switch, so the two windows can differ.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            lFechaInicial = mPERIODO.FechaCorteInicial
                            lFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            lFechaInicial = mPERIODO.FechaInicial
                            lFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                            lFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' This table uses the CLAVE_TRABAJADOR and FECHA columns, and filters on
                        ' tipo 'I' with clasificacion 'E'.
                        Dim LfilterAusentismos As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        Dim rowAusentismos() As DataRow = gdtINCAPACIDADES.Select(LfilterAusentismos)
                        lResultados = rowAusentismos.Length

                        ' A period category starting with "S" caps the count at 6.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And lResultados > 6 Then
                            lResultados = 6
                        End If
                        ' A category starting with "Q" for a worker whose CategoriaFactor is "C"
                        ' caps the count at 15, but only when PagoConfianza is set. Example: 17
                        ' rows give 15. VB's And evaluates every operand, even after one is False.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lResultados > 15 Then
                            lResultados = 15
                        End If

                        .Item("DINCAP").Cap1 = lResultados
                        .Item("DINCAP").Total = lResultados
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts maternity disability days for entry "DIASM". It uses the same gate, window and caps
    ''' as the general-illness counter, with clasificacion 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With

            Dim lResultados As Integer = 0
            With mCONCEPTOS
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFechaInicial As DateTime
                        Dim lFechaFinal As DateTime
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            lFechaInicial = mPERIODO.FechaCorteInicial
                            lFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            lFechaInicial = mPERIODO.FechaInicial
                            lFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                            lFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        Dim LfilterAusentismos As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        Dim rowAusentismos() As DataRow = gdtINCAPACIDADES.Select(LfilterAusentismos)
                        lResultados = rowAusentismos.Length

                        ' The 6-day and 15-day caps match those of the general-illness counter, so
                        ' a 16-row result in a qualifying "Q" period is stored as 15.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And lResultados > 6 Then
                            lResultados = 6
                        End If
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lResultados > 15 Then
                            lResultados = 15
                        End If

                        ' Cap1 and Total both receive the capped count.
                        .Item("DIASM").Cap1 = lResultados
                        .Item("DIASM").Total = lResultados
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts work-risk disability days for entry "DIAST". It follows the same gate, window and
    ''' caps as the other disability counters, but with clasificacion 'T'.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
            End With
            With mCONCEPTOS
            End With
            With mPERIODO
            End With

            Dim lResultados As Integer = 0
            With mCONCEPTOS
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim lFechaInicial As DateTime
                        Dim lFechaFinal As DateTime
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            lFechaInicial = mPERIODO.FechaCorteInicial
                            lFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            lFechaInicial = mPERIODO.FechaInicial
                            lFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then
                            lFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Only rows with tipo 'I' and clasificacion 'T' for this worker, dated
                        ' within the inclusive window, are counted.
                        Dim LfilterAusentismos As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                        Dim rowAusentismos() As DataRow = gdtINCAPACIDADES.Select(LfilterAusentismos)
                        lResultados = rowAusentismos.Length

                        ' In an "S" period, 9 matching rows are stored as 6.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And lResultados > 6 Then
                            lResultados = 6
                        End If
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And lResultados > 15 Then
                            lResultados = 15
                        End If

                        ' The capped count is stored in both fields, overwriting any earlier
                        ' uncaptured value.
                        .Item("DIAST").Cap1 = lResultados
                        .Item("DIAST").Total = lResultados
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region


#End Region

End Class
