' Computes day counts and payroll concept totals for one worker in one period. Each method writes
' its result into an entry of the concepts collection, keyed by a concept code, and returns
' nothing. A concept marked Capturado, and in some methods any nonzero Cap1, takes the
' hand-entered Cap1 in place of the computed value. Flags in gPARAMS02 choose between the
' calculation branches. Day counts come from filtering the global or per-worker absence DataTables
' with Select. The methods read totals that other methods write (DNOM reads SEPD and DVAC, SEPD
' reads DNOM and DVIG, PIMSP reads DAUS, DINCAP and DNOM), so each result depends on which methods
' have already run.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS_MOD
Partial Public Class CLS_LORROREN : Implements I_FORMULARIO
#Region " C O N C E P T O S "
    ''' <summary>
    ''' Counts the worker's absence rows of tipo 'D' inside the period window and stores the count
    ''' in DDESC.Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            ' DANTES is only ever set from a row count, so it holds a whole number of days.
            Dim DANTES As Integer = 0
            Dim dFechaInicial As DateTime
            Dim dFechaFinal As DateTime

            ' A captured DDESC takes Cap1 as is and runs no query. Without a capture, the count is
            ' made only when PagoVigencia is "NO". Under any other value, DDESC.Total keeps
            ' whatever it held before the call.
            If oCONCEPTOS.Item("DDESC").Capturado = True Then
                oCONCEPTOS.Item("DDESC").Total = oCONCEPTOS.Item("DDESC").Cap1

            Else
                '******************************************
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' A TipoCorteAusentismo of "A" uses the period's cut-off dates. Any other
                    ' value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicial = oPERIODO.FechaCorteInicial
                        dFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        dFechaInicial = oPERIODO.FechaInicial
                        dFechaFinal = oPERIODO.FechaFinal
                    End If
                    '********************************************    
                    If oTRABAJADOR.FechaUltimoMov >= dFechaInicial And oTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                        ' A last movement inside the window moves the start up to that date, so
                        ' earlier days are not counted. Example: a window from the 1st to the 15th
                        ' with FechaUltimoMov on the 10th becomes the 10th to the 15th. A movement
                        ' outside the window leaves the window unchanged.
                        dFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If
                    '********************************************
                    Dim sqlSTR As String = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and " & _
                    "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and " & _
                    "fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='D')"
                    '********************************************
                    Dim DROWS() As DataRow
                    ' The filter matches the trimmed worker key, fha194 between the two dates
                    ' written as dd/MM/yyyy text, and tipo 'D'. Each matching row counts as one
                    ' day.
                    DROWS = gdtAUSENTISMOSc.Select(sqlSTR)
                    DANTES = DROWS.Length

                    ' When no row matches, the total is 0.
                    oCONCEPTOS.Item("DDESC").Total = DANTES
                End If
            End If
        Catch ex As Exception
            ' Any error is shown in a message box and swallowed, so the caller carries on and
            ' DDESC keeps whatever value it had when the error struck.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as c_DDESC_DiasDeDescanso, with the same PagoVigencia and
    ''' TipoCorteAusentismo rules, but counts rows of tipo 'X' into DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim DANTES As Integer = 0
            Dim dFechaInicial As DateTime
            Dim dFechaFinal As DateTime
            ' A captured DIASX takes Cap1 directly. Without a capture and with PagoVigencia other
            ' than "NO", DIASX.Total is left untouched.
            If oCONCEPTOS.Item("DIASX").Capturado = True Then
                oCONCEPTOS.Item("DIASX").Total = oCONCEPTOS.Item("DIASX").Cap1
            Else
                '******************************************
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFechaInicial = oPERIODO.FechaCorteInicial
                        dFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        dFechaInicial = oPERIODO.FechaInicial
                        dFechaFinal = oPERIODO.FechaFinal
                    End If
                    '********************************************    
                    If oTRABAJADOR.FechaUltimoMov >= dFechaInicial And oTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                        ' Same narrowing as in DDESC: a last movement inside the window becomes
                        ' the first day counted.
                        dFechaInicial = oTRABAJADOR.FechaUltimoMov
                    End If
                    '********************************************
                    Dim sqlSTR As String = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and " & _
                    "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and " & _
                    "fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " & _
                    "(tipo ='X')"
                    '********************************************
                    Dim DROWS() As DataRow
                    ' The only difference from the DDESC query is the tipo 'X' condition.
                    DROWS = gdtAUSENTISMOSc.Select(sqlSTR)
                    DANTES = DROWS.Length

                    oCONCEPTOS.Item("DIASX").Total = DANTES
                End If
            End If
        Catch ex As Exception
            ' Errors are reported and swallowed, leaving DIASX as it was.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts rows with CLAVE_AUSENTISMO 'V' in gdtVACACIONES for the worker inside the window and
    ''' stores the count in DVAC. Unlike the two methods above, this count is not gated by
    ''' PagoVigencia, and the window comes from TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim DANTES As Integer = 0
            Dim dFechaInicial As DateTime
            Dim dFechaFinal As DateTime
            If oCONCEPTOS.Item("DVAC").Capturado = True Then
                oCONCEPTOS.Item("DVAC").Total = oCONCEPTOS.Item("DVAC").Cap1
            Else
                '******************************************
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    ' A TipoCorteVacaciones of "A" selects the cut-off dates. Any other value
                    ' selects the period's own dates.
                    dFechaInicial = oPERIODO.FechaCorteInicial
                    dFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    dFechaInicial = oPERIODO.FechaInicial
                    dFechaFinal = oPERIODO.FechaFinal
                End If
                '********************************************    
                If oTRABAJADOR.FechaUltimoMov >= dFechaInicial And oTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                    ' A last movement inside the window moves the first counted day up to that
                    ' movement's date.
                    dFechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                '********************************************
                Dim sqlSTR As String = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') and " & _
                "(FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and " & _
                "FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and " & _
                "(CLAVE_AUSENTISMO ='V')"
                '********************************************
                Dim DROWS() As DataRow
                ' Each matching row counts as one vacation day.
                DROWS = gdtVACACIONES.Select(sqlSTR)
                DANTES = DROWS.Length

                ' DVAC.Total is read by c_DNOM_DiasDeNomina and c_DVIG_DiasTrabajados, so those
                ' methods see this count only if this method runs first.
                oCONCEPTOS.Item("DVAC").Total = DANTES
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Derives the payroll days DNOM. A captured DNOM wins first, then a captured DVIG. Otherwise
    ''' the days are computed from days worked minus vacation and absence concepts, in one of two
    ''' ways chosen by PagoVigencia.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS_AUSENTISMO As Double = 0.0
        Dim DIAS_INCAPACIDAD As Double = 0.0
        Dim DIAS_TRABAJADOS As Double = 0.0
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("DNOM").Capturado = True Then
                oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DNOM").Cap1
                ' A captured DNOM also overwrites DVIG.Total with the same Cap1, so both day
                ' counts agree.
                oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DNOM").Cap1
            Else
                If oCONCEPTOS.Item("DVIG").Capturado = True Then
                    ' This copies DVIG.Total, which equals DVIG's Cap1 only if
                    ' c_DVIG_DiasTrabajados has already run.
                    oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' The PagoVigencia "SI" branch starts from the worker's days worked minus
                        ' vacation days.
                        oCONCEPTOS.Item("DNOM").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Total
                        DIAS_TRABAJADOS = oCONCEPTOS.Item("DNOM").Total
                        ' Both accumulators are still 0.0 at this point, so the result is
                        ' DiasTrabajados - DVAC + SEPD. Example: 15 - 2 + 2.5 = 15.5.
                        oCONCEPTOS.Item("DNOM").Total = DIAS_TRABAJADOS - (DIAS_AUSENTISMO + DIAS_INCAPACIDAD) + oCONCEPTOS.Item("SEPD").Total
                    Else
                        ' In the other branch, the seventh-day share SEPD is added to days worked
                        ' before any deduction.
                        DIAS_TRABAJADOS = oTRABAJADOR.DiasTrabajados + oCONCEPTOS.Item("SEPD").Total
                        DIAS_AUSENTISMO = oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total
                        DIAS_INCAPACIDAD = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + _
                        oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
                        ' Example: DiasTrabajados 15, SEPD 0, DVAC 2 and DIASC 1 give 12. A
                        ' negative result is raised to 0 before the disability deduction below.
                        oCONCEPTOS.Item("DNOM").Total = DIAS_TRABAJADOS - DIAS_AUSENTISMO
                        If oCONCEPTOS.Item("DNOM").Total < 0 Then
                            oCONCEPTOS.Item("DNOM").Total = 0
                        End If
                        ' The computed totals of the eight disability-type concepts are copied
                        ' into their Cap1. c_DINCAP_DiasIncapacidad and c_DAUS_DiasAusentismos
                        ' take Cap1 whenever it is nonzero, so if they run after this method they
                        ' keep these values.
                        oCONCEPTOS.Item("DIASF").Cap1 = oCONCEPTOS.Item("DIASF").Total
                        oCONCEPTOS.Item("DINCAP").Cap1 = oCONCEPTOS.Item("DINCAP").Total
                        oCONCEPTOS.Item("DIASM").Cap1 = oCONCEPTOS.Item("DIASM").Total
                        oCONCEPTOS.Item("DIAST").Cap1 = oCONCEPTOS.Item("DIAST").Total
                        oCONCEPTOS.Item("DIASO").Cap1 = oCONCEPTOS.Item("DIASO").Total
                        oCONCEPTOS.Item("DIASP").Cap1 = oCONCEPTOS.Item("DIASP").Total
                        oCONCEPTOS.Item("DIASR").Cap1 = oCONCEPTOS.Item("DIASR").Total
                        oCONCEPTOS.Item("DIASS").Cap1 = oCONCEPTOS.Item("DIASS").Total

                        ' DAUS gets the same eight-concept sum in both Cap1 and Total. A nonzero
                        ' DAUS Cap1 later makes c_DAUS_DiasAusentismos keep it.
                        oCONCEPTOS.Item("DAUS").Cap1 = oCONCEPTOS.Item("DINCAP").Cap1 + oCONCEPTOS.Item("DIASM").Cap1 + oCONCEPTOS.Item("DIAST").Cap1 + oCONCEPTOS.Item("DIASF").Cap1 + oCONCEPTOS.Item("DIASO").Cap1 + _
                         oCONCEPTOS.Item("DIASP").Cap1 + oCONCEPTOS.Item("DIASR").Cap1 + oCONCEPTOS.Item("DIASS").Cap1

                        oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DIASO").Total + _
                        oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
                        oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + _
                       oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
                        ' Continuing the example: DNOM 12 with DINCAP 3 and the other seven at 0
                        ' gives DAUS 3 and DNOM 9.
                        oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DNOM").Total - oCONCEPTOS.Item("DAUS").Total
                    End If
                End If
            End If
            ' This final clamp covers every branch, including captured values, so a captured Cap1
            ' of -1 ends as 0.
            If oCONCEPTOS.Item("DNOM").Total < 0 Then
                oCONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            ' The message includes the worker key, so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the totals of the perception concepts listed in ConceptosPrevisionSocial into concept
    ''' 49, then copies the sum to EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CLAVE_CONCEPTO As String
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim DNOM As Integer
            Dim SalInt As Double
            Dim SBC As Double
            Dim iDias As Integer

            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '***************************************************
            DNOM = oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total
            '***************************************************
            SalInt = GetSalarioMinimo_(oTRABAJADOR, oPERIODO)
            ' DNOM is an Integer, so the sum of DNOM and DPEND totals is rounded on assignment
            ' (half to even, so 12.5 becomes 12). Example: a daily amount of 100.75 from
            ' GetSalarioMinimo_ times 15 days gives 1511.25.
            SBC = SalInt * DNOM
            ' Decimal.Truncate drops the fraction, so 1511.25 becomes 1511.
            SBC = Decimal.Truncate(SBC)
            ' The loop walks mCONCEPTOS, the same collection as oCONCEPTOS, so concept 49 can be
            ' updated while the loop iterates.
            For Each mCONCEPTO In mCONCEPTOS
                CLAVE_CONCEPTO = (mCONCEPTO.Clave.Trim) & ","
                ' The list is wrapped in commas and searched for the key between commas, so only
                ' a whole key in ConceptosPrevisionSocial matches. InStr returns a nonzero position
                ' on a match, which And combines with the perception check.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & CLAVE_CONCEPTO) And (mCONCEPTO.TipoConcepto.Trim = "P") Then
                    With oCONCEPTOS.Item("49")
                        ' The sum builds on whatever 49 held when the loop began. Nothing here
                        ' resets it, so a second call adds the listed totals again.
                        .Total += mCONCEPTO.Total
                    End With
                End If
            Next

            With oCONCEPTOS
                ' EX49 receives the full amount of 49, not a portion of it.
                .Item("EX49").Total = .Item("49").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC from a captured value or from the worker's DiasVacaciones.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim iDias As Integer = 0
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '***************************************************
            Dim miconcepto As CLS_CONCEPTO
            miconcepto = mCONCEPTOS.Item("DVAC")
            ' A captured DVAC with Cap1 of 0 leaves Total untouched. Without a capture, a
            ' DiasVacaciones of 0 or less also leaves Total untouched.
            If miconcepto.Capturado Then
                If Not miconcepto.Cap1 = 0 Then
                    miconcepto.Total = miconcepto.Cap1
                End If
            Else
                iDias = oTRABAJADOR.DiasVacaciones
                If iDias > 0 Then
                    miconcepto.Total = iDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives DVIG, the days counted toward the period, from days worked minus vacation, DIASC and
    ''' DPXP. A captured DVIG takes Cap1 instead.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DIAS_AUSENTISMO As Double = 0.0
        Dim DSEPM As Double = 0.0
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS.Item("DVIG").Capturado = True Then
                oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DVIG").Cap1
            Else
                ' Example: DVAC 2, DIASC 0 and DPXP 1 give 3 days of absence.
                DIAS_AUSENTISMO = oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("DPXP").Total
                ' DSEPM sums five of the absence concepts. DINCAP, DIASM and DIAST are not part of
                ' it.
                DSEPM = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + _
                oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
                ' Example continued: 15 days worked minus 3 leaves DVIG at 12.
                oCONCEPTOS.Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - DIAS_AUSENTISMO
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With PagoVigencia "NO", a period whose Categoria starts with "Q" and whose
                    ' DSEPM reaches 15 or more fixes DVIG at 15, replacing the subtraction.
                    ' Example: DIASF 10 plus DIASO 5 gives DSEPM 15, so DVIG becomes 15.
                    If Mid(oPERIODO.Categoria, 1, 1) = "Q" And DSEPM >= 15 Then
                        oCONCEPTOS.Item("DVIG").Total = 15
                    End If
                End If
                ' The clamp applies only to the computed path. A captured negative Cap1 passes
                ' through unchanged.
                If oCONCEPTOS.Item("DVIG").Total < 0 Then
                    oCONCEPTOS.Item("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the seventh-day share SEPD as one sixth of the payroll and counted days. The same call
    ''' also overwrites DAUS.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim seps As Integer = 0
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DSEPDIA
            If gPARAMS02.PagoVigencia = "NO" Then
                DSEPDIA = oCONCEPTOS.Item("DNOM").Total / 6
            Else
                DSEPDIA = oCONCEPTOS.Item("DVIG").Total / 6
            End If
            '***************************************************
            oCONCEPTOS.Item("SEPD").Cap1 = oCONCEPTOS.Item("DNOM").Total / 6
            ' Both values are set whatever PagoVigencia holds. Cap1 gets DNOM/6 and Total gets
            ' DVIG/6. Example: DNOM 12 gives Cap1 2, and DVIG 9 gives Total 1.5.
            oCONCEPTOS.Item("SEPD").Total = oCONCEPTOS.Item("DVIG").Total / 6
            '***************************************************
            If oPERIODO.Dias = 7 Then
                oCONCEPTOS.Item("SEPD").Cap1 = 0
                oCONCEPTOS.Item("SEPD").Total = 0
            End If
            ' DAUS is overwritten here: with "NO" it becomes the eight-concept disability sum, and
            ' otherwise it becomes 7. This replaces whatever c_DNOM_DiasDeNomina or
            ' c_DAUS_DiasAusentismos set before, so call order decides DAUS.
            If gPARAMS02.PagoVigencia = "NO" Then
                oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + _
                oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
            Else
                oCONCEPTOS.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets DAUS from Cap1 or from the worker's DiasAusentismo.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '***************************************************
            If oCONCEPTOS.Item("DAUS").Cap1 <> 0.0 Or oCONCEPTOS.Item("DAUS").Capturado Then
                oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DAUS").Cap1
            Else
                oCONCEPTOS.Item("DAUS").Total = oTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absences of type 'PE' between the period's start and end dates and
    ''' stores the count in DPE.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            ' The table comes from the worker object, so the filter below does not test the worker
            ' key.
            Dim dtAUSENTISMOS As DataTable = oTRABAJADOR.GetAusentismos
            Dim iDias As Integer
            If Not dtAUSENTISMOS Is Nothing Then
                ' Dates between # are read by DataTable expressions as month/day/year in the
                ' invariant culture, which is why this filter uses MM/dd/yyyy.
                Dim sqlSTR As String = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " _
                & "(fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND " _
                & "(tipo_ausentismo IN ('PE'))"
                Dim DROWS() As DataRow
                DROWS = dtAUSENTISMOS.Select(sqlSTR)
                iDias = DROWS.Length
            End If
            With oCONCEPTOS
                ' When GetAusentismos returns Nothing, iDias stays at its default of 0, so
                ' DPE.Total becomes 0.
                .Item("DPE").Total = iDias
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC with no capture check. Run after
    ''' c_DDESC_DiasDeDescanso, it replaces that count.
    ''' </summary>
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            oCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same rule as c_DAUS_DiasAusentismos: a nonzero or captured Cap1 wins, and otherwise
    ''' the worker's DiasIncapacidad is used.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '**************************************************
            If oCONCEPTOS.Item("DINCAP").Cap1 <> 0.0 Or oCONCEPTOS.Item("DINCAP").Capturado Then
                oCONCEPTOS.Item("DINCAP").Total = oCONCEPTOS.Item("DINCAP").Cap1
            Else
                oCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Computes eight provision amounts from the latest rate row, the worker's SueldoIntegrado, the
    ''' period days and the absence days, then stores their sum in PIMSP.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            'DECLARACION DE VARIABLES
            Dim CUO_FIJA As Double
            Dim EX_EGM_PICV As Double
            Dim PRESTACIONES_DINERO As Double
            Dim GASTOS_MEDICOS As Double
            Dim INVALIDEZ_VIDA_PATRON As Double
            Dim GUARDERIAS As Double
            Dim RETIRO As Double
            Dim RIESGO_TRABAJO As Double
            Dim APORTACIONES_INFONAVIT As Double
            Dim SM3 As Double
            Dim SM25 As Double
            Dim IVST As Double
            Dim SM As Double
            Dim IVPA As Double

            Dim CUO_FIJA_PROV As Double
            Dim EX_EGM_PICV_PROV As Double
            Dim INVALIDEZ_VIDA_PATRON_PROV As Double
            Dim PRESTACIONES_DINERO_PROV As Double
            Dim RIESGO_TRABAJO_PROV As Double
            Dim APORTACIONES_INFONAVIT_PROV As Double
            Dim GUARDERIAS_PROV As Double
            Dim GASTOS_MEDICOS_PROV As Double
            Dim IVPA_PROV As Double

            SM = gPARAMS02.SalarioMinimoDf
            ' SM25 and SM3 are thresholds of 25 and 3 times SalarioMinimoDf. They choose the base
            ' used for several of the amounts below.
            SM25 = SM * 25
            SM3 = SM * 3

            Dim diasxmeses As Integer = System.DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim incremento_dproyectado_valor As Integer = 0

            Dim imssdress() As DataRow
            ' Rows dated up to the current moment are sorted newest first, so the first row holds
            ' the latest rates.
            imssdress = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            Dim imssrow As DataRow
            ' With no matching row, every rate stays 0 and every provision below comes out 0.
            If imssdress.Length > 0 Then
                imssrow = imssdress(0)
                CUO_FIJA = imssrow("cfp")
                EX_EGM_PICV = imssrow("cpp")
                INVALIDEZ_VIDA_PATRON = imssrow("pdp")
                PRESTACIONES_DINERO = imssrow("crpp")
                APORTACIONES_INFONAVIT = imssrow("ivp")
                GUARDERIAS = imssrow("guard")
                IVST = imssrow("ivst")
                ' A null in these three columns becomes a rate of 0. The other columns are read
                ' directly.
                RETIRO = IIf(IsDBNull(imssrow("retiro")) = False, imssrow("retiro"), 0)
                GASTOS_MEDICOS = IIf(IsDBNull(imssrow("cvp")) = False, imssrow("cvp"), 0)   ' cambio x imss2013
                IVPA = IIf(IsDBNull(imssrow("APINF")) = False, imssrow("APINF"), 0)
            End If
            ' Both values are Integers, so the totals are rounded on assignment. Example: DAUS 5
            ' and DINCAP 2 give 3 absence days beyond disability.
            Dim DNOM_Descontar As Integer = oCONCEPTOS.Item("DAUS").Total - oCONCEPTOS.Item("DINCAP").Total
            Dim DNOM_Descontar_incapacidadProv As Integer = oCONCEPTOS.Item("DINCAP").Total

            Dim rpdress() As DataRow
            ' Only the first employer-register row for the worker is used. With no row,
            ' RIESGO_TRABAJO is 0.
            rpdress = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            Dim rprow As DataRow
            If rpdress.Length > 0 Then
                rprow = rpdress(0)
                RIESGO_TRABAJO = rprow("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO = 0
            End If
            ' incremento_dproyectado_valor is 0, so the day count is period days minus disability
            ' days. Example: SM 200, Dias 15, DINCAP 2 and a rate of 20 give 200 × 13 × 0.20 =
            ' 520.
            CUO_FIJA_PROV = SM * (oPERIODO.Dias + incremento_dproyectado_valor - DNOM_Descontar_incapacidadProv) * (CUO_FIJA / 100)
            ' This amount applies only above 3 SM, and only on the excess. Example: with
            ' SueldoIntegrado 700 and SM 200, the base is (700 - 600) per day.
            If mTRABAJADOR.SueldoIntegrado > SM3 Then
                EX_EGM_PICV_PROV = (mTRABAJADOR.SueldoIntegrado - SM3) * (oPERIODO.Dias + incremento_dproyectado_valor - DNOM_Descontar_incapacidadProv) * (EX_EGM_PICV / 100)
            Else
                EX_EGM_PICV_PROV = 0
            End If
            INVALIDEZ_VIDA_PATRON_PROV = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + incremento_dproyectado_valor - DNOM_Descontar_incapacidadProv) * (INVALIDEZ_VIDA_PATRON / 100)
            PRESTACIONES_DINERO_PROV = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + incremento_dproyectado_valor - DNOM_Descontar_incapacidadProv) * (PRESTACIONES_DINERO / 100)
            ' This amount, and the ones after it, also subtract the other absence days. Continuing
            ' the example: 15 - (2 + 3) = 10 days.
            RIESGO_TRABAJO_PROV = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + incremento_dproyectado_valor - (DNOM_Descontar_incapacidadProv + DNOM_Descontar)) * (RIESGO_TRABAJO / 100)

            ' At or above 25 SM, the daily base becomes SM × IVST instead of SueldoIntegrado.
            If mTRABAJADOR.SueldoIntegrado >= SM25 Then
                APORTACIONES_INFONAVIT_PROV = SM * IVST * (oPERIODO.Dias - (DNOM_Descontar_incapacidadProv + DNOM_Descontar)) * (APORTACIONES_INFONAVIT / 100)
            Else
                APORTACIONES_INFONAVIT_PROV = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + incremento_dproyectado_valor - (DNOM_Descontar_incapacidadProv + DNOM_Descontar)) * (APORTACIONES_INFONAVIT / 100)
            End If
            GUARDERIAS_PROV = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + incremento_dproyectado_valor - (DNOM_Descontar_incapacidadProv + DNOM_Descontar)) * (GUARDERIAS / 100)
            If mTRABAJADOR.SueldoIntegrado >= SM25 Then
                GASTOS_MEDICOS_PROV = SM * IVST * (oPERIODO.Dias + incremento_dproyectado_valor - (DNOM_Descontar_incapacidadProv + DNOM_Descontar)) * (GASTOS_MEDICOS / 100)
                IVPA_PROV = SM * IVST * (oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total + incremento_dproyectado_valor) * (IVPA / 100)
            Else
                GASTOS_MEDICOS_PROV = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + incremento_dproyectado_valor - (DNOM_Descontar_incapacidadProv + DNOM_Descontar)) * (GASTOS_MEDICOS / 100)
                IVPA_PROV = mTRABAJADOR.SueldoIntegrado * (oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total + incremento_dproyectado_valor) * (IVPA / 100)
            End If

            ' PROIV and PROCV hold two of the amounts separately. Both are also included in the
            ' PIMSP sum.
            oCONCEPTOS.Item("PROIV").Total = APORTACIONES_INFONAVIT_PROV
            oCONCEPTOS.Item("PROCV").Total = GASTOS_MEDICOS_PROV

            ' PIMSP is the sum of these eight provisions.
            oCONCEPTOS.Item("PIMSP").Total = CUO_FIJA_PROV + EX_EGM_PICV_PROV + INVALIDEZ_VIDA_PATRON_PROV + PRESTACIONES_DINERO_PROV + RIESGO_TRABAJO_PROV + APORTACIONES_INFONAVIT_PROV + GUARDERIAS_PROV + GASTOS_MEDICOS_PROV


        Catch ex As Exception
            ' Errors are reported and swallowed. Any of the three concepts not yet written keeps
            ' its earlier value.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try

    End Function

#End Region

End Class
