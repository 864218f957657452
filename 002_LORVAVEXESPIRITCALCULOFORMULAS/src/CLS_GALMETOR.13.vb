' Payroll formula routines that each take a worker, a period and a concept collection, read
' concept totals from that collection and write their results back into named concepts in it; the
' functions set no return value. The provision routines look up days and percentages by worker
' type and seniority in dbTIPOSINTEGRACION, the summing routines build PERC, DEDU, EXEN and the
' taxed totals, and the payout routines split PERC minus DEDU into card, check or cash. Several
' routines read totals that others here write (PERC, DEDU, EXEN, DAUS), so they see current values
' only if those run first. Any exception is shown in a message box, and totals already written
' before it stay in place.
Partial Public Class CLS_GALMETOR
    Implements I_FORMULARIO


    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim uDiasBisiesto As Integer
            Dim uBisiesto As Integer
            Dim uAntiguedad As Integer
            Dim uDiasAguinaldo As Integer
            Dim uResultado As Double
            Dim uTiposIntegracion As DataRow()

            ' One extra day is added only when the start month has 31 days, the period category
            ' starts with "Q", the period is month-end, the worker type starts with "C" and
            ' PagoConfianza is on; a "Q" month-end period starting in January for a "C…" worker
            ' gets uBisiesto = 1.
            uDiasBisiesto = System.DateTime.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
            uBisiesto = 0
            If (uDiasBisiesto = 31) And Mid(mP.Categoria, 1, 1) = "Q" And mP.IsMesFin And Mid(mT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then uBisiesto = 1
            ' Completed years counted by anniversaries, plus one: hired in December with a
            ' period ending the next January gives 0 + 1 = 1.
            uAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Single quotes in the worker type are doubled so the value cannot break the
            ' DataTable.Select filter; seniority is compared as a quoted value, and only the first
            ' matching row is used.
            uTiposIntegracion = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & uAntiguedad & "'")
            ' With no matching row uResultado stays 0, so AGUI is overwritten with 0 rather than
            ' left as it was.
            If uTiposIntegracion.Length > 0 Then
                uDiasAguinaldo = CInt(uTiposIntegracion(0)("dias_aguinaldo"))
                ' The / operator divides in floating point, so 15/365 is not truncated; 15 days,
                ' DNOM 15, DPEND 0, one extra day and a daily salary of 500 give 15/365 × 16 × 500
                ' ≈ 328.77.
                uResultado = ((uDiasAguinaldo / 365) * (mC("DNOM").Total + mC("DPEND").Total + uBisiesto)) * mTRABAJADOR.SueldoDiario
            End If
            mC("AGUI").Total = uResultado
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same steps as the aguinaldo provision, but takes dias_vacaciones from the row and writes
    ''' PVAC; no row again writes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim uDiasBisiesto As Integer
            Dim uBisiesto As Integer
            Dim uAntiguedad As Integer
            Dim uDiasVacaciones As Integer
            Dim uResultado As Double
            Dim uTiposIntegracion As DataRow()

            uDiasBisiesto = System.DateTime.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
            uBisiesto = 0
            If (uDiasBisiesto = 31) And Mid(mP.Categoria, 1, 1) = "Q" And mP.IsMesFin And Mid(mT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then uBisiesto = 1
            uAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            uTiposIntegracion = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & uAntiguedad & "'")
            If uTiposIntegracion.Length > 0 Then
                uDiasVacaciones = CInt(uTiposIntegracion(0)("dias_vacaciones"))
                uResultado = ((uDiasVacaciones / 365) * (mC("DNOM").Total + mC("DPEND").Total + uBisiesto)) * mTRABAJADOR.SueldoDiario
            End If
            mC("PVAC").Total = uResultado
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium provision: unlike PVAC it adds no extra 31-day-month day and scales the
    ''' result by porcentaje_prima / 100.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uAntiguedad As Integer
            Dim uDiasVacaciones As Integer
            Dim uPorcentajePrima As Double
            Dim uResultado As Double
            Dim uTiposIntegracion As DataRow()
            uAntiguedad = MOD_FUNCIONES.AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            uTiposIntegracion = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & uAntiguedad & "'")
            If uTiposIntegracion.Length > 0 Then
                uDiasVacaciones = CInt(uTiposIntegracion(0)("dias_vacaciones"))
                uPorcentajePrima = CDbl(uTiposIntegracion(0)("porcentaje_prima"))
                ' 12 vacation days, DNOM + DPEND = 15, daily salary 400 and 25 percent give 12/365
                ' × 15 × 400 × 0.25 ≈ 49.32.
                uResultado = ((uDiasVacaciones / 365) * (mC("DNOM").Total + mC("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (uPorcentajePrima / 100)
            End If
            mC("PROPV").Total = uResultado
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim uDiasBisiesto As Integer
            Dim uBisiesto As Integer
            Dim uDiasFalta As Integer
            Dim uResultado As Double

            uDiasBisiesto = System.DateTime.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
            uBisiesto = 0
            If (uDiasBisiesto = 31) And Mid(mP.Categoria, 1, 1) = "Q" And mP.IsMesFin And Mid(mT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then uBisiesto = 1
            ' DAUS is converted with CInt, so a fractional absence total is rounded to a whole
            ' number of days.
            uDiasFalta = CInt(mC("DAUS").Total)
            ' Days paid are period days plus the extra day minus absences; SueldoIntegrado 600, 15
            ' days, 1 extra and 2 absences give 600 × 14 × 0.02 = 168.
            uResultado = mTRABAJADOR.SueldoIntegrado * (mP.Dias + uBisiesto - uDiasFalta) * 0.02
            mC("SAR").Total = uResultado
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function


    Public Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            ' AYDE is set to 210 only for an active worker of type exactly "SAB" in company "003"
            ' and branch "043"; in every other case AYDE is left untouched, not zeroed.
            If mT.Activo Then
                If mT.TipoTrabajador.Trim = "SAB" Then
                    If mT.ClaveCompania.Trim = "003" And mT.ClaveSucursal.Trim = "043" Then mC("AYDE").Total = 210
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both totals are reset first so that running the routine again recomputes them
            ' instead of adding onto the previous run.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each _concepto As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                If _concepto.TipoConcepto.Trim = "P" And _concepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += _concepto.Total
                End If

                ' NOGR ignores Totaliza, so a perception of class AJUSTE that also totalizes is
                ' counted in both PERC and NOGR.
                If _concepto.TipoConcepto.Trim = "P" And _concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += _concepto.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            ' Reset, then sum every deduction ("D") marked Totaliza, so DEDU reflects only the
            ' current collection.
            mCONCEPTOS("DEDU").Total = 0
            For Each _concepto As CLS_CONCEPTO In mCONCEPTOS
                If _concepto.TipoConcepto.Trim = "D" And _concepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += _concepto.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim uTOTAL As Double
            ' The net is PERC minus DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must
            ' already have run; all three channels are zeroed so that only one holds the net.
            uTOTAL = mC("PERC").Total - mC("DEDU").Total
            mC("CHEQ").Total = 0
            mC("TOTA").Total = 0
            mC("TARJ").Total = 0

            ' TipoPago is trimmed and upper-cased before comparing; PERC 5000, DEDU 1200 and "
            ' tarjeta" give TARJ 3800, while any other value leaves all three channels at 0.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mC("TARJ").Total = uTOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mC("CHEQ").Total = uTOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mC("TOTA").Total = uTOTAL
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim uTOTAL As Double
            Dim uResultado As Integer
            Dim c As Double


            uTOTAL = mC("PERC").Total - mC("DEDU").Total
            ' Only when there are deductions is CreaSobreGiro called with the worker key, current
            ' sequence, net and period key; its return value is not used afterwards.
            If mC("DEDU").Total <> 0 Then
                uResultado = CLS_CONCEPTO.CreaSobreGiro(mT.Clave.Trim, mP.SecuenciaActual, uTOTAL, mP.Clave.Trim)
                ' A negative net is stored in SGIRO as a positive amount, so a net of -250 gives
                ' SGIRO 250; with no deductions SGIRO keeps its earlier value.
                If (uTOTAL < 0) Then
                    c = uTOTAL * -1
                    mC("SGIRO").Total = c
                Else : mC("SGIRO").Total = 0
                End If

            End If

            mC("CHEQ").Total = 0
            mC("TOTA").Total = 0
            mC("TARJ").Total = 0

            ' The channel receives uTOTAL as computed, so a negative net is written to it
            ' unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mC("TARJ").Total = uTOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mC("CHEQ").Total = uTOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mC("TOTA").Total = uTOTAL
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function


    Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and check workers get CHEQ1; it subtracts concepts 51, 59, 65 and REDO
            ' from PERC instead of DEDU, and cash workers leave CHEQ1 unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mC("CHEQ1").Total = mC("PERC").Total - (mC("51").Total + mC("59").Total + mC("65").Total + mC("REDO").Total)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash workers get TOTA set to PERC minus DEDU; for other payment types TOTA
            ' keeps its previous value.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mC("TOTA").Total = mC("PERC").Total - mC("DEDU").Total
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim uExentoNomina As Double = 0
            For Each _concepto As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                ' Adds the exempt part of every perception with a nonzero total, plus concept "49"
                ' whatever its type or total.
                If (_concepto.TipoConcepto.Trim = "P" And _concepto.Total <> 0) Or _concepto.Clave.Trim = "49" Then
                    uExentoNomina += _concepto.Exento
                End If
            Next
            ' The sum is built in a local and assigned once, so EXEN is replaced on each run
            ' rather than accumulated.
            mCONCEPTOS("EXEN").Total = uExentoNomina

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Pct As Double
        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim _exento As Double
            Dim _deducible As Double

            ' Reads EXEN, so c_EXEN_EXENTOS_NOMINA_ must run first; with FactorSubcidio 0 the
            ' split is skipped and EXDED and EXNDE keep earlier values.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Pct = gPARAMS02.FactorSubcidio / 100
                ' EXEN 1000 with a factor of 30 gives EXDED 300 and EXNDE 700.
                _deducible = mC("EXEN").Total * Pct
                _exento = mC("EXEN").Total - _deducible

                mC("EXDED").Total = _deducible
                mC("EXNDE").Total = _exento
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function


#Disable Warning
    Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim uSUMAGRAV As Double = 0
            Dim uSUMAGRAV2 As Double = 0
            Dim uSUMAGRAV3 As Double = 0

            ' Taxed amounts are grouped by Reglamento: 80 into PGR1, 86 into PGR2, 79 into PGR3;
            ' any other value is ignored.
            For Each oREG As CLS_CONCEPTO In mCONCEPTOS
                Select Case oREG.Reglamento
                    Case 80
                        uSUMAGRAV = uSUMAGRAV + oREG.Gravado
                    Case 86
                        uSUMAGRAV2 = uSUMAGRAV2 + oREG.Gravado
                    Case 79
                        uSUMAGRAV3 = uSUMAGRAV3 + oREG.Gravado
                End Select
            Next

            ' All three totals are overwritten on each run, becoming 0 when no concept has the
            ' matching Reglamento.
            mCONCEPTOS("PGR1").Total = uSUMAGRAV
            mCONCEPTOS("PGR2").Total = uSUMAGRAV2
            mCONCEPTOS("PGR3").Total = uSUMAGRAV3

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


    Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try

            ' All three results are reset first because the loop below only adds to them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each oC As LORVAVEX.ESPIRIT.CLS_CONCEPTO In mCONCEPTOS
                ' The list is wrapped in commas with spaces removed, and the key is searched as
                ' ",key,", so a key such as "1" does not match a longer key like "21" or "10".
                Dim uClave As String = oC.Clave.Trim & ","

                ' InStr returns a position and is combined with Booleans through bitwise And; True
                ' is -1, so any nonzero position survives and 0 makes the whole test false.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", "") & ",", "," & uClave) And oC.TipoConcepto.Trim = "P" And oC.Total <> 0 And oC.Totaliza) Then
                    ' Besides appearing in Conceptos2pSn, the concept must be a perception with a
                    ' nonzero total and Totaliza; a total of 1000 with a rate of 0.02 adds 20 to
                    ' 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += oC.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += oC.Total
                End If

                ' The key and the list are wrapped in commas, so only a whole entry of
                ' ConceptosIETU counts as a match.
                If (InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & oC.Clave.Trim & ",")) Then
                    ' BIETU takes every listed concept regardless of its type, its Totaliza flag
                    ' or a zero total.
                    mCONCEPTOS("BIETU").Total += oC.Total
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            ' Copies incapacity and absence days into DINCAP and DAUS, and c_SAR_PROVISION_SAR_
            ' reads DAUS as the days to subtract.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and check workers get CHEQ zeroed; any other TipoPago, including an empty one,
            ' gets TOTA zeroed instead, and TARJ is never touched here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else : mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

End Class
