' Computes day-count and tax-exemption payroll concepts for one worker in one period. Each method
' reads and writes entries of the shared concepts collection, keyed by concept code. The
' absence-day methods count matching rows in global tables (gdtFALTAS, gdtAUSENTISMOSc,
' gdtVACACIONES, gdtVACACIONESANTI) or in the worker's own absence table, over a date window
' chosen from gPARAMS02 settings; a hand-captured concept instead copies Cap1 into Total. Later
' methods combine those totals into worked days, payroll days, seventh-day and exempt amounts, so
' they depend on earlier concepts already holding their Totals. Every method traps its own
' exceptions and shows them in a message box instead of passing them to the caller.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports MinetraLogic

Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts suspension days, which are 'S' rows in gdtFALTAS for the worker inside the absence
    ''' window, and stores the count in both Cap1 and Total of DIASS. Results go only into the
    ''' collection; the function never sets a return value, so callers get Nothing.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPER As CLS_PERIODO = mPERIODO
                    Dim mDiasSuspendidos As Integer = 0

                    ' A hand-captured value wins over any lookup, and Cap1 is left as entered.
                    If .Item("DIASS").Capturado = True Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        ' The lookup runs only in the payroll scheme ("NO"). Under any other
                        ' PagoVigencia value, an uncaptured DIASS keeps whatever Total it already
                        ' had.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim FecInicial As Date
                            Dim FecFinal As Date

                            ' Setting "A" takes the period's cut-off dates instead of its pay
                            ' dates, so absences can be counted on a different calendar than the
                            ' pay period.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FecInicial = mPER.FechaCorteInicial
                                FecFinal = mPER.FechaCorteFinal
                            Else
                                FecInicial = mPER.FechaInicial
                                FecFinal = mPER.FechaFinal
                            End If

                            ' If the worker's last movement falls inside the window, counting
                            ' starts there, so days before it are not charged. Example: a window
                            ' of 01/03 to 15/03 with a last movement on 10/03 becomes 10/03 to
                            ' 15/03; a movement outside the window leaves the window whole.
                            If (mTRABAJADOR.FechaUltimoMov >= FecInicial And mTRABAJADOR.FechaUltimoMov <= FecFinal) Then
                                FecInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim lstrSQL As String

                            ' DataTable.Select filter built from the worker key, the dates written
                            ' day-first between single quotes, and type 'S'. The key is
                            ' concatenated as-is into the expression, so it must not contain a
                            ' single quote.
                            lstrSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                      "(fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='S')"

                            ' Select returns an empty array when nothing matches, which gives a
                            ' count of 0 instead of an error.
                            Dim mRows() As System.Data.DataRow = gdtFALTAS.Select(lstrSQL)

                            ' Each matching row counts as one day, so two rows on the same date
                            ' count as two days.
                            mDiasSuspendidos = mRows.Length


                            ' For payroll type "1" the count is capped at 6, so 8 matching rows
                            ' give 6; other payroll types keep the full count.
                            If (mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasSuspendidos > 6) Then
                                mDiasSuspendidos = 6
                            End If

                            ' Writing Cap1 as well as Total lets c_DAUS, which sums Cap1 values as
                            ' well as Totals, see the computed count.
                            .Item("DIASS").Cap1 = mDiasSuspendidos
                            .Item("DIASS").Total = mDiasSuspendidos

                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' Any exception is only reported in a message box, and DIASS keeps whatever had been
            ' written before it occurred.
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, separately
    ''' for Cap1 and for Total, so those five must already be computed. There is no captured-value
    ''' branch, and nothing happens outside the "NO" payroll scheme.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPER As CLS_PERIODO = mPERIODO
                    Dim mDiasDeAusentismos As Integer = 0


                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FecInicial As Date
                        Dim FecFinal As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FecInicial = mPER.FechaCorteInicial
                            FecFinal = mPER.FechaCorteFinal
                        Else
                            FecInicial = mPER.FechaInicial
                            FecFinal = mPER.FechaFinal
                        End If

                        If (mTRABAJADOR.FechaUltimoMov >= FecInicial And mTRABAJADOR.FechaUltimoMov <= FecFinal) Then
                            FecInicial = mTRABAJADOR.FechaUltimoMov
                        End If


                        ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 0 and DIASS 3 give DAUS 6.
                        ' c_DNOM and c_SEPD later overwrite DAUS with a wider sum over eight
                        ' concepts.
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + _
                        .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1

                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + _
                        .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total


                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special-permission days ('PE') in the worker's own absence table from GetAusentismos.
    ''' It always uses the period's pay dates, whatever the cut-off or PagoVigencia settings. Only
    ''' the DPE Total is written; Cap1 stays as it was.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPER As CLS_PERIODO = mPERIODO
                    Dim lstrSQL As String
                    Dim mdtAUSENTISMOS As DataTable
                    Dim mRows() As System.Data.DataRow

                    Dim mDIASF As Integer = 0

                    If .Item("DPE").Capturado = True Then
                        .Item("DPE").Total = .Item("DPE").Cap1
                    Else
                        mdtAUSENTISMOS = mTRABAJADOR.GetAusentismos
                        ' With no absence table the count stays 0, so the DPE Total becomes 0
                        ' rather than keeping an older value.
                        If Not mdtAUSENTISMOS Is Nothing Then


                            ' Unlike the global-table filters, these dates are #...# date
                            ' literals, which DataTable expressions read month-first; that is why
                            ' the format is MM/dd/yyyy.
                            lstrSQL = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                      "(fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND " & _
                                      "(tipo_ausentismo IN ('PE'))"

                            mRows = mdtAUSENTISMOS.Select(lstrSQL)
                            mDIASF = mRows.Length


                        End If
                        .Item("DPE").Total = mDIASF

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Follows the same pattern as c_DIASS but counts 'C' rows (paid leave) in gdtAUSENTISMOSc,
    ''' applies no cap and writes only Total. c_DVIG and c_DNOM subtract this Total from worked
    ''' days, so this method must run before them.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPER As CLS_PERIODO = mPERIODO
                    Dim mDiasPermiso As Integer = 0

                    If .Item("DIASC").Capturado = True Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else
                        ' Outside the "NO" scheme an uncaptured DIASC keeps its previous Total.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim FecInicial As Date
                            Dim FecFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FecInicial = mPER.FechaCorteInicial
                                FecFinal = mPER.FechaCorteFinal
                            Else
                                FecInicial = mPER.FechaInicial
                                FecFinal = mPER.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= FecInicial And mTRABAJADOR.FechaUltimoMov <= FecFinal) Then
                                ' The window start moves to the last movement date, exactly as in
                                ' the suspension count.
                                FecInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim lstrSQL As String

                            lstrSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                      "(fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='C')"

                            ' Reads gdtAUSENTISMOSc rather than gdtFALTAS; the filter otherwise
                            ' matches the suspension count except for the type letter.
                            Dim mRows() As System.Data.DataRow = gdtAUSENTISMOSc.Select(lstrSQL)

                            mDiasPermiso = mRows.Length
                            .Item("DIASC").Total = mDiasPermiso
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rest-day rows of type 'D' in gdtAUSENTISMOSc over the same adjusted window and writes
    ''' the DDESC Total. No other method here reads DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPER As CLS_PERIODO = mPERIODO
                    Dim mDiasDescanso As Integer = 0


                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        ' Outside the "NO" scheme an uncaptured DDESC keeps its previous Total.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim FecInicial As Date
                            Dim FecFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FecInicial = mPER.FechaCorteInicial
                                FecFinal = mPER.FechaCorteFinal
                            Else
                                FecInicial = mPER.FechaInicial
                                FecFinal = mPER.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= FecInicial And mTRABAJADOR.FechaUltimoMov <= FecFinal) Then
                                FecInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim lstrSQL As String

                            lstrSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                      "(fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='D')"

                            Dim mRows() As System.Data.DataRow = gdtAUSENTISMOSc.Select(lstrSQL)

                            mDiasDescanso = mRows.Length
                            .Item("DDESC").Total = mDiasDescanso
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts type 'X' rows in gdtAUSENTISMOSc under the same captured, scheme and window rules,
    ''' and writes only the DIASX Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPER As CLS_PERIODO = mPERIODO
                    Dim mDiasDescansoVac As Integer = 0


                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim FecInicial As Date
                            Dim FecFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FecInicial = mPER.FechaCorteInicial
                                FecFinal = mPER.FechaCorteFinal
                            Else
                                FecInicial = mPER.FechaInicial
                                FecFinal = mPER.FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= FecInicial And mTRABAJADOR.FechaUltimoMov <= FecFinal) Then
                                FecInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim lstrSQL As String

                            lstrSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                      "(fha194>='" & Format(FecInicial, "dd/MM/yyyy") & "' and " & _
                                      "fha194<='" & Format(FecFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo ='X')"

                            ' The count is the number of matching rows, so an empty result gives
                            ' DIASX 0.
                            Dim mRows() As System.Data.DataRow = gdtAUSENTISMOSc.Select(lstrSQL)

                            mDiasDescansoVac = mRows.Length
                            .Item("DIASX").Total = mDiasDescansoVac
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts 'V' rows for the worker in gdtVACACIONES. Unlike the absence counts, it runs in both
    ''' pay schemes and picks its window by TipoCorteVacaciones rather than TipoCorteAusentismo.
    ''' This table's columns are CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPER As CLS_PERIODO = mPERIODO
                    Dim mDiasVacaciones As Integer = 0

                    If .Item("DVAC").Capturado = True Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        Dim FecInicial As Date
                        Dim FecFinal As Date

                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            FecInicial = mPER.FechaCorteInicial
                            FecFinal = mPER.FechaCorteFinal
                        Else
                            FecInicial = mPER.FechaInicial
                            FecFinal = mPER.FechaFinal
                        End If

                        ' The window start is trimmed to the last movement date, as in the absence
                        ' counts.
                        If (mTRABAJADOR.FechaUltimoMov >= FecInicial And mTRABAJADOR.FechaUltimoMov <= FecFinal) Then
                            FecInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim lstrSQL As String

                        lstrSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(FECHA>='" & Format(FecInicial, "dd/MM/yyyy") & "' and " & _
                                  "FECHA<='" & Format(FecFinal, "dd/MM/yyyy") & "') and " & _
                                  "(CLAVE_AUSENTISMO ='V')"

                        Dim mRows() As System.Data.DataRow = gdtVACACIONES.Select(lstrSQL)

                        mDiasVacaciones = mRows.Length
                        ' Both c_DVIG and c_DNOM subtract this Total, so DVAC must run before
                        ' them.
                        .Item("DVAC").Total = mDiasVacaciones


                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts every 'V' row for the worker in gdtVACACIONESANTI with no date condition in the
    ''' filter, so all rows on file for the worker count regardless of the period. Writes Cap1 and
    ''' Total; c_SEPVA derives its value from this Total.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPER As CLS_PERIODO = mPERIODO
                    Dim mDiasVacacionesAntici As Integer = 0

                    If .Item("DVAA").Capturado = True Then
                        .Item("DVAA").Total = .Item("DVAA").Cap1
                    Else
                        Dim FecInicial As Date
                        Dim FecFinal As Date

                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            FecInicial = mPER.FechaCorteInicial
                            FecFinal = mPER.FechaCorteFinal
                        Else
                            FecInicial = mPER.FechaInicial
                            FecFinal = mPER.FechaFinal
                        End If

                        If (mTRABAJADOR.FechaUltimoMov >= FecInicial And mTRABAJADOR.FechaUltimoMov <= FecFinal) Then
                            FecInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        Dim lstrSQL As String

                        lstrSQL = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') and " & _
                                  "(CLAVE_AUSENTISMO ='V')"

                        Dim mRows() As System.Data.DataRow = gdtVACACIONESANTI.Select(lstrSQL)

                        mDiasVacacionesAntici = mRows.Length
                        .Item("DVAA").Cap1 = mDiasVacacionesAntici

                        .Item("DVAA").Total = mDiasVacacionesAntici

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes worked days as DiasTrabajados minus the vacation, paid-leave and DPXP totals, then
    ''' applies scheme adjustments and a floor of zero. DVAC, DIASC, DPXP and the five absence
    ''' totals must be set before this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO

        Dim mDiasAusentismo As Double = 0
        Dim mTOTAUSENTISMOS As Double = 0


        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            With mCONCEPTOS

                If .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else

                    ' Only these three concepts reduce DVIG; the absence totals below serve only
                    ' the 15-day rule. Example: 15 worked days with DVAC 2, DIASC 1 and DPXP 0
                    ' give 12.
                    mDiasAusentismo = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total '###Ausmentismos que afectan la vigencia.

                    mTOTAUSENTISMOS = .Item("DIASF").Total + _
                                      .Item("DIASO").Total + _
                                      .Item("DIASP").Total + _
                                      .Item("DIASR").Total + _
                                      .Item("DIASS").Total


                    .Item("DVIG").Total = mTRAB.DiasTrabajados - mDiasAusentismo


                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' For categories whose first letter is "Q" in the "NO" scheme, 15 or more
                        ' absence days force DVIG to 15, replacing the subtraction result.
                        ' Otherwise, with PagoConfianza set, a month-end period of 16 days loses
                        ' one day, so 16 becomes 15.
                        If (Mid(mPER.Categoria, 1, 1) = "Q") And mTOTAUSENTISMOS >= 15 Then
                            .Item("DVIG").Total = 15
                        ElseIf (Mid(mPER.Categoria, 1, 1) = "Q") And gPARAMS02.PagoConfianza = True And mPER.IsMesFin And mPER.Dias = 16 Then
                            .Item("DVIG").Total -= 1
                        End If
                    End If


                    ' Floor at zero: 3 worked days with 5 vacation days would give -2, which is
                    ' stored as 0.
                    If (.Item("DVIG").Total < 0) Then
                        .Item("DVIG").Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes payroll days. A captured DNOM is copied to both DNOM and DVIG, and a captured DVIG
    ''' is copied to DNOM; otherwise the formula depends on PagoVigencia. This method reads the SEPD
    ''' Total, while c_SEPD in the "NO" scheme reads the DNOM Total, so the value each one sees
    ''' depends on which runs first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO

        Dim mDiasVacLicencia As Double = 0
        Dim mTOTAUSENTISMOS As Double = 0

        Dim mDIASNOM As Double = 0


        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            With mCONCEPTOS

                ' DVIG is overwritten as well, so a hand-entered payroll-day count also becomes
                ' the worked-day count.
                If .Item("DNOM").Capturado = True Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else


                    If .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else

                        ' In the "SI" scheme both accumulators are still 0 here, so the result is
                        ' DiasTrabajados - DVAC + SEPD. Example: 15 - 2 + 2.5 = 15.5.
                        If gPARAMS02.PagoVigencia = "SI" Then

                            '###LA FORMULA DE ABAJO ES PARA ESQUEMA DE PAGO DE VIGENCIAS
                            .Item("DNOM").Total = mTRAB.DiasTrabajados - .Item("DVAC").Total
                            mDIASNOM = .Item("DNOM").Total

                            .Item("DNOM").Total = mDIASNOM - _
                                               (mDiasVacLicencia + mTOTAUSENTISMOS) + _
                                              .Item("SEPD").Total
                        Else
                            '###LA FORMULA DE ABAJO ES PARA ESQUEMA DE PAGO DE NOMINA.
                            mDIASNOM = mTRAB.DiasTrabajados + .Item("SEPD").Total
                            mDiasVacLicencia = .Item("DVAC").Total + .Item("DIASC").Total

                            mTOTAUSENTISMOS = .Item("DIASF").Total + _
                                              .Item("DINCAP").Total + _
                                              .Item("DIASM").Total + _
                                              .Item("DIAST").Total + _
                                              .Item("DIASO").Total + _
                                              .Item("DIASP").Total + _
                                              .Item("DIASR").Total + _
                                              .Item("DIASS").Total


                            .Item("DNOM").Total = mDIASNOM - mDiasVacLicencia


                            ' This intermediate floor applies before the absence total is
                            ' subtracted; the final floor after the branches applies again.
                            If (.Item("DNOM").Total < 0) Then
                                .Item("DNOM").Total = 0
                            End If

                            ' Each of the eight absence concepts gets its Total copied into Cap1,
                            ' so Cap1 and Total agree before DAUS is built from both.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total

                            ' DAUS here covers eight concepts, adding DINCAP, DIASM and DIAST to
                            ' the five that c_DAUS sums, and it replaces the earlier DAUS value.
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + _
                                         .Item("DIASM").Cap1 + _
                                         .Item("DIAST").Cap1 + _
                                         .Item("DIASF").Cap1 + _
                                         .Item("DIASO").Cap1 + _
                                         .Item("DIASP").Cap1 + _
                                         .Item("DIASR").Cap1 + _
                                         .Item("DIASS").Cap1

                            .Item("DAUS").Total = .Item("DINCAP").Total + _
                                                  .Item("DIASM").Total + _
                                                  .Item("DIAST").Total + _
                                                  .Item("DIASF").Total + _
                                                  .Item("DIASO").Total + _
                                                  .Item("DIASP").Total + _
                                                  .Item("DIASR").Total + _
                                                  .Item("DIASS").Total


                            .Item("DAUS").Total = .Item("DIASF").Total + _
                                            .Item("DINCAP").Total + _
                                            .Item("DIASM").Total + _
                                            .Item("DIAST").Total + _
                                            .Item("DIASO").Total + _
                                            .Item("DIASP").Total + _
                                            .Item("DIASR").Total + _
                                            .Item("DIASS").Total


                            ' Continuing the example: 14.5 with DAUS 3 gives 11.5. A result below
                            ' zero is caught by the check after the branches.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total

                        End If

                    End If
                End If

                ' The final floor covers every path, including captured values, so a captured -1
                ' becomes 0.
                If (.Item("DNOM").Total < 0) Then
                    .Item("DNOM").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the seventh-day proportion as one sixth of payroll days in the "NO" scheme, or of
    ''' worked days in any other scheme, and stores it in Cap1 and Total. Example: DNOM 12 gives 2,
    ''' and DNOM 5 gives about 0.833, because mDiasBase holds the Double produced by the division.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mDiasBase As Object
        Dim mSepDia As Integer = 0

        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO

            With mCONCEPTOS
                If .Item("SEPD").Capturado = True Then
                    .Item("SEPD").Total = .Item("SEPD").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        mDiasBase = .Item("DNOM").Total / 6
                    Else
                        mDiasBase = .Item("DVIG").Total / 6
                    End If

                    .Item("SEPD").Cap1 = mDiasBase
                    .Item("SEPD").Total = mDiasBase


                    ' A period of exactly 7 days gets no seventh day, overriding the sixth
                    ' computed above.
                    If mPER.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If

                End If

                ' This runs even for a captured SEPD. In the "NO" scheme the DAUS Total is
                ' recomputed as the eight-concept sum from the current absence totals.
                If gPARAMS02.PagoVigencia = "NO" Then
                    .Item("DAUS").Total = .Item("DIASF").Total + _
                                          .Item("DINCAP").Total + _
                                          .Item("DIASM").Total + _
                                          .Item("DIAST").Total + _
                                          .Item("DIASO").Total + _
                                          .Item("DIASP").Total + _
                                          .Item("DIASR").Total + _
                                          .Item("DIASS").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the seventh day for anticipated vacation as the DVAA Total divided by 6 unless
    ''' captured; 12 rows give 2. c_DVAA must run first.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mSepDia As Integer = 0


        mTRAB = mTRABAJADOR
        mPER = mPERIODO
        mCON = mCONCEPTOS

        Try

            With mCON
                If .Item("SEPVA").Capturado = True Then
                    .Item("SEPVA").Total = .Item("SEPVA").Cap1
                Else
                    ' The division result is not rounded here, so 5 DVAA days give about 0.833.
                    .Item("SEPVA").Total = .Item("DVAA").Total / 6

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds to concept 49 the totals of perception concepts (TipoConcepto "P") whose keys appear in
    ''' the comma list ConceptosPrevisionSocial, then copies the 49 Total into EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mCONCEPTOS_PREVISON As String
        Dim mCONCEPTOS_PREVISON_ENCONTRADO As Integer
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            With mCONCEPTOS
                For Each mCON1 As CLS_CONCEPTO In mCONCEPTOS

                    ' The key between commas is searched for in the list with a comma put in
                    ' front, so every listed key, the last one included, must be followed by a comma.
                    mCONCEPTOS_PREVISON = mCON1.Clave.Trim + ","

                    ' InStr gives the 1-based match position, or 0 when there is none. The Boolean
                    ' is widened to -1 or 0 and combined with a bitwise And, so a found "P"
                    ' concept keeps its nonzero position and anything else yields 0. Spaces are
                    ' stripped from the list first: "A1, B2," becomes ",A1,B2,", so key B2 matches
                    ' ",B2,".
                    mCONCEPTOS_PREVISON_ENCONTRADO = InStr("," & gPARAMS02.ConceptosPrevisionSocial.Replace(" ", ""), "," & mCONCEPTOS_PREVISON) And (mCON1.TipoConcepto.Trim = "P")

                    ' Any nonzero position converts to True here.
                    If mCONCEPTOS_PREVISON_ENCONTRADO Then
                        ' Adds onto whatever Total concept 49 already holds; this method never
                        ' resets it, so a value already present is included in the sum.
                        .Item("49").Total += mCON1.Total
                    End If

                Next
                ' EX49 always ends equal to the accumulated 49 Total.
                .Item("EX49").Total = .Item("49").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the Exento amounts of perceptions with a nonzero Total, plus concept 49, into the EXEN
    ''' Total, replacing any earlier EXEN value.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lngEXENTOS As Double

        Try
            lngEXENTOS = 0
            For Each mCON1 As CLS_CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (a perception with a nonzero total)
                ' or (key "49"). Concept 49 therefore counts whatever its type or total.
                If (mCON1.TipoConcepto.Trim = "P") And (mCON1.Total <> 0) Or (mCON1.Clave.Trim = "49") Then
                    lngEXENTOS += mCON1.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = lngEXENTOS

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Splits the EXEN Total by the FactorSubcidio percentage: a factor of 60 with EXEN 1000 gives
    ''' EXDED 600 and EXNDE 400. With a factor of 0 neither concept is touched, so both keep their
    ''' previous Totals. c_EXEN_EXENTOS_NOMINA_ must run first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim FactorSubcidio, varEXENTOS, varExDeducible, varExNoDeducible As Double
        Try
            mCON = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then

                FactorSubcidio = gPARAMS02.FactorSubcidio / 100
                varExDeducible = mCON.Item("EXEN").Total * FactorSubcidio

                varExNoDeducible = mCON.Item("EXEN").Total - varExDeducible

                mCON.Item("EXDED").Total = varExDeducible
                mCON.Item("EXNDE").Total = varExNoDeducible
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the taxable-perception calculation entirely to
    ''' MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_ with the same three arguments; this method only
    ''' catches its exceptions and shows them.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

End Class
