' Payroll day-count and provision methods for one worker and one period; each writes its result
' into the Total, and sometimes the Cap1, of named entries in the concept collection instead of
' returning it. Many of them first check whether the user captured a value (Capturado, Cap1) and
' use it in place of the calculation. Day counts come from selecting rows in global DataTables of
' absences, vacations, IMSS rates and employer registrations, with the date window chosen by
' gPARAMS02 settings. Later methods read totals left by earlier ones: DNOM reads DVAC, SEPD and
' the absence concepts, SEPD reads DNOM and DVIG, and PIMSP reads DAUS, DINCAP, DNOM and DPEND.
' Every method catches its own exceptions and shows them in a message box, keeping whatever totals
' were set before the failure.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO


    '------------------------------------------------------( DDESC, DIAS_DESCANSO )
    ' Capturado: definido por el usuario, se asigna.
    ' Numero de dias de descanso en el periodo
    '
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rest days as rows of gdtAUSENTISMOSc for this worker with tipo 'D' inside a date
        ' window; a captured value replaces the count.
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim nDVAC As Integer = 0
            Dim selectExpr As String
            Dim dr() As DataRow
            Dim fechainicial, fechafinal As Date

            ' A captured value wins outright, and Exit Try skips the window and the table lookup.
            If mC.Item("DDESC").Capturado Then
                mC.Item("DDESC").Total = mC.Item("DDESC").Cap1
                Exit Try
            End If


            ' The count runs only when PagoVigencia is "NO"; with any other value and no capture,
            ' the DDESC Total keeps whatever it already held.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteAusentismo "A" uses the period's cutoff dates; any other value uses the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechainicial = mPER.FechaCorteInicial
                    fechafinal = mPER.FechaCorteFinal
                Else
                    fechainicial = mPER.FechaInicial
                    fechafinal = mPER.FechaFinal
                End If

                ' If the worker's last movement falls inside the window, counting starts there.
                ' For example, with a window of 01/03 to 15/03 and a last movement on 10/03, only
                ' rows from 10/03 to 15/03 are counted.
                If mT.FechaUltimoMov >= fechainicial And mT.FechaUltimoMov <= fechafinal Then
                    fechainicial = mT.FechaUltimoMov
                End If

                ' The filter matches the trimmed worker key, both window ends inclusive, and tipo
                ' 'D', with the dates written as quoted dd/MM/yyyy text.
                selectExpr = "(cve146='" & mT.Clave.Trim & "') " & _
                              "and (fha194>='" & Format(fechainicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fechafinal, "dd/MM/yyyy") & "') " & _
                              "and (tipo ='D')"

                dr = gdtAUSENTISMOSc.Select(selectExpr)
                ' Each matching row counts as one day, so no matching rows gives a Total of 0.
                nDVAC = dr.Length
                mC.Item("DDESC").Total = nDVAC
            End If
        Catch ex As Exception
            ' The handler only reports the error, so the DDESC Total keeps its earlier value.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function
    '------------------------------------------------------( DIASX, DIAS_DESCANSO_VACACIONES )
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Works the same way as c_DDESC_DiasDeDescanso, but counts rows with tipo 'X' and writes
        ' to DIASX.
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim nDVAC As Integer = 0
            Dim selectExpr As String
            Dim dr() As DataRow
            Dim fechainicial, fechafinal As Date

            ' A captured DIASX value is copied as is, and the table is not consulted.
            If mC.Item("DIASX").Capturado Then
                mC.Item("DIASX").Total = mC.Item("DIASX").Cap1
                Exit Try
            End If


            ' With PagoVigencia other than "NO" and no capture, DIASX is left untouched.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fechainicial = mPER.FechaCorteInicial
                    fechafinal = mPER.FechaCorteFinal
                Else
                    fechainicial = mPER.FechaInicial
                    fechafinal = mPER.FechaFinal
                End If

                ' A last movement date inside the window moves the start forward to that date, as
                ' in the rest-day count.
                If mT.FechaUltimoMov >= fechainicial And mT.FechaUltimoMov <= fechafinal Then
                    fechainicial = mT.FechaUltimoMov
                End If

                selectExpr = "(cve146='" & mT.Clave.Trim & "') " & _
                              "and (fha194>='" & Format(fechainicial, "dd/MM/yyyy") & "' and fha194<='" & Format(fechafinal, "dd/MM/yyyy") & "') " & _
                              "and (tipo ='X')"

                dr = gdtAUSENTISMOSc.Select(selectExpr)
                nDVAC = dr.Length
                mC.Item("DIASX").Total = nDVAC
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ' tipo: Es dias por vacaciones detalle
    '------------------------------------------------------( DVAC, DIAS_VACACIONES )
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts vacation days as rows of gdtVACACIONES for this worker with CLAVE_AUSENTISMO 'V'.
        ' Unlike the two counts above, it runs whatever PagoVigencia holds.
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim nDVAC As Integer = 0
            Dim selectExpr As String
            Dim dr() As DataRow
            Dim fechainicial, fechafinal As Date

            If mC.Item("DVAC").Capturado Then
                mC.Item("DVAC").Total = mC.Item("DVAC").Cap1
                Exit Try
            End If

            ' The window choice here follows TipoCorteVacaciones, not TipoCorteAusentismo: "A"
            ' selects the cutoff dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                fechainicial = mPER.FechaCorteInicial
                fechafinal = mPER.FechaCorteFinal
            Else
                fechainicial = mPER.FechaInicial
                fechafinal = mPER.FechaFinal
            End If

            ' A hire or movement date inside the window shortens it, so vacation days logged
            ' before that date are not counted.
            If mT.FechaUltimoMov >= fechainicial And mT.FechaUltimoMov <= fechafinal Then
                fechainicial = mT.FechaUltimoMov
            End If

            selectExpr = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim & "') " & _
                          "and (FECHA>='" & Format(fechainicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechafinal, "dd/MM/yyyy") & "') " & _
                          "and (CLAVE_AUSENTISMO ='V')"
            ' One row is one vacation day; the result overwrites any DVAC Total that
            ' c_DIAS_DiasVacaciones may have set.
            dr = gdtVACACIONES.Select(selectExpr)
            nDVAC = dr.Length
            mC.Item("DVAC").Total = nDVAC
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ' tipo: Es dias detalle
    '------------------------------------------------------( DNOM, DIAS_NOMINA )
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Payroll days follow three paths: a captured DNOM, which is also copied to DVIG; a
        ' captured DVIG; or a calculation from days worked, vacations, seventh days and absences.
        Dim Vacaciones As Double = 0
        Dim Ausentismos As Double = 0
        Dim DiasEmpleado As Double = 0
        Dim mT As CLS_TRABAJADORc = Nothing

        Try
            mT = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured DNOM is copied to both DNOM and DVIG, so DVIG's own calculation is
            ' bypassed for this value.
            If mC.Item("DNOM").Capturado Then
                mC.Item("DNOM").Total = mC.Item("DNOM").Cap1
                mC.Item("DVIG").Total = mC.Item("DNOM").Cap1
            ElseIf mC.Item("DVIG").Capturado Then
                ' This copies DVIG's Total, not its Cap1. c_DVIG_DiasTrabajados sets that Total
                ' from Cap1 when DVIG is captured.
                mC.Item("DNOM").Total = mC.Item("DVIG").Total
            Else
                ' On the "SI" path, Vacaciones and Ausentismos are still 0, so the result is days
                ' worked minus DVAC plus SEPD. For example, 15 − 2 + 2.5 = 15.5.
                If gPARAMS02.PagoVigencia = "SI" Then
                    mC.Item("DNOM").Total = mT.DiasTrabajados - mC.Item("DVAC").Total
                    DiasEmpleado = mC.Item("DNOM").Total

                    mC.Item("DNOM").Total = DiasEmpleado - (Vacaciones + Ausentismos) + mC.Item("SEPD").Total
                Else
                    '2: Calcular dias descuento de ausentismos
                    DiasEmpleado = mT.DiasTrabajados + mC.Item("SEPD").Total

                    ' DiasEmpleado already includes the SEPD Total; vacation-type days are DVAC
                    ' plus DIASC.
                    Vacaciones = mC.Item("DVAC").Total + mC.Item("DIASC").Total

                    Ausentismos = _
                    mC.Item("DIASF").Total + _
                    mC.Item("DINCAP").Total + _
                    mC.Item("DIASM").Total + _
                    mC.Item("DIAST").Total + _
                    mC.Item("DIASO").Total + _
                    mC.Item("DIASP").Total + _
                    mC.Item("DIASR").Total + _
                    mC.Item("DIASS").Total

                    ' Vacations are taken off first, and the result is clamped at 0 before
                    ' absences are subtracted below.
                    mC.Item("DNOM").Total = DiasEmpleado - Vacaciones

                    If mC.Item("DNOM").Total < 0 Then mC.Item("DNOM").Total = 0

                    ' Each absence concept's Total is copied into its Cap1, replacing any captured
                    ' amount. c_DAUS_DiasAusentismos and c_DINCAP_DiasIncapacidad then prefer this
                    ' nonzero Cap1 over the worker's own figures.
                    mC.Item("DIASF").Cap1 = mC.Item("DIASF").Total
                    mC.Item("DINCAP").Cap1 = mC.Item("DINCAP").Total
                    mC.Item("DIASM").Cap1 = mC.Item("DIASM").Total
                    mC.Item("DIAST").Cap1 = mC.Item("DIAST").Total
                    mC.Item("DIASO").Cap1 = mC.Item("DIASO").Total
                    mC.Item("DIASP").Cap1 = mC.Item("DIASP").Total
                    mC.Item("DIASR").Cap1 = mC.Item("DIASR").Total
                    mC.Item("DIASS").Cap1 = mC.Item("DIASS").Total

                    ' DAUS Cap1 becomes the sum of the eight absence Cap1 values just copied, so
                    ' it equals their totals.
                    mC.Item("DAUS").Cap1 = _
                    mC.Item("DINCAP").Cap1 + _
                    mC.Item("DIASM").Cap1 + _
                    mC.Item("DIAST").Cap1 + _
                    mC.Item("DIASF").Cap1 + _
                    mC.Item("DIASO").Cap1 + _
                    mC.Item("DIASP").Cap1 + _
                    mC.Item("DIASR").Cap1 + _
                    mC.Item("DIASS").Cap1

                    mC.Item("DAUS").Total = _
                    mC.Item("DINCAP").Total + _
                    mC.Item("DIASM").Total + _
                    mC.Item("DIAST").Total + _
                    mC.Item("DIASF").Total + _
                    mC.Item("DIASO").Total + _
                    mC.Item("DIASP").Total + _
                    mC.Item("DIASR").Total + _
                    mC.Item("DIASS").Total

                    mC.Item("DAUS").Total = _
                    mC.Item("DIASF").Total + _
                    mC.Item("DINCAP").Total + _
                    mC.Item("DIASM").Total + _
                    mC.Item("DIAST").Total + _
                    mC.Item("DIASO").Total + _
                    mC.Item("DIASP").Total + _
                    mC.Item("DIASR").Total + _
                    mC.Item("DIASS").Total

                    ' Worked example: days worked 15, SEPD 2.5, DVAC 2, DIASC 0 gives 15.5; an
                    ' absence sum (DAUS) of 3 leaves DNOM at 12.5.
                    mC.Item("DNOM").Total = mC.Item("DNOM").Total - mC.Item("DAUS").Total
                End If
            End If
            ' This clamp covers all three paths, including a captured negative DNOM; the DVIG copy
            ' made from Cap1 above is not clamped here.
            If mC.Item("DNOM").Total < 0 Then mC.Item("DNOM").Total = 0
        Catch ex As Exception
            ' mT is declared before Try so the handler can name the worker's key in the message.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------( 49, PREVISION_SOCIAL )
    '
    ' ES SEGUN EL CATALOGO DE CONCEPTOS DE INFONACOT, SAR, etc
    '#ID_2507177 3.0.13.8
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vValorInsert As String
            Dim mDiasVac As Integer
            Dim dDiasVac As Double
            Dim dSMGZona As Double
            Dim cConcepto1 As CLS_CONCEPTO


            ' CInt rounds half to even, so 12.5 days becomes 12 and 13.5 becomes 14.
            mDiasVac = CInt(mC.Item("DNOM").Total + mC.Item("DPEND").Total)


            ' Daily minimum wage times days, truncated toward zero through Decimal. For example,
            ' 150.3 × 12 = 1803.6 becomes 1803.
            dSMGZona = GetSalarioMinimo_(mT, mP)
            dDiasVac = dSMGZona * mDiasVac
            dDiasVac = Decimal.Truncate(dDiasVac)

            ' mCONCEPTOS is the same collection as mC, so the loop walks every concept, including
            ' "49" itself.
            For Each cConcepto1 In mCONCEPTOS
                vValorInsert = "," & cConcepto1.Clave.Trim & ","

                ' The list is wrapped in commas and loses its blanks, so a key matches only as a
                ' whole entry, the last one included. Only perception concepts (type P) are added.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", vValorInsert) And (cConcepto1.TipoConcepto.Trim = "P")) Then
                    ' Totals are added onto whatever "49" already holds, since nothing here resets
                    ' it to 0 first.
                    mC.Item("49").Total += cConcepto1.Total
                End If

            Next
            ' EX49 receives the same amount as 49.
            mC.Item("EX49").Total = mC.Item("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    '----------------------------------------------------( DIAS, DIAS_VACACIONES )
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets DVAC from a nonzero capture or from the worker's DiasVacaciones when that is
        ' positive; otherwise the DVAC Total is left as c_DVAC_DiasDeVacaciones or an earlier run
        ' set it.
        Dim nVacaciones As Integer = 0
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC.Item("DVAC").Capturado Then
                ' A captured zero does not clear DVAC; the earlier Total is kept.
                If mC.Item("DVAC").Cap1 <> 0 Then
                    mC.Item("DVAC").Total = mC.Item("DVAC").Cap1
                End If
            Else
                nVacaciones = mT.DiasVacaciones
                ' A worker value of 0 or less leaves DVAC unchanged instead of writing 0.
                If nVacaciones > 0 Then
                    mC.Item("DVAC").Total = nVacaciones
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ' tipo: Es el numero de dias que se toman en cuenta para el calculo
    '------------------------------------------------------( DVIG, DIAS_TRABAJADOR )
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Days in force are days worked minus vacation-type days (DVAC, DIASC, DPXP), unless the
        ' user captured DVIG.
        Dim Vacaciones As Double = 0
        Dim Ausentismos As Double = 0
        Dim mT As CLS_TRABAJADORc = Nothing
        Try
            mT = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC.Item("DVIG").Capturado Then
                mC.Item("DVIG").Total = mC.Item("DVIG").Cap1
            Else

                Vacaciones = _
                mC.Item("DVAC").Total + _
                mC.Item("DIASC").Total + _
                mC.Item("DPXP").Total

                ' This absence sum covers five concepts only; DINCAP, DIASM and DIAST, which
                ' DNOM's absence sum includes, are left out.
                Ausentismos = _
                mC.Item("DIASF").Total + _
                mC.Item("DIASO").Total + _
                mC.Item("DIASP").Total + _
                mC.Item("DIASR").Total + _
                mC.Item("DIASS").Total

                ' For example, 15 days worked with DVAC 1, DIASC 0 and DPXP 0 gives DVIG 14.
                mC.Item("DVIG").Total = mT.DiasTrabajados - Vacaciones

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The rule needs a period category whose first character is "Q" and at least
                    ' 15 absence days from the five-concept sum; DVIG is then set to 15 regardless
                    ' of the subtraction above.
                    If Mid(mP.Categoria, 1, 1) = "Q" And Ausentismos >= 15 Then
                        mC.Item("DVIG").Total = 15
                    End If

                End If
                ' The clamp keeps DVIG from going negative when vacation days exceed days worked.
                If mC.Item("DVIG").Total < 0 Then mC.Item("DVIG").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------( SEPD, SEPTIMOS_DIAS )
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dSEPT As Object
        Dim nSEPD As Integer = 0
        Dim mT As CLS_TRABAJADORc = Nothing
        Try
            mT = mTRABAJADOR
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                dSEPT = mC.Item("DNOM").Total / 6
            Else
                dSEPT = mC.Item("DVIG").Total / 6
            End If

            ' SEPD Cap1 is DNOM/6 and its Total is DVIG/6; for example, DVIG 12 gives 2.
            ' c_DNOM_DiasDeNomina adds this Total while this method reads DNOM, so each sees the
            ' value the other left on its last run.
            mC.Item("SEPD").Cap1 = mC.Item("DNOM").Total / 6
            mC.Item("SEPD").Total = mC.Item("DVIG").Total / 6
            ' A 7-day period gets no separate seventh day, so both values become 0.
            If mP.Dias = 7 Then
                mC.Item("SEPD").Cap1 = 0
                mC.Item("SEPD").Total = 0
            End If
            ' DAUS is recomputed here and overwrites what c_DNOM_DiasDeNomina or
            ' c_DAUS_DiasAusentismos stored: with "NO" it is the sum of the eight absence
            ' concepts.
            If gPARAMS02.PagoVigencia = "NO" Then
                mC.Item("DAUS").Total = _
                            mC.Item("DIASF").Total + _
                            mC.Item("DINCAP").Total + _
                            mC.Item("DIASM").Total + _
                            mC.Item("DIAST").Total + _
                            mC.Item("DIASO").Total + _
                            mC.Item("DIASP").Total + _
                            mC.Item("DIASR").Total + _
                            mC.Item("DIASS").Total
            Else
                ' When PagoVigencia is not "NO", DAUS is set to a fixed 7.
                mC.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mT.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------( DAUS, DIAS_AUSENTISMOS )
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 counts as a capture even when Capturado is False. c_DNOM_DiasDeNomina
            ' fills that Cap1 on its "NO" path, so after it runs the worker's DiasAusentismo is
            ' used only when that sum is 0.
            If mC.Item("DAUS").Cap1 <> 0 Or mC.Item("DAUS").Capturado Then
                mC.Item("DAUS").Total = mC.Item("DAUS").Cap1
            Else
                mC.Item("DAUS").Total = mT.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------( DPE, DIAS_PERMISO_ESPECIAL )
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cDTPER As DataTable
            Dim nDPE As Integer
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            Dim AllRecords() As DataRow
            Dim selectExpr As String
            ' The worker supplies its own absence table; when it returns Nothing, nDPE keeps its
            ' default of 0 and DPE is set to 0.
            cDTPER = mT.GetAusentismos
            If Not cDTPER Is Nothing Then
                ' The filter uses #MM/dd/yyyy# date literals and the period's own start and end
                ' dates, inclusive. Unlike the counts above, it applies no cutoff dates and no
                ' last-movement adjustment.
                selectExpr = "(fecha_ausentismo>=#" & Format(mP.FechaInicial, "MM/dd/yyyy") & "#) " & _
                             "AND (fecha_ausentismo<=#" & Format(mP.FechaFinal, "MM/dd/yyyy") & "#) " & _
                             "AND (tipo_ausentismo IN ('PE'))"
                AllRecords = cDTPER.Select(selectExpr)
                ' Each 'PE' row in the range is one special-leave day.
                nDPE = AllRecords.Length
            End If
            mC.Item("DPE").Total = nDPE
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------( DDESC, DIAS_DESCANSO )
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DDESC is taken from the worker's DiasDescanso with no capture check, overwriting
            ' whatever c_DDESC_DiasDeDescanso stored.
            mC.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The same precedence as DAUS applies: a nonzero Cap1, including one copied in by
            ' c_DNOM_DiasDeNomina, beats the worker's DiasIncapacidad.
            If mC.Item("DINCAP").Cap1 <> 0 Or mC.Item("DINCAP").Capturado Then
                mC.Item("DINCAP").Total = mC.Item("DINCAP").Cap1
            Else
                mC.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds the employer IMSS provision from dated rate percentages, the worker's integrated
        ' wage and the period's days less incapacity and other absence days. The parts are stored
        ' in PROIV and PROCV and the total in PIMSP.
        Try
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR

            Dim Imss_SMGDF As Double
            Dim Imss_SMGDF_TOPE As Double
            Dim Imss_SMGDF_AREAG As Double

            ' The upper cap is 25 times the minimum wage and the surplus threshold is 3 times. For
            ' example, a wage of 100 gives a cap of 2500 and a threshold of 300.
            Imss_SMGDF = gPARAMS02.SalarioMinimoDf
            Imss_SMGDF_TOPE = Imss_SMGDF * 25
            Imss_SMGDF_AREAG = Imss_SMGDF * 3

            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))
            ' DI starts at 0 and is not reassigned below, so every "+ DI" adds nothing.
            Dim DI As Integer = 0

            Dim iIMSS_Prov_Rec As Double

            Dim imss_cfp As Double
            Dim imss_cpp As Double
            Dim imss_pdp As Double
            Dim imss_crpp As Double
            Dim imss_ivp As Double
            Dim imss_ivsp As Double
            Dim imss_gps As Double
            Dim imss_ret As Double
            Dim imss_cvp As Double
            Dim APINF As Double

            Dim DI_SUE_INT_CONT_APO_PAT_CF As Double
            Dim DI_SUE_INT_CONT_APO_PAT_V As Double
            Dim DI_SUE_INT_CONT_APO_PAT_EG As Double
            Dim DI_SUE_INT_CONT_APO_PAT_GPS As Double
            Dim DI_SUE_INT_CONT_APO_PAT_RT As Double
            Dim DI_SUE_INT_CONT_APO_PAT_IV As Double
            Dim DI_SUE_INT_CONT_APO_PAT_Riesgo As Double
            Dim Porc_Riesgo As Double

            Dim DVAC As Integer
            Dim DINCAP As Integer

            Dim pTRAB As DataRow
            Dim rqy As DataRow()

            ' This takes the most recent rate row dated on or before the period's start. With no
            ' row, every rate stays 0 and all contributions come out 0.
            rqy = dbPORCIMSS.Select("FECHA<=#" & mP.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            If rqy.Length > 0 Then
                pTRAB = rqy(0)
                ' Columns cfp through ivst are converted directly, so a null there raises an error
                ' reported by the handler. Only retiro, cvp and APINF fall back to 0. imss_ivsp
                ' comes from "guard" and imss_gps from "ivst".
                imss_cfp = pTRAB("cfp")
                imss_cpp = pTRAB("cpp")
                imss_pdp = pTRAB("pdp")
                imss_crpp = pTRAB("crpp")
                imss_ivp = pTRAB("ivp")
                imss_ivsp = pTRAB("guard")
                imss_gps = pTRAB("ivst")
                imss_ret = IIf(Not IsDBNull(pTRAB("retiro")), pTRAB("retiro"), 0)
                imss_cvp = IIf(Not IsDBNull(pTRAB("cvp")), pTRAB("cvp"), 0)
                APINF = IIf(Not IsDBNull(pTRAB("APINF")), pTRAB("APINF"), 0)
            End If

            ' This DVAC holds absence days other than incapacity (DAUS minus DINCAP), not vacation
            ' days. For example, DAUS 5 and DINCAP 2 give 3. Assigning to Integer rounds halves to
            ' even.
            DVAC = mC.Item("DAUS").Total - (mC.Item("DINCAP").Total)
            DINCAP = mC.Item("DINCAP").Total

            ' The first employer-registration row for the worker supplies the work-risk
            ' percentage; with no row, that term is 0.
            rqy = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If rqy.Length > 0 Then
                pTRAB = rqy(0)
                Porc_Riesgo = pTRAB("RIESGO_TRABAJO")
            Else
                Porc_Riesgo = 0
            End If

            ' The fixed fee is based on the minimum wage, not the worker's wage. For example, a
            ' wage of 100, 15 days, 2 incapacity days and a cfp of 20.4 give 100 × 13 × 0.204 =
            ' 265.2.
            DI_SUE_INT_CONT_APO_PAT_CF = Imss_SMGDF * (mP.Dias + DI - DINCAP) * (imss_cfp / 100)

            ' Only the part of the integrated wage above three minimum wages is charged. For
            ' example, with a minimum of 100, a wage of 450 is charged on 150 per day.
            If mTRABAJADOR.SueldoIntegrado > Imss_SMGDF_AREAG Then
                DI_SUE_INT_CONT_APO_PAT_EG = (mTRABAJADOR.SueldoIntegrado - Imss_SMGDF_AREAG) * (mP.Dias + DI - DINCAP) * (imss_cpp / 100)
            Else
                DI_SUE_INT_CONT_APO_PAT_EG = 0
            End If

            ' Both of these terms use the full integrated wage and subtract only incapacity days.
            DI_SUE_INT_CONT_APO_PAT_GPS = mTRABAJADOR.SueldoIntegrado * (mP.Dias + DI - DINCAP) * (imss_pdp / 100)
            DI_SUE_INT_CONT_APO_PAT_RT = mTRABAJADOR.SueldoIntegrado * (mP.Dias + DI - DINCAP) * (imss_crpp / 100)

            ' The risk term subtracts incapacity days and the other absence days.
            DI_SUE_INT_CONT_APO_PAT_Riesgo = mTRABAJADOR.SueldoIntegrado * (mP.Dias + DI - (DINCAP + DVAC)) * (Porc_Riesgo / 100)

            ' At or above 25 minimum wages, the base becomes the minimum wage times imss_gps (the
            ' "ivst" column) instead of the worker's wage.
            If mTRABAJADOR.SueldoIntegrado >= Imss_SMGDF_TOPE Then
                DI_SUE_INT_CONT_APO_PAT_IV = Imss_SMGDF * imss_gps * (mP.Dias - (DINCAP + DVAC)) * (imss_ivp / 100)
            Else
                DI_SUE_INT_CONT_APO_PAT_IV = mTRABAJADOR.SueldoIntegrado * (mP.Dias + DI - (DINCAP + DVAC)) * (imss_ivp / 100)
            End If

            ' The worker-share term uses the rate from the "guard" column on the wage and the net
            ' days.
            Dim ID_SUELDO_INTEGRADO_IMSS_CUOTA_OBRERA As Double = mTRABAJADOR.SueldoIntegrado * (mP.Dias + DI - (DINCAP + DVAC)) * (imss_ivsp / 100)

            ' The same 25-minimum-wage cap decides the base for the CV term and for the APINF
            ' amount. The APINF amount counts DNOM plus DPEND days instead of the period's days.
            If mTRABAJADOR.SueldoIntegrado >= Imss_SMGDF_TOPE Then
                DI_SUE_INT_CONT_APO_PAT_V = Imss_SMGDF * imss_gps * (mP.Dias + DI - (DINCAP + DVAC)) * (imss_cvp / 100)
                iIMSS_Prov_Rec = Imss_SMGDF * imss_gps * (mC.Item("DNOM").Total + mC.Item("DPEND").Total + DI) * (APINF / 100)
            Else
                DI_SUE_INT_CONT_APO_PAT_V = mTRABAJADOR.SueldoIntegrado * (mP.Dias + DI - (DINCAP + DVAC)) * (imss_cvp / 100)
                iIMSS_Prov_Rec = mTRABAJADOR.SueldoIntegrado * (mC.Item("DNOM").Total + mC.Item("DPEND").Total + DI) * (APINF / 100)
            End If
            ' Totals are written only here, after every term is computed, so a failure earlier
            ' leaves PROIV, PROCV and PIMSP unchanged. PIMSP adds all eight terms, including IV
            ' and CV.
            mC.Item("PROIV").Total = DI_SUE_INT_CONT_APO_PAT_IV
            mC.Item("PROCV").Total = DI_SUE_INT_CONT_APO_PAT_V
            mC.Item("PIMSP").Total = DI_SUE_INT_CONT_APO_PAT_CF + DI_SUE_INT_CONT_APO_PAT_EG + DI_SUE_INT_CONT_APO_PAT_GPS + DI_SUE_INT_CONT_APO_PAT_RT + DI_SUE_INT_CONT_APO_PAT_Riesgo + DI_SUE_INT_CONT_APO_PAT_IV + ID_SUELDO_INTEGRADO_IMSS_CUOTA_OBRERA + DI_SUE_INT_CONT_APO_PAT_V

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

End Class
