' Computes a worker's day counts for the period (absences, permits, rest, vacation, payroll days)
' and the exempt and taxable split of concept "49", writing every result into the concept
' collection passed in rather than returning it. Most day-count methods either copy a captured
' Cap1 into Total or pick a date window from the period and count matching rows for the worker in
' a global DataTable. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina only combine Totals left by
' the per-type methods and c_DVAC or c_DIAS, so those must run first. c_DNOM then caps each
' absence Total at the payroll days, and c_49 needs the final DNOM. Each method catches its own
' exceptions and shows them in a message box, so a failure leaves the collection partly updated
' and the caller carries on.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_RSA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
    ''' <summary>
    ''' Counts unpaid-permit days as rows of tipo "P" in gdtFALTAS. The function has no As clause
    ''' and no Return, so callers receive Nothing; the only output is the DIASP concept.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim DatNum As Integer = 0
            Dim strf As String()
            ' A captured value takes precedence: Total mirrors Cap1 and nothing is counted.
            If gCONCEPTOS("DIASP").Capturado Then
                gCONCEPTOS("DIASP").Total = gCONCEPTOS("DIASP").Cap1
            Else
                '+ Si No Hay Pago en la Vigencia
                Dim dtpINI As Date
                Dim dtpFIN As Date
                ' Counting happens only when PagoVigencia is exactly "NO"; for any other value
                ' neither Cap1 nor Total is touched, so both keep what they held on entry.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Cut type "A" uses the period's cut dates; any other value falls back to the
                    ' period's own start and end.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtpINI = periodoActual.FechaCorteInicial
                        dtpFIN = periodoActual.FechaCorteFinal
                    Else
                        dtpINI = periodoActual.FechaInicial
                        dtpFIN = periodoActual.FechaFinal
                    End If
                    ' A last movement inside the window moves its start forward, so days before it
                    ' are not counted. Example: window 01/03 to 15/03 with last movement 10/03
                    ' counts 10/03 to 15/03; a movement outside the window leaves it unchanged.
                    If trabajadorActual.FechaUltimoMov >= dtpINI And _
                        trabajadorActual.FechaUltimoMov <= dtpFIN Then
                        dtpINI = trabajadorActual.FechaUltimoMov
                    End If
                    ' Rows must match the trimmed worker key, have fha194 within the inclusive
                    ' window, and have tipo "P". The dates are written as dd/MM/yyyy text.
                    Dim Ent1 As String = "(cve146='" + trabajadorActual.Clave.Trim() + "') and (fha194>='" + _
                                                Format(dtpINI, "dd/MM/yyyy") + "' and fha194<='" + _
                                                Format(dtpFIN, "dd/MM/yyyy") + "') and (tipo ='" + "P" + "')"
                    Dim dtsLinea As DataRow() = gdtFALTAS.Select(Ent1)
                    ' Every matching row adds one day, so two rows on the same date count as two.
                    DatNum = dtsLinea.Length
                    ' For payroll type "1" the count is capped at 6. Example: 8 matching rows give
                    ' 6. Other payroll types are not capped.
                    If trabajadorActual.ClaveTipoNomina.Trim() = "1" And DatNum > 6 Then
                        DatNum = 6
                    End If
                    ' Writing Cap1 as well as Total lets c_DAUS, which sums Cap1 values, see this
                    ' count.
                    gCONCEPTOS("DIASP").Cap1 = DatNum
                    gCONCEPTOS("DIASP").Total = DatNum
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same algorithm as c_DIASP but counts late-arrival rows of tipo "R" in gdtFALTAS into DIASR,
    ''' with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim DatNum As Integer = 0
            Dim strf As String()
            ' Captured DIASR wins: Cap1 is copied to Total unchanged.
            If gCONCEPTOS("DIASR").Capturado Then
                gCONCEPTOS("DIASR").Total = gCONCEPTOS("DIASR").Cap1
            Else
                '+ Si No Hay Pago en la Vigencia
                Dim dtpINI As Date
                Dim dtpFIN As Date
                ' Without PagoVigencia "NO" the DIASR values from earlier stay in place.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtpINI = periodoActual.FechaCorteInicial
                        dtpFIN = periodoActual.FechaCorteFinal
                    Else
                        dtpINI = periodoActual.FechaInicial
                        dtpFIN = periodoActual.FechaFinal
                    End If
                    ' The window start moves to the last movement date only when that date lies
                    ' inside the window.
                    If trabajadorActual.FechaUltimoMov >= dtpINI And _
                        trabajadorActual.FechaUltimoMov <= dtpFIN Then
                        dtpINI = trabajadorActual.FechaUltimoMov
                    End If
                    Dim Ent1 As String = "(cve146='" + trabajadorActual.Clave.Trim() + "') and (fha194>='" + _
                                                Format(dtpINI, "dd/MM/yyyy") + "' and fha194<='" + _
                                                Format(dtpFIN, "dd/MM/yyyy") + "') and (tipo ='" + "R" + "')"
                    Dim dtsLinea As DataRow() = gdtFALTAS.Select(Ent1)
                    DatNum = dtsLinea.Length
                    ' Example: 9 late rows for payroll type "1" become 6; for type "2" they stay
                    ' 9.
                    If trabajadorActual.ClaveTipoNomina.Trim() = "1" And DatNum > 6 Then
                        DatNum = 6
                    End If
                    ' Both fields are set so the Cap1-based DAUS sum and the Total-based one
                    ' agree.
                    gCONCEPTOS("DIASR").Cap1 = DatNum
                    gCONCEPTOS("DIASR").Total = DatNum
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same algorithm again for suspension days: rows of tipo "S" in gdtFALTAS go into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim DatNum As Integer = 0
            Dim strf As String()
            ' A captured DIASS overrides the count.
            If gCONCEPTOS("DIASS").Capturado Then
                gCONCEPTOS("DIASS").Total = gCONCEPTOS("DIASS").Cap1
            Else
                '+ Si No Hay Pago en la Vigencia
                Dim dtpINI As Date
                Dim dtpFIN As Date
                ' Only the "NO" setting produces a counted value; otherwise DIASS is left as
                ' found.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtpINI = periodoActual.FechaCorteInicial
                        dtpFIN = periodoActual.FechaCorteFinal
                    Else
                        dtpINI = periodoActual.FechaInicial
                        dtpFIN = periodoActual.FechaFinal
                    End If
                    If trabajadorActual.FechaUltimoMov >= dtpINI And _
                        trabajadorActual.FechaUltimoMov <= dtpFIN Then
                        dtpINI = trabajadorActual.FechaUltimoMov
                    End If
                    Dim Ent1 As String = "(cve146='" + trabajadorActual.Clave.Trim() + "') and (fha194>='" + _
                                                Format(dtpINI, "dd/MM/yyyy") + "' and fha194<='" + _
                                                Format(dtpFIN, "dd/MM/yyyy") + "') and (tipo ='" + "S" + "')"
                    Dim dtsLinea As DataRow() = gdtFALTAS.Select(Ent1)
                    DatNum = dtsLinea.Length
                    ' The cap of 6 for payroll type "1" applies here too.
                    If trabajadorActual.ClaveTipoNomina.Trim() = "1" And DatNum > 6 Then
                        DatNum = 6
                    End If
                    ' Cap1 and Total receive the same count.
                    gCONCEPTOS("DIASS").Cap1 = DatNum
                    gCONCEPTOS("DIASS").Total = DatNum
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, separately
    ''' for Cap1 and for Total. It ignores DAUS.Capturado and reads whatever those concepts hold, so
    ''' it must run after the methods that fill them.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim DatNum As Integer = 0
            ' With any PagoVigencia other than "NO", DAUS is not written.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim dtpINI As Date
                Dim dtpFIN As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtpINI = periodoActual.FechaCorteInicial
                    dtpFIN = periodoActual.FechaCorteFinal
                Else
                    dtpINI = periodoActual.FechaInicial
                    dtpFIN = periodoActual.FechaFinal
                End If
                If trabajadorActual.FechaUltimoMov >= dtpINI And _
                    trabajadorActual.FechaUltimoMov <= dtpFIN Then
                    dtpINI = trabajadorActual.FechaUltimoMov
                End If
                ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0, DIASS 1 gives DAUS 4. DINCAP, DIASM
                ' and DIAST are not part of this sum, unlike the Total that c_DNOM later writes.
                gCONCEPTOS("DAUS").Cap1 = gCONCEPTOS("DIASF").Cap1 + gCONCEPTOS("DIASO").Cap1 + gCONCEPTOS("DIASP").Cap1 + gCONCEPTOS("DIASR").Cap1 + gCONCEPTOS("DIASS").Cap1
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
            End If
        Catch err As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-permit days as rows of tipo "C", read from gdtAUSENTISMOSc instead of gdtFALTAS.
    ''' Only Total is written and no cap of 6 applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim DatNum As Integer = 0
            Dim strf As String()
            ' A captured DIASC keeps its Cap1 as Total.
            If gCONCEPTOS("DIASC").Capturado Then
                gCONCEPTOS("DIASC").Total = gCONCEPTOS("DIASC").Cap1
            Else
                ' Si No Hay Pago en la Vigencia
                Dim dtpINI As Date
                Dim dtpFIN As Date
                ' Counted only when PagoVigencia is "NO".
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtpINI = periodoActual.FechaCorteInicial
                        dtpFIN = periodoActual.FechaCorteFinal
                    Else
                        dtpINI = periodoActual.FechaInicial
                        dtpFIN = periodoActual.FechaFinal
                    End If
                    ' The window start is trimmed to the last movement date in the same way as the
                    ' absence counts.
                    If trabajadorActual.FechaUltimoMov >= dtpINI And _
                        trabajadorActual.FechaUltimoMov <= dtpFIN Then
                        dtpINI = trabajadorActual.FechaUltimoMov
                    End If
                    Dim Ent1 As String = "(cve146='" + trabajadorActual.Clave.Trim() + "') and (fha194>='" + _
                                                Format(dtpINI, "dd/MM/yyyy") + "' and fha194<='" + _
                                                Format(dtpFIN, "dd/MM/yyyy") + "') and (tipo ='" + "C" + "')"
                    ' One row per day. Cap1 is left as it was, so only DIASC.Total reflects the
                    ' count.
                    Dim dtsLinea As DataRow() = gdtAUSENTISMOSc.Select(Ent1)
                    DatNum = dtsLinea.Length
                    gCONCEPTOS("DIASC").Total = DatNum
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days as rows of tipo "D" in gdtAUSENTISMOSc into DDESC.Total, using the same
    ''' window and capture rules as c_DIASC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim DatNum As Integer = 0
            Dim strf As String()
            ' A captured value short-circuits the count.
            If gCONCEPTOS("DDESC").Capturado Then
                gCONCEPTOS("DDESC").Total = gCONCEPTOS("DDESC").Cap1
            Else
                ' Si No Hay Pago en la Vigencia
                Dim dtpINI As Date
                Dim dtpFIN As Date
                ' Any PagoVigencia other than "NO" leaves DDESC unchanged.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtpINI = periodoActual.FechaCorteInicial
                        dtpFIN = periodoActual.FechaCorteFinal
                    Else
                        dtpINI = periodoActual.FechaInicial
                        dtpFIN = periodoActual.FechaFinal
                    End If
                    If trabajadorActual.FechaUltimoMov >= dtpINI And _
                        trabajadorActual.FechaUltimoMov <= dtpFIN Then
                        dtpINI = trabajadorActual.FechaUltimoMov
                    End If
                    Dim Ent1 As String = "(cve146='" + trabajadorActual.Clave.Trim() + "') and (fha194>='" + _
                                                Format(dtpINI, "dd/MM/yyyy") + "' and fha194<='" + _
                                                Format(dtpFIN, "dd/MM/yyyy") + "') and (tipo ='" + "D" + "')"
                    ' No cap applies here; every matching row counts.
                    Dim dtsLinea As DataRow() = gdtAUSENTISMOSc.Select(Ent1)
                    DatNum = dtsLinea.Length
                    gCONCEPTOS("DDESC").Total = DatNum
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days due to vacation as rows of tipo "X" in gdtAUSENTISMOSc into DIASX.Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim DatNum As Integer = 0
            Dim strf As String()
            ' A captured DIASX supplies Total directly.
            If gCONCEPTOS("DIASX").Capturado Then
                gCONCEPTOS("DIASX").Total = gCONCEPTOS("DIASX").Cap1
            Else
                '+ Si No Hay Pago en la Vigencia
                Dim dtpINI As Date
                Dim dtpFIN As Date
                ' Counting is gated on PagoVigencia "NO", like the other absence types.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtpINI = periodoActual.FechaCorteInicial
                        dtpFIN = periodoActual.FechaCorteFinal
                    Else
                        dtpINI = periodoActual.FechaInicial
                        dtpFIN = periodoActual.FechaFinal
                    End If
                    If trabajadorActual.FechaUltimoMov >= dtpINI And _
                        trabajadorActual.FechaUltimoMov <= dtpFIN Then
                        dtpINI = trabajadorActual.FechaUltimoMov
                    End If
                    Dim Ent1 As String = "(cve146='" + trabajadorActual.Clave.Trim() + "') and (fha194>='" + _
                                                Format(dtpINI, "dd/MM/yyyy") + "' and fha194<='" + _
                                                Format(dtpFIN, "dd/MM/yyyy") + "') and (tipo ='" + "X" + "')"
                    ' The count goes to Total only; Cap1 keeps its prior value.
                    Dim dtsLinea As DataRow() = gdtAUSENTISMOSc.Select(Ent1)
                    DatNum = dtsLinea.Length
                    gCONCEPTOS("DIASX").Total = DatNum
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days as rows of tipo "V" in gdtAUSENTISMOSc. There is no capture check and
    ''' no PagoVigencia gate, so DVAC.Total is always overwritten. c_DIAS_DiasVacaciones also writes
    ''' DVAC.Total, and whichever runs last sets the value c_DNOM reads.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim DatNum As Integer = 0
            Dim strf As String()
            Dim dtpINI As Date
            Dim dtpFIN As Date
            ' The window choice uses its own setting, TipoCorteVacaciones, not the absence cut
            ' type: "A" means cut dates, anything else means period dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                dtpINI = periodoActual.FechaCorteInicial
                dtpFIN = periodoActual.FechaCorteFinal
            Else
                dtpINI = periodoActual.FechaInicial
                dtpFIN = periodoActual.FechaFinal
            End If
            ' Vacation rows dated before a last movement inside the window are excluded.
            If trabajadorActual.FechaUltimoMov >= dtpINI And _
                trabajadorActual.FechaUltimoMov <= dtpFIN Then
                dtpINI = trabajadorActual.FechaUltimoMov
            End If
            Dim Ent1 As String = "(cve146='" + trabajadorActual.Clave.Trim() + "') and (fha194>='" + _
                                        Format(dtpINI, "dd/MM/yyyy") + "' and fha194<='" + _
                                        Format(dtpFIN, "dd/MM/yyyy") + "') and (tipo ='" + "V" + "')"
            Dim dtsLinea As DataRow() = gdtAUSENTISMOSc.Select(Ent1)
            DatNum = dtsLinea.Length
            ' Example: three "V" rows between the window start and end give DVAC.Total 3.
            gCONCEPTOS("DVAC").Total = DatNum
        Catch err As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payable days DNOM from days worked, vacation, rest and SEPD. In the uncaptured "NO"
    ''' branch it also caps each absence at DNOM and rebuilds DAUS. It reads Totals from the other
    ''' methods, so it must run after them.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim diasDescanso As Integer = 0
        Dim faltas As Integer = 0
        Dim diasLaborados As Integer = 0
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured DNOM sets both DNOM and DVIG Totals from Cap1 and skips every adjustment
            ' below.
            If gCONCEPTOS("DNOM").Capturado Then
                gCONCEPTOS("DNOM").Total = gCONCEPTOS("DNOM").Cap1
                gCONCEPTOS("DVIG").Total = gCONCEPTOS("DNOM").Cap1
            Else
                ' In the "SI" branch diasDescanso and faltas are still 0. The result is therefore
                ' DiasTrabajados minus DVAC plus SEPD. Example: 15 - 3 + 1 = 13.
                If gPARAMS02.PagoVigencia = "SI" Then
                    gCONCEPTOS("DNOM").Total = trabajadorActual.DiasTrabajados - gCONCEPTOS("DVAC").Total
                    diasLaborados = gCONCEPTOS("DNOM").Total
                    gCONCEPTOS("DNOM").Total = diasLaborados - (diasDescanso + faltas) + gCONCEPTOS("SEPD").Total
                Else
                    ' In the "NO" branch DNOM is DiasTrabajados plus SEPD minus vacation and
                    ' paid-permit days. Example: 15 + 0 - (2 + 1) = 12. The summed absences are
                    ' not subtracted from DNOM.
                    diasLaborados = trabajadorActual.DiasTrabajados + gCONCEPTOS("SEPD").Total
                    diasDescanso = gCONCEPTOS("DVAC").Total + gCONCEPTOS("DIASC").Total
                    faltas = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total + gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                    gCONCEPTOS("DNOM").Total = diasLaborados - diasDescanso
                    ' DNOM is clamped to zero here, before it is used as the cap below, so no
                    ' absence Total can become negative from the cap.
                    If gCONCEPTOS("DNOM").Total < 0 Then
                        gCONCEPTOS("DNOM").Total = 0
                    End If
                    ' Each absence Total is reduced to at most DNOM. Example: DNOM 2 and DIASF 4
                    ' give DIASF 2; DIASF 1 stays 1. IIf evaluates both branches and returns
                    ' Object, which Option Strict Off converts back on assignment.
                    gCONCEPTOS("DIASF").Total = IIf(gCONCEPTOS("DIASF").Total > gCONCEPTOS("DNOM").Total, gCONCEPTOS("DNOM").Total, gCONCEPTOS("DIASF").Total)
                    gCONCEPTOS("DINCAP").Total = IIf(gCONCEPTOS("DINCAP").Total > gCONCEPTOS("DNOM").Total, gCONCEPTOS("DNOM").Total, gCONCEPTOS("DINCAP").Total)
                    gCONCEPTOS("DIASM").Total = IIf(gCONCEPTOS("DIASM").Total > gCONCEPTOS("DNOM").Total, gCONCEPTOS("DNOM").Total, gCONCEPTOS("DIASM").Total)
                    gCONCEPTOS("DIAST").Total = IIf(gCONCEPTOS("DIAST").Total > gCONCEPTOS("DNOM").Total, gCONCEPTOS("DNOM").Total, gCONCEPTOS("DIAST").Total)
                    gCONCEPTOS("DIASO").Total = IIf(gCONCEPTOS("DIASO").Total > gCONCEPTOS("DNOM").Total, gCONCEPTOS("DNOM").Total, gCONCEPTOS("DIASO").Total)
                    gCONCEPTOS("DIASP").Total = IIf(gCONCEPTOS("DIASP").Total > gCONCEPTOS("DNOM").Total, gCONCEPTOS("DNOM").Total, gCONCEPTOS("DIASP").Total)
                    gCONCEPTOS("DIASR").Total = IIf(gCONCEPTOS("DIASR").Total > gCONCEPTOS("DNOM").Total, gCONCEPTOS("DNOM").Total, gCONCEPTOS("DIASR").Total)
                    gCONCEPTOS("DIASS").Total = IIf(gCONCEPTOS("DIASS").Total > gCONCEPTOS("DNOM").Total, gCONCEPTOS("DNOM").Total, gCONCEPTOS("DIASS").Total)
                    ' The capped Totals are copied back into Cap1, replacing the counts the
                    ' per-type methods stored there.
                    gCONCEPTOS("DIASF").Cap1 = gCONCEPTOS("DIASF").Total
                    gCONCEPTOS("DINCAP").Cap1 = gCONCEPTOS("DINCAP").Total
                    gCONCEPTOS("DIASM").Cap1 = gCONCEPTOS("DIASM").Total
                    gCONCEPTOS("DIAST").Cap1 = gCONCEPTOS("DIAST").Total
                    gCONCEPTOS("DIASO").Cap1 = gCONCEPTOS("DIASO").Total
                    gCONCEPTOS("DIASP").Cap1 = gCONCEPTOS("DIASP").Total
                    gCONCEPTOS("DIASR").Cap1 = gCONCEPTOS("DIASR").Total
                    gCONCEPTOS("DIASS").Cap1 = gCONCEPTOS("DIASS").Total
                    ' DAUS.Cap1 sums five concepts. DAUS.Total is assigned twice, and the second
                    ' assignment wins with eight concepts, adding DINCAP, DIASM and DIAST.
                    ' Example: DIASF 1 and DINCAP 2, all others 0, give Cap1 1 and Total 3.
                    gCONCEPTOS("DAUS").Cap1 = gCONCEPTOS("DIASF").Cap1 + gCONCEPTOS("DIASO").Cap1 + gCONCEPTOS("DIASP").Cap1 + gCONCEPTOS("DIASR").Cap1 + gCONCEPTOS("DIASS").Cap1
                    gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                    gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total + gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                End If
                ' The final clamp matters mainly for the "SI" branch, where vacation days larger
                ' than days worked would make DNOM negative.
                If gCONCEPTOS("DNOM").Total < 0 Then
                    gCONCEPTOS("DNOM").Total = 0
                End If
            End If
        Catch err As Exception
            ' The message includes the worker's trimmed key to identify which employee failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" + mTRABAJADOR.Clave.Trim + "): " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits concept "49" into exempt and taxable parts. The exempt limit is the minimum wage from
    ''' GetSalarioMinimo_ times DNOM plus DPEND days, so DNOM must already be final.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim str As Object
        Dim exCONCEPTO As Double
        Dim imp21 As Double
        Dim mfc09 As Double
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ddtos As Integer
            ' Integer assignment under Option Strict Off rounds the summed day Totals.
            ddtos = gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total
            mfc09 = GetSalarioMinimo_(trabajadorActual, periodoActual)
            imp21 = mfc09 * ddtos
            ' Truncation drops the fractional part of the limit. Example: 100.5 × 15 = 1507.5
            ' becomes 1507.
            imp21 = Decimal.Truncate(imp21)
            ' Each configured concept's Total is added onto whatever "49" already holds on entry,
            ' so the result builds on that starting value.
            For Each str In gPARAMS02.ConceptosPrevisionSocial
                gCONCEPTOS("49").Total = gCONCEPTOS("49").Total + gCONCEPTOS(str).Total
            Next
            ' Exempt is the smaller of the concept total and the limit. Example: total 2000 and
            ' limit 1507 give exempt 1507 and taxable 493; total 1000 gives exempt 1000 and
            ' taxable 0.
            exCONCEPTO = IIf(gCONCEPTOS("49").Total <= imp21, gCONCEPTOS("49").Total, imp21)
            gCONCEPTOS("EX49").Total = exCONCEPTO
            ' EXEN and PGR1 are running accumulators, so this adds to them rather than replacing
            ' them.
            gCONCEPTOS("EXEN").Total = gCONCEPTOS("EXEN").Total + gCONCEPTOS("EX49").Total
            gCONCEPTOS("PGR1").Total = gCONCEPTOS("PGR1").Total + (gCONCEPTOS("49").Total - gCONCEPTOS("EX49").Total)
            ' Exento and Gravado on "49" repeat the split so the concept carries its own
            ' breakdown.
            gCONCEPTOS("49").Exento = exCONCEPTO
            gCONCEPTOS("49").Gravado = gCONCEPTOS("49").Total - gCONCEPTOS("49").Exento
        Catch err As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured value or from the worker's DiasVacaciones, which makes it an
    ''' alternative source to c_DVAC_DiasDeVacaciones for the same concept.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DatNum As Integer = 0
        Try
            Dim trabajadorActual As CLS_TRABAJADORc = mTRABAJADOR
            Dim periodoActual As CLS_PERIODO = mPERIODO
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured value overrides only when Cap1 is nonzero. A captured zero leaves the
            ' existing Total untouched rather than forcing 0.
            If gCONCEPTOS("DVAC").Capturado Then
                If Not gCONCEPTOS("DVAC").Cap1 = 0 Then
                    gCONCEPTOS("DVAC").Total = gCONCEPTOS("DVAC").Cap1
                End If
            Else
                ' Uncaptured, the worker's vacation days replace Total only when positive. Zero or
                ' negative values keep the prior Total, for example one counted by c_DVAC.
                DatNum = trabajadorActual.DiasVacaciones
                If DatNum > 0 Then
                    gCONCEPTOS("DVAC").Total = DatNum
                End If
            End If
        Catch err As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + err.Message)
        End Try
    End Function
End Class
