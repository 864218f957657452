' Computes one worker's day-count payroll concepts for one period, writing each result into the
' concept collection entry with the matching code. Most counters share one pattern: if the concept
' was captured, they keep its manual Cap1 value. Otherwise they build a date window from the
' period and the worker's last movement date, count the worker's rows in a shared DataTable
' filtered by a type letter, and store that count. Totals written by the counters are read later:
' c_DAUS and c_DNOM combine them, and c_49 reads DNOM, so those three must run after the counters
' they read. Parameters come from gPARAMS02, and any exception is shown in a message box and
' swallowed, leaving the collection partly updated.
Option Strict Off
Option Explicit On

Imports system
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class CLS_CALDENOR2
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts incapacity rows of type 'I' and classification 'T' in gdtINCAPACIDADES for this
    ''' worker inside the incapacity window, and stores the count in both Cap1 and Total of DIAST.
    ''' It is declared without an As clause, so it returns Object and, never assigning a result,
    ''' returns Nothing; the work is done through the collection.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO


            Dim x As Integer = 0

            ' A captured concept keeps the manually entered Cap1: Total is copied from it and no
            ' rows are counted.
            With mxConceptos
                If .Item("DIAST").Capturado = True Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                    Exit Function
                End If

            End With

            ' Counting only happens when PagoVigencia is "NO"; with any other value DIAST is not
            ' touched here, so its Total stays whatever it held before the call.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                ' "A" selects the period's cutoff dates. Any other value uses the period's own
                ' start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                ' A last movement date inside the window moves the start forward, so days before
                ' it are not counted. For example, with a window of the 1st to the 15th and a
                ' movement on the 10th, only rows dated the 10th to the 15th match.
                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                ' DataTable.Select filter text: worker key trimmed, both window ends inclusive,
                ' with dates written as dd/MM/yyyy literals.
                mstrCriterio = "(CLAVE_TRABAJADOR='" & mxTrabajador.Clave.Trim & "')" & _
                           " and (FECHA>='" & Format(FechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                           " and (tipo ='I')" & _
                           " and (clasificacion = 'T')"

                dtrRows = gdtINCAPACIDADES.Select(mstrCriterio)
                ' The number of matching rows is taken as the number of days, with no check on the
                ' row contents.
                x = dtrRows.Length

                ' For a period category starting with "S" the count is capped at 6. For example, 8
                ' matching rows give 6.
                If Mid(mxPeriodo.Categoria, 1, 1) = "S" And x > 6 Then
                    x = 6 ' 6 Dias(0)
                End If

                ' For a period category starting with "Q", the count is capped at 15 only when the
                ' worker's CategoriaFactor is "C" and PagoConfianza is on. Other fortnightly
                ' workers keep the raw count.
                If Mid(mxPeriodo.Categoria, 1, 1) = "Q" And mxTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                    If x > 15 Then x = 15
                End If

                ' Both fields get the count, so later sums over either Cap1 or Total agree for
                ' this concept.
                mxConceptos.Item("DIAST").Cap1 = x
                mxConceptos.Item("DIAST").Total = x
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of type 'O' for this worker inside the absence window
    ''' (TipoCorteAusentismo) and stores the count in Cap1 and Total of DIASO. This table is
    ''' filtered by the cve146 and fha194 columns rather than CLAVE_TRABAJADOR and FECHA.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO


            Dim x As Integer = 0

            ' A captured value wins and stops the count, as in the other counters.
            With mxConceptos
                If .Item("DIASO").Capturado = True Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                    Exit Function
                End If

            End With

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                ' Absence counters use TipoCorteAusentismo, not the incapacity setting, to choose
                ' cutoff dates or period dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                ' Starting from the last movement date skips days before it when that date falls
                ' inside the window.
                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                mstrCriterio = "(cve146='" & mxTrabajador.Clave.Trim & "')" & _
                           " and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                           " and (tipo ='O')"

                dtrRows = gdtFALTAS.Select(mstrCriterio)
                x = dtrRows.Length


                ' The cap of 6 here depends on the worker's ClaveTipoNomina being "1", not on the
                ' period category used by c_DIAST.
                If mxTrabajador.ClaveTipoNomina.Trim = "1" And x > 6 Then
                    x = 6 ' 6 Dias(0)
                End If

                ' Setting Cap1 as well as Total lets c_DAUS, which sums both fields, see the same
                ' count.
                mxConceptos.Item("DIASO").Cap1 = x
                mxConceptos.Item("DIASO").Total = x

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same counting as c_DIASO, applied to gdtFALTAS rows of type 'P', with the result going to
    ''' DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO


            Dim x As Integer = 0

            With mxConceptos
                If .Item("DIASP").Capturado = True Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                    Exit Function
                End If

            End With

            ' With PagoVigencia other than "NO", DIASP is left unchanged.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                mstrCriterio = "(cve146='" & mxTrabajador.Clave.Trim & "')" & _
                           " and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                           " and (tipo ='P')"

                ' Only rows whose tipo is 'P' match, so rows counted by the other gdtFALTAS
                ' counters are not counted again here.
                dtrRows = gdtFALTAS.Select(mstrCriterio)
                x = dtrRows.Length


                ' For example, 9 rows for a worker with ClaveTipoNomina "1" give 6, while the same
                ' 9 rows for any other type stay 9.
                If mxTrabajador.ClaveTipoNomina.Trim = "1" And x > 6 Then
                    x = 6 ' 6 Dias(0)
                End If

                mxConceptos.Item("DIASP").Cap1 = x
                mxConceptos.Item("DIASP").Total = x


            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same counting as c_DIASO, applied to gdtFALTAS rows of type 'R', with the result going to
    ''' DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO


            Dim x As Integer = 0

            With mxConceptos
                If .Item("DIASR").Capturado = True Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                    Exit Function
                End If

            End With

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                ' The window rule is the same one the other absence counters use, so counts for
                ' the same worker cover the same dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                mstrCriterio = "(cve146='" & mxTrabajador.Clave.Trim & "')" & _
                           " and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                           " and (tipo ='R')"

                ' Each matching row adds one to DIASR; an empty result gives 0, and 0 is still
                ' written to both fields.
                dtrRows = gdtFALTAS.Select(mstrCriterio)
                x = dtrRows.Length

                If mxTrabajador.ClaveTipoNomina.Trim = "1" And x > 6 Then
                    x = 6 ' 6 Dias(0)
                End If

                mxConceptos.Item("DIASR").Cap1 = x
                mxConceptos.Item("DIASR").Total = x

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same counting as c_DIASO, applied to gdtFALTAS rows of type 'S', with the result going to
    ''' DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO


            Dim x As Integer = 0

            With mxConceptos
                If .Item("DIASS").Capturado = True Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                    Exit Function
                End If

            End With

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                mstrCriterio = "(cve146='" & mxTrabajador.Clave.Trim & "')" & _
                           " and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                           " and (tipo ='S')"

                dtrRows = gdtFALTAS.Select(mstrCriterio)
                x = dtrRows.Length

                ' Only ClaveTipoNomina "1" is capped; the comparison trims the key first, so
                ' padded values still match.
                If mxTrabajador.ClaveTipoNomina.Trim = "1" And x > 6 Then
                    x = 6 ' 6 Dias(0)
                End If


                mxConceptos.Item("DIASS").Cap1 = x
                mxConceptos.Item("DIASS").Total = x


            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the five gdtFALTAS counters (DIASF, DIASO, DIASP, DIASR, DIASS) into DAUS, field by
    ''' field. There is no captured check here, so DAUS is recomputed whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO


            Dim x As Integer = 0


            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                ' Reads the counters' stored values, so it must run after them. For example, F=1,
                ' O=0, P=2, R=0 and S=1 give 4 in both Cap1 and Total. c_DNOM's "NO" branch later
                ' overwrites DAUS with a wider sum that also includes DINCAP, DIASM and DIAST.
                mxConceptos.Item("DAUS").Cap1 = mxConceptos.Item("DIASF").Cap1 + mxConceptos.Item("DIASO").Cap1 + mxConceptos.Item("DIASP").Cap1 + mxConceptos.Item("DIASR").Cap1 + mxConceptos.Item("DIASS").Cap1
                mxConceptos.Item("DAUS").Total = mxConceptos.Item("DIASF").Total + mxConceptos.Item("DIASO").Total + mxConceptos.Item("DIASP").Total + mxConceptos.Item("DIASR").Total + mxConceptos.Item("DIASS").Total

            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'C' for this worker inside the absence window and writes
    ''' the count only to DIASC.Total, with no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO

            Dim x As Integer = 0

            With mxConceptos
                If .Item("DIASC").Capturado = True Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                    Exit Function
                End If

            End With

            ' Only computed when PagoVigencia is "NO". c_DNOM's "NO" branch subtracts this Total
            ' together with DVAC.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                mstrCriterio = "(cve146='" & mxTrabajador.Clave.Trim & "')" & _
                           " and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                           " and (tipo ='C')"

                ' This counter and the next two read gdtAUSENTISMOSc instead of gdtFALTAS, using
                ' the same column names.
                dtrRows = gdtAUSENTISMOSc.Select(mstrCriterio)
                x = dtrRows.Length

                ' Cap1 is not written, so a non-captured DIASC keeps whatever Cap1 it had and only
                ' Total reflects the count.
                mxConceptos.Item("DIASC").Total = x

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'D' for this worker inside the absence window and writes
    ''' the count to DDESC.Total only, with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO

            Dim x As Integer = 0

            With mxConceptos
                If .Item("DDESC").Capturado = True Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                    Exit Function
                End If

            End With

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                mstrCriterio = "(cve146='" & mxTrabajador.Clave.Trim & "')" & _
                           " and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                           " and (tipo ='D')"

                ' An empty selection gives 0 days.
                dtrRows = gdtAUSENTISMOSc.Select(mstrCriterio)
                x = dtrRows.Length

                mxConceptos.Item("DDESC").Total = x

            End If


        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type 'X' for this worker inside the absence window and writes
    ''' the count to DIASX.Total only, with no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO

            Dim x As Integer = 0

            With mxConceptos
                If .Item("DIASX").Capturado = True Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                    Exit Function
                End If

            End With

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mstrCriterio As String
                Dim dtrRows() As DataRow

                Dim FechaI, FechaF As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = mxPeriodo.FechaCorteInicial
                    FechaF = mxPeriodo.FechaCorteFinal
                Else
                    FechaI = mxPeriodo.FechaInicial
                    FechaF = mxPeriodo.FechaFinal
                End If

                If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                    FechaI = mxTrabajador.FechaUltimoMov
                End If

                mstrCriterio = "(cve146='" & mxTrabajador.Clave.Trim & "')" & _
                           " and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                           " and (tipo ='X')"

                ' Type 'X' rows are separate from the 'D' rows counted by c_DDESC, so a row adds
                ' to only one of the two.
                dtrRows = gdtAUSENTISMOSc.Select(mstrCriterio)
                x = dtrRows.Length

                mxConceptos.Item("DIASX").Total = x

            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' for this worker inside the vacation
    ''' window and writes the count to DVAC.Total. Unlike the other counters it runs whatever
    ''' PagoVigencia is set to. c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever runs
    ''' later decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mxPeriodo As CLS_PERIODO = mPERIODO


            Dim x As Integer = 0

            With mxConceptos
                If .Item("DVAC").Capturado = True Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                    Exit Function
                End If

            End With

            Dim mstrCriterio As String
            Dim dtrRows() As DataRow

            Dim FechaI, FechaF As Date

            ' The vacation window has its own setting, TipoCorteVacaciones, with the same "A"
            ' meaning: cutoff dates for "A", period dates otherwise.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaI = mxPeriodo.FechaCorteInicial
                FechaF = mxPeriodo.FechaCorteFinal
            Else
                FechaI = mxPeriodo.FechaInicial
                FechaF = mxPeriodo.FechaFinal
            End If

            ' As in the other counters, a last movement inside the window moves the start date
            ' forward.
            If mxTrabajador.FechaUltimoMov >= FechaI And mxTrabajador.FechaUltimoMov <= FechaF Then
                FechaI = mxTrabajador.FechaUltimoMov
            End If

            mstrCriterio = "(CLAVE_TRABAJADOR='" & mxTrabajador.Clave.Trim & "')" & _
                       " and (FECHA>='" & Format(FechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaF, "dd/MM/yyyy") & "')" & _
                       " and (CLAVE_AUSENTISMO ='V')"

            dtrRows = gdtVACACIONES.Select(mstrCriterio)
            x = dtrRows.Length


            ' Only Total is set; DVAC.Cap1 is left as it was.
            mxConceptos.Item("DVAC").Total = x


        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out payable days (DNOM) from the worker's DiasTrabajados and the day counters, in
    ''' order of priority. A captured DNOM wins; otherwise a captured DVIG is used; otherwise the
    ''' result is computed according to PagoVigencia. The result is never below 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the Catch can put the worker's key in the error message.
        Dim mxTrabajador As CLS_TRABAJADORc
        Try
            mxTrabajador = mTRABAJADOR
            Dim mxPeriodo As CLS_PERIODO = mPERIODO
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The three working values are Doubles and start at 0.
            Dim DTOT = 0.0, DEXC = 0.0, DAUS = 0.0

            With mxConceptos
                ' A captured DNOM also sets DVIG.Total, so both concepts report the manual value.
                If .Item("DNOM").Capturado = True Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    ' With DNOM not captured, a captured DVIG is used as it stands. Its Total is
                    ' copied rather than its Cap1.
                    If .Item("DVIG").Capturado = True Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else
                        ' "SI" branch: the days are worked days minus vacation days plus SEPD.
                        ' DAUS and DEXC are still 0 here, so the next step only adds SEPD. For
                        ' example, 15 worked days, 2 of vacation and SEPD 1 give 14.
                        If gPARAMS02.PagoVigencia = "SI" Then
                            .Item("DNOM").Total = (mxTrabajador.DiasTrabajados - .Item("DVAC").Total)
                            DTOT = .Item("DNOM").Total
                            .Item("DNOM").Total = DTOT - (DAUS + DEXC) + .Item("SEPD").Total
                        Else
                            ' "NO" branch: start from worked days plus SEPD, first subtract
                            ' paid-leave days (DVAC plus DIASC), then subtract the eight absence
                            ' and incapacity totals gathered in DAUS below.
                            DTOT = mxTrabajador.DiasTrabajados + .Item("SEPD").Total
                            DAUS = .Item("DVAC").Total + .Item("DIASC").Total
                            DEXC = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                                   .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            .Item("DNOM").Total = DTOT - DAUS
                            ' Clamped to 0 after the first subtraction, before the absences are
                            ' taken off.
                            If .Item("DNOM").Total < 0.0 Then .Item("DNOM").Total = 0.0

                            ' Cap1 of each absence concept is set to its Total, so a Cap1 that
                            ' only c_DIASC-style counters left unset cannot make DAUS.Cap1
                            ' disagree with DAUS.Total.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total

                            ' DAUS.Cap1 is rebuilt from the copied Cap1 values and replaces
                            ' whatever c_DAUS stored, now including DINCAP, DIASM and DIAST.
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + _
                                                 .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + _
                                                 .Item("DIASR").Cap1 + .Item("DIASS").Cap1

                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                                                  .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + _
                                                  .Item("DIASR").Total + .Item("DIASS").Total

                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                                                  .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total


                            ' Worked example: 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12.
                            ' With DIASF 1 and DIAST 2, DAUS is 3 and DNOM is 9.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                        End If
                    End If
                End If

                ' This final clamp applies to every branch, including captured DNOM and DVIG
                ' values, so a negative captured value becomes 0.
                If .Item("DNOM").Total < 0.0 Then .Item("DNOM").Total = 0.0

            End With


        Catch ex As Exception
            ' The message includes the trimmed worker key. It reads mxTrabajador, which holds the
            ' worker once the first line of the Try has run.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mxTrabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the totals of the listed perception concepts into concept 49 and copies the result, up to
    ''' the minimum wage or UMA times payable days, into EX49 as the exempt amount.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Working copies of the parameters. The loop below still walks mCONCEPTOS directly, which
        ' is the same collection as mxConceptos.
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxPeriodo As CLS_PERIODO = mPERIODO
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim sdo_minimo, prevision_social As Double
            Dim UMA As Double


            ' Days for the limit are payable days plus DPEND. The Double sum is converted to
            ' Integer by implicit rounding to the nearest even value, so 14.5 becomes 14 and 15.5
            ' becomes 16.
            Dim DIAS_PREVISION As Integer = mxConceptos.Item("DNOM").Total + mxConceptos.Item("DPEND").Total

            ' AplicaUma "SI" on concept 49 selects the daily UMA; any other value selects the
            ' minimum wage.
            sdo_minimo = IIf(mxConceptos.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The limit is the daily amount times the days, with the fraction cut off. For
            ' example, 100.5 × 15 = 1507.5 becomes 1507.
            prevision_social = sdo_minimo * DIAS_PREVISION
            prevision_social = Decimal.Truncate(prevision_social)

            ' Totals are added onto whatever 49.Total holds on entry, so another call in the same
            ' run adds the same amounts again.
            For Each oCon As CLS_CONCEPTO In mCONCEPTOS
                ' The leading and trailing commas make the match start and end at a key boundary,
                ' so key 4 searches for ",4," and hits neither "49," nor "14,". The list is also
                ' wrapped in commas with its blanks removed, so its last key needs no comma.
                Dim mstrConcepto As String = "," & oCon.Clave.Trim & ","
                ' InStr returns a position. "And" combines it bitwise with the Boolean (-1 when
                ' true, 0 when false), so the result is non-zero only when the key is listed and
                ' the concept is a perception "P".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", mstrConcepto) And oCon.TipoConcepto.Trim = "P" Then
                    mxConceptos.Item("49").Total += oCon.Total
                End If
            Next

            ' EX49 receives the 49 amount, up to the limit in prevision_social.
            mxConceptos.Item("EX49").Total = IIf(mxConceptos.Item("49").Total > prevision_social, prevision_social, mxConceptos.Item("49").Total)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets DVAC.Total from the worker's DiasVacaciones unless the concept was captured. The extra
    ''' collections (annual concepts, balances, overtime) are accepted but not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mDIAS_VACACIONES As Integer
        Dim x As Integer = 0
        Try
            Dim mxTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mxPeriodo As CLS_PERIODO = mPERIODO
            Dim mxConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mxConceptos
                ' A captured DVAC always ends the method. Its Total is overwritten only when Cap1
                ' is non-zero; a captured 0 leaves Total as it was.
                If .Item("DVAC").Capturado = True Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                    Exit Function
                End If
            End With


            ' Takes the vacation days already stored on the worker, not a table count as c_DVAC
            ' does.
            mDIAS_VACACIONES = mxTrabajador.DiasVacaciones

            ' Only positive values are written. Zero or negative leaves DVAC.Total unchanged, for
            ' example keeping a count set earlier by c_DVAC.
            If mDIAS_VACACIONES > 0 Then
                mxConceptos.Item("DVAC").Total = mDIAS_VACACIONES
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try


    End Function

End Class
