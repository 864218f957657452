' Computes day counts for a worker's absence, leave, vacation and payroll-day concepts in a
' payroll run, and writes each result into the Total, and sometimes the Cap1, of a named item in
' the concept collection. Most methods follow one pattern. A manually captured value wins.
' Otherwise, when PagoVigencia is "NO", the method picks a date window from the period, moves the
' window's start to the worker's last movement date when that date falls inside it, and counts
' matching rows in a global in-memory DataTable. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina
' only read values already stored on other concept items, so the counting methods must run before
' them within the same worker's calculation.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.Data
Imports LORVAVEX.Core
Imports LORVAVEX.ESPIRIT.ModIncidencias
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_RELOJ

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's rows of type 'O' in gdtFALTAS inside the window and stores the count in
    ''' both Cap1 and Total of DIASO. The caller reads the result from the concept item, not from
    ''' the function's return value.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            ' When the concept was entered by hand, its Cap1 is copied to Total and no table
            ' lookup is done, so the counted value never overwrites a captured one.
            If lCONCEPTOS.Item("DIASO").Capturado Then
                lCONCEPTOS.Item("DIASO").Total = lCONCEPTOS.Item("DIASO").Cap1
            Else
                ' For any PagoVigencia value other than "NO", a non-captured DIASO is left with
                ' whatever Total and Cap1 it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    ' A TipoCorteAusentismo of "A" uses the period's cut-off dates instead of its
                    ' calendar dates. Both ends of the window come from the same pair, so the
                    ' window is never mixed.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    ' A worker whose last movement date lies inside the window is only counted
                    ' from that date on. For example, with a window of 01/03 to 07/03 and a
                    ' movement on 04/03, only rows dated 04/03 to 07/03 count. A movement date
                    ' outside the window leaves it unchanged.
                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    ' Doubling single quotes in the worker key keeps a key that contains an
                    ' apostrophe from ending the string literal in the DataTable filter
                    ' expression. Both date bounds are inclusive and are written as dd/MM/yyyy
                    ' text.
                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='O')"
                    ' Each matching row adds one to the count, so two rows on the same date count
                    ' as two days.
                    mRegistros = gdtFALTAS.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    ' Workers whose payroll type key is "1" are capped at 6. For example, 8
                    ' matching rows give 6, while 5 rows stay 5. Other payroll types keep the full
                    ' count.
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
                    ' Cap1 is set to the computed count as well as Total, so later readers of
                    ' Cap1, such as c_DAUS_DiasDeAusentismos, see the counted value.
                    lCONCEPTOS.Item("DIASO").Cap1 = lCantidad
                    lCONCEPTOS.Item("DIASO").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a missing concept key or a missing table column, is
            ' reported in a message box and swallowed. The payroll run continues, and the concept
            ' keeps any values assigned before the failure.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same logic as c_DIASO_DiasPermisoSinSueldo's sibling for DIASO, but it counts gdtFALTAS rows
    ''' of type 'P' into DIASP. It applies the same window narrowing and the cap of 6 for payroll
    ''' type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DIASP").Capturado Then
                lCONCEPTOS.Item("DIASP").Total = lCONCEPTOS.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='P')"
                    mRegistros = gdtFALTAS.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
                    lCONCEPTOS.Item("DIASP").Cap1 = lCantidad
                    lCONCEPTOS.Item("DIASP").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'R' into DIASR, with the same captured-value override,
    ''' PagoVigencia gate, window narrowing and cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DIASR").Capturado Then
                lCONCEPTOS.Item("DIASR").Total = lCONCEPTOS.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='R')"
                    mRegistros = gdtFALTAS.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
                    lCONCEPTOS.Item("DIASR").Cap1 = lCantidad
                    lCONCEPTOS.Item("DIASR").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'S' into DIASS, following the same sequence as the other
    ''' gdtFALTAS counters. Its Total is one of the terms that c_DNOM_DiasDeNomina subtracts from
    ''' payroll days.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DIASS").Capturado Then
                lCONCEPTOS.Item("DIASS").Total = lCONCEPTOS.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='S')"
                    mRegistros = gdtFALTAS.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
                    lCONCEPTOS.Item("DIASS").Cap1 = lCantidad
                    lCONCEPTOS.Item("DIASS").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of type 'K' into DMAT. Unlike the DIASO to DIASS counters, it reads from
    ''' gdtAUSENTISMOSc, although it uses the same column names and the same cap of 6.
    ''' </summary>
    Public Overridable Function c_DMAT_DiasMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DMAT").Capturado Then
                lCONCEPTOS.Item("DMAT").Total = lCONCEPTOS.Item("DMAT").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='K')"
                    ' gdtAUSENTISMOSc must contain the cve146, fha194 and tipo columns. Otherwise
                    ' Select throws, and the catch block shows the error.
                    mRegistros = gdtAUSENTISMOSc.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
                    lCONCEPTOS.Item("DMAT").Cap1 = lCantidad
                    lCONCEPTOS.Item("DMAT").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DMAT_DiasMatrimonio : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'Z' into DDEF, with the same override, gate, window and
    ''' cap rules as DMAT.
    ''' </summary>
    Public Overridable Function c_DDEF_DiasDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DDEF").Capturado Then
                lCONCEPTOS.Item("DDEF").Total = lCONCEPTOS.Item("DDEF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='Z')"
                    mRegistros = gdtAUSENTISMOSc.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    If lTRABAJADOR.ClaveTipoNomina.Trim = "1" And lCantidad > 6 Then lCantidad = 6
                    lCONCEPTOS.Item("DDEF").Cap1 = lCantidad
                    lCONCEPTOS.Item("DDEF").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDEF_DiasDefunsion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the five absence concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS. There is no
    ''' table lookup and no captured-value check, so any value typed into DAUS is replaced whenever
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPERIODO As CLS_PERIODO
        Dim lCantidad As Integer
        Dim sCriterio As String
        Dim mRegistros() As DataRow

        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO

            lCantidad = 0
            ' When PagoVigencia is not "NO", DAUS is not touched here.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim lInicial As DateTime
                Dim lFinal As DateTime
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    lInicial = lPERIODO.FechaCorteInicial
                    lFinal = lPERIODO.FechaCorteFinal
                Else
                    lInicial = lPERIODO.FechaInicial
                    lFinal = lPERIODO.FechaFinal
                End If

                If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                    lInicial = lTRABAJADOR.FechaUltimoMov
                End If

                ' The Cap1 sum and the Total sum are kept separate because a captured concept may
                ' differ between the two. For example, DIASO Cap1 2 and Total 2 plus DIASF Cap1 1
                ' and Total 1 give 3 for both sums. The addends must already hold their final
                ' values, so the individual day counters have to run first.
                lCONCEPTOS.Item("DAUS").Cap1 = lCONCEPTOS.Item("DIASF").Cap1 + _
                                                 lCONCEPTOS.Item("DIASO").Cap1 + _
                                                 lCONCEPTOS.Item("DIASP").Cap1 + _
                                                 lCONCEPTOS.Item("DIASR").Cap1 + _
                                                 lCONCEPTOS.Item("DIASS").Cap1
                ' DIASF is read here but is not computed in this class. Its Total must have been
                ' set elsewhere before this method runs.
                lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DIASF").Total + _
                                                 lCONCEPTOS.Item("DIASO").Total + _
                                                 lCONCEPTOS.Item("DIASP").Total + _
                                                 lCONCEPTOS.Item("DIASR").Total + _
                                                 lCONCEPTOS.Item("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'C' into DIASC, with no cap of 6. c_DNOM_DiasDeNomina
    ''' treats this count like vacation days.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DIASC").Capturado Then
                lCONCEPTOS.Item("DIASC").Total = lCONCEPTOS.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='C')"
                    mRegistros = gdtAUSENTISMOSc.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    ' Only Total is written. Cap1 keeps its previous value, unlike the capped
                    ' counters above.
                    lCONCEPTOS.Item("DIASC").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'D' into DDESC. It uses the same window rules, writes
    ''' only Total and applies no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DDESC").Capturado Then
                lCONCEPTOS.Item("DDESC").Total = lCONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='D')"
                    mRegistros = gdtAUSENTISMOSc.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    lCONCEPTOS.Item("DDESC").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'X' into DIASX. It writes only Total and applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DIASX").Capturado Then
                lCONCEPTOS.Item("DIASX").Total = lCONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sCriterio As String
                    Dim mRegistros() As DataRow
                    Dim lInicial As DateTime
                    Dim lFinal As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        lInicial = lPERIODO.FechaCorteInicial
                        lFinal = lPERIODO.FechaCorteFinal
                    Else
                        lInicial = lPERIODO.FechaInicial
                        lFinal = lPERIODO.FechaFinal
                    End If

                    If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                        lInicial = lTRABAJADOR.FechaUltimoMov
                    End If

                    sCriterio = "(cve146='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                                   "and (fha194>='" & Format(lInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                                   "and (tipo ='X')"
                    mRegistros = gdtAUSENTISMOSc.Select(sCriterio)
                    lCantidad = mRegistros.Length
                    lCONCEPTOS.Item("DIASX").Total = lCantidad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days for DVAC. There is no PagoVigencia gate, so the count runs under both
    ''' payment modes, and c_DNOM_DiasDeNomina depends on that.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            Dim lCantidad As Integer = 0
            If lCONCEPTOS.Item("DVAC").Capturado Then
                lCONCEPTOS.Item("DVAC").Total = lCONCEPTOS.Item("DVAC").Cap1
            Else
                Dim sCriterio As String
                Dim mRegistros() As DataRow
                Dim lInicial As DateTime
                Dim lFinal As DateTime
                ' The window here follows TipoCorteVacaciones, not TipoCorteAusentismo, so
                ' vacations and absences can be cut on different date pairs within the same
                ' period.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    lInicial = lPERIODO.FechaCorteInicial
                    lFinal = lPERIODO.FechaCorteFinal
                Else
                    lInicial = lPERIODO.FechaInicial
                    lFinal = lPERIODO.FechaFinal
                End If

                If lTRABAJADOR.FechaUltimoMov >= lInicial And lTRABAJADOR.FechaUltimoMov <= lFinal Then
                    lInicial = lTRABAJADOR.FechaUltimoMov
                End If

                ' gdtVACACIONES uses its own column names, CLAVE_TRABAJADOR, FECHA and
                ' CLAVE_AUSENTISMO, and only rows whose absence key is 'V' are counted. The same
                ' quote doubling and inclusive dd/MM/yyyy bounds apply.
                sCriterio = "(CLAVE_TRABAJADOR='" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "') " & _
                               "and (FECHA>='" & Format(lInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFinal, "dd/MM/yyyy") & "') " & _
                               "and (CLAVE_AUSENTISMO ='V')"
                mRegistros = gdtVACACIONES.Select(sCriterio)
                lCantidad = mRegistros.Length
                lCONCEPTOS.Item("DVAC").Total = lCantidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payable days (DNOM) from days worked, vacation and absence concepts. Every
    ''' concept it reads must already be computed for this worker. Unlike the counters, it is not
    ''' Overridable.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lDIASTRABAJANDO As Double = 0
        Dim lDIASDEVACACIONES As Double = 0
        Dim lDIASDEAUSENTISMOS As Double = 0

        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            ' A captured DNOM takes priority. Its Cap1 also becomes DVIG's Total, which keeps the
            ' validity days equal to the payroll days.
            If lCONCEPTOS.Item("DNOM").Capturado Then
                lCONCEPTOS.Item("DNOM").Total = lCONCEPTOS.Item("DNOM").Cap1
                lCONCEPTOS.Item("DVIG").Total = lCONCEPTOS.Item("DNOM").Cap1
            Else
                ' When only DVIG was captured, DNOM copies DVIG.Total rather than DVIG.Cap1, so
                ' DVIG's Total must already have been filled from its Cap1 before this runs.
                If lCONCEPTOS.Item("DVIG").Capturado Then
                    lCONCEPTOS.Item("DNOM").Total = lCONCEPTOS.Item("DVIG").Total
                Else
                    'Pago por vigencia=Si
                    'Los días de nómina son los mismos que los días trabajados menos los días de vacaciones
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' In validity-based payment, vacation days come out of the worker's days
                        ' worked first. For example, 7 worked days minus 2 vacation days gives 5.
                        lCONCEPTOS.Item("DNOM").Total = lTRABAJADOR.DiasTrabajados - lCONCEPTOS.Item("DVAC").Total
                        lDIASTRABAJANDO = lCONCEPTOS.Item("DNOM").Total
                        ' Adds SEPD's Total to the result of the previous step. In this branch,
                        ' both accumulators still hold 0. Continuing the example with SEPD at 1, 5
                        ' - 0 + 1 gives 6.
                        lCONCEPTOS.Item("DNOM").Total = lDIASTRABAJANDO - (lDIASDEVACACIONES + lDIASDEAUSENTISMOS) + lCONCEPTOS.Item("SEPD").Total
                    Else
                        ' Outside validity-based payment, SEPD is added to days worked before any
                        ' subtraction. For example, 7 worked days plus 0 gives 7.
                        lDIASTRABAJANDO = lTRABAJADOR.DiasTrabajados + lCONCEPTOS.Item("SEPD").Total
                        ' Permission-with-pay days (DIASC) are grouped with vacations and
                        ' subtracted with them. For example, DVAC 1 plus DIASC 1 gives 2.
                        lDIASDEVACACIONES = lCONCEPTOS.Item("DVAC").Total + lCONCEPTOS.Item("DIASC").Total
                        ' This sum covers the same eight concepts later totalled into DAUS. DNOM
                        ' is reduced through DAUS, not through this variable.
                        lDIASDEAUSENTISMOS = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DINCAP").Total + _
                                             lCONCEPTOS.Item("DIASM").Total + lCONCEPTOS.Item("DIAST").Total + _
                                             lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + _
                                             lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total

                        ' Continuing the example, 7 - 2 gives 5 days before the category cap and
                        ' before absences are removed.
                        lCONCEPTOS.Item("DNOM").Total = lDIASTRABAJANDO - lDIASDEVACACIONES
                        ' A period category whose first character is "S" allows at most 6 payroll
                        ' days. The cap is applied before absences are subtracted, so 8 days would
                        ' become 6 and then drop further.
                        If Mid(lPERIODO.Categoria, 1, 1) = "S" And lCONCEPTOS.Item("DNOM").Total > 6 Then lCONCEPTOS.Item("DNOM").Total = 6
                        ' Clamps the intermediate result at zero, so vacation days that exceed
                        ' days worked do not carry a negative value into the absence subtraction.
                        If lCONCEPTOS.Item("DNOM").Total < 0 Then lCONCEPTOS.Item("DNOM").Total = 0

                        ' Each absence concept's Cap1 is overwritten with its Total, so captured
                        ' and computed values agree afterwards. This discards any captured Cap1
                        ' that differed from Total.
                        lCONCEPTOS.Item("DIASF").Cap1 = lCONCEPTOS.Item("DIASF").Total
                        lCONCEPTOS.Item("DINCAP").Cap1 = lCONCEPTOS.Item("DINCAP").Total
                        lCONCEPTOS.Item("DIASM").Cap1 = lCONCEPTOS.Item("DIASM").Total
                        lCONCEPTOS.Item("DIAST").Cap1 = lCONCEPTOS.Item("DIAST").Total
                        lCONCEPTOS.Item("DIASO").Cap1 = lCONCEPTOS.Item("DIASO").Total
                        lCONCEPTOS.Item("DIASP").Cap1 = lCONCEPTOS.Item("DIASP").Total
                        lCONCEPTOS.Item("DIASR").Cap1 = lCONCEPTOS.Item("DIASR").Total
                        lCONCEPTOS.Item("DIASS").Cap1 = lCONCEPTOS.Item("DIASS").Total
                        ' The DAUS Cap1 sum here includes DINCAP, DIASM and DIAST, which
                        ' c_DAUS_DiasDeAusentismos leaves out. This method's result therefore
                        ' covers more concepts than that method's when both run.
                        lCONCEPTOS.Item("DAUS").Cap1 = lCONCEPTOS.Item("DINCAP").Cap1 + _
                                                        lCONCEPTOS.Item("DIASM").Cap1 + _
                                                        lCONCEPTOS.Item("DIAST").Cap1 + _
                                                        lCONCEPTOS.Item("DIASF").Cap1 + _
                                                        lCONCEPTOS.Item("DIASO").Cap1 + _
                                                        lCONCEPTOS.Item("DIASP").Cap1 + _
                                                        lCONCEPTOS.Item("DIASR").Cap1 + _
                                                        lCONCEPTOS.Item("DIASS").Cap1
                        lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DINCAP").Total + _
                                                        lCONCEPTOS.Item("DIASM").Total + _
                                                        lCONCEPTOS.Item("DIAST").Total + _
                                                        lCONCEPTOS.Item("DIASF").Total + _
                                                        lCONCEPTOS.Item("DIASO").Total + _
                                                        lCONCEPTOS.Item("DIASP").Total + _
                                                        lCONCEPTOS.Item("DIASR").Total + _
                                                        lCONCEPTOS.Item("DIASS").Total
                        lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DIASF").Total + _
                                                        lCONCEPTOS.Item("DINCAP").Total + _
                                                        lCONCEPTOS.Item("DIASM").Total + _
                                                        lCONCEPTOS.Item("DIAST").Total + _
                                                        lCONCEPTOS.Item("DIASO").Total + _
                                                        lCONCEPTOS.Item("DIASP").Total + _
                                                        lCONCEPTOS.Item("DIASR").Total + _
                                                        lCONCEPTOS.Item("DIASS").Total

                        ' Absences are subtracted last. Continuing the example with DIASF 1 and
                        ' DIASO 1, DAUS becomes 2 and DNOM goes from 5 to 3.
                        lCONCEPTOS.Item("DNOM").Total = lCONCEPTOS.Item("DNOM").Total - lCONCEPTOS.Item("DAUS").Total
                    End If
                End If
            End If
            ' A final clamp to zero applies to every branch, including the captured and DVIG
            ' paths, so DNOM never ends up negative even when the absence days exceed the
            ' remaining payroll days.
            If lCONCEPTOS.Item("DNOM").Total < 0 Then lCONCEPTOS.Item("DNOM").Total = 0
        Catch ex As Exception
            ' The message includes the worker's key, so the failing worker can be identified while
            ' the rest of the run continues.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


End Class
