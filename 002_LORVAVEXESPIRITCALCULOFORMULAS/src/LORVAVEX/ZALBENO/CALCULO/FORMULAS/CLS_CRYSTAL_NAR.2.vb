' Payroll formula routines that fill in deduction and day-count concepts for one worker in one
' period. Each routine writes its result into an item of the concept collection, keyed by a
' concept code such as "75" or "DIASF". Most routines just move a manually captured amount (Cap1)
' into Total when the item is flagged Capturado. The rest derive Total from the worker's salary
' and company, from a lookup keyed by worker and period, from global absence and incapacity
' tables, or by rounding the net pay. None assigns a return value, so callers get Nothing and read
' results only from the collection. The rounding routines read TOTA, CHEQ and DEDU, and the
' musicians' dues read DNOM, so those items must already hold their totals before these run.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Imports LORVAVEX.ZALBENO.FORMULARIO
Imports LORVAVEX.ZALBENO.MOD_NOM_EVENTOS02
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_NAR
    Implements I_FORMULARIO

    ''' <summary>
    ''' When item "75" is flagged as captured, its Total becomes the captured amount Cap1; otherwise
    ''' Total keeps whatever value it already had and is not reset to zero. The routines for 78,
    ''' 78A, 79 through 84A, 69, 73 and 85 through 91 follow this same pattern.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("75").Capturado = True Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            ' The error is shown to the user and then swallowed, so the payroll run continues with
            ' this concept left as it was.
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured amount always wins. Otherwise only workers whose type starts with "SM" are
    ''' charged, and the charge depends on the company key. Companies other than 001, 002 and 004
    ''' leave Total untouched.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        With mTRABAJADOR

            Try
                gConcepto = mCONCEPTOS : With gConcepto
                    If .Item("77").Capturado = True Then
                        .Item("77").Total = .Item("77").Cap1
                    Else
                        ' Mid with start 1 and length 2 takes the first two characters, so a type
                        ' shorter than two characters can never match "SM".
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) = "SM" Then
                            If mTRABAJADOR.ClaveCompania.Trim() = "001" Or mTRABAJADOR.ClaveCompania.Trim() = "002" Then
                                ' Five percent of the daily salary for each day in DNOM. For
                                ' example, SueldoDiario 400 and DNOM Total 7 give 400 × 0.05 × 7 =
                                ' 140. DNOM must be computed before this routine runs.
                                .Item("77").Total = mTRABAJADOR.SueldoDiario * 0.05 * .Item("DNOM").Total
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim() = "004" Then
                                ' Company 004 pays a flat 284, whatever the salary or the number
                                ' of days.
                                .Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
            End Try

        End With

    End Function
    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("78").Capturado = True Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function
    Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("78A").Capturado = True Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function
    'CONCEPTOS NAR
    Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("79").Capturado = True Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function
    Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("80").Capturado = True Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function
    Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("81").Capturado = True Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("82").Capturado = True Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function
    Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("83").Capturado = True Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function
    Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("84").Capturado = True Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function
    '84A LITE_SUPPORT_
    Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("84A").Capturado = True Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function


    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("69").Capturado = True Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("73").Capturado = True Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Shares concept code "77" with d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of the two runs
    ''' last decides the item's Total.
    ''' </summary>
    Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        With mTRABAJADOR
            Try
                gConcepto = mCONCEPTOS : With gConcepto
                    ' Unlike the copy routines, Total is cleared first, so an uncaptured item ends
                    ' at zero instead of keeping an earlier value.
                    .Item("77").Total = 0
                    If .Item("77").Capturado = True Then
                        If .Item("77").Cap1 <> 0 Then
                            ' Cap1 is taken as hours and priced at one eighth of the daily salary.
                            ' For example, SueldoDiario 480 and Cap1 3 give 480 / 8 × 3 = 180.
                            .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1
                        End If
                        ' A nonzero Cap2 is a direct amount and replaces the hours-based figure.
                        ' With Cap1 3 and Cap2 250, the Total is 250.
                        If .Item("77").Cap2 <> 0 Then
                            .Item("77").Total = .Item("77").Cap2
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
            End Try
        End With
    End Function


    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("85").Capturado = True Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("86").Capturado = True Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("87").Capturado = True Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("90").Capturado = True Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If .Item("91").Capturado = True Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                ' The capture flag is ignored here. Cap1 is always overwritten by GetSobreGiro,
                ' looked up by the trimmed worker key, the current sequence and the period key,
                ' and is then copied to Total.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim(), mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cuts the net pay down to whole units. The fractional remainder, together with the worker's
    ''' carried AJUSTE_anterior, moves into AJUS, which is then added to the deductions.
    ''' </summary>
    Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Dim lTotal As Integer
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                ' TipoPago is trimmed and upper-cased, so "efectivo " matches. Every other value,
                ' including empty, takes the CHEQ branch. A Nothing TipoPago raises
                ' NullReferenceException on Trim and ends in the message box.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' Decimal.Truncate drops the fraction toward zero. TOTA 1234.56 plus
                    ' AJUSTE_anterior 0.30 gives 1234.86, so lTotal is 1234; a sum of -10.4 gives
                    ' -10. A sum outside the Integer range makes CInt overflow, and that exception
                    ' is caught below.
                    lTotal = CInt(Decimal.Truncate(CDec(.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior)))
                    ' AJUS holds exactly what truncation dropped: 1234.86 − 1234 = 0.86. TOTA then
                    ' becomes 1234.
                    .Item("AJUS").Total = .Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - lTotal
                    .Item("TOTA").Total = lTotal
                    ' DEDU receives the signed remainder, so a negative sum such as -10.4 adds
                    ' -0.4 and lowers the deductions.
                    .Item("DEDU").Total += .Item("AJUS").Total
                Else
                    ' Same truncation, applied to CHEQ when payment is not in cash.
                    lTotal = CInt(Decimal.Truncate(CDec(.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior)))
                    .Item("AJUS").Total = .Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - lTotal
                    .Item("CHEQ").Total = lTotal
                    .Item("DEDU").Total += .Item("AJUS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies only to cash payment; other payment types leave TOTA, REDO and DEDU unchanged.
    ''' Unlike d_AJUS_AJUSTES_, it rounds to the nearest unit rather than truncating, and it does
    ''' not include AJUSTE_anterior.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Dim lAjuste As Double
        Dim lTotal As Double
        Try
            gConcepto = mCONCEPTOS : With gConcepto
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                    ' Math.Round with no mode uses round-half-to-even, so 1234.5 becomes 1234 and
                    ' 1235.5 becomes 1236.
                    lTotal = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is signed. TOTA 1234.56 rounds to 1235, so REDO is -0.44 and
                    ' DEDU drops by 0.44. TOTA 1234.5 gives REDO 0.5.
                    lAjuste = .Item("TOTA").Total - lTotal
                    ' Keeps REDO to cents, because subtracting two Double values can leave a tiny
                    ' binary residue beyond the second decimal.
                    lAjuste = Math.Round(lAjuste, 2)
                    .Item("REDO").Total = lAjuste
                    .Item("TOTA").Total = lTotal
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's unjustified absences (rows of type 'F' in gdtFALTAS) inside a date
    ''' window and stores the count as DIASF. A captured value wins. When gPARAMS02.PagoVigencia is
    ''' anything but "NO", the item is left untouched.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Dim dFechaInicial, dFechaFinal As Date, lCantidad As Integer, gPeriodo As CLS_PERIODO
        Dim gTotRow() As DataRow, lFiltro As String, gTrab As CLS_TRABAJADORc
        With mCONCEPTOS
            Try
                gTrab = mTRABAJADOR
                gConcepto = mCONCEPTOS : gPeriodo = mPERIODO : lCantidad = 0
                If .Item("DIASF").Capturado = True Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        ' Setting "A" uses the period's cut-off dates instead of its own start and
                        ' end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFechaInicial = gPeriodo.FechaCorteInicial
                            dFechaFinal = gPeriodo.FechaCorteFinal
                        Else
                            dFechaInicial = gPeriodo.FechaInicial
                            dFechaFinal = gPeriodo.FechaFinal
                        End If
                        ' If the worker's last movement date falls inside the window, the window
                        ' starts on that date, so absences recorded before it are not counted. A
                        ' movement date outside the window leaves the window unchanged.
                        If gTrab.FechaUltimoMov >= dFechaInicial And gTrab.FechaUltimoMov <= dFechaFinal Then
                            dFechaInicial = gTrab.FechaUltimoMov
                        End If

                        ' Apostrophes in the worker key are doubled so the key stays a valid
                        ' string literal inside the DataTable.Select expression. Both date bounds
                        ' are inclusive and are written into the expression as dd/MM/yyyy text.
                        lFiltro = "(cve146='" & gTrab.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        gTotRow = gdtFALTAS.Select(lFiltro)
                        ' Each matching row counts as one day, so two rows on the same date count
                        ' as two.
                        lCantidad = gTotRow.Length

                        ' For payroll type "1" the count is capped at 6: eight matching rows give
                        ' 6, while five give 5.
                        If gTrab.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                            lCantidad = 6
                        End If
                        ' Cap1 is set along with Total, so later code reading either field sees
                        ' the computed count.
                        .Item("DIASF").Cap1 = lCantidad
                        .Item("DIASF").Total = lCantidad
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Counts rows of type 'PP' in gdtAUSENTISMOSc over the same kind of window as DIASF. Unlike
    ''' DIASF, it runs whatever PagoVigencia says and applies no cap of 6.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Dim dFechaInicial, dFechaFinal As Date, lCantidad As Integer, gPeriodo As CLS_PERIODO
        Dim gTotRow() As DataRow, lFiltro As String, gTrab As CLS_TRABAJADORc
        With mCONCEPTOS
            Try
                gTrab = mTRABAJADOR
                gConcepto = mCONCEPTOS : gPeriodo = mPERIODO : lCantidad = 0

                If .Item("DPXP").Capturado = True Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' Uses the absence cut-off setting, not the incapacity one, to choose the
                    ' window.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicial = gPeriodo.FechaCorteInicial
                        dFechaFinal = gPeriodo.FechaCorteFinal
                    Else
                        dFechaInicial = gPeriodo.FechaInicial
                        dFechaFinal = gPeriodo.FechaFinal
                    End If

                    If gTrab.FechaUltimoMov >= dFechaInicial And gTrab.FechaUltimoMov <= dFechaFinal Then
                        dFechaInicial = gTrab.FechaUltimoMov
                    End If

                    lFiltro = "(cve146='" & gTrab.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    gTotRow = gdtAUSENTISMOSc.Select(lFiltro)
                    ' Every matching row adds one day, with no limit for any payroll type.
                    lCantidad = gTotRow.Length

                    .Item("DPXP").Cap1 = lCantidad
                    .Item("DPXP").Total = lCantidad
                End If
            Catch ex As Exception
                MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Counts incapacity rows of type 'I' with classification 'E' in gdtINCAPACIDADES, whose worker
    ''' key and date columns are CLAVE_TRABAJADOR and FECHA. The window is chosen by
    ''' TipoCorteIncapacidades rather than the absence setting. The PagoVigencia check, the window
    ''' start at the last movement date, and the cap of 6 for payroll type "1" all match DIASF.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Dim dFechaInicial, dFechaFinal As Date, lCantidad As Integer, gPeriodo As CLS_PERIODO
        Dim gTotRow() As DataRow, lFiltro As String, gTrab As CLS_TRABAJADORc
        With mCONCEPTOS
            Try
                gTrab = mTRABAJADOR
                gConcepto = mCONCEPTOS : gPeriodo = mPERIODO : lCantidad = 0

                If .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dFechaInicial = gPeriodo.FechaCorteInicial
                            dFechaFinal = gPeriodo.FechaCorteFinal
                        Else
                            dFechaInicial = gPeriodo.FechaInicial
                            dFechaFinal = gPeriodo.FechaFinal
                        End If
                        If gTrab.FechaUltimoMov >= dFechaInicial And gTrab.FechaUltimoMov <= dFechaFinal Then
                            dFechaInicial = gTrab.FechaUltimoMov
                        End If
                        ' Both tipo and clasificacion must match, the bounds are inclusive, and
                        ' the worker key is escaped in the same way as in the absence filters.
                        lFiltro = "(CLAVE_TRABAJADOR='" & gTrab.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        gTotRow = gdtINCAPACIDADES.Select(lFiltro)
                        lCantidad = gTotRow.Length
                        If gTrab.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                            lCantidad = 6
                        End If
                        .Item("DINCAP").Cap1 = lCantidad
                        .Item("DINCAP").Total = lCantidad
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Same counting as DINCAP, restricted to classification 'M'. Both read the same table with
    ''' different classifications, so a row is counted by at most one of the two.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gConcepto As CLS_COLLECTION_CONCEPTOS
        Dim dFechaInicial, dFechaFinal As Date, lCantidad As Integer, gPeriodo As CLS_PERIODO
        Dim gTotRow() As DataRow, lFiltro As String, gTrab As CLS_TRABAJADORc
        With mCONCEPTOS
            Try
                gTrab = mTRABAJADOR
                gConcepto = mCONCEPTOS : gPeriodo = mPERIODO : lCantidad = 0

                If .Item("DIASM").Capturado = True Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dFechaInicial = gPeriodo.FechaCorteInicial
                            dFechaFinal = gPeriodo.FechaCorteFinal
                        Else
                            dFechaInicial = gPeriodo.FechaInicial
                            dFechaFinal = gPeriodo.FechaFinal
                        End If
                        If gTrab.FechaUltimoMov >= dFechaInicial And gTrab.FechaUltimoMov <= dFechaFinal Then
                            dFechaInicial = gTrab.FechaUltimoMov
                        End If
                        lFiltro = "(CLAVE_TRABAJADOR='" & gTrab.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        gTotRow = gdtINCAPACIDADES.Select(lFiltro)
                        lCantidad = gTotRow.Length
                        ' Like the other counts, the cap of 6 applies only to payroll type "1";
                        ' other types keep the full number of rows.
                        If gTrab.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then
                            lCantidad = 6
                        End If
                        .Item("DIASM").Cap1 = lCantidad
                        .Item("DIASM").Total = lCantidad
                    End If
                End If

            Catch ex As Exception
                MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
            End Try
        End With
    End Function
End Class
End Namespace
