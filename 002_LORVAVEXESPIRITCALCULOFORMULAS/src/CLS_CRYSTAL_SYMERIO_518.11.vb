' Computes payroll day counts and employer social-security provisions for one worker and period,
' writing every result into the shared concept collection. Each function reads and writes entries
' by key (Total, Cap1, Capturado), so later formulas depend on values earlier ones left there. A
' concept marked as captured keeps its hand-entered Cap1 instead of being computed. Day-count
' formulas count rows in global absence and vacation tables inside a date window, and the window
' is trimmed by the worker's last movement date. Exceptions are caught and shown in a message box,
' and calculation then continues with whatever was already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SYMERIO_518
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DIASC.Total to the number of type 'C' absence rows for this worker inside the period
    ''' window. The function returns nothing useful; its result is only the value written into the
    ''' collection.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fPERIODO As CLS_PERIODO
        Dim llSQL As String
        Dim ldINICIAL As Date
        Dim ldFINAL As Date
        Dim liTotalDiasC As Integer = 0
        Dim darrAUSENTISMOS() As DataRow
        Try
            fTRABAJADOR = mTRABAJADOR
            fCONCEPTOS = mCONCEPTOS
            fPERIODO = mPERIODO
            ' A captured concept takes its hand-entered Cap1 as the total and skips the table
            ' lookup entirely.
            If fCONCEPTOS.Item("DIASC").Capturado Then
                fCONCEPTOS.Item("DIASC").Total = fCONCEPTOS.Item("DIASC").Cap1
            Else
                ' The table count runs only when PagoVigencia is "NO". For any other value
                ' DIASC.Total is not touched, so it keeps whatever it held before this call.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteAusentismo "A" counts absences against the period's cut-off dates;
                    ' any other value uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        ldINICIAL = fPERIODO.FechaCorteInicial
                        ldFINAL = fPERIODO.FechaCorteFinal
                    Else
                        ldINICIAL = fPERIODO.FechaInicial
                        ldFINAL = fPERIODO.FechaFinal
                    End If
                    ' If the worker's last movement date falls inside the window, counting starts
                    ' there. For example, with a window of 01 to 15 and a last movement on 10,
                    ' only days 10 to 15 are counted. A movement date outside the window leaves
                    ' the start unchanged.
                    If fTRABAJADOR.FechaUltimoMov >= ldINICIAL And fTRABAJADOR.FechaUltimoMov <= ldFINAL Then
                        ldINICIAL = fTRABAJADOR.FechaUltimoMov
                    End If
                    ' The filter matches the trimmed worker key, the inclusive date range and
                    ' absence type 'C'. The dates are put into the expression as dd/MM/yyyy text.
                    llSQL = "(cve146='" & fTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(ldINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                    darrAUSENTISMOS = gdtAUSENTISMOSc.Select(llSQL)
                    ' Each matching row adds one day, so the total is simply the row count; no
                    ' matches gives 0.
                    liTotalDiasC = darrAUSENTISMOS.Length
                    fCONCEPTOS.Item("DIASC").Total = liTotalDiasC
                End If
            End If
        Catch err As Exception
            ' On any failure the message names this formula, and DIASC keeps the value it had when
            ' the exception occurred.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same window, trimming and capture rules as DIASC, but counts absence rows of type
    ''' 'D' into DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fPERIODO As CLS_PERIODO
        Dim llSQL As String
        Dim ldINICIAL As Date
        Dim ldFINAL As Date
        Dim liTotalDiasC As Integer = 0
        Dim darrAUSENTISMOS() As DataRow
        Try
            fTRABAJADOR = mTRABAJADOR
            fCONCEPTOS = mCONCEPTOS
            fPERIODO = mPERIODO
            If fCONCEPTOS.Item("DDESC").Capturado Then
                fCONCEPTOS.Item("DDESC").Total = fCONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        ldINICIAL = fPERIODO.FechaCorteInicial
                        ldFINAL = fPERIODO.FechaCorteFinal
                    Else
                        ldINICIAL = fPERIODO.FechaInicial
                        ldFINAL = fPERIODO.FechaFinal
                    End If
                    If fTRABAJADOR.FechaUltimoMov >= ldINICIAL And fTRABAJADOR.FechaUltimoMov <= ldFINAL Then
                        ldINICIAL = fTRABAJADOR.FechaUltimoMov
                    End If
                    llSQL = "(cve146='" & fTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(ldINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                    darrAUSENTISMOS = gdtAUSENTISMOSc.Select(llSQL)
                    liTotalDiasC = darrAUSENTISMOS.Length
                    fCONCEPTOS.Item("DDESC").Total = liTotalDiasC
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same window, trimming and capture rules as DIASC, but counts absence rows of type
    ''' 'X' into DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fPERIODO As CLS_PERIODO
        Dim llSQL As String
        Dim ldINICIAL As Date
        Dim ldFINAL As Date
        Dim liTotalDiasX As Integer = 0
        Dim darrAUSENTISMOS() As DataRow
        Try
            fTRABAJADOR = mTRABAJADOR
            fCONCEPTOS = mCONCEPTOS
            fPERIODO = mPERIODO
            If fCONCEPTOS.Item("DIASX").Capturado Then
                fCONCEPTOS.Item("DIASX").Total = fCONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        ldINICIAL = fPERIODO.FechaCorteInicial
                        ldFINAL = fPERIODO.FechaCorteFinal
                    Else
                        ldINICIAL = fPERIODO.FechaInicial
                        ldFINAL = fPERIODO.FechaFinal
                    End If
                    If fTRABAJADOR.FechaUltimoMov >= ldINICIAL And fTRABAJADOR.FechaUltimoMov <= ldFINAL Then
                        ldINICIAL = fTRABAJADOR.FechaUltimoMov
                    End If
                    llSQL = "(cve146='" & fTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(ldINICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                    darrAUSENTISMOS = gdtAUSENTISMOSc.Select(llSQL)
                    liTotalDiasX = darrAUSENTISMOS.Length
                    fCONCEPTOS.Item("DIASX").Total = liTotalDiasX
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days into DVAC from the vacations table. Unlike the absence counts, it runs
    ''' whatever PagoVigencia holds and picks its window from TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fPERIODO As CLS_PERIODO
        Dim llSQL As String
        Dim ldINICIAL As Date
        Dim ldFINAL As Date
        Dim liTotalDiasV As Integer = 0
        Dim darrVACACIONES() As DataRow
        Try
            fTRABAJADOR = mTRABAJADOR
            fCONCEPTOS = mCONCEPTOS
            fPERIODO = mPERIODO
            If fCONCEPTOS.Item("DVAC").Capturado Then
                fCONCEPTOS.Item("DVAC").Total = fCONCEPTOS.Item("DVAC").Cap1
            Else
                ' "A" selects the cut-off dates; any other value selects the period dates, as in
                ' the absence formulas.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    ldINICIAL = fPERIODO.FechaCorteInicial
                    ldFINAL = fPERIODO.FechaCorteFinal
                Else
                    ldINICIAL = fPERIODO.FechaInicial
                    ldFINAL = fPERIODO.FechaFinal
                End If
                If fTRABAJADOR.FechaUltimoMov >= ldINICIAL And fTRABAJADOR.FechaUltimoMov <= ldFINAL Then
                    ldINICIAL = fTRABAJADOR.FechaUltimoMov
                End If
                ' Rows must match the worker key, the inclusive date range and absence key 'V'.
                ' Each matching row counts as one vacation day.
                llSQL = "(CLAVE_TRABAJADOR='" & fTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(ldINICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(ldFINAL, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                darrVACACIONES = gdtVACACIONES.Select(llSQL)
                liTotalDiasV = darrVACACIONES.Length
                fCONCEPTOS.Item("DVAC").Total = liTotalDiasV
            End If
        Catch err As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM, the payable days. It reads DVAC, DIASC, SEPD, DPEND-free absence concepts and
    ''' DVIG, so those must already hold this period's values. It also rewrites Cap1 and Total of
    ''' the absence concepts and DAUS.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fPERIODO As CLS_PERIODO
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ldTOTAL_VAC As Double = 0
        Dim ldTOTAL_INC As Double = 0
        Dim lITRABAJADOS As Double = 0
        Try
            fTRABAJADOR = mTRABAJADOR
            fPERIODO = mPERIODO
            fCONCEPTOS = mCONCEPTOS
            ' A captured DNOM sets both DNOM and DVIG to Cap1, overriding any DVIG computed
            ' earlier.
            If fCONCEPTOS.Item("DNOM").Capturado Then
                fCONCEPTOS.Item("DNOM").Total = fCONCEPTOS.Item("DNOM").Cap1
                fCONCEPTOS.Item("DVIG").Total = fCONCEPTOS.Item("DNOM").Cap1
            Else
                ' With DVIG captured, DNOM copies DVIG.Total. That is the captured value only if
                ' c_DVIG_DiasTrabajados has already run and copied Cap1 into Total.
                If fCONCEPTOS.Item("DVIG").Capturado Then
                    fCONCEPTOS.Item("DNOM").Total = fCONCEPTOS.Item("DVIG").Total
                Else
                    ' In this branch ldTOTAL_VAC and ldTOTAL_INC are still 0. The result is
                    ' therefore DiasTrabajados − DVAC + SEPD; for example 15 − 2 + 2.5 = 15.5.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        fCONCEPTOS.Item("DNOM").Total = fTRABAJADOR.DiasTrabajados - fCONCEPTOS.Item("DVAC").Total
                        lITRABAJADOS = fCONCEPTOS.Item("DNOM").Total
                        fCONCEPTOS.Item("DNOM").Total = (lITRABAJADOS - (ldTOTAL_VAC + ldTOTAL_INC)) + fCONCEPTOS.Item("SEPD").Total
                    Else
                        ' SEPD.Total is added to worked days here. Because c_SEPD_SeptimoDia
                        ' computes SEPD from DNOM and DVIG, the value seen here depends on which
                        ' of the two ran first.
                        lITRABAJADOS = fTRABAJADOR.DiasTrabajados + fCONCEPTOS.Item("SEPD").Total
                        ldTOTAL_VAC = fCONCEPTOS.Item("DVAC").Total + fCONCEPTOS.Item("DIASC").Total

                        ldTOTAL_INC = fCONCEPTOS.Item("DIASF").Total + fCONCEPTOS.Item("DINCAP").Total + fCONCEPTOS.Item("DIASM").Total + fCONCEPTOS.Item("DIAST").Total +
                                      fCONCEPTOS.Item("DIASO").Total + fCONCEPTOS.Item("DIASP").Total + fCONCEPTOS.Item("DIASR").Total +
                                      fCONCEPTOS.Item("DIASS").Total
                        ' Worked example: 15 worked days plus SEPD 2.5 gives 17.5. Subtracting
                        ' DVAC 2 and DIASC 1 gives 14.5.
                        fCONCEPTOS.Item("DNOM").Total = lITRABAJADOS - ldTOTAL_VAC

                        ' Clamps DNOM at zero before absences are taken off, so heavy vacation
                        ' cannot carry a negative into the next step.
                        If fCONCEPTOS.Item("DNOM").Total < 0 Then
                            fCONCEPTOS.Item("DNOM").Total = 0
                        End If

                        ' Copies each absence concept's computed total into its Cap1, so Cap1 of
                        ' these concepts holds the computed value after this runs.
                        fCONCEPTOS.Item("DIASF").Cap1 = fCONCEPTOS.Item("DIASF").Total
                        fCONCEPTOS.Item("DINCAP").Cap1 = fCONCEPTOS.Item("DINCAP").Total
                        fCONCEPTOS.Item("DIASM").Cap1 = fCONCEPTOS.Item("DIASM").Total
                        fCONCEPTOS.Item("DIAST").Cap1 = fCONCEPTOS.Item("DIAST").Total
                        fCONCEPTOS.Item("DIASO").Cap1 = fCONCEPTOS.Item("DIASO").Total
                        fCONCEPTOS.Item("DIASP").Cap1 = fCONCEPTOS.Item("DIASP").Total
                        fCONCEPTOS.Item("DIASR").Cap1 = fCONCEPTOS.Item("DIASR").Total
                        fCONCEPTOS.Item("DIASS").Cap1 = fCONCEPTOS.Item("DIASS").Total

                        ' DAUS.Cap1 becomes a non-zero sum whenever any absence exists.
                        ' c_DAUS_DiasAusentismos then treats that as an entered value and uses it
                        ' instead of the worker's own figure.
                        fCONCEPTOS.Item("DAUS").Cap1 = fCONCEPTOS.Item("DINCAP").Cap1 + fCONCEPTOS.Item("DIASM").Cap1 + fCONCEPTOS.Item("DIAST").Cap1 +
                            fCONCEPTOS.Item("DIASF").Cap1 + fCONCEPTOS.Item("DIASO").Cap1 + fCONCEPTOS.Item("DIASP").Cap1 +
                            fCONCEPTOS.Item("DIASR").Cap1 + fCONCEPTOS.Item("DIASS").Cap1
                        fCONCEPTOS.Item("DAUS").Total = fCONCEPTOS.Item("DINCAP").Total + fCONCEPTOS.Item("DIASM").Total + fCONCEPTOS.Item("DIAST").Total +
                            fCONCEPTOS.Item("DIASF").Total + fCONCEPTOS.Item("DIASO").Total + fCONCEPTOS.Item("DIASP").Total +
                            fCONCEPTOS.Item("DIASR").Total + fCONCEPTOS.Item("DIASS").Total
                        fCONCEPTOS.Item("DAUS").Total = fCONCEPTOS.Item("DIASF").Total + fCONCEPTOS.Item("DINCAP").Total + fCONCEPTOS.Item("DIASM").Total + fCONCEPTOS.Item("DIAST").Total +
                            fCONCEPTOS.Item("DIASO").Total + fCONCEPTOS.Item("DIASP").Total + fCONCEPTOS.Item("DIASR").Total +
                            fCONCEPTOS.Item("DIASS").Total
                        ' Continuing the example, 14.5 minus DAUS 3 leaves 11.5 payable days.
                        fCONCEPTOS.Item("DNOM").Total = fCONCEPTOS.Item("DNOM").Total - fCONCEPTOS.Item("DAUS").Total
                    End If
                End If
            End If
            ' The final clamp applies to every branch, including captured values, so DNOM is never
            ' left below zero.
            If fCONCEPTOS.Item("DNOM").Total < 0 Then
                fCONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch err As Exception
            ' The message includes the worker key so the failing worker can be identified in a
            ' batch run.
            MessageBox.Show("c_DNOM_DiasDeNomina" & "(" & fTRABAJADOR.Clave.Trim & "): " & err.Message)
        End Try
    End Function


    ''' <summary>
    ''' Accumulates into concept 49 the totals of every perception concept listed in
    ''' ConceptosPrevisionSocial, then mirrors the result into EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fPERIODO As CLS_PERIODO
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lcSUELDO_IMSS As Double
        Dim lcNUMERO_DIAS
        Dim ldMONTO As Double
        Dim ldSALARIO As Double
        Dim liDIAS As Integer
        Try
            fTRABAJADOR = mTRABAJADOR
            fPERIODO = mPERIODO
            fCONCEPTOS = mCONCEPTOS
            liDIAS = fCONCEPTOS.Item("DNOM").Total + fCONCEPTOS.Item("DPEND").Total
            ldSALARIO = CDbl(IIf(fCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            lcSUELDO_IMSS = ldSALARIO * liDIAS
            lcSUELDO_IMSS = Convert.ToDouble(Decimal.Truncate(lcSUELDO_IMSS))
            ' Spaces are removed from the configured list first, so "P01, P02" becomes
            ' ",P01,P02,". Each concept's key is then looked up as ",KEY,". Totals are added onto
            ' whatever 49 already holds, so running this twice doubles the sum.
            For Each oCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The key and the list are wrapped in commas, so only a whole key in the list
                ' matches. InStr returns a position, and And with the Boolean keeps it non-zero
                ' only for type "P".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & oCONCEPTO.Clave.Trim & ",", CompareMethod.Binary) And oCONCEPTO.TipoConcepto.Trim = "P" Then
                    fCONCEPTOS.Item("49").Total += oCONCEPTO.Total
                End If
            Next
            ' EX49 always equals 49 after this line.
            fCONCEPTOS.Item("EX49").Total = fCONCEPTOS.Item("49").Total
        Catch err As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from the worker's vacation days, or from the captured entry.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fPERIODO As CLS_PERIODO
        Dim li_dias_X As Integer = 0
        Dim lidias_V As Integer
        Try
            fTRABAJADOR = mTRABAJADOR
            fPERIODO = mPERIODO
            fCONCEPTOS = mCONCEPTOS

            If fCONCEPTOS.Item("DVAC").Capturado Then
                ' A captured DVAC with Cap1 equal to 0 leaves Total unchanged rather than setting
                ' it to zero.
                If Not fCONCEPTOS.Item("DVAC").Cap1 = 0 Then
                    fCONCEPTOS.Item("DVAC").Total = fCONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                ' If not captured, DVAC is written only when the worker has more than zero
                ' vacation days. Otherwise DVAC keeps any value already counted, for example by
                ' c_DVAC_DiasDeVacaciones.
                lidias_V = fTRABAJADOR.DiasVacaciones
                If lidias_V > 0 Then
                    fCONCEPTOS.Item("DVAC").Total = lidias_V
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG, the days in force, as days worked minus vacation, paid leave and DPXP days,
    ''' unless DVIG was captured.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fPERIODO As CLS_PERIODO
        Dim ldNODIAS As Double = 0
        Dim ldNOINCAPACIDAD As Double = 0
        Try
            fTRABAJADOR = mTRABAJADOR
            fPERIODO = mPERIODO
            fCONCEPTOS = mCONCEPTOS
            If fCONCEPTOS("DVIG").Capturado Then
                fCONCEPTOS("DVIG").Total = fCONCEPTOS("DVIG").Cap1
            Else
                ' For example, 15 days worked with DVAC 3, DIASC 1 and DPXP 0 gives DVIG = 11. The
                ' incapacity-type sum is used only by the category check below.
                ldNODIAS = fCONCEPTOS.Item("DVAC").Total + fCONCEPTOS.Item("DIASC").Total + fCONCEPTOS.Item("DPXP").Total
                ldNOINCAPACIDAD = fCONCEPTOS.Item("DIASF").Total + fCONCEPTOS.Item("DIASO").Total + fCONCEPTOS.Item("DIASP").Total +
                                  fCONCEPTOS.Item("DIASR").Total + fCONCEPTOS.Item("DIASS").Total
                fCONCEPTOS.Item("DVIG").Total = fTRABAJADOR.DiasTrabajados - ldNODIAS
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a category starting with "Q", if the incapacity-type days exceed days
                    ' worked, DVIG is reset to the full days worked. This replaces the subtraction
                    ' above.
                    If Mid(fPERIODO.Categoria, 1, 1) = "Q" And ldNOINCAPACIDAD > fTRABAJADOR.DiasTrabajados Then
                        fCONCEPTOS.Item("DVIG").Total = fTRABAJADOR.DiasTrabajados
                    End If
                End If
                ' Clamps DVIG at zero, for example when vacation days exceed days worked.
                If fCONCEPTOS.Item("DVIG").Total < 0 Then
                    fCONCEPTOS.Item("DVIG").Total = 0
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ " & "(" & fTRABAJADOR.Clave.Trim & "): " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD as one sixth of payable days, zeroes it for seven-day periods, and also rewrites
    ''' DAUS. DNOM and DVIG must already be computed when this runs.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim liDiasTrabajados As Integer = 0
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fPERIODO As CLS_PERIODO
        Dim ldSEPD
        Dim llWeekend As Integer
        Try
            fTRABAJADOR = mTRABAJADOR
            fPERIODO = mPERIODO
            fCONCEPTOS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                ldSEPD = fCONCEPTOS.Item("DNOM").Total / 6
            Else
                ldSEPD = fCONCEPTOS.Item("DVIG").Total / 6
            End If
            'para filtros
            fCONCEPTOS.Item("SEPD").Cap1 = fCONCEPTOS.Item("DNOM").Total / 6
            ' The Total always comes from DVIG and Cap1 from DNOM, whatever PagoVigencia holds.
            ' For example, DVIG 12 gives SEPD.Total 2 and DNOM 9 gives Cap1 1.5.
            fCONCEPTOS.Item("SEPD").Total = fCONCEPTOS.Item("DVIG").Total / 6

            ' A period of exactly 7 days gets no separate seventh-day amount: both values are
            ' forced to 0.
            If fPERIODO.Dias = 7 Then
                fCONCEPTOS.Item("SEPD").Cap1 = 0
                fCONCEPTOS.Item("SEPD").Total = 0
            End If
            ' With PagoVigencia "NO", DAUS becomes the sum of the eight absence concepts, the same
            ' sum c_DNOM_DiasDeNomina builds.
            If gPARAMS02.PagoVigencia = "NO" Then
                fCONCEPTOS.Item("DAUS").Total = fCONCEPTOS.Item("DIASF").Total + fCONCEPTOS.Item("DINCAP").Total + fCONCEPTOS.Item("DIASM").Total + fCONCEPTOS.Item("DIAST").Total +
                                                fCONCEPTOS.Item("DIASO").Total + fCONCEPTOS.Item("DIASP").Total + fCONCEPTOS.Item("DIASR").Total +
                                                fCONCEPTOS.Item("DIASS").Total
            Else
                ' With PagoVigencia other than "NO", DAUS is set to the constant 7. This
                ' overwrites any earlier value, so the last of c_DNOM, c_SEPD and c_DAUS to run
                ' decides DAUS.
                fCONCEPTOS.Item("DAUS").Total = 7

            End If
        Catch err As Exception
            MessageBox.Show("c_SEPD_SeptimoDia" & " (" & fTRABAJADOR.Clave.Trim & "): " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS from Cap1 when it is non-zero or captured; otherwise takes the worker's own
    ''' absence days.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            fTRABAJADOR = mTRABAJADOR
            fCONCEPTOS = mCONCEPTOS
            ' Because c_DNOM_DiasDeNomina fills DAUS.Cap1 with the absence sum, a prior run of
            ' that formula makes this branch take Cap1 even when nothing was entered by hand.
            If Not fCONCEPTOS.Item("DAUS").Cap1 = 0 Or fCONCEPTOS("DAUS").Capturado Then
                fCONCEPTOS.Item("DAUS").Total = fCONCEPTOS.Item("DAUS").Cap1
            Else
                fCONCEPTOS.Item("DAUS").Total = fTRABAJADOR.DiasAusentismo
            End If

        Catch err As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'PE' absence days in the period dates from the worker's own absence table into DPE.
    ''' It ignores capture and cut-off settings.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fPERIODO As CLS_PERIODO
        Dim dtAUSENTISMOS As DataTable
        Dim llSQL As String
        Dim darrAUSENTISMOS() As DataRow
        Dim liDIAS_AUSENTISMOS As Integer
        Try
            fTRABAJADOR = mTRABAJADOR
            fCONCEPTOS = mCONCEPTOS
            fPERIODO = mPERIODO
            dtAUSENTISMOS = fTRABAJADOR.GetAusentismos
            If Not dtAUSENTISMOS Is Nothing Then
                ' This filter uses #MM/dd/yyyy# date literals, unlike the text dates in the
                ' global-table filters, and it applies no last-movement trimming.
                llSQL = "(fecha_ausentismo>=#" & Format(fPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(fPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                darrAUSENTISMOS = dtAUSENTISMOS.Select(llSQL)
                liDIAS_AUSENTISMOS = darrAUSENTISMOS.Length
            End If
            ' When the worker has no absence table, the count stays at its default 0, so DPE is
            ' still written, as zero.
            fCONCEPTOS.Item("DPE").Total = liDIAS_AUSENTISMOS
        Catch err As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC unconditionally, ignoring Capturado. It overwrites
    ''' anything c_DDESC_DiasDeDescanso wrote if it runs later.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch err As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & err.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A non-zero Cap1 or the captured flag keeps the entered value; only when both are
                ' absent does the worker's incapacity count apply.
                If Not .Item("DINCAP").Cap1 = 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch err As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & err.Message)
        End Try
    End Function


    ''' <summary>
    ''' Estimates the employer social-security provision from the latest rate table row, the
    ''' worker's integrated wage and the period days net of incapacity and absence. It writes PROIV,
    ''' PROCV and the PIMSP total.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim fPERIODO As CLS_PERIODO
        Dim fCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim fTRABAJADOR As CLS_TRABAJADORc
        Dim ldTOPE_SMG As Double
        Dim ldSALARIO As Double
        Dim lrdPORCENTAJES_IMSS As DataRow
        Dim larrPORCENTAJES_IMSS() As DataRow
        Dim larrREG_PATRONAL() As DataRow
        Dim lrdREG_PATRONAL As DataRow
        Dim lcCUOTAFIJA_PATRONAL As Double
        Dim lcEXCEDENTE_PATRONAL As Double
        Dim lcPRESTACIONESDN_PATRONAL As Double
        Dim lcBENEFICIO As Double
        Dim lcGUARDERIA As Double
        Dim lcIVSTRAB As Double
        Dim lcRIESGO_TRABAJO As Double
        Dim lcINVYVIDA_OBRERO As Double
        Dim lcINVYVIDA_PATRONAL As Double
        Dim lcMONTOCESANTIA As Double
        Dim liINCAPACIDAD As Integer
        Dim liDIASAUSENTISMO As Integer
        Dim IIVSTRABD As Double
        Dim IAPINF As Double
        Dim ldAYOFINVVIDA_PATRONAL As Double
        Dim ldINVYVIDA_OBRERO As Double
        Dim liMAS As Integer
        Try
            Dim ldTOPE_UMA As Double
            fPERIODO = mPERIODO
            fCONCEPTOS = mCONCEPTOS
            fTRABAJADOR = mTRABAJADOR
            'SE OBTIENE EL Salario mínimo general ó MINIMO DEL DF, del ARCHIVO DE PARAMETROS 
            'y tabla de CalculosIMSS(los diferentes porcentajes a aplicar)
            ldSALARIO = CDbl(IIf(fCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' The base is UMA or minimum wage, chosen by the concept's AplicaUma. The upper cap is
            ' 25 times the base and the excess threshold is 3 times it; for example, a base of 100
            ' gives 2500 and 300.
            ldTOPE_SMG = ldSALARIO * 25
            ldTOPE_UMA = ldSALARIO * 3
            Dim ldTOTAL_MES As Integer = DateTime.DaysInMonth(Year(fPERIODO.FechaInicial), Month(fPERIODO.FechaInicial))
            liMAS = 0

            ' Rows are sorted by FECHA descending and the first one with FECHA not later than now
            ' supplies the rates. If none match, every rate stays 0, so the rate-based components
            ' come out 0.
            larrPORCENTAJES_IMSS = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
            If larrPORCENTAJES_IMSS.Length > 0 Then
                lrdPORCENTAJES_IMSS = larrPORCENTAJES_IMSS(0)
                lcCUOTAFIJA_PATRONAL = lrdPORCENTAJES_IMSS("cfp")
                lcEXCEDENTE_PATRONAL = lrdPORCENTAJES_IMSS("cpp")
                lcPRESTACIONESDN_PATRONAL = lrdPORCENTAJES_IMSS("pdp")
                lcINVYVIDA_PATRONAL = lrdPORCENTAJES_IMSS("crpp")
                lcINVYVIDA_OBRERO = lrdPORCENTAJES_IMSS("ivp")
                lcGUARDERIA = lrdPORCENTAJES_IMSS("guard")
                lcIVSTRAB = lrdPORCENTAJES_IMSS("ivst")
                ' The risk rate read here is replaced just below by the employer-registry lookup
                ' or by 0, so this value never reaches the result.
                lcRIESGO_TRABAJO = IIf(Not IsDBNull(lrdPORCENTAJES_IMSS("retiro")), lrdPORCENTAJES_IMSS("retiro"), 0)
                ldAYOFINVVIDA_PATRONAL = IIf(Not IsDBNull(lrdPORCENTAJES_IMSS("cvp")), lrdPORCENTAJES_IMSS("cvp"), 0)
                ldINVYVIDA_OBRERO = IIf(Not IsDBNull(lrdPORCENTAJES_IMSS("APINF")), lrdPORCENTAJES_IMSS("APINF"), 0)
            End If
            ' Absence days exclude incapacity so the two are not subtracted twice where both
            ' appear together. For example, DAUS 5 with DINCAP 2 gives 3.
            liDIASAUSENTISMO = fCONCEPTOS("DAUS").Total - fCONCEPTOS("DINCAP").Total
            'SE OBTIENE EL NUMERO DE DIAS DE INCAPACIDAD DEL TRABAJADOR
            liINCAPACIDAD = fCONCEPTOS.Item("DINCAP").Total
            'busqueda de riesgo de trabajo de la tabla de registros patronales
            larrREG_PATRONAL = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The risk rate comes from the first registry row for this worker; a worker with no
            ' row gets rate 0.
            If larrREG_PATRONAL.Length > 0 Then
                lrdREG_PATRONAL = larrREG_PATRONAL(0)
                lcRIESGO_TRABAJO = lrdREG_PATRONAL("RIESGO_TRABAJO")
            Else
                lcRIESGO_TRABAJO = 0
            End If

            'SE CALCULA LA PROVISION DE LA CUOTA FIJA PATRONAL
            lcCUOTAFIJA_PATRONAL = ldSALARIO * (fPERIODO.Dias + liMAS - liINCAPACIDAD) * (lcCUOTAFIJA_PATRONAL / 100)
            'SE CALCULA LA PROVISION DEL EXCEDENTE PATRONAL

            If mTRABAJADOR.SueldoIntegrado > ldTOPE_UMA Then
                ' Only wage above the threshold is charged. For example, with threshold 300, wage
                ' 400, 15 days, 2 incapacity days and rate 1.1, the charge is 100 × 13 × 0.011 =
                ' 14.3.
                lcEXCEDENTE_PATRONAL = (mTRABAJADOR.SueldoIntegrado - ldTOPE_UMA) * (fPERIODO.Dias + liMAS - liINCAPACIDAD) * (lcEXCEDENTE_PATRONAL / 100)
            Else
                lcEXCEDENTE_PATRONAL = 0
            End If
            'SE CALCULA LA PROVISION DE LAS PRESTACIONES PATRONAL
            lcPRESTACIONESDN_PATRONAL = mTRABAJADOR.SueldoIntegrado * (fPERIODO.Dias + liMAS - liINCAPACIDAD) * (lcPRESTACIONESDN_PATRONAL / 100)
            'SE CALCULA LA PROVISION DE INVALIDEZ Y VIDA PATRONAL
            lcINVYVIDA_PATRONAL = mTRABAJADOR.SueldoIntegrado * (fPERIODO.Dias + liMAS - liINCAPACIDAD) * (lcINVYVIDA_PATRONAL / 100)
            'SE CALCULA LA PROVISION DEL RIESGO DE TRABAJO
            lcRIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (fPERIODO.Dias + liMAS - (liINCAPACIDAD + liDIASAUSENTISMO)) * (lcRIESGO_TRABAJO / 100)
            ' SE CALCULAN LAS PROVISIONES DEL OBRERO
            'PROVISION DE INVALIDEZ Y VIDA OBRERA
            If mTRABAJADOR.SueldoIntegrado >= ldTOPE_SMG Then
                ' At or above the 25-times cap, the base is the capped salary times the ivst
                ' factor rather than the actual wage. This day count omits liMAS, which is 0 here
                ' anyway.
                lcINVYVIDA_OBRERO = ldSALARIO * lcIVSTRAB * (fPERIODO.Dias - (liINCAPACIDAD + liDIASAUSENTISMO)) * (lcINVYVIDA_OBRERO / 100)
            Else
                ' Below the cap, the actual integrated wage is used over days net of incapacity
                ' and absence. A negative day count gives a negative amount, because nothing
                ' clamps it.
                lcINVYVIDA_OBRERO = mTRABAJADOR.SueldoIntegrado * (fPERIODO.Dias + liMAS - (liINCAPACIDAD + liDIASAUSENTISMO)) * (lcINVYVIDA_OBRERO / 100)
            End If
            'PROVISION DE RETIRO
            lcMONTOCESANTIA = (mTRABAJADOR.SueldoIntegrado * (fPERIODO.Dias + liMAS - (liINCAPACIDAD + liDIASAUSENTISMO)) * ((lcGUARDERIA) / 100))
            'PROVISION CEDULAR
            If mTRABAJADOR.SueldoIntegrado >= ldTOPE_SMG Then
                ' The same cap rule applies to the PROCV and APINF amounts. APINF counts DNOM plus
                ' DPEND days rather than period days, so it depends on DNOM already being
                ' computed.
                IIVSTRABD = ((ldSALARIO * lcIVSTRAB) * (fPERIODO.Dias + liMAS - (liINCAPACIDAD + liDIASAUSENTISMO)) * (ldAYOFINVVIDA_PATRONAL / 100))
                IAPINF = ldSALARIO * lcIVSTRAB * (fCONCEPTOS("DNOM").Total + fCONCEPTOS("DPEND").Total + liMAS) * (ldINVYVIDA_OBRERO / 100)
            Else
                IIVSTRABD = ((mTRABAJADOR.SueldoIntegrado) * (fPERIODO.Dias + liMAS - (liINCAPACIDAD + liDIASAUSENTISMO)) * (ldAYOFINVVIDA_PATRONAL / 100))
                IAPINF = mTRABAJADOR.SueldoIntegrado * (fCONCEPTOS("DNOM").Total + fCONCEPTOS("DPEND").Total + liMAS) * (ldINVYVIDA_OBRERO / 100)
            End If
            ' PROIV and PROCV expose two of the components separately; APINF is computed but not
            ' added to PIMSP.
            fCONCEPTOS("PROIV").Total = lcINVYVIDA_OBRERO
            fCONCEPTOS("PROCV").Total = IIVSTRABD
            ' PIMSP is the sum of eight components. An exception anywhere above leaves PROIV,
            ' PROCV and PIMSP at their previous values.
            fCONCEPTOS.Item("PIMSP").Total = lcCUOTAFIJA_PATRONAL + lcEXCEDENTE_PATRONAL + lcPRESTACIONESDN_PATRONAL + lcINVYVIDA_PATRONAL +
                                             lcRIESGO_TRABAJO + lcINVYVIDA_OBRERO + lcMONTOCESANTIA + IIVSTRABD
        Catch err As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & err.Message)
        End Try
    End Function

End Class
