' Day-count formulas for one worker and one pay period. Each method fills a named concept in the
' shared concept collection with the number of matching rows found for the worker's key, within a
' date window, in one of three global DataTables. When a concept is flagged as captured, its
' entered Cap1 value is copied to Total and no lookup runs. Otherwise the window comes from either
' the period's cut-off dates or its regular dates, as a global setting chooses, and is moved
' forward to the worker's last movement date when that date falls inside it. The DAUS method only
' adds up five of these concepts, so those concepts must be filled first in the same collection.
Imports System.Math


Imports System.Data
Imports System.Data.SqlClient


Partial Public Class CLS_IXNOMEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "Formulas"

    ''' <summary>
    ''' Counts rows of tipo F in gdtFALTAS for the worker within the absence window and stores the
    ''' count in both Cap1 and Total of concept DIASF. Like every method here it is declared with no
    ''' return type and sets no return value, so callers get Nothing and the result travels only
    ''' through the concept collection.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Inside the With block, .Clave, .FechaUltimoMov and .ClaveTipoNomina all read from
            ' the worker passed in.
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                ' A captured concept keeps its entered Cap1 value. Total is made to mirror it and
                ' the table lookup is skipped, so a manual entry overrides the computed count.
                If pCONCEPTOS("DIASF").Capturado = True Then
                    pCONCEPTOS("DIASF").Total = pCONCEPTOS("DIASF").Cap1
                    Exit Function
                Else

                    ' When PagoVigencia is anything other than "NO", nothing is written, so DIASF
                    ' keeps whatever Cap1 and Total it already held.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' A TipoCorteAusentismo value of "A" selects the period's cut-off dates.
                        ' Any other value, including an empty one, uses the regular period dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        ' Both ends are inclusive. Example: a window of 01/03 to 15/03 with a last
                        ' movement on 10/03 becomes 10/03 to 15/03. A movement date before or
                        ' after the window leaves the window unchanged.
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        ' The filter matches the trimmed worker key and an inclusive date range
                        ' written as day/month/year text. The result is the number of matching
                        ' rows, not a sum of any column.
                        Dim miConsulta As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        Dim rowsINCAP() As DataRow = gdtFALTAS.Select(miConsulta)
                        Total = rowsINCAP.Length
                        ' For payroll type "1", the count is capped at 6. Example: 8 matching rows
                        ' give Cap1 = Total = 6, while 4 rows stay 4. Other payroll types are not
                        ' capped.
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If
                        ' Cap1 is written as well as Total, so the sums in
                        ' c_DAUS_DiasDeAusentismos see the computed value in both fields.
                        pCONCEPTOS("DIASF").Cap1 = Total
                        pCONCEPTOS("DIASF").Total = Total
                    End If

                End If
            End With
        Catch ex As Exception
            ' Errors are shown in a message box with the method name and then swallowed, so the
            ' calculation goes on with whatever values the concept holds at that point.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo PP in gdtAUSENTISMOSc, not gdtFALTAS, for the worker and stores the
    ''' count in Cap1 and Total of DPXP.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                If pCONCEPTOS("DPXP").Capturado = True Then
                    pCONCEPTOS("DPXP").Total = pCONCEPTOS("DPXP").Cap1
                    Exit Function
                Else
                    ' Unlike the other absence methods here, this one has no PagoVigencia check,
                    ' so the count is computed whatever that setting is.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = pPERIODO.FechaCorteInicial
                        FechaFinal = pPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = pPERIODO.FechaInicial
                        FechaFinal = pPERIODO.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                        FechaInicial = .FechaUltimoMov
                    End If
                    Dim miConsulta As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    Dim rowsINCAP() As DataRow = gdtAUSENTISMOSc.Select(miConsulta)
                    ' No six-day cap is applied to this concept, whatever the payroll type.
                    Total = rowsINCAP.Length
                    pCONCEPTOS("DPXP").Cap1 = Total
                    pCONCEPTOS("DPXP").Total = Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                If pCONCEPTOS("DINCAP").Capturado = True Then
                    pCONCEPTOS("DINCAP").Total = pCONCEPTOS("DINCAP").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' TipoCorteIncapacidades, not TipoCorteAusentismo, chooses between cut-off
                        ' and regular dates for the three disability methods. The disability and
                        ' absence families can therefore use different windows in the same period.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        ' This table is filtered on its CLAVE_TRABAJADOR and FECHA columns rather
                        ' than the cve146 and fha194 columns used for gdtFALTAS. The clasificacion
                        ' letter is the only difference among the three disability methods.
                        Dim miConsulta As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                        Dim rowsINCAP() As DataRow = gdtINCAPACIDADES.Select(miConsulta)
                        Total = rowsINCAP.Length
                        ' The same six-day cap for payroll type "1" applies here. Example: 9
                        ' disability rows are stored as 6.
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If
                        pCONCEPTOS("DINCAP").Cap1 = Total
                        pCONCEPTOS("DINCAP").Total = Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as c_DINCAP_DiasIncapacidadEG, counting disability rows whose clasificacion is M
    ''' into concept DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                If pCONCEPTOS("DIASM").Capturado = True Then
                    pCONCEPTOS("DIASM").Total = pCONCEPTOS("DIASM").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        ' The window start moves to the last movement date only when that date
                        ' lies inside the chosen window, both ends included.
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        Dim miConsulta As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                        Dim rowsINCAP() As DataRow = gdtINCAPACIDADES.Select(miConsulta)
                        Total = rowsINCAP.Length
                        ' Capped at 6 for payroll type "1", like the other disability counts.
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If
                        pCONCEPTOS("DIASM").Cap1 = Total
                        pCONCEPTOS("DIASM").Total = Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the other disability methods, counting rows whose clasificacion is T into
    ''' DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                If pCONCEPTOS("DIAST").Capturado = True Then
                    pCONCEPTOS("DIAST").Total = pCONCEPTOS("DIAST").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        ' Each of the three disability methods filters on a distinct clasificacion
                        ' letter, so a row in gdtINCAPACIDADES is counted by at most one of them.
                        ' Rows with other letters are counted by none of them.
                        Dim miConsulta As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                        Dim rowsINCAP() As DataRow = gdtINCAPACIDADES.Select(miConsulta)
                        Total = rowsINCAP.Length
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If

                        pCONCEPTOS("DIAST").Cap1 = Total
                        pCONCEPTOS("DIAST").Total = Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo O in gdtFALTAS into DIASO. It uses the same capture check, window rules
    ''' and six-day cap as DIASF, and is one of the five concepts summed into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                If pCONCEPTOS("DIASO").Capturado = True Then
                    pCONCEPTOS("DIASO").Total = pCONCEPTOS("DIASO").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        ' Same filter shape as DIASF with only the tipo letter changed. Because
                        ' the F, O, P, R and S methods each use a different letter, a row in
                        ' gdtFALTAS is counted by at most one of them.
                        Dim miConsulta As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                        Dim rowsINCAP() As DataRow = gdtFALTAS.Select(miConsulta)
                        Total = rowsINCAP.Length
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If
                        pCONCEPTOS("DIASO").Cap1 = Total
                        pCONCEPTOS("DIASO").Total = Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo P in gdtFALTAS into DIASP, with the same capture check, window rules and
    ''' six-day cap as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                ' A captured DIASP passes its entered Cap1 on as Total, and that is the value
                ' c_DAUS_DiasDeAusentismos later adds.
                If pCONCEPTOS("DIASP").Capturado = True Then
                    pCONCEPTOS("DIASP").Total = pCONCEPTOS("DIASP").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        Dim miConsulta As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                        Dim rowsINCAP() As DataRow = gdtFALTAS.Select(miConsulta)
                        Total = rowsINCAP.Length
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If
                        pCONCEPTOS("DIASP").Cap1 = Total
                        pCONCEPTOS("DIASP").Total = Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo R in gdtFALTAS into DIASR. As with the others, the stored value is a
    ''' number of entries within the window.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                If pCONCEPTOS("DIASR").Capturado = True Then
                    pCONCEPTOS("DIASR").Total = pCONCEPTOS("DIASR").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        ' Example: with regular dates 16/03 to 31/03 and a last movement on 20/03,
                        ' only rows dated 20/03 to 31/03 are counted.
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        Dim miConsulta As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                        Dim rowsINCAP() As DataRow = gdtFALTAS.Select(miConsulta)
                        Total = rowsINCAP.Length
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If
                        pCONCEPTOS("DIASR").Cap1 = Total
                        pCONCEPTOS("DIASR").Total = Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo S in gdtFALTAS into DIASS, the last of the five concepts summed by
    ''' c_DAUS_DiasDeAusentismos.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                If pCONCEPTOS("DIASS").Capturado = True Then
                    pCONCEPTOS("DIASS").Total = pCONCEPTOS("DIASS").Cap1
                    Exit Function
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        Dim miConsulta As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                        Dim rowsINCAP() As DataRow = gdtFALTAS.Select(miConsulta)
                        Total = rowsINCAP.Length
                        ' Per-concept cap for payroll type "1". Example: 7 rows are stored as 6.
                        If .ClaveTipoNomina.Trim = "1" And Total > 6 Then
                            Total = 6
                        End If
                        pCONCEPTOS("DIASS").Cap1 = Total
                        pCONCEPTOS("DIASS").Total = Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds five gdtFALTAS-based concepts into DAUS. It reads their stored values, so c_DIASF,
    ''' c_DIASO, c_DIASP, c_DIASR and c_DIASS must have filled them for this worker beforehand.
    ''' DPXP, DIASC and the disability concepts are not part of this sum.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                ' DAUS has no Capturado check, so whenever PagoVigencia is "NO", any entered DAUS
                ' value is overwritten by the sum. Otherwise DAUS is left as it was.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = pPERIODO.FechaCorteInicial
                        FechaFinal = pPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = pPERIODO.FechaInicial
                        FechaFinal = pPERIODO.FechaFinal
                    End If
                    If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                        FechaInicial = .FechaUltimoMov
                    End If
                    ' Cap1 and Total are summed separately. Example: DIASF 2, DIASO 0, DIASP 1,
                    ' DIASR 3 and DIASS 0 give 6 in each. The six-day cap applies to each concept
                    ' only, not to the sum, so a payroll type "1" worker can reach 30 here.
                    pCONCEPTOS("DAUS").Cap1 = pCONCEPTOS("DIASF").Cap1 + pCONCEPTOS("DIASO").Cap1 + pCONCEPTOS("DIASP").Cap1 + pCONCEPTOS("DIASR").Cap1 + pCONCEPTOS("DIASS").Cap1
                    pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts rows of tipo C in gdtAUSENTISMOSc into DIASC. Only Total is written, so Cap1 keeps
    ''' its prior value when the count is computed.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim pPERIODO As CLS_PERIODO = mPERIODO
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Total As Integer = 0
                If pCONCEPTOS("DIASC").Capturado = True Then
                    pCONCEPTOS("DIASC").Total = pCONCEPTOS("DIASC").Cap1
                    Exit Function
                Else
                    ' Unlike c_DPXP_DiasPermisoPaternidad, which reads the same table, this method
                    ' computes only when PagoVigencia is "NO".
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = pPERIODO.FechaCorteInicial
                            FechaFinal = pPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = pPERIODO.FechaInicial
                            FechaFinal = pPERIODO.FechaFinal
                        End If
                        If .FechaUltimoMov >= FechaInicial And .FechaUltimoMov <= FechaFinal Then
                            FechaInicial = .FechaUltimoMov
                        End If
                        Dim miConsulta As String = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format$(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format$(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                        Dim rowsINCAP() As DataRow = gdtAUSENTISMOSc.Select(miConsulta)
                        ' No six-day cap applies to this concept, whatever the payroll type.
                        Total = rowsINCAP.Length
                        pCONCEPTOS("DIASC").Total = Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


#End Region

End Class
