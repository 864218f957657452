' Computes payroll day-count concepts for one worker and one period by reading and writing the
' Total, Cap1, Exento and Gravado fields of a shared concept collection keyed by short codes.
' Several methods count the worker's rows in the global absence table gdtAUSENTISMOSc over a date
' window picked by gPARAMS02 settings. Others combine totals that earlier methods have already
' stored, so calling order matters: vacation, paid-leave, rest and absence totals must be set
' before DVIG and DNOM are computed, and DNOM adds in whatever SEPD holds at that moment. Every
' method traps its own exceptions and shows them in a message box. None of them assigns a return
' value.
Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO


    ''' <summary>
    ''' A captured DIASC takes its Cap1. Otherwise, and only when PagoVigencia is "NO", the total is
    ''' the number of absence rows of type 'C' for this worker within the window. For any other
    ''' PagoVigencia value, an uncaptured DIASC keeps whatever Total it already had.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasTrabajados As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim I As Integer
        Dim vINI As Date
        Dim vFIN As Date
        Dim Aus() As DataRow
        Dim vFILTROAUS As String
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            I = 0
            If Not Conceptos("DIASC").Capturado Then
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" uses the period's cut-off dates. Any other value uses the period's own
                    ' start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vINI = Periodo.FechaCorteInicial
                        vFIN = Periodo.FechaCorteFinal
                    Else
                        vINI = Periodo.FechaInicial
                        vFIN = Periodo.FechaFinal
                    End If
                    ' When the worker's last movement date falls inside the window, counting
                    ' starts on that date, so absences dated earlier are skipped. Example: window
                    ' 01/01–01/07 with FechaUltimoMov 01/04 counts only 01/04 through 01/07.
                    If (Trabajador.FechaUltimoMov >= vINI) And (Trabajador.FechaUltimoMov <= vFIN) Then vINI = Trabajador.FechaUltimoMov
                    ' Dates are written in the #MM/dd/yyyy# form, the DataTable literal date
                    ' syntax.
                    vFILTROAUS = "(cve146='" & (Trabajador.Clave.Trim() & ("') and (fha194>=#" & (Format(vINI, "MM/dd/yyyy") & ("# and fha194<=#" & (Format(vFIN, "MM/dd/yyyy") & "#) and (tipo ='C')")))))
                    ' Each matching row counts as one day, so two rows with the same date count as
                    ' two days. No match gives 0.
                    Aus = gdtAUSENTISMOSc.Select(vFILTROAUS)
                    I = Aus.Length
                    Conceptos("DIASC").Total = I
                End If
            Else
                ' A captured value overrides the count even when PagoVigencia is "NO".
                Conceptos("DIASC").Total = Conceptos("DIASC").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as c_DIASC_DiasPermisoConSueldo but counts type 'D' rows into DDESC.
    ''' c_DDESC_DiasDescanso also writes DDESC, so whichever of the two runs later decides the
    ''' value.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasTrabajados As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim I As Integer
        Dim vINI As Date
        Dim vFIN As Date
        Dim Aus() As DataRow
        Dim vFILTROAUS As String
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            I = 0
            If Not Conceptos("DDESC").Capturado Then
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vINI = Periodo.FechaCorteInicial
                        vFIN = Periodo.FechaCorteFinal
                    Else
                        vINI = Periodo.FechaInicial
                        vFIN = Periodo.FechaFinal
                    End If
                    If (Trabajador.FechaUltimoMov >= vINI) And (Trabajador.FechaUltimoMov <= vFIN) Then vINI = Trabajador.FechaUltimoMov
                    vFILTROAUS = "(cve146='" & (Trabajador.Clave.Trim() & ("') and (fha194>=#" & (Format(vINI, "MM/dd/yyyy") & ("# and fha194<=#" & (Format(vFIN, "MM/dd/yyyy") & "#) and (tipo ='D')")))))
                    Aus = gdtAUSENTISMOSc.Select(vFILTROAUS)
                    I = Aus.Length
                    Conceptos("DDESC").Total = I
                End If
            Else
                Conceptos("DDESC").Total = Conceptos("DDESC").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as c_DIASC_DiasPermisoConSueldo but counts type 'X' rows into DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasTrabajados As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim I As Integer
        Dim vINI As Date
        Dim vFIN As Date
        Dim Aus() As DataRow
        Dim vFILTROAUS As String
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            I = 0
            If Not Conceptos("DIASX").Capturado Then
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vINI = Periodo.FechaCorteInicial
                        vFIN = Periodo.FechaCorteFinal
                    Else
                        vINI = Periodo.FechaInicial
                        vFIN = Periodo.FechaFinal
                    End If
                    If (Trabajador.FechaUltimoMov >= vINI) And (Trabajador.FechaUltimoMov <= vFIN) Then vINI = Trabajador.FechaUltimoMov
                    vFILTROAUS = "(cve146='" & (Trabajador.Clave.Trim() & ("') and (fha194>=#" & (Format(vINI, "MM/dd/yyyy") & ("# and fha194<=#" & (Format(vFIN, "MM/dd/yyyy") & "#) and (tipo ='X')")))))
                    Aus = gdtAUSENTISMOSc.Select(vFILTROAUS)
                    I = Aus.Length
                    Conceptos("DIASX").Total = I
                End If
            Else
                Conceptos("DIASX").Total = Conceptos("DIASX").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other counters, this one has no capture check and no PagoVigencia check. It
    ''' always overwrites DVAC with the count of type 'V' rows. c_DIAS_DiasVacaciones also writes
    ''' DVAC, so the one called later wins.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasTrabajados As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim I As Integer
        Dim vINI As Date
        Dim vFIN As Date
        Dim Aus() As DataRow
        Dim vFILTROAUS As String
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            I = 0
            ' The window is chosen by TipoCorteVacaciones, not by TipoCorteAusentismo.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                vINI = Periodo.FechaCorteInicial
                vFIN = Periodo.FechaCorteFinal
            Else
                vINI = Periodo.FechaInicial
                vFIN = Periodo.FechaFinal
            End If
            If (Trabajador.FechaUltimoMov >= vINI) And (Trabajador.FechaUltimoMov <= vFIN) Then vINI = Trabajador.FechaUltimoMov
            vFILTROAUS = "(cve146='" & (Trabajador.Clave.Trim() & ("') and (fha194>=#" & (Format(vINI, "MM/dd/yyyy") & ("# and fha194<=#" & (Format(vFIN, "MM/dd/yyyy") & "#) and (tipo ='V')")))))
            Aus = gdtAUSENTISMOSc.Select(vFILTROAUS)
            I = Aus.Length
            Conceptos("DVAC").Total = I
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes payable days (DNOM) from worked days, minus vacation and paid-leave days, plus the
    ''' seventh-day share. In the non-SI path it also copies absence totals into their Cap1 fields,
    ''' rebuilds DAUS, and can overwrite DVIG. It therefore needs DVAC, DIASC, SEPD, DVIG and the
    ''' absence concepts to be set beforehand.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasTrabajados As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Auxiliar As Double = 0
        Dim AuxiliarAus As Double = 0
        Dim AuxiliarVig As Double = 0

        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS

            ' A captured DNOM sets both DNOM and DVIG to the captured figure.
            If Conceptos("DNOM").Capturado Then
                Conceptos("DNOM").Total = Conceptos("DNOM").Cap1
                Conceptos("DVIG").Total = Conceptos("DNOM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    Conceptos("DNOM").Total = Trabajador.DiasTrabajados - Conceptos("DVAC").Total
                    AuxiliarVig = Conceptos("DNOM").Total
                    ' Auxiliar and AuxiliarAus are still 0 here, so this reduces to
                    ' (DiasTrabajados − DVAC) + SEPD. Example: 7 worked, 2 vacation, SEPD 1 gives
                    ' 6.
                    Conceptos("DNOM").Total = AuxiliarVig - (Auxiliar + AuxiliarAus) + Conceptos("SEPD").Total
                Else
                    ' For payroll type "1" the base is limited to 6 plus SEPD once DVIG exceeds 6.
                    ' Every other type starts from DiasTrabajados plus SEPD.
                    If Trabajador.ClaveTipoNomina.Trim() = "1" And Conceptos("DVIG").Total > 6 Then
                        AuxiliarVig = 6 + Conceptos("SEPD").Total
                    Else
                        AuxiliarVig = Trabajador.DiasTrabajados + Conceptos("SEPD").Total
                    End If

                    Auxiliar = Conceptos("DVAC").Total + Conceptos("DIASC").Total
                    AuxiliarAus = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                    ' Only vacation and paid-leave days are subtracted here. Example: type "1",
                    ' DVIG 7, SEPD 1, DVAC 1, DIASC 0 gives 7 − 1 = 6.
                    Conceptos("DNOM").Total = AuxiliarVig - Auxiliar
                    ' Type "1" is capped at 6 payable days, and any type is floored at 0 on the
                    ' next line.
                    If Trabajador.ClaveTipoNomina.Trim() = "1" And Conceptos("DNOM").Total > 6 Then Conceptos("DNOM").Total = 6
                    If Conceptos("DNOM").Total < 0 Then Conceptos("DNOM").Total = 0
                    ' Storing each absence total in Cap1 lets c_DAUS_DiasAusentismos and
                    ' c_DINCAP_DiasIncapacidad pick these figures up when they run later, because
                    ' both methods prefer a nonzero Cap1.
                    Conceptos("DIASF").Cap1 = Conceptos("DIASF").Total
                    Conceptos("DINCAP").Cap1 = Conceptos("DINCAP").Total
                    Conceptos("DIASM").Cap1 = Conceptos("DIASM").Total
                    Conceptos("DIAST").Cap1 = Conceptos("DIAST").Total
                    Conceptos("DIASO").Cap1 = Conceptos("DIASO").Total
                    Conceptos("DIASP").Cap1 = Conceptos("DIASP").Total
                    Conceptos("DIASR").Cap1 = Conceptos("DIASR").Total
                    Conceptos("DIASS").Cap1 = Conceptos("DIASS").Total
                    ' DAUS.Cap1 sums only five absence concepts. It leaves out DINCAP, DIASM and
                    ' DIAST.
                    Conceptos("DAUS").Cap1 = Conceptos("DIASF").Cap1 + Conceptos("DIASO").Cap1 + Conceptos("DIASP").Cap1 + Conceptos("DIASR").Cap1 + Conceptos("DIASS").Cap1
                    Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                    ' This branch already excludes "SI", so DVIG is replaced by DNOM only when the
                    ' setting is exactly "NO".
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Conceptos("DVIG").Total = Conceptos("DNOM").Total
                    End If
                    ' This overwrites the five-concept DAUS total just assigned with the sum of
                    ' all eight absence concepts.
                    Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                End If
                ' Applies to both the "SI" path and the other path, so DNOM is never stored
                ' negative unless it was captured.
                If Conceptos("DNOM").Total < 0 Then Conceptos("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Trabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the social-welfare concept 49 into exempt and taxable parts. The exempt part is
    ''' capped at the minimum wage times the paid days, and the results are added into the EXEN and
    ''' PGR1 running totals.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasTrabajados As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Item As Object
        Dim Valor As Double
        Dim SalarioMinimo As Double
        Dim TSalarioMinimo As Double
        Dim SalExento As Double
        Dim SalGravable As Double
        Dim DiasPagados As Integer
        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS
            ' Assigning to an Integer rounds fractional day totals to a whole number.
            DiasPagados = Conceptos("DNOM").Total + Conceptos("DPEND").Total
            SalarioMinimo = GetSalarioMinimo_(Trabajador, Periodo)
            ' Example: minimum wage 100 and 7 paid days give a cap of 700. Truncation drops any
            ' fractional amount.
            TSalarioMinimo = SalarioMinimo * DiasPagados
            TSalarioMinimo = Decimal.Truncate(TSalarioMinimo)
            ' Each concept listed in ConceptosPrevisionSocial is added onto whatever concept 49
            ' already holds. A second call in the same run would add the amounts again, and so
            ' would EXEN and PGR1.
            For Each Item In gPARAMS02.ConceptosPrevisionSocial
                Conceptos("49").Total += Conceptos.Item(Item).Total
            Next
            ' Exempt is the smaller of the 49 total and the cap. Example: a total of 900 against a
            ' cap of 700 gives 700 exempt and 200 taxable.
            Valor = IIf(Conceptos("49").Total <= TSalarioMinimo, Conceptos("49").Total, TSalarioMinimo)
            Conceptos("EX49").Total = Valor
            Conceptos("EXEN").Total += Conceptos("EX49").Total
            ' Only the part above the cap goes to the taxable accumulator PGR1.
            Conceptos("PGR1").Total += Conceptos("49").Total - Conceptos("EX49").Total
            Conceptos("49").Exento = Valor
            Conceptos("49").Gravado = Conceptos("49").Total - Conceptos("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads DVAC from a captured figure or from the worker record, but never writes zero. A
    ''' captured Cap1 of 0, or a worker with no vacation days, leaves the existing DVAC total
    ''' unchanged.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasVacaciones As Integer
        Dim Valor As Integer = 0
        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS
            If Conceptos("DVAC").Capturado Then
                If Conceptos("DVAC").Cap1 <> 0 Then Conceptos("DVAC").Total = Conceptos("DVAC").Cap1
            Else
                DiasVacaciones = Trabajador.DiasVacaciones
                If DiasVacaciones > 0 Then Conceptos("DVAC").Total = DiasVacaciones
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the days the worker is in force (DVIG): worked days minus vacation, paid leave,
    ''' rest and DPXP days. Under PagoVigencia "NO", absences are also deducted, with special limits
    ''' for payroll types "1" and "2". A captured DVIG takes Cap1.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim DiasTrabajados As Double
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Auxiliar As Double = 0
        Dim AuxiliarAus As Double = 0
        Try
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS
            If Conceptos("DVIG").Capturado Then
                Conceptos("DVIG").Total = Conceptos("DVIG").Cap1
            Else
                ' These four totals must already be set, because their current values are used as
                ' they stand.
                Auxiliar = Conceptos("DVAC").Total + Conceptos("DIASC").Total + Conceptos("DDESC").Total + Conceptos("DPXP").Total
                AuxiliarAus = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                Conceptos("DVIG").Total = Trabajador.DiasTrabajados - Auxiliar
                ' Payroll type "1" never exceeds 6 days at this step.
                If Trabajador.ClaveTipoNomina.Trim() = "1" And Conceptos("DVIG").Total > 6 Then Conceptos("DVIG").Total = 6
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When absences reach the whole period, DVIG is set to the full 6 (type "1")
                    ' or 15 (type "2") instead of being reduced. Example: type "1" with 6 absence
                    ' days gives 6.
                    If Trabajador.ClaveTipoNomina.Trim() = "1" And AuxiliarAus >= 6 Then
                        Conceptos("DVIG").Total = 6
                    ElseIf Trabajador.ClaveTipoNomina.Trim() = "2" And AuxiliarAus >= 15 Then
                        Conceptos("DVIG").Total = 15
                    Else
                        ' Example: type "1", 7 worked, 1 vacation day gives 6. With 2 absence days
                        ' the result is 4.
                        Conceptos("DVIG").Total -= AuxiliarAus
                    End If
                End If
                ' Subtracting the deductions can go below zero, so the result is floored at 0.
                If Conceptos("DVIG").Total < 0 Then
                    Conceptos("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Trabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the seventh-day share (SEPD) from DNOM and DVIG. When PagoVigencia is "NO" and DAUS
    ''' is under 7, it scales day-type totals by 1.1666 and rebuilds DAUS. In every other case it
    ''' forces DAUS to 7.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Periodo As CLS_PERIODO
        Dim Valor As Integer = 0
        Try
            Dim NoDiv As Object
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                NoDiv = Conceptos("DNOM").Total / 6
            Else
                NoDiv = Conceptos("DVIG").Total / 6
            End If
            ' Cap1 stores the DNOM-based share and Total the DVIG-based share. Example: DVIG 6
            ' gives an SEPD total of 1.
            Conceptos("SEPD").Cap1 = Conceptos("DNOM").Total / 6
            Conceptos("SEPD").Total = Conceptos("DVIG").Total / 6
            ' DAUS must already hold the absence sum, because it gates the scaling below.
            If gPARAMS02.PagoVigencia = "NO" And Conceptos("DAUS").Total < 7 Then
                ' A count of at least 1 is scaled by 1.1666 (3 becomes 3.4998). Anything below 1
                ' is reset to 0. DINCAP is not scaled but is still included in the DAUS sum that
                ' follows.
                Conceptos("DIASF").Total = IIf(Conceptos("DIASF").Total >= 1, Conceptos("DIASF").Total * 1.1666, 0)
                Conceptos("DIASM").Total = IIf(Conceptos("DIASM").Total >= 1, Conceptos("DIASM").Total * 1.1666, 0)
                Conceptos("DIAST").Total = IIf(Conceptos("DIAST").Total >= 1, Conceptos("DIAST").Total * 1.1666, 0)
                Conceptos("DIASO").Total = IIf(Conceptos("DIASO").Total >= 1, Conceptos("DIASO").Total * 1.1666, 0)
                Conceptos("DIASP").Total = IIf(Conceptos("DIASP").Total >= 1, Conceptos("DIASP").Total * 1.1666, 0)
                Conceptos("DIASR").Total = IIf(Conceptos("DIASR").Total >= 1, Conceptos("DIASR").Total * 1.1666, 0)
                Conceptos("DIASS").Total = IIf(Conceptos("DIASS").Total >= 1, Conceptos("DIASS").Total * 1.1666, 0)
                Conceptos("DIASC").Total = IIf(Conceptos("DIASC").Total >= 1, Conceptos("DIASC").Total * 1.1666, 0)
                Conceptos("DDESC").Total = IIf(Conceptos("DDESC").Total >= 1, Conceptos("DDESC").Total * 1.1666, 0)
                Conceptos("DIASX").Total = IIf(Conceptos("DIASX").Total >= 1, Conceptos("DIASX").Total * 1.1666, 0)
                Conceptos("DVAC").Total = IIf(Conceptos("DVAC").Total >= 1, Conceptos("DVAC").Total * 1.1666, 0)
                Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
            Else
                ' This covers PagoVigencia values other than "NO" and DAUS totals of 7 or more.
                Conceptos("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & Trabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS from Cap1 when it is captured or nonzero, otherwise from the worker's
    ''' DiasAusentismo. Because c_DNOM_DiasDeNomina writes DAUS.Cap1, running it first makes this
    ''' method take that sum.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            If Conceptos("DAUS").Cap1 <> 0 Or Conceptos("DAUS").Capturado Then
                Conceptos("DAUS").Total = Conceptos("DAUS").Cap1
            Else
                Conceptos("DAUS").Total = Trabajador.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's 'PE' special-permit absences within the period's own start and end
    ''' dates. It uses the worker's own absence table, with no cut-off dates and no FechaUltimoMov
    ''' adjustment.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasAus As DataTable
        Dim RegistrosAus() As DataRow
        Dim Filtro As String
        Dim TotalAusentismos As Integer
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & Periodo.FechaInicial & "   FechaFinal : " & Periodo.FechaFinal)
            ' When GetAusentismos returns Nothing, TotalAusentismos stays 0, so DPE is set to 0.
            DiasAus = Trabajador.GetAusentismos
            If Not DiasAus Is Nothing Then
                ' Dates use the #MM/dd/yyyy# literal form that DataTable.Select expects. Each
                ' matching row counts as one day.
                Filtro = "(fecha_ausentismo>=#" & Format(Periodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Periodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                RegistrosAus = DiasAus.Select(Filtro)
                TotalAusentismos = RegistrosAus.Length
            End If
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & Periodo.FechaInicial & "   FechaFinal : " & Periodo.FechaFinal & "  total: " & TotalAusentismos)
            Conceptos("DPE").Total = TotalAusentismos
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites DDESC with the worker's DiasDescanso unconditionally, ignoring any captured
    ''' value. It competes with c_DDESC_DiasDeDescanso for the same concept.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Conceptos = mCONCEPTOS
            Conceptos("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DINCAP from Cap1 when it is captured or nonzero, otherwise from the worker's
    ''' DiasIncapacidad. A Cap1 written earlier by c_DNOM_DiasDeNomina is therefore preferred.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            Conceptos = mCONCEPTOS
            If Conceptos("DINCAP").Cap1 <> 0 Or Conceptos("DINCAP").Capturado Then
                Conceptos("DINCAP").Total = Conceptos("DINCAP").Cap1
            Else
                Conceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

End Class
