' Computes payroll day counts for one worker in one period and writes them into the concept
' collection as Cap1/Total values; the functions return nothing useful, so the collection is the
' only output. Most counters share one pattern: a manually captured value (Capturado) is copied
' from Cap1 to Total; otherwise a date window is chosen from period cut-off or period dates, its
' start is moved to the worker's last movement date when that date falls inside it, and matching
' rows in a global DataTable are counted. DAUS and DNOM read the Totals of the individual
' counters, so those counters, and whichever vacation method fills DVAC, must run before them for
' their results to be included. The social-welfare function sums the Totals of concepts listed in
' a global parameter into concept "49". Each function catches its own exceptions and only shows a
' message, leaving any values written before the failure in place.
Imports LORVAVEX.ESPIRIT

Imports LORVAVEX.ESPIRIT.INTERFASES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_B2B : Implements I_FORMULARIO

#Region "c_DIASO_DiasPermisoSolidario"
    ''' <summary>
    ''' Counts rows of type 'O' in gdtFALTAS for this worker inside the chosen window and stores the
    ''' count in both Cap1 and Total of DIASO. The result goes out only through the collection
    ''' entry.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0

            Dim fchI As Date
            Dim fchF As Date

            ' A captured value takes priority: Cap1 is used as entered, and no query runs.
            If cols_Conceptos.Item("DIASO").Capturado = True Then
                cols_Conceptos.Item("DIASO").Total = cols_Conceptos.Item("DIASO").Cap1
            Else

                ' Counting runs only when PagoVigencia is exactly "NO". For any other value,
                ' including "SI", neither Cap1 nor Total is written, so both keep whatever they
                ' held before the call.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the cut-off dates. Any other value, including empty, selects the
                    ' plain period dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fchI = oPeriodo.FechaCorteInicial
                        fchF = oPeriodo.FechaCorteFinal
                    Else
                        fchI = oPeriodo.FechaInicial
                        fchF = oPeriodo.FechaFinal
                    End If

                    ' Both bounds are inclusive. Example: window 01/03–15/03 with last movement
                    ' 10/03 gives 10/03–15/03, so rows dated before the movement are not counted.
                    ' A movement date outside the window leaves it unchanged.
                    If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                        fchI = oTrab.FechaUltimoMov
                    End If

                    ' The filter matches the trimmed worker key, an inclusive date range written
                    ' in dd/MM/yyyy form, and the type letter. Each matching row adds exactly one
                    ' to the count; no column value is summed.
                    Dim strQuery As String = "(cve146='" & oTrab.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(fchI, "dd/MM/yyyy") & "' and fha194<='" & Format(fchF, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='O')"
                    ' Select returns an empty array when nothing matches, so the count becomes 0
                    ' and is still written to Cap1 and Total, replacing any earlier value.
                    Dim rowsHra As DataRow() = gdtFALTAS.Select(strQuery)
                    miRegs = rowsHra.Length
                    'Ausentismos sin mas tiempo en una sola quincena
                    If oTrab.ClaveTipoNomina.Trim = "1" And miRegs > 6 Then
                        ' Only payroll type "1" is capped. Example: 9 matching rows give 6 for
                        ' type "1" but stay 9 for any other type.
                        miRegs = 6
                    End If
                    ' Both fields are written so DAUS, which sums Cap1, and DNOM, which sums
                    ' Total, see the same count.
                    cols_Conceptos.Item("DIASO").Cap1 = miRegs
                    cols_Conceptos.Item("DIASO").Total = miRegs
                End If
            End If

        Catch ex As Exception
            ' The exception is swallowed after the message, so the caller goes on with DIASO as it
            ' was left.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function
#End Region

#Region "c_DIASP_DiasPermisoSinSueldo"
    ''' <summary>
    ''' Same flow as the DIASO counter, but counts type 'P' rows of gdtFALTAS into DIASP, with the
    ''' same six-row cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, 
                                       ByVal mPERIODO As CLS_PERIODO, 
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0

            Dim fchI As Date
            Dim fchF As Date

            ' Captured DIASP bypasses the query; Cap1 becomes the Total.
            If cols_Conceptos.Item("DIASP").Capturado = True Then
                cols_Conceptos.Item("DIASP").Total = cols_Conceptos.Item("DIASP").Cap1
            Else

                ' Outside PagoVigencia "NO", DIASP is left untouched.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fchI = oPeriodo.FechaCorteInicial
                        fchF = oPeriodo.FechaCorteFinal
                    Else
                        fchI = oPeriodo.FechaInicial
                        fchF = oPeriodo.FechaFinal
                    End If

                    ' Moves the window start to the last movement date when it lies within the
                    ' window, bounds inclusive.
                    If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                        fchI = oTrab.FechaUltimoMov
                    End If

                    Dim strQuery As String = "(cve146='" & oTrab.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(fchI, "dd/MM/yyyy") & "' and fha194<='" & Format(fchF, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='P')"
                    ' Counts matching rows; an empty result yields 0.
                    Dim rowsHra As DataRow() = gdtFALTAS.Select(strQuery)
                    miRegs = rowsHra.Length
                    'Ausentismos sin mas tiempo en una sola quincena
                    If oTrab.ClaveTipoNomina.Trim = "1" And miRegs > 6 Then
                        ' Applies the six-day cap for payroll type "1" only.
                        miRegs = 6
                    End If
                    ' Cap1 and Total are kept equal for the later sums in DAUS and DNOM.
                    cols_Conceptos.Item("DIASP").Cap1 = miRegs
                    cols_Conceptos.Item("DIASP").Total = miRegs
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function
#End Region

#Region "c_DIASR_DiasRetardo"
    ''' <summary>
    ''' Same flow as the DIASO counter, applied to type 'R' rows of gdtFALTAS and stored in DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, 
                                       ByVal mPERIODO As CLS_PERIODO, 
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0

            Dim fchI As Date
            Dim fchF As Date

            ' Captured DIASR keeps its entered Cap1 as the Total.
            If cols_Conceptos.Item("DIASR").Capturado = True Then
                cols_Conceptos.Item("DIASR").Total = cols_Conceptos.Item("DIASR").Cap1
            Else

                ' Under any PagoVigencia other than "NO", nothing is computed here.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fchI = oPeriodo.FechaCorteInicial
                        fchF = oPeriodo.FechaCorteFinal
                    Else
                        fchI = oPeriodo.FechaInicial
                        fchF = oPeriodo.FechaFinal
                    End If

                    ' Trims the window start to the last movement date when that date is inside
                    ' the window.
                    If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                        fchI = oTrab.FechaUltimoMov
                    End If

                    Dim strQuery As String = "(cve146='" & oTrab.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(fchI, "dd/MM/yyyy") & "' and fha194<='" & Format(fchF, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='R')"
                    Dim rowsHra As DataRow() = gdtFALTAS.Select(strQuery)
                    miRegs = rowsHra.Length
                    'Ausentismos sin mas tiempo en una sola quincena
                    If oTrab.ClaveTipoNomina.Trim = "1" And miRegs > 6 Then
                        ' Example: 8 retardo rows for payroll type "1" give 6.
                        miRegs = 6
                    End If
                    ' Both fields hold the count so the two aggregate sums agree.
                    cols_Conceptos.Item("DIASR").Cap1 = miRegs
                    cols_Conceptos.Item("DIASR").Total = miRegs
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function
#End Region

#Region "c_DIASS_DiasSuspendido"
    ''' <summary>
    ''' Same flow as the DIASO counter, applied to type 'S' rows of gdtFALTAS and stored in DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, 
                                       ByVal mPERIODO As CLS_PERIODO, 
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0

            Dim fchI As Date
            Dim fchF As Date

            ' Captured DIASS keeps its entered Cap1 as the Total.
            If cols_Conceptos.Item("DIASS").Capturado = True Then
                cols_Conceptos.Item("DIASS").Total = cols_Conceptos.Item("DIASS").Cap1
            Else

                ' Counting happens only under PagoVigencia "NO".
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fchI = oPeriodo.FechaCorteInicial
                        fchF = oPeriodo.FechaCorteFinal
                    Else
                        fchI = oPeriodo.FechaInicial
                        fchF = oPeriodo.FechaFinal
                    End If

                    ' Trims the window start to the last movement date when it falls within the
                    ' window.
                    If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                        fchI = oTrab.FechaUltimoMov
                    End If

                    Dim strQuery As String = "(cve146='" & oTrab.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(fchI, "dd/MM/yyyy") & "' and fha194<='" & Format(fchF, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='S')"
                    Dim rowsHra As DataRow() = gdtFALTAS.Select(strQuery)
                    miRegs = rowsHra.Length
                    'Ausentismos sin mas tiempo en una sola quincena
                    If oTrab.ClaveTipoNomina.Trim = "1" And miRegs > 6 Then
                        ' Caps the count at six for payroll type "1"; e.g. 7 becomes 6.
                        miRegs = 6
                    End If
                    ' Both fields hold the count for DAUS and DNOM.
                    cols_Conceptos.Item("DIASS").Cap1 = miRegs
                    cols_Conceptos.Item("DIASS").Total = miRegs
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function
#End Region

#Region "c_DAUS_DiasDeAusentismos"
    ''' <summary>
    ''' Builds DAUS from DIASF, DIASO, DIASP, DIASR and DIASS, so it must run after those five are
    ''' filled. There is no Capturado check, so any DAUS value is overwritten, and only under
    ''' PagoVigencia "NO". DNOM later rewrites DAUS from eight concepts when it takes its non-"SI"
    ''' path.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, 
                                           ByVal mPERIODO As CLS_PERIODO, 
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0

            Dim fchI As Date
            Dim fchF As Date

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fchI = oPeriodo.FechaCorteInicial
                    fchF = oPeriodo.FechaCorteFinal
                Else
                    fchI = oPeriodo.FechaInicial
                    fchF = oPeriodo.FechaFinal
                End If

                If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                    fchI = oTrab.FechaUltimoMov
                End If

                ' Example: DIASF 2, DIASO 1, DIASP 0, DIASR 3, DIASS 0 gives a DAUS Cap1 of 6.
                cols_Conceptos.Item("DAUS").Cap1 = cols_Conceptos.Item("DIASF").Cap1 + cols_Conceptos.Item("DIASO").Cap1 +
                                                   cols_Conceptos.Item("DIASP").Cap1 + cols_Conceptos.Item("DIASR").Cap1 +
                                                   cols_Conceptos.Item("DIASS").Cap1

                ' Total is summed from the Totals, not copied from Cap1. For the four counters
                ' above, both fields match after they run, but a captured concept whose Cap1 was
                ' never copied into Total would make the two sums differ.
                cols_Conceptos.Item("DAUS").Total = cols_Conceptos.Item("DIASF").Total + cols_Conceptos.Item("DIASO").Total + cols_Conceptos.Item("DIASP").Total + cols_Conceptos.Item("DIASR").Total + cols_Conceptos.Item("DIASS").Total
            End If

        Catch ex As Exception
            ' Failures are only reported, and DAUS keeps whatever had been assigned before the
            ' exception.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DIASC_DiasPermisoConSueldo"
    ''' <summary>
    ''' Counts type 'C' rows of gdtAUSENTISMOSc, not gdtFALTAS, into DIASC. Only Total is set here,
    ''' and the payroll-type cap of the gdtFALTAS counters does not apply.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, 
                                               ByVal mPERIODO As CLS_PERIODO, 
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0
            Dim fchI As Date
            Dim fchF As Date

            ' Captured DIASC copies Cap1 into Total without querying.
            If cols_Conceptos.Item("DIASC").Capturado = True Then
                cols_Conceptos.Item("DIASC").Total = cols_Conceptos.Item("DIASC").Cap1
            Else
                ' Only PagoVigencia "NO" triggers the count; otherwise Total keeps its prior
                ' value.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fchI = oPeriodo.FechaCorteInicial
                        fchF = oPeriodo.FechaCorteFinal
                    Else
                        fchI = oPeriodo.FechaInicial
                        fchF = oPeriodo.FechaFinal
                    End If

                    ' Moves the window start to the last movement date when it is inside the
                    ' window.
                    If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                        fchI = oTrab.FechaUltimoMov
                    End If

                    Dim strQuery As String = "(cve146='" & oTrab.Clave.Trim & "') and " & _
                                                             "(fha194>='" & Format(fchI, "dd/MM/yyyy") & "' and fha194<='" & Format(fchF, "dd/MM/yyyy") & "') and " & _
                                                             "(tipo ='C')"
                    ' Each matching row counts as one; no cap is applied, so all rows in the
                    ' window count.
                    Dim rowsHra As DataRow() = gdtAUSENTISMOSc.Select(strQuery)
                    miRegs = rowsHra.Length
                    ' Cap1 is not updated, so for a computed DIASC, Cap1 and Total can differ.
                    cols_Conceptos.Item("DIASC").Total = miRegs
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DDESC_DiasDeDescanso"
    ''' <summary>
    ''' Counts type 'D' rows of gdtAUSENTISMOSc into DDESC Total, following the same window rules as
    ''' DIASC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, 
                                         ByVal mPERIODO As CLS_PERIODO, 
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0
            Dim fchI As Date
            Dim fchF As Date

            ' Captured DDESC copies Cap1 into Total.
            If cols_Conceptos.Item("DDESC").Capturado = True Then
                cols_Conceptos.Item("DDESC").Total = cols_Conceptos.Item("DDESC").Cap1
            Else
                ' Computed only when PagoVigencia is "NO".
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fchI = oPeriodo.FechaCorteInicial
                        fchF = oPeriodo.FechaCorteFinal
                    Else
                        fchI = oPeriodo.FechaInicial
                        fchF = oPeriodo.FechaFinal
                    End If

                    ' Trims the window start to the last movement date when it lies inside it.
                    If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                        fchI = oTrab.FechaUltimoMov
                    End If

                    Dim strQuery As String = "(cve146='" & oTrab.Clave.Trim & "') and " & _
                                                             "(fha194>='" & Format(fchI, "dd/MM/yyyy") & "' and fha194<='" & Format(fchF, "dd/MM/yyyy") & "') and " & _
                                                             "(tipo ='D')"
                    ' The row count becomes the Total, with no cap; an empty result yields 0.
                    Dim rowsHra As DataRow() = gdtAUSENTISMOSc.Select(strQuery)
                    miRegs = rowsHra.Length
                    cols_Conceptos.Item("DDESC").Total = miRegs
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DIASX_DiasDescansoXVacaciones"
    ''' <summary>
    ''' Counts type 'X' rows of gdtAUSENTISMOSc into DIASX Total, with the same window rules as
    ''' DIASC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, 
                                                  ByVal mPERIODO As CLS_PERIODO, 
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0
            Dim fchI As Date
            Dim fchF As Date

            ' Captured DIASX copies Cap1 into Total.
            If cols_Conceptos.Item("DIASX").Capturado = True Then
                cols_Conceptos.Item("DIASX").Total = cols_Conceptos.Item("DIASX").Cap1
            Else
                ' Computed only when PagoVigencia is "NO".
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fchI = oPeriodo.FechaCorteInicial
                        fchF = oPeriodo.FechaCorteFinal
                    Else
                        fchI = oPeriodo.FechaInicial
                        fchF = oPeriodo.FechaFinal
                    End If

                    ' Trims the window start to the last movement date when it lies inside it.
                    If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                        fchI = oTrab.FechaUltimoMov
                    End If

                    Dim strQuery As String = "(cve146='" & oTrab.Clave.Trim & "') and " & _
                                                             "(fha194>='" & Format(fchI, "dd/MM/yyyy") & "' and fha194<='" & Format(fchF, "dd/MM/yyyy") & "') and " & _
                                                             "(tipo ='X')"
                    ' Each 'X' row counts as one day, with no cap.
                    Dim rowsHra As DataRow() = gdtAUSENTISMOSc.Select(strQuery)
                    miRegs = rowsHra.Length
                    cols_Conceptos.Item("DIASX").Total = miRegs
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DVAC_DiasDeVacaciones"
    ''' <summary>
    ''' Counts 'V' rows of gdtVACACIONES into DVAC Total. Unlike the absence counters, it uses
    ''' TipoCorteVacaciones for the window and has no PagoVigencia check, so it always computes
    ''' unless DVAC is captured.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, 
                                          ByVal mPERIODO As CLS_PERIODO, 
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim miRegs As Integer = 0
            Dim fchI As Date
            Dim fchF As Date

            If cols_Conceptos.Item("DVAC").Capturado = True Then
                cols_Conceptos.Item("DVAC").Total = cols_Conceptos.Item("DVAC").Cap1
            Else
                ' "A" selects the cut-off dates; any other value selects the period dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fchI = oPeriodo.FechaCorteInicial
                    fchF = oPeriodo.FechaCorteFinal
                Else
                    fchI = oPeriodo.FechaInicial
                    fchF = oPeriodo.FechaFinal
                End If

                ' Trims the window start to the last movement date when it lies inside it.
                If oTrab.FechaUltimoMov >= fchI And oTrab.FechaUltimoMov <= fchF Then
                    fchI = oTrab.FechaUltimoMov
                End If

                ' This table uses different column names (CLAVE_TRABAJADOR, FECHA,
                ' CLAVE_AUSENTISMO) from the absence tables.
                Dim strQuery As String = "(CLAVE_TRABAJADOR='" & oTrab.Clave.Trim & "') and " & _
                                                         "(FECHA>='" & Format(fchI, "dd/MM/yyyy") & "' and FECHA<='" & Format(fchF, "dd/MM/yyyy") & "') and " & _
                                                         "(CLAVE_AUSENTISMO ='V')"
                Dim rowsHra As DataRow() = gdtVACACIONES.Select(strQuery)
                miRegs = rowsHra.Length

                ' c_DIAS_DiasVacaciones also writes DVAC Total, so the one called later decides
                ' the value DNOM reads.
                cols_Conceptos.Item("DVAC").Total = miRegs
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DIAS"
    ''' <summary>
    ''' Derives the days to pay into DNOM from worked days, SEPD, vacations and absence concepts. It
    ''' reads their Totals, so the counters and DVAC must be filled first. A final clamp keeps DNOM
    ''' at zero or above on every path.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim miDiasFaltas As Double = 0
        Dim miDiasAusentismos As Double = 0
        Dim miDiasACobrar As Double = 0

        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Captured DNOM wins and also sets DVIG Total to the same Cap1.
            If cols_Conceptos.Item("DNOM").Capturado = True Then
                cols_Conceptos.Item("DNOM").Total = cols_Conceptos.Item("DNOM").Cap1
                cols_Conceptos.Item("DVIG").Total = cols_Conceptos.Item("DNOM").Cap1
            Else

                ' A captured DVIG is used through its Total, not its Cap1, so DVIG Total must
                ' already hold the value.
                If cols_Conceptos.Item("DVIG").Capturado = True Then
                    cols_Conceptos.Item("DNOM").Total = cols_Conceptos.Item("DVIG").Total
                Else

                    ' Only the exact string "SI" takes this branch; every other value, not only
                    ' "NO", takes the Else branch.
                    If gPARAMS02.PagoVigencia = "SI" Then


                        cols_Conceptos.Item("DNOM").Total = oTrab.DiasTrabajados - cols_Conceptos.Item("DVAC").Total

                        miDiasACobrar = cols_Conceptos.Item("DNOM").Total    'LOS DIAS DEL PERIODO MENOS EL NUMERO DE DIAS DE VACACIONES

                        ' Both absence variables are still 0 on this path. Example: 15 worked
                        ' days, DVAC 3, SEPD 1 gives 15 − 3 − 0 + 1 = 13.
                        cols_Conceptos.Item("DNOM").Total = miDiasACobrar - (miDiasAusentismos + miDiasFaltas) + cols_Conceptos.Item("SEPD").Total

                    Else

                        ' SEPD days are added before anything is subtracted.
                        miDiasACobrar = oTrab.DiasTrabajados + cols_Conceptos.Item("SEPD").Total

                        ' Vacations and paid-leave days are subtracted first.
                        miDiasAusentismos = cols_Conceptos.Item("DVAC").Total + cols_Conceptos.Item("DIASC").Total
                        miDiasFaltas = cols_Conceptos.Item("DIASF").Total + cols_Conceptos.Item("DINCAP").Total + cols_Conceptos.Item("DIASM").Total + cols_Conceptos.Item("DIAST").Total + cols_Conceptos.Item("DIASO").Total + cols_Conceptos.Item("DIASP").Total + cols_Conceptos.Item("DIASR").Total + cols_Conceptos.Item("DIASS").Total
                        ' Example: 15 worked days, SEPD 0, DVAC 2, DIASC 1 gives 12.
                        cols_Conceptos.Item("DNOM").Total = miDiasACobrar - miDiasAusentismos
                        ' This clamp comes before the DAUS subtraction, so a negative intermediate
                        ' restarts from 0 and the subtraction below can make it negative again.
                        If cols_Conceptos.Item("DNOM").Total < 0 Then
                            cols_Conceptos.Item("DNOM").Total = 0
                        End If

                        ' Cap1 of all eight absence concepts is aligned with its Total, so the
                        ' Cap1 sum of DAUS matches its Total sum even for concepts whose counters
                        ' set only Total.
                        cols_Conceptos.Item("DIASF").Cap1 = cols_Conceptos.Item("DIASF").Total
                        cols_Conceptos.Item("DINCAP").Cap1 = cols_Conceptos.Item("DINCAP").Total
                        cols_Conceptos.Item("DIASM").Cap1 = cols_Conceptos.Item("DIASM").Total
                        cols_Conceptos.Item("DIAST").Cap1 = cols_Conceptos.Item("DIAST").Total
                        cols_Conceptos.Item("DIASO").Cap1 = cols_Conceptos.Item("DIASO").Total
                        cols_Conceptos.Item("DIASP").Cap1 = cols_Conceptos.Item("DIASP").Total
                        cols_Conceptos.Item("DIASR").Cap1 = cols_Conceptos.Item("DIASR").Total
                        cols_Conceptos.Item("DIASS").Cap1 = cols_Conceptos.Item("DIASS").Total

                        ' DAUS here covers eight concepts (adding DINCAP, DIASM and DIAST) and
                        ' replaces the five-concept value set by c_DAUS_DiasDeAusentismos.
                        cols_Conceptos.Item("DAUS").Cap1 = (cols_Conceptos.Item("DINCAP").Cap1 + cols_Conceptos.Item("DIASM").Cap1 + cols_Conceptos.Item("DIAST").Cap1 + cols_Conceptos.Item("DIASF").Cap1 + cols_Conceptos.Item("DIASO").Cap1 + cols_Conceptos.Item("DIASP").Cap1 + cols_Conceptos.Item("DIASR").Cap1 + cols_Conceptos.Item("DIASS").Cap1)
                        cols_Conceptos.Item("DAUS").Total = (cols_Conceptos.Item("DINCAP").Total + cols_Conceptos.Item("DIASM").Total + cols_Conceptos.Item("DIAST").Total + cols_Conceptos.Item("DIASF").Total + cols_Conceptos.Item("DIASO").Total + cols_Conceptos.Item("DIASP").Total + cols_Conceptos.Item("DIASR").Total + cols_Conceptos.Item("DIASS").Total)
                        cols_Conceptos.Item("DAUS").Total = cols_Conceptos.Item("DIASF").Total + cols_Conceptos.Item("DINCAP").Total + cols_Conceptos.Item("DIASM").Total + cols_Conceptos.Item("DIAST").Total + cols_Conceptos.Item("DIASO").Total + cols_Conceptos.Item("DIASP").Total + cols_Conceptos.Item("DIASR").Total + cols_Conceptos.Item("DIASS").Total

                        ' Continuing the example, 12 minus a DAUS of 3 leaves 9 payable days.
                        cols_Conceptos.Item("DNOM").Total = cols_Conceptos.Item("DNOM").Total - cols_Conceptos.Item("DAUS").Total


                    End If

                End If

            End If
            ' Final clamp for all branches; e.g. 12 − 14 ends as 0.
            If cols_Conceptos.Item("DNOM").Total < 0 Then
                cols_Conceptos.Item("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' Failures are shown with the worker key, and DNOM keeps its last assigned value.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
#End Region

#Region "c_49_PREVISION_SOCIAL_"
    ''' <summary>
    ''' Adds to concept "49" the Total of every concept of type "P" whose key is in the
    ''' comma-separated list ConceptosPrevisionSocial, then mirrors the sum into EX49. The sum is
    ''' added with +=, so 49 Total must hold its intended starting value before the call, and
    ''' calling it twice adds the Totals twice.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim bResult As Boolean

            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim strClaveConcepto As String
            Dim objConcepto As CLS_CONCEPTO
            Dim salMin As Double
            Dim miPeriodosPS As Integer
            Dim miSalMinQuincenal As Double
            Dim miSalMinMovimiento As Double
            miPeriodosPS = cols_Conceptos.Item("DNOM").Total + cols_Conceptos.Item("DPEND").Total
            salMin = GetSalarioMinimo_(oTrab, oPeriodo)
            miSalMinQuincenal = salMin * miPeriodosPS
            miSalMinQuincenal = Decimal.Truncate(miSalMinQuincenal)
            ' Every concept in the collection is tested, so the order of the list in the parameter
            ' does not matter.
            For Each objConcepto In mCONCEPTOS
                ' Example: the list "1, 2,15" becomes ",1,2,15,", so key "15" is found as ",15,"
                ' while key "5", searched as ",5,", is not.
                strClaveConcepto = "," & objConcepto.Clave.Trim & ","
                ' InStr gives the position of the key between commas, with the list wrapped in
                ' commas and its spaces dropped, so only whole keys match. And-ing it with the
                ' Boolean turns True into -1 and False into 0, so any match on a concept of
                ' type "P" counts as True.
                bResult = InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", strClaveConcepto) And
                          objConcepto.TipoConcepto.Trim = "P"
                ' A listed concept whose type is not "P" is skipped.
                If bResult Then
                    cols_Conceptos.Item("49").Total += objConcepto.Total
                End If
            Next

            'Para EXCEL o DBF.
            cols_Conceptos.Item("EX49").Total = cols_Conceptos.Item("49").Total
        Catch ex As Exception
            ' On failure, 49 may hold a partial sum, and EX49 is not updated.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "c_DIAS_Vacaciones_"
    ''' <summary>
    ''' Takes vacation days from the worker's DiasVacaciones instead of querying a table and writes
    ''' them to DVAC Total. A captured DVAC uses Cap1 instead.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, 
                                         mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim miRegs As Integer = 0
        Try
            Dim oTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim cols_Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cols_Conceptos.Item("DVAC").Capturado = True Then
                ' For a numeric Cap1, comparing with Nothing tests for zero, so a captured zero
                ' leaves DVAC Total as it was.
                If cols_Conceptos.Item("DVAC").Cap1 = Nothing Then
                Else
                    cols_Conceptos.Item("DVAC").Total = cols_Conceptos.Item("DVAC").Cap1
                End If

            Else
                miRegs = oTrab.DiasVacaciones
                ' Zero or negative values leave DVAC Total unchanged rather than resetting it, so
                ' a value set earlier, e.g. by c_DVAC_DiasDeVacaciones, survives.
                If miRegs > 0 Then
                    cols_Conceptos.Item("DVAC").Total = miRegs
                End If
            End If

        Catch ex As Exception
            ' Errors are only reported, and DVAC keeps its earlier Total.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
