' Payroll formulas for one worker and one period, each reading and writing `Total` values in a
' concept collection keyed by concept codes. Provisions (PVAC, PROPV, SAR) come from the worker's
' wages, the period's dates and day concepts, and rows of `dbTIPOSINTEGRACION`. Totals (PERC,
' DEDU, EXEN, 2%SN, BIETU) are sums over the collection. The payment split (CHEQ, TARJ, TOTA,
' CHEQ1) reads those totals, so PERC and DEDU must be computed first. Each formula catches its own
' exceptions and shows them in a message box, so a failure leaves the remaining concepts as they
' were.
Imports Procesos.NOMINA.Interfaz

Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ''' <summary>
    ''' Provisions vacation pay as `dias_vacaciones`/365 × (DNOM + DPEND + Ajuste) × `SueldoDiario`.
    ''' For example, with 12 days, DNOM 15, DPEND 0, Ajuste 1 and a daily wage of 500, the result is
    ''' 12/365 × 16 × 500 ≈ 263.01. DNOM and DPEND must already hold this period's days.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim wTRABAJADOR As CLS_TRABAJADORc
                Dim wPERIODO As CLS_PERIODO

                wTRABAJADOR = mTRABAJADOR
                wPERIODO = mPERIODO

                Dim _antiguedad As Integer
                Dim _result As System.Data.DataRow()

                Dim DiasMes, Ajuste As Integer
                Dim _DIAS_VACACIONES As Integer

                Dim _PVAC As Double


                ' The month length is taken from the month of `FechaInicial`, not from
                ' `FechaFinal`.
                DiasMes = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))
                Ajuste = 0
                ' Adds one day only when every test holds: a 31-day month, a category starting
                ' with "Q", the month-end flag, a worker type starting with "C", and
                ' `PagoConfianza` set. `And` does not short-circuit, so `TipoTrabajador` is
                ' trimmed even when an earlier test fails.
                If DiasMes = 31 And Left(wPERIODO.Categoria, 1) = "Q" And wPERIODO.IsMesFin And Left(wTRABAJADOR.TipoTrabajador.Trim, 1) = "C" And gPARAMS02.PagoConfianza Then
                    Ajuste = 1
                End If

                ' Completed years of service between hire date and period end. The +1 makes the
                ' first year of service look up row 1.
                _antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Seniority is compared as quoted text against the `antiguedad` column. Only the
                ' first matching row is read below.
                _result = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & _antiguedad & "'")

                If _result.Length > 0 Then

                    _DIAS_VACACIONES = _result(0)("dias_vacaciones")
                    ' The `/` operator divides as floating point, so 12/365 stays fractional
                    ' instead of becoming 0.
                    _PVAC = (_DIAS_VACACIONES / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + Ajuste) * (mTRABAJADOR.SueldoDiario)

                End If

                ' PVAC is assigned even when no table row matched; in that case it is set to 0
                ' because `_PVAC` was never assigned.
                .Item("PVAC").Total = _PVAC

            End With
        Catch ex As Exception
            ' The exception is swallowed after the message is shown, so PVAC keeps its previous
            ' value if the failure happened before the assignment.
            System.Windows.Forms.MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the vacation premium from the same table row as PVAC, scaled by
    ''' `porcentaje_prima`. Unlike PVAC, this formula adds no Ajuste day. For example, with 12 days,
    ''' DNOM 15, DPEND 0, a daily wage of 500 and a premium of 25, the result is 12/365 × 15 × 500 ×
    ''' 0.25 ≈ 61.64.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim _antiguedad As Integer
                Dim _result As System.Data.DataRow()
                Dim _dias As Integer
                Dim _impPROPV As Double

                ' Uses the same seniority +1 rule as PVAC, so both provisions read the same row.
                _antiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                _result = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & _antiguedad & "'")


                If _result.Length > 0 Then
                    _dias = _result(0)("dias_vacaciones")
                    ' The column holds a percentage such as 25, hence the division by 100 below.
                    Dim _porcentajePrima As Double = _result(0)("porcentaje_prima")
                    _impPROPV = ((_dias / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * (mTRABAJADOR.SueldoDiario) * (_porcentajePrima / 100))
                End If


                ' Set to 0 when no row matches, because `_impPROPV` then keeps its default value.
                .Item("PROPV").Total = _impPROPV

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions SAR as 2% of `SueldoIntegrado` times the paid days (period days + Ajuste − DAUS).
    ''' For example, with an integrated wage of 600, Dias 15, Ajuste 1 and DAUS 2, the result is 600
    ''' × 14 × 0.02 = 168. `c_NO_CALCULADO_INCAPACITADO` is one place that fills DAUS, so it must
    ''' run before this formula for DAUS to reflect the worker.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                Dim wTRABAJADOR As CLS_TRABAJADORc
                Dim wPERIODO As CLS_PERIODO

                wTRABAJADOR = mTRABAJADOR
                wPERIODO = mPERIODO


                Dim DiasMes, Ajuste As Integer

                DiasMes = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))
                Ajuste = 0
                ' Same one-day rule as in `c_PVAC_PROVISION_VACACIONES_`, so both provisions count
                ' the same days.
                If DiasMes = 31 And Left(wPERIODO.Categoria, 1) = "Q" And wPERIODO.IsMesFin And Left(wTRABAJADOR.TipoTrabajador.Trim, 1) = "C" And gPARAMS02.PagoConfianza Then
                    Ajuste = 1
                End If

                Dim Dia_Incapa As Integer, SAR As Double

                ' Assigning to an `Integer` rounds any fractional DAUS total.
                Dia_Incapa = .Item("DAUS").Total
                ' The result is negative when DAUS exceeds the period days plus Ajuste.
                SAR = ((mTRABAJADOR.SueldoIntegrado * ((wPERIODO.Dias + Ajuste) - Dia_Incapa)) * 0.02)

                .Item("SAR").Total = SAR


            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for active workers of type "SAB" in company "003", branch
    ''' "043". For any other worker AYDE is not written at all, so it keeps whatever value it
    ''' already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_( _
           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                Dim wTRABAJADOR As CLS_TRABAJADORc

                wTRABAJADOR = mTRABAJADOR

                If wTRABAJADOR.Activo Then

                    If wTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                        If wTRABAJADOR.ClaveCompania.Trim = "003" And wTRABAJADOR.ClaveSucursal.Trim = "043" Then
                            .Item("AYDE").Total = 210
                        End If
                    End If
                End If


            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Rebuilds PERC as the sum of perception totals flagged `Totaliza`, and NOGR as the sum of
    ''' perceptions of class "AJUSTE" whatever their `Totaliza` flag. Both are zeroed first so that
    ''' a rerun does not add onto an old sum. If PERC or NOGR is itself one of the matched concepts,
    ''' it adds 0 because it was just zeroed.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim wCONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each wCONCEPTO In mCONCEPTOS
                With wCONCEPTO
                    If .TipoConcepto.Trim = "P" And .Totaliza Then
                        mCONCEPTOS("PERC").Total += .Total
                    End If
                    ' The two tests are independent, so one perception can add to both PERC and
                    ' NOGR.
                    If .TipoConcepto.Trim = "P" And .ClaseCon.Trim = "AJUSTE" Then
                        mCONCEPTOS("NOGR").Total += .Total
                    End If
                End With
            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds DEDU as the sum of deduction totals flagged `Totaliza`, zeroing it first for the
    ''' same rerun reason as PERC.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim wCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTOS("DEDU").Total = 0

            For Each wCONCEPTO In mCONCEPTOS
                With wCONCEPTO
                    If .TipoConcepto.Trim = "D" And .Totaliza Then
                        mCONCEPTOS("DEDU").Total += .Total
                    End If
                End With
            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Puts the net pay (PERC − DEDU) into TARJ, CHEQ or TOTA according to `TipoPago`, matched
    ''' after trimming and upper-casing both sides. All three are zeroed first, so an unrecognised
    ''' payment type leaves all three at 0. Only one of them ends up non-zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                Dim wTotalpercepcion As Double

                wTotalpercepcion = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Tarjeta") Then
                    .Item("TARJ").Total = wTotalpercepcion

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Cheque") Then
                    .Item("CHEQ").Total = wTotalpercepcion

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Efectivo") Then
                    .Item("TOTA").Total = wTotalpercepcion
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same payment split as `c_CHEQ_NOMINA_ELECTRONICA_`, but when DEDU is non-zero it also
    ''' records an overdraft. For example, PERC 1000 and DEDU 1200 give a net of −200, so SGIRO
    ''' becomes 200 and the chosen payment concept receives −200. When DEDU is 0, SGIRO is not
    ''' written.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS

                Dim mTRABaj As CLS_TRABAJADORc
                Dim mPERiod As CLS_PERIODO

                mTRABaj = mTRABAJADOR
                mPERiod = mPERIODO

                Dim wTotalpercepcion As Double


                Dim SobreGiro As Double

                Dim _SG As Integer

                wTotalpercepcion = .Item("PERC").Total - .Item("DEDU").Total

                If .Item("DEDU").Total <> 0 Then

                    ' `CreaSobreGiro` receives the signed net before the sign test, so it sees
                    ' positive nets as well as negative ones.
                    _SG = CLS_CONCEPTO.CreaSobreGiro(mTRABaj.Clave.Trim, mPERiod.SecuenciaActual, wTotalpercepcion, mPERiod.Clave.Trim)

                    If wTotalpercepcion < 0 Then
                        SobreGiro = wTotalpercepcion * -1
                        .Item("SGIRO").Total = SobreGiro

                    Else

                        SobreGiro = 0
                        .Item("SGIRO").Total = SobreGiro

                    End If

                End If


                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0


                If UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Tarjeta") Then
                    .Item("TARJ").Total = wTotalpercepcion

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Cheque") Then
                    .Item("CHEQ").Total = wTotalpercepcion

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Efectivo") Then
                    .Item("TOTA").Total = wTotalpercepcion
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For card or cheque payment, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO, rather than
    ''' minus DEDU. For example, PERC 5000, 51 = 300, 59 = 100, 65 = 0 and REDO = 50 give 4550. For
    ''' any other payment type CHEQ1 is left untouched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Tarjeta") Or UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Cheque") Then

                With mCONCEPTOS

                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)

                End With

            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes TOTA only for cash payment and does not clear it for other payment types; the CHEQ
    ''' formulas above do the clearing.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Efectivo") Then

                With mCONCEPTOS

                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                End With

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums `Exento` over every perception with a non-zero total, plus concept "49" whatever its
    ''' type or total. Because the two tests are joined by `Or`, a concept meeting both is still
    ''' counted once. The sum is built in a local variable, so EXEN is overwritten rather than
    ''' accumulated.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim wCONCEPTO As CLS_CONCEPTO
        Dim Exentos As Double

        Try

            Exentos = 0

            For Each wCONCEPTO In mCONCEPTOS
                With wCONCEPTO
                    If (.TipoConcepto.Trim = "P" And .Total <> 0) Or (.Clave.Trim = "49") Then
                        Exentos += .Exento
                    End If
                End With
            Next

            mCONCEPTOS("EXEN").Total = Exentos

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Clears EXDED and EXNDE and computes nothing else.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("EXDED").Total = 0
                .Item("EXNDE").Total = 0
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Wraps `GENERA_PERCEPCION_GRAVADA_` so that any exception it raises is reported under this
    ''' formula's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For perceptions listed in `Conceptos2pSn` with a non-zero total and `Totaliza` set, adds
    ''' total × `_2PorcientoSobreNomina` to 2%SN and the raw total to B2%N. For example, a rate of
    ''' 0.02 and a total of 1000 add 20 and 1000. BIETU sums every concept listed in
    ''' `ConceptosIETU`, regardless of type. All three are zeroed first.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim wCONCEPTO As CLS_CONCEPTO
        Dim wClaveConcepto As String
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each wCONCEPTO In mCONCEPTOS
                With wCONCEPTO
                    ' The leading and trailing commas make the key match only a whole entry
                    ' of the list, so ",1," is not found in "10," or "11,".
                    wClaveConcepto = "," & .Clave.Trim & ","
                    ' `InStr` returns an `Integer`, and `True` converts to −1, so the bitwise
                    ' `And` keeps the position when every test holds and gives 0 when any test
                    ' fails. Spaces are removed from the list before searching.
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), wClaveConcepto) And .TipoConcepto.Trim = "P" And .Total <> 0 And .Totaliza) Then
                        mCONCEPTOS("2%SN").Total += (.Total * gPARAMS02._2PorcientoSobreNomina)
                        mCONCEPTOS("B2%N").Total += .Total
                    End If
                    ' Key and list are wrapped in commas, so only a whole entry matches; key
                    ' "5" does not match "50". InStr returns a position, and any non-zero
                    ' position is treated as True.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & .Clave.Trim & ",") Then
                        mCONCEPTOS("BIETU").Total += .Total
                    End If
                End With
            Next


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, which SAR reads. It
    ''' then zeroes CHEQ for card or cheque payment, and zeroes TOTA for every other payment type,
    ''' including unrecognised ones.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'ajusto los dias d incapacidad
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Tarjeta") Or UCase(mTRABAJADOR.TipoPago.Trim) = UCase("Cheque") Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when some capture of 01A is non-zero. 01A is taken from the first non-zero
    ''' capture, and half of it becomes the default for 61 after subtracting 65A. Concept 50 is then
    ''' derived from its own capture or from 61, minus CHEQ. If all three 01A captures are 0, no
    ''' concept is changed.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wTRABAJADOR As CLS_TRABAJADORc
            Dim wPERIODO As CLS_PERIODO
            Dim wCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            wTRABAJADOR = mTRABAJADOR
            wPERIODO = mPERIODO
            wCONCEPTOS = mCONCEPTOS

            Dim DiasMes As Integer
            Dim wISR, wOtros_mas As Double
            DiasMes = Date.DaysInMonth(Year(wPERIODO.FechaInicial), Month(wPERIODO.FechaInicial))

            wISR = wCONCEPTOS("50").Total

            If wCONCEPTOS("01A").Cap1 <> 0 Or wCONCEPTOS("01A").Cap2 <> 0 Or wCONCEPTOS("01A").Cap3 <> 0 Then

                ' Cap1 is foreign currency and is converted with TipoCambio, while Cap2 and
                ' Cap3 are already final. Example: Cap1 100 at rate 20 gives 01A 2000 and a
                ' half of 1000.
                If wCONCEPTOS("01A").Cap1 <> 0 Then
                    wCONCEPTOS("01A").Total = wCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                ElseIf wCONCEPTOS("01A").Cap2 <> 0 Then
                    wCONCEPTOS("01A").Total = wCONCEPTOS("01A").Cap2
                ElseIf wCONCEPTOS("01A").Cap3 <> 0 Then
                    wCONCEPTOS("01A").Total = wCONCEPTOS("01A").Cap3
                End If
                wOtros_mas = wCONCEPTOS("01A").Total / 2

                ' A captured 61 wins. Otherwise 61 is computed (for example, 01A 2000 and 65A 200
                ' give 61 = 800) and written back into `Cap1` with `Capturado` set and an
                ' incidence recorded, so the next run takes the `Cap1` branch and keeps 800.
                If wCONCEPTOS("61").Cap1 <> 0 Then
                    wCONCEPTOS("61").Total = wCONCEPTOS("61").Cap1
                ElseIf wCONCEPTOS("61").Cap2 <> 0 Then
                    wCONCEPTOS("61").Total = wCONCEPTOS("61").Cap2
                ElseIf wCONCEPTOS("61").Cap3 <> 0 Then
                    wCONCEPTOS("61").Total = wCONCEPTOS("61").Cap3
                Else
                    wCONCEPTOS("61").Total = wOtros_mas - wCONCEPTOS("65A").Total
                    wCONCEPTOS("61").Cap1 = wCONCEPTOS("61").Total
                    wCONCEPTOS("61").Capturado = True
                    wCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If wCONCEPTOS("50").Cap1 <> 0 Then
                    ' Cap1 keeps the amount before CHEQ, and each run subtracts CHEQ from it
                    ' into Total, so CHEQ must be final before this runs.
                    wCONCEPTOS("50").Total = wCONCEPTOS("50").Cap1 - wCONCEPTOS("CHEQ").Total
                    wCONCEPTOS("50").Capturado = True
                    wCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf wCONCEPTOS("50").Cap2 <> 0 Then
                    wCONCEPTOS("50").Total = wCONCEPTOS("50").Cap2
                ElseIf wCONCEPTOS("50").Cap3 <> 0 Then
                    wCONCEPTOS("50").Total = wCONCEPTOS("50").Cap3
                Else
                    ' With nothing captured, 50 takes 61 as its capture. For example, 61 = 800 and
                    ' CHEQ = 300 give a `Cap1` of 800 and a Total of 500. Later runs then
                    ' recompute 800 − CHEQ through the `Cap1` branch.
                    wCONCEPTOS("50").Cap1 = wCONCEPTOS("61").Total
                    wCONCEPTOS("50").Total = wCONCEPTOS("50").Cap1 - wCONCEPTOS("CHEQ").Total
                    wCONCEPTOS("50").Capturado = True
                    wCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim wCONCEPTO As CLS_CONCEPTO

        Try

            For Each wCONCEPTO In mCONCEPTOS
                With wCONCEPTO
                    If InStr(gPARAMS02.ConceptosIETU, .Clave.Trim) Then

                    End If
                End With
            Next


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only perceptions whose total is still 0 are touched, so amounts a formula already set are
    ''' kept. A zero perception that is not `Capturado` stays 0, yet it still gets `Exento` 0 and
    ''' `Gravado` 0.
    ''' </summary>
    Protected Sub fnAplicaPercepciones( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
    ByVal Operacion As String)
        Dim wCONCEPTO As CLS_CONCEPTO

        Try
            For Each wCONCEPTO In mCONCEPTOS
                With wCONCEPTO
                    'SI EL TIPO DE CONCEPTO ES 0 PERCEPCION Y SU IMPORTE ES CERO 
                    'Entonces aplicar el monto del concepto que se capturó y no se 
                    'modificó al calcular
                    If (.TipoConcepto.Trim.ToUpper = "P" And .Total = 0) Then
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
                        End If

                        .Exento = 0
                        ' `ClaseCon` is compared as stored, without `Trim`, so a padded "NORMAL"
                        ' counts as not normal and gets `Gravado` 0.
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)
                    End If
                End With
            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a concept's taxable part (Total − Exento) to PGR1, PGR2 or PGR3 for Reglamento 80, 86
    ''' or 79; any other Reglamento is ignored. For example, Total 1000, Exento 300 and Reglamento
    ''' 86 add 700 to PGR2. The method adds rather than assigns, so PGR1–PGR3 must be reset before
    ''' looping, and each concept passed only once.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Select Case mCONCEPTO.Reglamento

                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento

            End Select

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try


    End Sub

End Class
