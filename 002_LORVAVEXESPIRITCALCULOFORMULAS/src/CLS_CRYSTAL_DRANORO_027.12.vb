' Computes day-count payroll concepts for one worker in one period by reading and writing entries
' of a shared concepts collection, looked up by key. Most counters follow one shape. If the
' concept is flagged Capturado, its Cap1 becomes its Total. Otherwise, when gPARAMS02.PagoVigencia
' is "NO", a date window is taken from the period, its start is moved to the worker's last
' movement date when that date falls inside, and the matching rows of a global table for that
' worker, window and type letter are counted. c_DAUS_DiasDeAusentismos, c_DNOM_DiasDeNomina and
' c_49_PREVISION_SOCIAL_ read Totals that other functions write, so they give correct figures only
' after those functions have run. Every function catches its own exceptions, shows a message box
' and leaves the collection as it was at the point of failure.
Option Explicit On

Partial Public Class CLS_CRYSTAL_DRANORO_027 : Implements I_FORMULARIO


    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES whose tipo is 'I' and clasificacion is 'T'. The window is
    ''' chosen by TipoCorteIncapacidades rather than TipoCorteAusentismo, and the worker and date
    ''' columns are CLAVE_TRABAJADOR and FECHA. The function sets no return value, so its result
    ''' exists only in the "DIAST" concept.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0

                ' A Capturado flag takes priority, and the table query is skipped. A captured Cap1
                ' of 0 therefore gives a Total of 0 even if matching rows exist.
                If ltCONCEPTOS.Item("DIAST").Capturado Then
                    ltCONCEPTOS.Item("DIAST").Total = ltCONCEPTOS.Item("DIAST").Cap1
                    Exit Function
                End If

                ' For any PagoVigencia value other than "NO", nothing is written, and DIAST keeps
                ' whatever Total it already held.
                If gPARAMS02.PagoVigencia = "NO" Then 'Si no aplica pago de Vigencia ,busco todos los DIAST en el periodo

                    Dim Fecha1, Fecha2 As Date
                    ' "A" selects the period's cut-off dates. Any other value falls back to the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        ' Only the start of the window moves. Example: with a window of
                        ' 01/03–15/03 and FechaUltimoMov 10/03, only 10/03–15/03 is searched. A
                        ' movement date outside the window leaves the window unchanged.
                        Fecha1 = .FechaUltimoMov
                    End If

                    ' The filter is a DataTable.Select expression with each value in single
                    ' quotes, the worker key trimmed and the dates written as dd/MM/yyyy. Each
                    ' matching row counts as one day, so two rows on the same date count as 2.
                    Dim lsCondicion As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and " & _
                                            "(FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='I') and " & _
                                            "(clasificacion = 'T')"
                    ' The count is the length of the returned row array. The global table must
                    ' already be loaded, because this method only filters it.
                    Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtINCAPACIDADES.Select(lsCondicion)
                    liCantidad = drwFALTAS.Length

                    'Si es Alcalde y E -> solo pagale 6 días de incapacidad
                    If Mid(cmBASE.Categoria, 1, 1) = "S" And liCantidad > 6 Then liCantidad = 6
                    ' A second cap applies when the category starts with "Q", CategoriaFactor is
                    ' "C" and PagoConfianza is set. Example: 20 rows become 15. The "S" and "Q"
                    ' prefixes exclude each other, so at most one of the two caps applies.
                    If Mid(cmBASE.Categoria, 1, 1) = "Q" And .CategoriaFactor = "C" And gPARAMS02.PagoConfianza And liCantidad > 15 Then liCantidad = 15

                    ' Cap1 and Total both receive the count. c_DAUS_DiasDeAusentismos sums Cap1,
                    ' and c_DNOM_DiasDeNomina later reads Total and copies it back into Cap1.
                    ltCONCEPTOS.Item("DIAST").Cap1 = liCantidad
                    ltCONCEPTOS.Item("DIAST").Total = liCantidad
                End If

            End With
        Catch ex As Exception
            ' On failure the method name and message are shown, and any concept already written
            ' stays as it is.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'O' for the worker. Here the worker column is cve146, the date
    ''' column is fha194 and the window switch is TipoCorteAusentismo. DIASP, DIASR and DIASS use
    ''' the same steps and differ only in the type letter and the concept key.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0

                ' When captured, the stored Cap1 is copied as is and the cap below is not applied.
                ' A captured 9 stays 9 even for payroll type "1".
                If ltCONCEPTOS.Item("DIASO").Capturado Then
                    ltCONCEPTOS.Item("DIASO").Total = ltCONCEPTOS.Item("DIASO").Cap1
                    Exit Function
                End If

                ' Any value other than "NO" leaves DIASO untouched.
                If gPARAMS02.PagoVigencia = "NO" Then 'Si no aplica pago de Vigencia ,busco todos los DIASO en el periodo

                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        Fecha1 = .FechaUltimoMov
                    End If

                    Dim lsCondicion As String = "(cve146='" & .Clave.Trim & "') and " & _
                                            "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='O')"
                    ' Rows are counted rather than summed, so each row of gdtFALTAS stands for one
                    ' day.
                    Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtFALTAS.Select(lsCondicion)
                    liCantidad = drwFALTAS.Length

                    ' Only a trimmed ClaveTipoNomina of "1" is capped. Example: 8 rows become 6.
                    ' Other payroll types keep the full count.
                    If .ClaveTipoNomina.Trim = "1" And liCantidad > 6 Then liCantidad = 6

                    ' Both fields are set, so c_DAUS_DiasDeAusentismos sees the capped value in
                    ' Cap1 and in Total.
                    ltCONCEPTOS.Item("DIASO").Cap1 = liCantidad
                    ltCONCEPTOS.Item("DIASO").Total = liCantidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the DIASO counter, but counts gdtFALTAS rows of tipo 'P' into "DIASP". That
    ''' includes the captured shortcut, the PagoVigencia gate and the cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0


                ' A captured DIASP bypasses both the query and the cap.
                If ltCONCEPTOS.Item("DIASP").Capturado Then
                    ltCONCEPTOS.Item("DIASP").Total = ltCONCEPTOS.Item("DIASP").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then 'Si no aplica pago de Vigencia ,busco todos los DIASP en el periodo

                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        Fecha1 = .FechaUltimoMov
                    End If

                    Dim lsCondicion As String = "(cve146='" & .Clave.Trim & "') and " & _
                                            "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='P')"
                    Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtFALTAS.Select(lsCondicion)
                    liCantidad = drwFALTAS.Length

                    ' Example: 7 type 'P' rows for payroll type "1" give 6. For type "2" they give
                    ' 7.
                    If .ClaveTipoNomina.Trim = "1" And liCantidad > 6 Then liCantidad = 6

                    ltCONCEPTOS.Item("DIASP").Cap1 = liCantidad
                    ltCONCEPTOS.Item("DIASP").Total = liCantidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same steps as the DIASO counter, counting gdtFALTAS rows of tipo 'R' into "DIASR".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0


                ' A captured DIASR bypasses both the query and the cap.
                If ltCONCEPTOS.Item("DIASR").Capturado Then
                    ltCONCEPTOS.Item("DIASR").Total = ltCONCEPTOS.Item("DIASR").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then 'Si no aplica pago de Vigencia ,busco todos los DIASR en el periodo

                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        Fecha1 = .FechaUltimoMov
                    End If
                    Dim lsCondicion As String = "(cve146='" & .Clave.Trim & "') and " & _
                                            "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='R')"
                    Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtFALTAS.Select(lsCondicion)
                    liCantidad = drwFALTAS.Length

                    ' The payroll-type cap also limits the count here, for example 10 rows become
                    ' 6.
                    If .ClaveTipoNomina.Trim = "1" And liCantidad > 6 Then liCantidad = 6

                    ltCONCEPTOS.Item("DIASR").Cap1 = liCantidad
                    ltCONCEPTOS.Item("DIASR").Total = liCantidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same steps as the DIASO counter, counting gdtFALTAS rows of tipo 'S' into "DIASS".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0

                ' A captured DIASS bypasses both the query and the cap.
                If ltCONCEPTOS.Item("DIASS").Capturado Then
                    ltCONCEPTOS.Item("DIASS").Total = ltCONCEPTOS.Item("DIASS").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then 'Si no aplica pago de Vigencia ,busco todos los DIASS en el periodo

                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        Fecha1 = .FechaUltimoMov
                    End If

                    Dim lsCondicion As String = "(cve146='" & .Clave.Trim & "') and " & _
                                            "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='S')"
                    Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtFALTAS.Select(lsCondicion)
                    liCantidad = drwFALTAS.Length

                    ' The cap works as in the other gdtFALTAS counters: only payroll type "1" is
                    ' limited to 6.
                    If .ClaveTipoNomina.Trim = "1" And liCantidad > 6 Then liCantidad = 6

                    ltCONCEPTOS.Item("DIASS").Cap1 = liCantidad
                    ltCONCEPTOS.Item("DIASS").Total = liCantidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Totals five absence concepts into "DAUS" and has no Capturado check of its own. It must run
    ''' after DIASF and the DIASO, DIASP, DIASR and DIASS counters. c_DNOM_DiasDeNomina recomputes
    ''' DAUS over a wider set of concepts in its last branch.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0


                ' Only runs when PagoVigencia is "NO"; any other value leaves DAUS as it was.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        Fecha1 = .FechaUltimoMov
                    End If

                    ' Cap1 and Total are summed separately. Example: DIASF 2, DIASO 1 and the
                    ' other three 0 give 3 in each. DIASC, DINCAP and DIASM are not part of this
                    ' sum.
                    ltCONCEPTOS.Item("DAUS").Cap1 = ltCONCEPTOS.Item("DIASF").Cap1 + ltCONCEPTOS.Item("DIASO").Cap1 + ltCONCEPTOS.Item("DIASP").Cap1 + ltCONCEPTOS.Item("DIASR").Cap1 + ltCONCEPTOS.Item("DIASS").Cap1
                    ltCONCEPTOS.Item("DAUS").Total = ltCONCEPTOS.Item("DIASF").Total + ltCONCEPTOS.Item("DIASO").Total + ltCONCEPTOS.Item("DIASP").Total + ltCONCEPTOS.Item("DIASR").Total + ltCONCEPTOS.Item("DIASS").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'C' into "DIASC". Unlike the gdtFALTAS counters, it
    ''' writes only Total, leaves Cap1 alone and applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0

                ' A captured DIASC keeps its Cap1 as the Total.
                If ltCONCEPTOS.Item("DIASC").Capturado Then
                    ltCONCEPTOS.Item("DIASC").Total = ltCONCEPTOS.Item("DIASC").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then 'Si no aplica pago de Vigencia ,busco todos los DIASC en el periodo

                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        Fecha1 = .FechaUltimoMov
                    End If

                    Dim lsCondicion As String = "(cve146='" & .Clave.Trim & "') and " & _
                                            "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='C')"
                    Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(lsCondicion)
                    liCantidad = drwFALTAS.Length

                    ' c_DNOM_DiasDeNomina subtracts this Total from the calendar days, together
                    ' with DVAC.
                    ltCONCEPTOS.Item("DIASC").Total = liCantidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'D' into "DDESC" Total only, with the same window rules
    ''' and no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0

                ' A captured DDESC keeps its Cap1 as the Total and skips the query.
                If ltCONCEPTOS.Item("DDESC").Capturado Then
                    ltCONCEPTOS.Item("DDESC").Total = ltCONCEPTOS.Item("DDESC").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then 'Si no aplica pago de Vigencia ,busco todos los DDESC en el periodo

                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        Fecha1 = .FechaUltimoMov
                    End If

                    Dim lsCondicion As String = "(cve146='" & .Clave.Trim & "') and " & _
                                            "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='D')"
                    Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(lsCondicion)
                    liCantidad = drwFALTAS.Length

                    ' Only Total is written; Cap1 keeps whatever it held before.
                    ltCONCEPTOS.Item("DDESC").Total = liCantidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'X' into "DIASX" Total only, with the same window rules
    ''' and no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0

                ' A captured DIASX keeps its Cap1 as the Total and skips the query.
                If ltCONCEPTOS.Item("DIASX").Capturado Then
                    ltCONCEPTOS.Item("DIASX").Total = ltCONCEPTOS.Item("DIASX").Cap1
                    Exit Function
                End If

                If gPARAMS02.PagoVigencia = "NO" Then 'Si no aplica pago de Vigencia ,busco todos los DIASX en el periodo

                    Dim Fecha1, Fecha2 As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        Fecha1 = cmBASE.FechaCorteInicial
                        Fecha2 = cmBASE.FechaCorteFinal
                    Else
                        Fecha1 = cmBASE.FechaInicial
                        Fecha2 = cmBASE.FechaFinal
                    End If

                    'Si la FECHA DE ALTA o BAJA esta en este periodo
                    If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                        Fecha1 = .FechaUltimoMov
                    End If

                    Dim lsCondicion As String = "(cve146='" & .Clave.Trim & "') and " & _
                                            "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='X')"
                    Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtAUSENTISMOSc.Select(lsCondicion)
                    liCantidad = drwFALTAS.Length

                    ltCONCEPTOS.Item("DIASX").Total = liCantidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' into "DVAC" Total. It does not check
    ''' PagoVigencia, so it also runs when PagoVigencia is "SI". The window switch is
    ''' TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim ltCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim cmBASE As CLS_PERIODO = mPERIODO
                Dim liCantidad As Integer = 0

                ' A captured DVAC copies Cap1 even when it is 0. c_DIAS_DiasVacaciones ignores a
                ' captured 0, and whichever of the two runs later decides DVAC.
                If ltCONCEPTOS.Item("DVAC").Capturado Then
                    ltCONCEPTOS.Item("DVAC").Total = ltCONCEPTOS.Item("DVAC").Cap1
                    Exit Function
                End If

                Dim Fecha1, Fecha2 As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    Fecha1 = cmBASE.FechaCorteInicial
                    Fecha2 = cmBASE.FechaCorteFinal
                Else
                    Fecha1 = cmBASE.FechaInicial
                    Fecha2 = cmBASE.FechaFinal
                End If

                'Si la FECHA DE ALTA o BAJA esta en este periodo
                If .FechaUltimoMov >= Fecha1 And .FechaUltimoMov <= Fecha2 Then
                    Fecha1 = .FechaUltimoMov
                End If

                Dim lsCondicion As String = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and " & _
                                            "(FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                            "(CLAVE_AUSENTISMO ='V')"
                Dim drwFALTAS() As DataRow = MOD_TABLAS.gdtVACACIONES.Select(lsCondicion)
                liCantidad = drwFALTAS.Length

                ' c_DNOM_DiasDeNomina reads this Total in both the "SI" and the default branch.
                ltCONCEPTOS.Item("DVAC").Total = liCantidad

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes payable days in "DNOM" by picking the first branch that matches. The branches are:
    ''' DNOM captured, DVIG captured, PagoVigencia "SI", or the default, which subtracts absences.
    ''' The result is floored at 0 at the end. It reads Totals written by the counters and by
    ''' concepts computed elsewhere, so it must run after them.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gePersonal As CLS_TRABAJADORc = Nothing
        Dim cmBase As CLS_PERIODO
        Dim ltConceptos As CLS_COLLECTION_CONCEPTOS
        Dim Ausentismo As Double = 0 'Ausentismos que no se considerar para el neto
        Dim Ausentismo1 As Double = 0 'Ausentismos que no se considerar para el neto
        Dim DiasCalendario As Double = 0

        Try

            gePersonal = mTRABAJADOR
            cmBase = mPERIODO
            ltConceptos = mCONCEPTOS

            'PRIMERO REVISAMOS CUANTOS DIASNOM NOS PLANEARON
            If ltConceptos.Item("DNOM").Capturado Then
                ' A captured DNOM also overrides DVIG's Total with the same Cap1.
                ltConceptos.Item("DNOM").Total = ltConceptos.Item("DNOM").Cap1
                ltConceptos.Item("DVIG").Total = ltConceptos.Item("DNOM").Cap1

            ElseIf ltConceptos.Item("DVIG").Capturado Then
                ' DNOM copies DVIG's Total, not its Cap1, so DVIG's Total must already hold the
                ' value.
                ltConceptos.Item("DNOM").Total = ltConceptos.Item("DVIG").Total

            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' Vacation days are taken off the worked days first. Example: 15 worked days minus
                ' 3 of DVAC gives 12.
                ltConceptos.Item("DNOM").Total = gePersonal.DiasTrabajados - ltConceptos.Item("DVAC").Total 'Para la continuidad laboral
                DiasCalendario = ltConceptos.Item("DNOM").Total
                ' Both absence variables are still 0 in this branch, so the result is 12 plus
                ' SEPD's Total. With SEPD at 1 the result is 13.
                ltConceptos.Item("DNOM").Total = DiasCalendario - (Ausentismo + Ausentismo1) + ltConceptos.Item("SEPD").Total

            Else
                ' Any PagoVigencia other than "SI" lands here, including values that are neither
                ' "SI" nor "NO".
                DiasCalendario = gePersonal.DiasTrabajados + ltConceptos.Item("SEPD").Total
                ' DVAC and DIASC are removed from the calendar days before the other absences.
                Ausentismo = ltConceptos.Item("DVAC").Total + ltConceptos.Item("DIASC").Total 'no se pagan
                Ausentismo1 = ltConceptos.Item("DIASF").Total + ltConceptos.Item("DINCAP").Total + ltConceptos.Item("DIASM").Total + ltConceptos.Item("DIAST").Total +
                              ltConceptos.Item("DIASO").Total + ltConceptos.Item("DIASP").Total + ltConceptos.Item("DIASR").Total + ltConceptos.Item("DIASS").Total '(se pagan y se descuentan en ausentismo)

                ltConceptos.Item("DNOM").Total = DiasCalendario - Ausentismo

                ' This intermediate floor at 0 is applied before DAUS is subtracted, so a negative
                ' value here does not reduce the result further.
                If ltConceptos.Item("DNOM").Total < 0 Then ltConceptos.Item("DNOM").Total = 0

                ' Each absence Cap1 is made equal to its Total, so Cap1 matches what was deducted.
                ' This includes DIASF, DINCAP and DIASM, which the counters here do not set.
                ltConceptos.Item("DIASF").Cap1 = ltConceptos.Item("DIASF").Total
                ltConceptos.Item("DINCAP").Cap1 = ltConceptos.Item("DINCAP").Total
                ltConceptos.Item("DIASM").Cap1 = ltConceptos.Item("DIASM").Total
                ltConceptos.Item("DIAST").Cap1 = ltConceptos.Item("DIAST").Total
                ltConceptos.Item("DIASO").Cap1 = ltConceptos.Item("DIASO").Total
                ltConceptos.Item("DIASP").Cap1 = ltConceptos.Item("DIASP").Total
                ltConceptos.Item("DIASR").Cap1 = ltConceptos.Item("DIASR").Total
                ltConceptos.Item("DIASS").Cap1 = ltConceptos.Item("DIASS").Total
                ' DAUS is rebuilt from eight concepts, replacing the five-concept sum that
                ' c_DAUS_DiasDeAusentismos wrote.
                ltConceptos.Item("DAUS").Cap1 = ltConceptos.Item("DINCAP").Cap1 +
                ltConceptos.Item("DIASM").Cap1 + ltConceptos.Item("DIAST").Cap1 + ltConceptos.Item("DIASF").Cap1 +
                ltConceptos.Item("DIASO").Cap1 + ltConceptos.Item("DIASP").Cap1 + ltConceptos.Item("DIASR").Cap1 + ltConceptos.Item("DIASS").Cap1

                ltConceptos.Item("DAUS").Total = ltConceptos.Item("DINCAP").Total +
                ltConceptos.Item("DIASM").Total + ltConceptos.Item("DIAST").Total + ltConceptos.Item("DIASF").Total +
                ltConceptos.Item("DIASO").Total + ltConceptos.Item("DIASP").Total + ltConceptos.Item("DIASR").Total + ltConceptos.Item("DIASS").Total

                ltConceptos.Item("DAUS").Total = ltConceptos.Item("DIASF").Total + ltConceptos.Item("DINCAP").Total + ltConceptos.Item("DIASM").Total + ltConceptos.Item("DIAST").Total +
                ltConceptos.Item("DIASO").Total + ltConceptos.Item("DIASP").Total + ltConceptos.Item("DIASR").Total + ltConceptos.Item("DIASS").Total

                ' Example: 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12. Subtracting a DAUS
                ' of 3 gives 9.
                ltConceptos.Item("DNOM").Total = ltConceptos.Item("DNOM").Total - ltConceptos.Item("DAUS").Total


            End If
            ' This floor applies to every branch. Example: 5 minus 7 gives 0 rather than -2.
            If ltConceptos.Item("DNOM").Total < 0 Then ltConceptos.Item("DNOM").Total = 0


        Catch ex As Exception
            ' The worker's trimmed key is included so the message identifies which worker failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & gePersonal.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the Total of every concept listed in ConceptosPrevisionSocial with TipoConcepto "P"
    ''' into concept "49", then copies the result to "EX49".
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gePersonal As CLS_TRABAJADORc
        Dim cmBase As CLS_PERIODO
        Dim ltConceptos As CLS_COLLECTION_CONCEPTOS

        Dim SBS, SBSI As Double
        Dim IBP, IBPI As Double
        Dim DiasPrevSoc As Integer = 0
        Dim foo As CLS_CONCEPTO
        Dim cCoden As String

        Try
            gePersonal = mTRABAJADOR
            cmBase = mPERIODO
            ltConceptos = mCONCEPTOS


            ' The days are held in an Integer, so a fractional DNOM plus DPEND is rounded on
            ' assignment.
            DiasPrevSoc = ltConceptos.Item("DNOM").Total + ltConceptos.Item("DPEND").Total

            ' AplicaUma "SI" on concept 49 selects the daily UMA; any other value selects
            ' SalarioMinimoDf. IIf evaluates both parameter reads.
            SBS = IIf(ltConceptos.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            IBP = SBS * DiasPrevSoc
            ' Truncation drops the fraction toward zero. Example: 100.5 × 15 = 1507.5, which
            ' becomes 1507.
            IBP = Decimal.Truncate(IBP)
            'Buscamos los conceptos que nos aplican para Gravar
            For Each foo In mCONCEPTOS
                cCoden = foo.Clave.Trim & ","
                ' InStr gives the match position, and And with the Boolean acts as a logical test
                ' here, so any position above 0 with type P passes. The list is wrapped in commas
                ' and the key searched as ",key,", so only a whole listed key matches, the last one
                ' included: 9 does not match 49.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & cCoden) And foo.TipoConcepto.Trim = "P" Then
                    ' The loop adds to 49's existing Total instead of resetting it, so a value
                    ' already there is kept. Running the method twice counts each listed concept
                    ' twice.
                    ltConceptos.Item("49").Total += foo.Total
                End If
            Next

            ' EX49 receives the full accumulated 49 Total.
            ltConceptos.Item("EX49").Total = ltConceptos.Item("49").Total


        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC's Total from the captured Cap1 or from the worker's DiasVacaciones. Of its
    ''' parameters it reads only the worker and the concepts collection.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim gePersonal As CLS_TRABAJADORc
        Dim cmBase As CLS_PERIODO
        Dim ltConceptos As CLS_COLLECTION_CONCEPTOS

        Dim liDias As Integer = 0

        Try
            gePersonal = mTRABAJADOR
            cmBase = mPERIODO
            ltConceptos = mCONCEPTOS
            'Buscamos los dias de vacaciones
            If ltConceptos.Item("DVAC").Capturado Then
                ' A captured Cap1 of 0 leaves DVAC's Total unchanged instead of zeroing it.
                If ltConceptos.Item("DVAC").Cap1 <> 0 Then
                    ltConceptos.Item("DVAC").Total = ltConceptos.Item("DVAC").Cap1
                End If
            Else
                liDias = gePersonal.DiasVacaciones
                ' Zero or negative DiasVacaciones also leave the previous Total in place.
                If liDias > 0 Then ltConceptos.Item("DVAC").Total = liDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
