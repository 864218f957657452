' Computes one worker's day-count payroll concepts for a period, along with the social-welfare
' (previsión) concept and its capped exempt part. Most day-count methods follow the same path. A
' concept marked as captured keeps its manual Cap1. Otherwise they pick a date window from
' gPARAMS02 and the period, count the worker's matching rows in a global DataTable, and write that
' count into the concept. All methods share the oCONCEPTOS collection keyed by concept code, so
' the counting methods must run before c_DAUS and c_DNOM, and c_DNOM before c_49, which reads
' DNOM. Each method catches its own exceptions, shows the message and leaves the concepts as they
' stood.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CALDENOR_034 : Implements I_FORMULARIO

    '--------------------------------------------------------- Concepto 06 DIAST
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts work-risk incapacity days (DIAST). The steps are: captured override, date window,
        ' optional start shift, row count, then a cap that depends on the period category. The
        ' later absence methods repeat this pattern with other tables and type letters.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            ' A captured concept skips the whole calculation and only copies its manual Cap1 into
            ' Total.
            If oCONCEPTOS("DIAST").Capturado Then
                oCONCEPTOS("DIAST").Total = oCONCEPTOS("DIAST").Cap1
                Exit Function
            End If

            ' Counting happens only when PagoVigencia is "NO". With "SI", Cap1 and Total keep
            ' whatever values they already held.
            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                ' TipoCorteIncapacidades "A" selects the period's cut-off dates. Any other value
                ' selects the period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                ' If the worker's last movement falls inside the window, counting starts there.
                ' For example, a window of 01/03 to 15/03 with a last movement on 10/03 counts
                ' only 10/03 to 15/03.
                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                Dim dRows() As System.Data.DataRow
                ' The filter keeps rows for the trimmed worker key with FECHA between the two
                ' dates inclusive, written as dd/MM/yyyy text. It also requires tipo 'I' and
                ' clasificacion 'T'.
                FILTRO =
                    "(CLAVE_TRABAJADOR" & _
                    "='" & oTRABAJADOR.Clave.Trim & "')" & _
                    " and " & _
                    "(FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                    "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                    " and " & _
                    "(tipo ='I')" & _
                    " and " & _
                    "(clasificacion = 'T')"
                dRows = gdtINCAPACIDADES.Select(FILTRO)
                ' Each matching row counts as one day, so rows on 4 dates in the window give I =
                ' 4.
                I = dRows.Length

                ' Only the first letter of the period category is tested. In an "S" period, 8
                ' matching rows are cut to 6.
                If Mid(oPERIODO.Categoria, 1, 1) = "S" And I > 6 Then I = 6
                ' In a "Q" period, the cap of 15 applies only when the worker's CategoriaFactor is
                ' "C" and PagoConfianza is set. For example, 17 rows become 15.
                If Mid(oPERIODO.Categoria, 1, 1) = "Q" And oTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And I > 15 Then I = 15

                ' Both Cap1 and Total get the count, so later sums over either field agree.
                oCONCEPTOS("DIAST").Cap1 = I
                oCONCEPTOS("DIAST").Total = I

            End If

        Catch ex As Exception
            ' The error is shown with the method name and then swallowed, so the caller carries on
            ' with DIAST unchanged.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto 07 DIASO
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts solidarity-leave days (DIASO) from gdtFALTAS. The flow matches DIAST, but the
        ' window type comes from TipoCorteAusentismo and the cap depends on the worker's payroll
        ' type.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            If oCONCEPTOS("DIASO").Capturado Then
                oCONCEPTOS("DIASO").Total = oCONCEPTOS("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                ' TipoCorteAusentismo drives the window for every absence concept in this class
                ' except incapacities and vacations.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                Dim dRows() As System.Data.DataRow
                FILTRO =
                    "(cve146" & _
                    "='" & oTRABAJADOR.Clave.Trim & "')" & _
                    " and " & _
                    "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                    " and " & _
                    "(tipo ='O')"
                ' gdtFALTAS uses its own column names: cve146 holds the worker key and fha194 the
                ' date. The tipo letter tells the absence kinds apart, here 'O'.
                dRows = gdtFALTAS.Select(FILTRO)
                I = dRows.Length

                ' Only workers whose trimmed ClaveTipoNomina is "1" are capped, at 6. For example,
                ' 9 rows become 6, while other payroll types keep 9.
                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then I = 6
                oCONCEPTOS("DIASO").Cap1 = I
                oCONCEPTOS("DIASO").Total = I

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto 08 DIASP
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts unpaid-leave days (DIASP) exactly as DIASO does, except that it selects gdtFALTAS
        ' rows with tipo 'P'. The same cap of 6 applies for payroll type "1".
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            If oCONCEPTOS("DIASP").Capturado Then
                oCONCEPTOS("DIASP").Total = oCONCEPTOS("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                Dim dRows() As System.Data.DataRow
                FILTRO =
                    "(cve146" & _
                    "='" & oTRABAJADOR.Clave.Trim & "')" & _
                    " and " & _
                    "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                    " and " & _
                    "(tipo ='P')"
                dRows = gdtFALTAS.Select(FILTRO)
                I = dRows.Length

                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then I = 6
                oCONCEPTOS("DIASP").Cap1 = I
                oCONCEPTOS("DIASP").Total = I

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto 09 DIASR
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts tardiness days (DIASR) from gdtFALTAS rows with tipo 'R'. It uses the same
        ' window, start shift and cap of 6 for payroll type "1" as the other gdtFALTAS concepts.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            If oCONCEPTOS("DIASR").Capturado Then
                oCONCEPTOS("DIASR").Total = oCONCEPTOS("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                Dim dRows() As System.Data.DataRow
                FILTRO =
                    "(cve146" & _
                    "='" & oTRABAJADOR.Clave.Trim & "')" & _
                    " and " & _
                    "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                    " and " & _
                    "(tipo ='R')"
                dRows = gdtFALTAS.Select(FILTRO)
                I = dRows.Length

                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then I = 6
                oCONCEPTOS("DIASR").Cap1 = I
                oCONCEPTOS("DIASR").Total = I

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto 10 DIASS
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts suspension days (DIASS) from gdtFALTAS rows with tipo 'S'. It follows the same
        ' captured check, window, start shift and cap as DIASO.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            If oCONCEPTOS("DIASS").Capturado Then
                oCONCEPTOS("DIASS").Total = oCONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                Dim dRows() As System.Data.DataRow
                FILTRO =
                    "(cve146" & _
                    "='" & oTRABAJADOR.Clave.Trim & "')" & _
                    " and " & _
                    "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                    " and " & _
                    "(tipo ='S')"
                dRows = gdtFALTAS.Select(FILTRO)
                I = dRows.Length

                If oTRABAJADOR.ClaveTipoNomina.Trim = "1" And I > 6 Then I = 6
                oCONCEPTOS("DIASS").Cap1 = I
                oCONCEPTOS("DIASS").Total = I

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto  DAUS
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Builds the absence total DAUS from the five gdtFALTAS-based concepts. There is no
        ' captured check, so a manual DAUS is overwritten whenever PagoVigencia is "NO".
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim dRows() As System.Data.DataRow
        Dim I As Integer = 0

        Try

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                ' DIASF, DIASO, DIASP, DIASR and DIASS must already hold their values here. For
                ' example, 1 + 0 + 2 + 0 + 1 gives a DAUS Cap1 of 4.
                oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1
                ' Total is summed separately from Cap1. Captured concepts keep their manual Cap1
                ' in Total, so both sums match unless a caller set the fields apart.
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto 11 DIASC
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts paid-leave days (DIASC) from gdtAUSENTISMOSc rows with tipo 'C'. No cap is
        ' applied to this count.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            If oCONCEPTOS("DIASC").Capturado Then
                oCONCEPTOS("DIASC").Total = oCONCEPTOS("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                Dim dRows() As System.Data.DataRow
                FILTRO =
                    "(cve146" & _
                    "='" & oTRABAJADOR.Clave.Trim & "')" & _
                    " and " & _
                    "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                    " and " & _
                    "(tipo ='C')"
                dRows = gdtAUSENTISMOSc.Select(FILTRO)
                I = dRows.Length
                ' Only Total is written, so Cap1 keeps its earlier value. c_DNOM reads DIASC.Total
                ' when subtracting vacation-like days.
                oCONCEPTOS("DIASC").Total = I

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto 11 DDESC
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts rest days (DDESC) from gdtAUSENTISMOSc rows with tipo 'D'. The window and start
        ' shift match the other absence concepts, and the count is not capped.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            If oCONCEPTOS("DDESC").Capturado Then
                oCONCEPTOS("DDESC").Total = oCONCEPTOS("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                Dim dRows() As System.Data.DataRow
                FILTRO =
                    "(cve146" & _
                    "='" & oTRABAJADOR.Clave.Trim & "')" & _
                    " and " & _
                    "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                    " and " & _
                    "(tipo ='D')"
                dRows = gdtAUSENTISMOSc.Select(FILTRO)
                I = dRows.Length
                ' As with DIASC, only Total receives the count.
                oCONCEPTOS("DDESC").Total = I

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function


    '--------------------------------------------------------- Concepto  DIASX
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts rest days taken for vacations (DIASX) from gdtAUSENTISMOSc rows with tipo 'X'.
        ' The count is stored in Total only and is not capped.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            If oCONCEPTOS("DIASX").Capturado Then
                oCONCEPTOS("DIASX").Total = oCONCEPTOS("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = oPERIODO.FechaCorteInicial
                    FECHA_FINAL = oPERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = oPERIODO.FechaInicial
                    FECHA_FINAL = oPERIODO.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

                Dim dRows() As System.Data.DataRow
                FILTRO =
                    "(cve146" & _
                    "='" & oTRABAJADOR.Clave.Trim & "')" & _
                    " and " & _
                    "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                    " and " & _
                    "(tipo ='X')"
                dRows = gdtAUSENTISMOSc.Select(FILTRO)
                I = dRows.Length
                oCONCEPTOS("DIASX").Total = I

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto  DVAC
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts vacation days (DVAC) from gdtVACACIONES rows whose CLAVE_AUSENTISMO is 'V'. The
        ' result feeds c_DNOM, which subtracts DVAC.Total from the days worked.
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim FILTRO As String
        Dim I As Integer = 0

        Try

            If oCONCEPTOS("DVAC").Capturado Then
                oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                Exit Function
            End If

            ' Unlike the absence methods, this runs regardless of PagoVigencia, so vacations are
            ' counted in both payment modes.
            Dim FECHA_INICIAL As Date
            Dim FECHA_FINAL As Date

            ' The window follows TipoCorteVacaciones, with "A" meaning the period's cut-off dates,
            ' and is independent of the absence and incapacity settings.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FECHA_INICIAL = oPERIODO.FechaCorteInicial
                FECHA_FINAL = oPERIODO.FechaCorteFinal
            Else
                FECHA_INICIAL = oPERIODO.FechaInicial
                FECHA_FINAL = oPERIODO.FechaFinal
            End If

            If oTRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And oTRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then FECHA_INICIAL = oTRABAJADOR.FechaUltimoMov

            Dim dRows() As System.Data.DataRow
            FILTRO =
                "(CLAVE_TRABAJADOR" & _
                "='" & oTRABAJADOR.Clave.Trim & "')" & _
                " and " & _
                "(FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & _
                "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "')" & _
                " and " & _
                "(CLAVE_AUSENTISMO ='V')"
            ' gdtVACACIONES uses the same CLAVE_TRABAJADOR and FECHA columns as the incapacity
            ' table. Each matching row is one vacation day.
            dRows = gdtVACACIONES.Select(FILTRO)
            I = dRows.Length
            oCONCEPTOS("DVAC").Total = I

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto  DNOM
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Derives payable days (DNOM). A captured DNOM comes first, then a captured DVIG, then a
        ' formula chosen by PagoVigencia. Whatever the branch, the result is floored at zero at
        ' the end.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vDIASVACACIONES As Double = 0
        Dim vDAUS As Double = 0
        Dim vDIASPAGO As Double = 0

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also sets DVIG.Total to the same Cap1, so both concepts carry the
            ' manual day count.
            If oCONCEPTOS("DNOM").Capturado Then
                oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Cap1
                ' En el caso del CUN siempre el pago es VIGENTE por lo tanto tambien pagamos el DVIG que en otra nomina es N
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DNOM").Cap1

            Else

                ' When only DVIG is captured, DNOM copies DVIG.Total. DVIG must therefore have had
                ' its Total filled before this runs.
                If oCONCEPTOS("DVIG").Capturado Then
                    oCONCEPTOS("DNOM").Total = oCONCEPTOS("DVIG").Total

                Else

                    ' In "SI" mode, only vacations and extra days (SEPD) adjust the days worked,
                    ' and absences are not subtracted.
                    If gPARAMS02.PagoVigencia = "SI" Then

                        oCONCEPTOS("DNOM").Total = oTRABAJADOR.DiasTrabajados - oCONCEPTOS("DVAC").Total
                        vDIASPAGO = oCONCEPTOS("DNOM").Total

                        ' vDIASVACACIONES and vDAUS are still zero in this branch, so the result
                        ' is DiasTrabajados - DVAC + SEPD. For example, 15 - 2 + 1 = 14.
                        oCONCEPTOS("DNOM").Total = vDIASPAGO - (vDIASVACACIONES + vDAUS) + oCONCEPTOS("SEPD").Total

                    Else

                        ' In "NO" mode, extra days are added to the days worked first, then paid
                        ' leave is grouped with vacations.
                        vDIASPAGO = oTRABAJADOR.DiasTrabajados + oCONCEPTOS("SEPD").Total
                        vDIASVACACIONES = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total
                        vDAUS = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

                        ' For example, 15 worked + 0 SEPD - (2 DVAC + 1 DIASC) = 12. A negative
                        ' result is floored to 0 here, before absences are subtracted.
                        oCONCEPTOS("DNOM").Total = vDIASPAGO - (vDIASVACACIONES)
                        If oCONCEPTOS("DNOM").Total < 0 Then oCONCEPTOS("DNOM").Total = 0

                        ' Copying each absence Total into its Cap1 keeps both fields equal for
                        ' everything that reads these concepts after DNOM.
                        oCONCEPTOS("DIASF").Cap1 = oCONCEPTOS("DIASF").Total
                        oCONCEPTOS("DINCAP").Cap1 = oCONCEPTOS("DINCAP").Total
                        oCONCEPTOS("DIASM").Cap1 = oCONCEPTOS("DIASM").Total
                        oCONCEPTOS("DIAST").Cap1 = oCONCEPTOS("DIAST").Total
                        oCONCEPTOS("DIASO").Cap1 = oCONCEPTOS("DIASO").Total
                        oCONCEPTOS("DIASP").Cap1 = oCONCEPTOS("DIASP").Total
                        oCONCEPTOS("DIASR").Cap1 = oCONCEPTOS("DIASR").Total
                        oCONCEPTOS("DIASS").Cap1 = oCONCEPTOS("DIASS").Total
                        ' This recomputes DAUS from eight concepts, including DINCAP, DIASM and
                        ' DIAST. It replaces the five-concept sum that c_DAUS_DiasDeAusentismos
                        ' may have stored earlier.
                        oCONCEPTOS("DAUS").Cap1 = oCONCEPTOS("DINCAP").Cap1 + oCONCEPTOS("DIASM").Cap1 + oCONCEPTOS("DIAST").Cap1 + oCONCEPTOS("DIASF").Cap1 + oCONCEPTOS("DIASO").Cap1 + oCONCEPTOS("DIASP").Cap1 + oCONCEPTOS("DIASR").Cap1 + oCONCEPTOS("DIASS").Cap1
                        oCONCEPTOS("DAUS").Total = oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total

                        oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total


                        ' Continuing the example, 12 - (1 DIASF + 2 DIAST) = 9 payable days. If
                        ' absences total 14, the result is -2 and is floored below.
                        oCONCEPTOS("DNOM").Total = oCONCEPTOS("DNOM").Total - oCONCEPTOS("DAUS").Total
                    End If

                End If

            End If

            ' This floor covers every branch, including a negative captured Cap1 or a copied DVIG.
            If oCONCEPTOS("DNOM").Total < 0 Then oCONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            ' The message includes the worker key so the failing worker can be identified. DNOM
            ' keeps whatever value it had reached before the exception.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------- Concepto  49
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Adds the flagged perception concepts into concept 49 and derives EX49 as that total,
        ' capped by a daily rate times the payable days. This must run after c_DNOM, because the
        ' day count reads DNOM.Total.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim vUMA As Double

        Dim I As Integer
        Dim vDiasPrevision As Integer
        Dim vImporteConceptoPrevision As Double
        Dim vImporteTotalPrevision As Double
        Dim oREFERENCIA As Object

        Try

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            ' The payable days are DNOM plus DPEND. For example, 9 + 1 gives 10 days.
            vDiasPrevision = oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total
            ' AplicaUma "SI" selects the daily UMA. Any other value selects the minimum wage, and
            ' IIf evaluates both parameters either way.
            vUMA = IIf(oCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The limit is the daily rate times the days. For example, 108.57 × 10 = 1085.7.
            vImporteConceptoPrevision = vUMA * vDiasPrevision

            'Para nomina en excel 
            vImporteConceptoPrevision = Decimal.Truncate(vImporteConceptoPrevision)

            ' Every concept in the collection is checked, and the order does not affect the sum.
            For Each oCPTO As CLS_CONCEPTO In mCONCEPTOS
                Dim vProtecion As String = oCPTO.Clave.Trim & ","
                ' A concept is included when its trimmed key followed by a comma occurs in the
                ' ConceptosPrevisionSocial text and its TipoConcepto is "P". For example, key "12"
                ' matches the list "12,30,".
                If InStr(gPARAMS02.ConceptosPrevisionSocial, vProtecion) > 0 And oCPTO.TipoConcepto.Trim = "P" Then

                    ' The total is added onto rather than reset, so 49 must hold its starting
                    ' value (normally zero) on entry, or a repeated call counts again.
                    oCONCEPTOS("49").Total += oCPTO.Total
                End If
            Next

            ' EX49 takes the final 49 total, up to the daily limit times the payable days.
            oCONCEPTOS("EX49").Total = oCONCEPTOS("49").Total
            ' For example, a 49 total of 1500 against a limit of 1085 leaves EX49 at 1085, while a
            ' total of 900 stays at 900.
            If oCONCEPTOS("EX49").Total > vImporteConceptoPrevision Then oCONCEPTOS("EX49").Total = vImporteConceptoPrevision

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------- Concepto  DIAS
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Fills DVAC.Total from the worker's DiasVacaciones or from a captured value. Both this
        ' method and c_DVAC_DiasDeVacaciones write DVAC.Total, so the one called later decides the
        ' value whenever it writes.
        Dim DIAS_VACACIONES As Integer
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vDVAC As Integer = 0

        Try

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS


            ' A captured DVAC always ends the method. If its Cap1 is zero, Total is left as it was
            ' rather than being set to 0.
            If oCONCEPTOS("DVAC").Capturado Then

                If oCONCEPTOS("DVAC").Cap1 <> 0 Then oCONCEPTOS("DVAC").Total = oCONCEPTOS("DVAC").Cap1
                Exit Function
            End If

            DIAS_VACACIONES = oTRABAJADOR.DiasVacaciones
            ' Only a positive worker count overwrites DVAC.Total. Zero or a negative value leaves
            ' any earlier count in place.
            If DIAS_VACACIONES > 0 Then oCONCEPTOS("DVAC").Total = DIAS_VACACIONES

        Catch ex As Exception
            ' The message label differs from the method name, which matters when searching logs or
            ' screens for this error.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

End Class
