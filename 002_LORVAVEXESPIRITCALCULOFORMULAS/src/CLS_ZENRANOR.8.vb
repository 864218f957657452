' Payroll formula methods that fill day-count concepts for one worker in a period, mostly by
' counting rows for that worker in shared global DataTables (gdtINCAPACIDADES, gdtFALTAS,
' gdtAUSENTISMOSc, gdtVACACIONES) and storing the count in the concept's Cap1 and/or Total. Every
' method reads the global settings object gPARAMS02 to choose the date window and whether to count
' at all. A concept flagged Capturado keeps its manually entered Cap1, which is copied to Total
' instead of being counted. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina only combine other
' concepts' Cap1/Total, so the counting methods must run before them in the same concept
' collection. Errors are shown in a message box and swallowed, and since the functions declare no
' return type they return Nothing.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows of type 'T' in gdtINCAPACIDADES for the worker within the period window and
    ''' stores the count as both Cap1 and Total of DIAST; unlike the other counters here, the window
    ''' choice is driven by TipoCorteIncapacidades.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            ' A captured value wins: Total mirrors the entered Cap1 and no table is queried.
            If myCONCEPTOS.Item("DIAST").Capturado Then
                myCONCEPTOS.Item("DIAST").Total = myCONCEPTOS.Item("DIAST").Cap1
                Exit Function
            End If

            ' Counting happens only when PagoVigencia is exactly "NO"; any other value, including
            ' "SI" or an empty string, leaves Cap1 and Total as they were.
            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            ' "A" selects the period's cut-off dates; any other value uses the period's own start
            ' and end dates.
            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            ' When the worker's last movement date falls inside the window (both ends inclusive),
            ' the window starts there instead, e.g. window 01/03 to 07/03 with a movement on 04/03
            ' counts only 04/03 to 07/03.
            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            ' The date bounds are written into the filter expression as dd/MM/yyyy text literals,
            ' so how FECHA compares against them depends on how the DataTable parses those
            ' literals for that column.
            Dim mstrFILTRO As String = "(CLAVE_TRABAJADOR='" & myTRABAJADOR.Clave.Trim & "') and " & _
                                        "(FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='T')"

            Dim drTMP() As DataRow = gdtINCAPACIDADES.Select(mstrFILTRO)

            ' Each matching row counts as one day, so two rows for the same date count as two.
            mDiasTrabajados = drTMP.Length

            ' For payroll type "1" the count is capped at 6, e.g. 8 matching rows give 6.
            If myTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasTrabajados > 6 Then
                mDiasTrabajados = 6
            End If

            ' Both fields are written so that later sums reading either Cap1 or Total see the same
            ' value.
            myCONCEPTOS.Item("DIAST").Cap1 = mDiasTrabajados
            myCONCEPTOS.Item("DIAST").Total = mDiasTrabajados
        Catch ex As Exception
            ' The exception is not rethrown; any field already written before the failure keeps
            ' its value.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as c_DIAST_DiasIncapacidadRT, but counts type 'O' rows in gdtFALTAS (keyed by
    ''' cve146 and dated by fha194) and uses TipoCorteAusentismo for the window.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            ' In this single-line If both statements after Then, including Exit Function, run only
            ' when the concept is captured.
            If myCONCEPTOS.Item("DIASO").Capturado Then myCONCEPTOS.Item("DIASO").Total = myCONCEPTOS.Item("DIASO").Cap1 : Exit Function

            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            Dim mstrFILTRO As String = "(cve146='" & myTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"

            Dim drTMP() As DataRow = gdtFALTAS.Select(mstrFILTRO)

            mDiasTrabajados = drTMP.Length

            ' Same cap of 6 for payroll type "1" as in the other absence counters.
            If myTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasTrabajados > 6 Then
                mDiasTrabajados = 6
            End If

            myCONCEPTOS.Item("DIASO").Cap1 = mDiasTrabajados
            myCONCEPTOS.Item("DIASO").Total = mDiasTrabajados
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS into DIASP, following the same capture check, window and
    ''' cap of 6 as c_DIASO_DiasPermisoSolidario.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            If myCONCEPTOS.Item("DIASP").Capturado Then myCONCEPTOS.Item("DIASP").Total = myCONCEPTOS.Item("DIASP").Cap1 : Exit Function

            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            Dim mstrFILTRO As String = "(cve146='" & myTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"

            Dim drTMP() As DataRow = gdtFALTAS.Select(mstrFILTRO)

            mDiasTrabajados = drTMP.Length

            If myTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasTrabajados > 6 Then
                mDiasTrabajados = 6
            End If

            myCONCEPTOS.Item("DIASP").Cap1 = mDiasTrabajados
            myCONCEPTOS.Item("DIASP").Total = mDiasTrabajados
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'R' rows in gdtFALTAS into DIASR, with the same capture check, window and cap of
    ''' 6.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            If myCONCEPTOS.Item("DIASR").Capturado Then myCONCEPTOS.Item("DIASR").Total = myCONCEPTOS.Item("DIASR").Cap1 : Exit Function

            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            Dim mstrFILTRO As String = "(cve146='" & myTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"

            Dim drTMP() As DataRow = gdtFALTAS.Select(mstrFILTRO)

            mDiasTrabajados = drTMP.Length

            ' A worker with 7 such rows on a type "1" payroll ends with 6 in both Cap1 and Total.
            If myTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasTrabajados > 6 Then
                mDiasTrabajados = 6
            End If

            myCONCEPTOS.Item("DIASR").Cap1 = mDiasTrabajados
            myCONCEPTOS.Item("DIASR").Total = mDiasTrabajados
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'S' rows in gdtFALTAS into DIASS, with the same capture check, window and cap of
    ''' 6.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            If myCONCEPTOS.Item("DIASS").Capturado Then myCONCEPTOS.Item("DIASS").Total = myCONCEPTOS.Item("DIASS").Cap1 : Exit Function

            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            Dim mstrFILTRO As String = "(cve146='" & myTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"

            Dim drTMP() As DataRow = gdtFALTAS.Select(mstrFILTRO)

            mDiasTrabajados = drTMP.Length

            If myTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasTrabajados > 6 Then
                mDiasTrabajados = 6
            End If

            ' DAUS and DNOM read this value later, so this counter must run before them.
            myCONCEPTOS.Item("DIASS").Cap1 = mDiasTrabajados
            myCONCEPTOS.Item("DIASS").Total = mDiasTrabajados
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums five absence concepts into DAUS; it has no capture check, so any manual DAUS value is
    ''' overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            ' Reads DIASF, DIASO, DIASP, DIASR and DIASS, so those must already be filled, e.g. 1
            ' + 0 + 2 + 0 + 1 gives 4; DIAST is not part of this sum.
            myCONCEPTOS.Item("DAUS").Cap1 = myCONCEPTOS.Item("DIASF").Cap1 + myCONCEPTOS.Item("DIASO").Cap1 + myCONCEPTOS.Item("DIASP").Cap1 + myCONCEPTOS.Item("DIASR").Cap1 + myCONCEPTOS.Item("DIASS").Cap1
            ' Total is summed separately from Cap1 because captured concepts may hold different
            ' values in the two fields.
            myCONCEPTOS.Item("DAUS").Total = myCONCEPTOS.Item("DIASF").Total + myCONCEPTOS.Item("DIASO").Total + myCONCEPTOS.Item("DIASP").Total + myCONCEPTOS.Item("DIASR").Total + myCONCEPTOS.Item("DIASS").Total
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'C' rows in gdtAUSENTISMOSc into DIASC; unlike the gdtFALTAS counters there is
    ''' no cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            If myCONCEPTOS.Item("DIASC").Capturado Then myCONCEPTOS.Item("DIASC").Total = myCONCEPTOS.Item("DIASC").Cap1 : Exit Function

            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            Dim mstrFILTRO As String = "(cve146='" & myTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"

            Dim drTMP() As DataRow = gdtAUSENTISMOSc.Select(mstrFILTRO)

            mDiasTrabajados = drTMP.Length

            ' Only Total is written here; Cap1 keeps whatever it held before, so readers of DIASC
            ' should use Total.
            myCONCEPTOS.Item("DIASC").Total = mDiasTrabajados
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc into DDESC Total, with no cap and without touching
    ''' Cap1.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            If myCONCEPTOS.Item("DDESC").Capturado Then myCONCEPTOS.Item("DDESC").Total = myCONCEPTOS.Item("DDESC").Cap1 : Exit Function

            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            Dim mstrFILTRO As String = "(cve146='" & myTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"

            Dim drTMP() As DataRow = gdtAUSENTISMOSc.Select(mstrFILTRO)

            mDiasTrabajados = drTMP.Length

            myCONCEPTOS.Item("DDESC").Total = mDiasTrabajados
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'X' rows in gdtAUSENTISMOSc into DIASX Total, with no cap and without touching
    ''' Cap1.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            If myCONCEPTOS.Item("DIASX").Capturado Then myCONCEPTOS.Item("DIASX").Total = myCONCEPTOS.Item("DIASX").Cap1 : Exit Function

            If Not gPARAMS02.PagoVigencia = "NO" Then Exit Function

            If gPARAMS02.TipoCorteAusentismo = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If

            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If

            Dim mstrFILTRO As String = "(cve146='" & myTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"

            Dim drTMP() As DataRow = gdtAUSENTISMOSc.Select(mstrFILTRO)

            mDiasTrabajados = drTMP.Length

            myCONCEPTOS.Item("DIASX").Total = mDiasTrabajados
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DVAC Total from gdtVACACIONES; it has no capture check and no PagoVigencia check, so
    ''' it runs under every setting and overwrites any manual Total.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim myPERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasTrabajados As Integer = 0
            Dim dFechaInicial As Date, dFechaFinal As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                dFechaInicial = myPERIODO.FechaCorteInicial
                dFechaFinal = myPERIODO.FechaCorteFinal
            Else
                dFechaInicial = myPERIODO.FechaInicial
                dFechaFinal = myPERIODO.FechaFinal
            End If


            If myTRABAJADOR.FechaUltimoMov >= dFechaInicial And myTRABAJADOR.FechaUltimoMov <= dFechaFinal Then
                dFechaInicial = myTRABAJADOR.FechaUltimoMov
            End If


            ' The filter holds only the worker key, so the count is every vacation row for the
            ' worker with no date or type condition.
            Dim mstrFILTRO As String = "(clave_trabajador='" & myTRABAJADOR.Clave.Trim & "')"


            Dim drTMP() As DataRow = gdtVACACIONES.Select(mstrFILTRO)

            mDiasTrabajados = drTMP.Length

            myCONCEPTOS.Item("DVAC").Total = mDiasTrabajados
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes payroll days (DNOM) from the worker's worked days, SEPD and the already filled
    ''' vacation and paid-leave concepts, then syncs the absence concepts' Cap1 and rebuilds DAUS;
    ''' it must run after those concepts are filled.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mANTESNOM, mTOTALAUS, mDIASNOM As Double
        mANTESNOM = 0
        mTOTALAUS = 0
        mDIASNOM = 0
        Dim myCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim myPERIODO As CLS_PERIODO
        ' Declared before the Try so the Catch can show the worker key; it stays Nothing only if
        ' the failure happens before the assignment.
        Dim gTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            gTRABAJADOR = mTRABAJADOR
            myPERIODO = mPERIODO
            myCONCEPTOS = mCONCEPTOS
            ' A captured DNOM also sets DVIG Total to the same entered value and skips all
            ' derivation.
            If myCONCEPTOS.Item("DNOM").Capturado Then
                myCONCEPTOS.Item("DNOM").Total = myCONCEPTOS.Item("DNOM").Cap1
                myCONCEPTOS.Item("DVIG").Total = myCONCEPTOS.Item("DNOM").Cap1

            Else
                ' With "SI" both subtracted terms are still 0, so DNOM = DiasTrabajados - DVAC +
                ' SEPD, e.g. 15 - 2 + 0 = 13.
                If gPARAMS02.PagoVigencia = "SI" Then

                    myCONCEPTOS.Item("DNOM").Total = gTRABAJADOR.DiasTrabajados - myCONCEPTOS.Item("DVAC").Total
                    mDIASNOM = myCONCEPTOS.Item("DNOM").Total
                    myCONCEPTOS.Item("DNOM").Total = (mDIASNOM - (mANTESNOM + mTOTALAUS)) + myCONCEPTOS.Item("SEPD").Total
                Else
                    ' Any value other than "SI" lands here; for payroll type "1" with DVIG above 6
                    ' outside year end, the base is fixed at 6 + SEPD, e.g. DVIG 7 and SEPD 1 give
                    ' 7.
                    If gTRABAJADOR.ClaveTipoNomina.Trim = "1" And myCONCEPTOS.Item("DVIG").Total > 6 And Not myPERIODO.IsAnioFin Then
                        mDIASNOM = 6 + myCONCEPTOS.Item("SEPD").Total
                    Else
                        ' Otherwise the base is the worker's worked days plus SEPD.
                        mDIASNOM = gTRABAJADOR.DiasTrabajados + myCONCEPTOS.Item("SEPD").Total
                    End If
                    ''debe de plasmar los dias de vacaciones y de permiso con sueldo que se proporcionan

                    mANTESNOM = myCONCEPTOS.Item("DVAC").Total + myCONCEPTOS.Item("DIASC").Total
                    mTOTALAUS = myCONCEPTOS.Item("DIASF").Total + myCONCEPTOS.Item("DINCAP").Total + myCONCEPTOS.Item("DIASM").Total + myCONCEPTOS.Item("DIAST").Total + myCONCEPTOS.Item("DIASO").Total + myCONCEPTOS.Item("DIASP").Total + myCONCEPTOS.Item("DIASR").Total + myCONCEPTOS.Item("DIASS").Total
                    ' Vacation and paid-leave days come off the base, e.g. base 7, DVAC 1, DIASC 0
                    ' gives 6.
                    myCONCEPTOS.Item("DNOM").Total = mDIASNOM - mANTESNOM
                    ' The type "1" cap is applied again after the subtraction, since SEPD can push
                    ' the result above 6.
                    If gTRABAJADOR.ClaveTipoNomina.Trim = "1" And myCONCEPTOS.Item("DNOM").Total > 6 And Not myPERIODO.IsAnioFin Then
                        myCONCEPTOS.Item("DNOM").Total = 6
                    End If

                    ' Negative results, e.g. more vacation days than base days, are floored at 0.
                    If myCONCEPTOS.Item("DNOM").Total < 0 Then myCONCEPTOS.Item("DNOM").Total = 0

                    ' Copies each absence Total into its Cap1 so both fields agree before DAUS is
                    ' summed from them.
                    myCONCEPTOS.Item("DIASF").Cap1 = myCONCEPTOS.Item("DIASF").Total
                    myCONCEPTOS.Item("DINCAP").Cap1 = myCONCEPTOS.Item("DINCAP").Total
                    myCONCEPTOS.Item("DIASM").Cap1 = myCONCEPTOS.Item("DIASM").Total
                    myCONCEPTOS.Item("DIAST").Cap1 = myCONCEPTOS.Item("DIAST").Total
                    myCONCEPTOS.Item("DIASO").Cap1 = myCONCEPTOS.Item("DIASO").Total
                    myCONCEPTOS.Item("DIASP").Cap1 = myCONCEPTOS.Item("DIASP").Total
                    myCONCEPTOS.Item("DIASR").Cap1 = myCONCEPTOS.Item("DIASR").Total
                    myCONCEPTOS.Item("DIASS").Cap1 = myCONCEPTOS.Item("DIASS").Total

                    ' Same five-concept sum as c_DAUS_DiasDeAusentismos, repeated here so DAUS
                    ' stays current after the Cap1 sync.
                    myCONCEPTOS.Item("DAUS").Cap1 = myCONCEPTOS.Item("DIASF").Cap1 + myCONCEPTOS.Item("DIASO").Cap1 + myCONCEPTOS.Item("DIASP").Cap1 + myCONCEPTOS.Item("DIASR").Cap1 + myCONCEPTOS.Item("DIASS").Cap1
                    myCONCEPTOS.Item("DAUS").Total = myCONCEPTOS.Item("DIASF").Total + myCONCEPTOS.Item("DIASO").Total + myCONCEPTOS.Item("DIASP").Total + myCONCEPTOS.Item("DIASR").Total + myCONCEPTOS.Item("DIASS").Total
                    '<<<--- Pasa los dias de ausentismo a nomina
                    If gPARAMS02.PagoVigencia = "NO" And _
                    Not myPERIODO.TipoNomina.ToString.Trim = "3" Then
                    End If

                    ' Total is overwritten with a wider eight-concept sum that adds DINCAP, DIASM
                    ' and DIAST, so DAUS Cap1 and Total differ when those are nonzero, e.g. DIAST
                    ' 2 gives Cap1 4 and Total 6.
                    myCONCEPTOS.Item("DAUS").Total = myCONCEPTOS.Item("DIASF").Total + myCONCEPTOS.Item("DINCAP").Total + myCONCEPTOS.Item("DIASM").Total + _
                                                     myCONCEPTOS.Item("DIAST").Total + myCONCEPTOS.Item("DIASO").Total + myCONCEPTOS.Item("DIASP").Total + _
                                                     myCONCEPTOS.Item("DIASR").Total + myCONCEPTOS.Item("DIASS").Total
                    '>>>--- Pasa los dias de ausentismo a nomina
                End If
                ' Floors DNOM at 0 for both the "SI" path and the other path.
                If myCONCEPTOS.Item("DNOM").Total < 0 Then myCONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
