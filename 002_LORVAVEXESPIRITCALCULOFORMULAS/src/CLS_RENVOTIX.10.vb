' Computes per-worker day counts for paternity, incapacity, absence, permission and rest concepts
' in a payroll period, and writes them into the concept collection passed in. Most routines follow
' one path. A hand-captured concept just copies Cap1 into Total. Otherwise the routine picks a
' date window from the period, moves its start to the worker's last movement date when that date
' falls inside it, counts matching rows in one of three global DataTables (gdtAUSENTISMOSc,
' gdtINCAPACIDADES or gdtFALTAS) with DataTable.Select, caps the count and stores it. The DAUS
' routine only adds up values that other concepts already hold, so it must run after them.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts paternity-permission days for concept DPXP from gdtAUSENTISMOSc rows of tipo 'PP'.
    ''' Unlike the routines below, it has no gPARAMS02.PagoVigencia check, so it computes under any
    ''' value of that setting, and it applies no day cap. Like every routine here, it reports its
    ''' result by writing into mCONCEPTOS.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DPXP_DiasPermisoPaternidad
        ' Any exception, such as a concept key missing from mCONCEPTOS or a filter the DataTable
        ' cannot parse, is shown in a message box and swallowed. Fields written before the failure
        ' keep their new values, and the caller continues with the next routine.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Names written with a leading dot, like .FechaCorteInicial, bind to the
                    ' innermost With block, which is mPERIODO, so the period supplies every window
                    ' date.
                    With mPERIODO

                        Dim Dias As Integer = 0
                        ' A captured concept keeps its hand-entered Cap1 and only mirrors it into
                        ' Total. No table lookup happens, so a manual value always wins over the
                        ' computed count.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim Filtro As String
                            Dim FIni As Date
                            Dim FFin As Date
                            Dim registros() As DataRow
                            'Permiso Paternidad No Tiene Impacto en Precio Unico 
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FIni = .FechaCorteInicial
                                FFin = .FechaCorteFinal
                            Else
                                FIni = .FechaInicial
                                FFin = .FechaFinal
                            End If
                            ' When the worker's last movement date lies inside the window,
                            ' counting starts from that date, so earlier days in the window are
                            ' not counted. Example: a window of 01/03 to 15/03 with a movement on
                            ' 10/03 becomes 10/03 to 15/03. A movement on 20/02 or 20/03 leaves
                            ' the window as it was.
                            If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                FIni = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Both bounds are inclusive and written as dd/MM/yyyy text. The worker
                            ' key is trimmed before it is quoted, so trailing spaces in Clave do
                            ' not stop rows from matching.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            registros = gdtAUSENTISMOSc.Select(Filtro)
                            ' Each matching row counts as one day, so the result is a row count.
                            ' With no matching rows it is 0, and that 0 is still stored.
                            Dias = registros.Length
                            ' Both Cap1 and Total get the count. DAUS sums Cap1 and Total
                            ' separately for the concepts it covers, so each field must hold the
                            ' computed number.
                            mCONCEPTOS.Item("DPXP").Cap1 = Dias
                            mCONCEPTOS.Item("DPXP").Total = Dias
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' The routine name is prefixed to the message so the user can tell which concept
            ' failed. Processing is not stopped.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days for DINCAP from gdtINCAPACIDADES rows with tipo 'I'
    ''' and clasificacion 'E'. This routine and the DIASM and DIAST routines differ only in the
    ''' concept key, the clasificacion letter and the text of the error message. A rule change in
    ''' one of them usually belongs in all three.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DINCAP_DiasIncapacidadEG
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' Days are computed only when PagoVigencia is exactly "NO". With any
                            ' other value, a concept that was not captured keeps whatever Cap1 and
                            ' Total it already held, possibly from an earlier run.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                ' The window here comes from TipoCorteIncapacidades, not
                                ' TipoCorteAusentismo.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The incapacity table is filtered on CLAVE_TRABAJADOR and FECHA,
                                ' not on the cve146 and fha194 columns that the other two tables
                                ' use. Rows must also match both tipo and clasificacion.
                                Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                registros = gdtINCAPACIDADES.Select(Filtro)
                                Dias = registros.Length
                                ' When the period category starts with "S", the count is capped at
                                ' 6. For example, 8 matching rows store 6 and 5 rows stay 5.
                                ' Mid(...,1,1) takes the first character, so an empty Categoria
                                ' yields "" and matches neither this cap nor the "Q" one.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then
                                    Dias = 6
                                End If
                                'Validación aplicable para este cliente
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" Then
                                    If gPARAMS02.PagoConfianza Then
                                        If Dias > 15 Then
                                            Dias = 15
                                        End If
                                    End If
                                End If
                                ' Cap1 and Total receive the capped value, not the raw row count.
                                mCONCEPTOS.Item("DINCAP").Cap1 = Dias
                                mCONCEPTOS.Item("DINCAP").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' The failing routine is named in the message, and the concept keeps any values
            ' already written.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts maternity incapacity days for DIASM from gdtINCAPACIDADES rows with tipo 'I' and
    ''' clasificacion 'M'. It follows the same window, PagoVigencia gate and caps as DINCAP.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASM_DiasIncapacidadMaternidad
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            ' Nothing is written unless PagoVigencia is "NO", so a non-captured
                            ' DIASM keeps its previous values otherwise.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If

                                ' A last movement date inside the window moves the start forward
                                ' to that date. A date outside the window leaves it unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                registros = gdtINCAPACIDADES.Select(Filtro)
                                Dias = registros.Length
                                ' Periods whose category starts with "S" cap the count at 6,
                                ' whatever the maternity row count.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then
                                    Dias = 6
                                End If
                                'Validación aplicable para este cliente
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" Then
                                    If gPARAMS02.PagoConfianza Then
                                        If Dias > 15 Then
                                            Dias = 15
                                        End If
                                    End If
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = Dias
                                mCONCEPTOS.Item("DIASM").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts work-risk incapacity days for DIAST from gdtINCAPACIDADES rows with tipo 'I' and
    ''' clasificacion 'T'. It follows the same window, gate and caps as DINCAP and DIASM.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIAST_DiasIncapacidadRT
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If

                                ' Counting starts at the last movement date only when that date
                                ' falls within both bounds, which are inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If
                                Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                registros = gdtINCAPACIDADES.Select(Filtro)
                                Dias = registros.Length
                                ' An "S"-category period holds DIAST to at most 6 days.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then
                                    Dias = 6
                                End If
                                'Validación aplicable para este cliente
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" Then
                                    If gPARAMS02.PagoConfianza Then
                                        If Dias > 15 Then
                                            Dias = 15
                                        End If
                                    End If
                                End If
                                ' Both fields receive the same capped number, so DAUS-style sums
                                ' see consistent values.
                                mCONCEPTOS.Item("DIAST").Cap1 = Dias
                                mCONCEPTOS.Item("DIAST").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASO days from gdtFALTAS rows of tipo 'O'. This routine and the DIASP, DIASR and
    ''' DIASS routines share one shape: the absence window, a gdtFALTAS lookup on cve146 and fha194,
    ''' and a 6-day cap decided by the worker's payroll type instead of the period category. DAUS
    ''' later sums all four of them.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASO_DiasPermisoSolidario
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                ' The absence-cutoff setting chooses between the cutoff window and
                                ' the period window.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only the tipo letter distinguishes this filter from the other
                                ' gdtFALTAS lookups.
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                                registros = gdtFALTAS.Select(Filtro)
                                Dias = registros.Length
                                ' A worker whose trimmed ClaveTipoNomina is "1" is capped at 6
                                ' days, so 7 rows store 6. Any other payroll type keeps the full
                                ' row count, however large.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                ' Cap1 and Total hold the same value, which DAUS adds into its own
                                ' Cap1 and Total.
                                mCONCEPTOS.Item("DIASO").Cap1 = Dias
                                mCONCEPTOS.Item("DIASO").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASP days from gdtFALTAS rows of tipo 'P', with the same window, gate and
    ''' payroll-type cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASP_DiasPermisoSinSueldo
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                ' A last movement date inside the window becomes the new start
                                ' date.
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                                registros = gdtFALTAS.Select(Filtro)
                                Dias = registros.Length
                                ' Payroll type "1" caps this count at 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                ' DAUS reads these values, so DIASP must be computed before DAUS
                                ' runs.
                                mCONCEPTOS.Item("DIASP").Cap1 = Dias
                                mCONCEPTOS.Item("DIASP").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'R' as DIASR days, one per row, under the same window, gate
    ''' and payroll-type cap as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASR_DiasRetardo
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                                registros = gdtFALTAS.Select(Filtro)
                                Dias = registros.Length
                                ' With payroll type "1", 9 rows store 6, and any other type stores
                                ' 9.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                ' DAUS includes these values in its sum.
                                mCONCEPTOS.Item("DIASR").Cap1 = Dias
                                mCONCEPTOS.Item("DIASR").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASS days from gdtFALTAS rows of tipo 'S', following the same window, gate and cap
    ''' as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASS_DiasSuspendido
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                                registros = gdtFALTAS.Select(Filtro)
                                Dias = registros.Length
                                ' The 6-day cap depends only on payroll type "1". The period
                                ' category plays no part here.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Dias > 6 Then
                                    Dias = 6
                                End If
                                ' DIASS is the last of the five concepts that DAUS adds up.
                                mCONCEPTOS.Item("DIASS").Cap1 = Dias
                                mCONCEPTOS.Item("DIASS").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the absence concepts into DAUS instead of querying a table. It has no Capturado
    ''' check, so a hand-entered DAUS is overwritten whenever PagoVigencia is "NO". DIASF is not
    ''' computed by any routine here, so whatever sets it must also run before this one.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DAUS_DiasDeAusentismos
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    ' The Try block sits inside the With blocks here, but errors are still
                    ' reported and swallowed the same way.
                    Try
                        Dim Dias As Integer = 0

                        ' With PagoVigencia other than "NO", DAUS keeps its previous values.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim FIni As Date
                            Dim FFin As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FIni = .FechaCorteInicial
                                FFin = .FechaCorteFinal
                            Else
                                FIni = .FechaInicial
                                FFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                FIni = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Each Cap1 sum uses the other concepts' Cap1, and each Total sum uses
                            ' their Total. Example: DIASF 2, DIASO 1, DIASP 0, DIASR 3 and DIASS 0
                            ' give 6. A missing key throws before DAUS.Cap1 is assigned, leaving
                            ' DAUS unchanged.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' The two sums are kept separate, so DAUS Total follows the other
                            ' concepts' Totals even when a concept's Cap1 and Total differ.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If

                    Catch ex As Exception
                        MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Counts DIASC days from gdtAUSENTISMOSc rows of tipo 'C'. It follows the absence window and
    ''' the PagoVigencia gate, with no day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASC_DiasPermisoConSueldo
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                ' A movement date inside the window moves its start to that date.
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='C')"
                                registros = gdtAUSENTISMOSc.Select(Filtro)
                                Dias = registros.Length
                                ' Only Total is set here, so Cap1 keeps whatever it held before
                                ' this call.
                                mCONCEPTOS.Item("DIASC").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DDESC rest days from gdtAUSENTISMOSc rows of tipo 'D'. It uses the same window and
    ''' gate as DIASC and applies no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DDESC_DiasDeDescanso
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Rows of tipo 'D' for this worker within the inclusive window are
                                ' the only ones counted.
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='D')"
                                registros = gdtAUSENTISMOSc.Select(Filtro)
                                Dias = registros.Length
                                ' Only Total receives the count, and Cap1 is left untouched.
                                mCONCEPTOS.Item("DDESC").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASX days from gdtAUSENTISMOSc rows of tipo 'X'. It has the same shape as DDESC and
    ''' DIASC: no cap, and only Total is written.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Implements I_FORMULARIO.c_DIASX_DiasDescansoXVacaciones
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASX").Capturado Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FIni As Date
                                Dim FFin As Date
                                Dim registros() As DataRow

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FIni = .FechaCorteInicial
                                    FFin = .FechaCorteFinal
                                Else
                                    FIni = .FechaInicial
                                    FFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FIni And mTRABAJADOR.FechaUltimoMov <= FFin Then
                                    FIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only the tipo letter separates this filter from the DIASC and
                                ' DDESC lookups on the same table.
                                Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FFin, "dd/MM/yyyy") & "') and (tipo ='X')"
                                registros = gdtAUSENTISMOSc.Select(Filtro)
                                Dias = registros.Length
                                ' With no matching rows, Total is set to 0. Cap1 keeps its earlier
                                ' value.
                                mCONCEPTOS.Item("DIASX").Total = Dias
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

End Class
