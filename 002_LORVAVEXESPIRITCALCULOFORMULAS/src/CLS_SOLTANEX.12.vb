' Computes the day counts used in one worker's payroll for one period and stores each count in the
' Cap1, Cap2 and Total fields of named entries in the concept collection. Most counters follow the
' same path: a concept marked Capturado keeps its entered Cap1 as its Total. Otherwise, when
' gPARAMS02.PagoVigencia is "NO", a date window is taken from the period, moved forward to the
' worker's last movement date, and the rows of a global DataTable that match the worker, the
' window and a one-letter type are counted as days. c_DAUS_DiasDeAusentismos and
' c_DNOM_DiasDeNomina read what the other counters wrote, so they must run after them.
' c_DNOM_DiasDeNomina takes the worked days and subtracts vacation and paid-leave days to get the
' payroll days. Every method catches its own exceptions and shows them in a message box, so a
' failure can leave the concepts partly updated and the caller is never told.
Imports LORVAVEX.ESPIRIT.CONSULTA
Imports LORVAVEX.ESPIRIT.NOMINA
Imports LORVAVEX.ESPIRIT.ESPIRIT
Imports LORVAVEX.ESPIRIT.UTILERIAS
Imports LORVAVEX.ESPIRIT.MODVARIABLES
Imports LORVAVEX.ESPIRIT.DEDICADAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_DEDICADA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FORM_CONTROL
Imports LORVAVEX.ESPIRIT.LORVAVEX000
Imports LORVAVEX.ESPIRIT.PROCFORM
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO
#Region "Dias de devengo de sueldo"

    ''' <summary>
    ''' Counts incapacity rows for the worker in gdtINCAPACIDADES and stores the count in the DIAST
    ''' concept. The function never sets a return value, so it returns Nothing; its result exists
    ''' only in mCONCEPTOS.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                                                                           )
        Try
            ' A leading-dot reference resolves against the innermost With, which is mPERIODO, so
            ' .FechaCorteInicial and .FechaInicial below read the period. No dot reference ever
            ' reaches the worker or the concept collection through the outer With blocks.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAST As Integer = 0
                        ' A captured concept keeps its hand-entered Cap1 as its Total and skips
                        ' the table count, so a manual value of 2 stays 2 whatever rows exist.
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            ' With any PagoVigencia value other than "NO", an uncaptured DIAST is
                            ' left untouched and keeps whatever Cap1 and Total it already had.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFILTRO_INC As String
                                Dim mCONTADOR_INC As DataRow()
                                Dim mFECHA_INICIAL As Date
                                Dim mFECHA_FINAL As Date

                                ' When TipoCorteIncapacidades is "A", the window uses the period's
                                ' cut-off dates; any other value uses the period's own start and
                                ' end dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFECHA_INICIAL = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INICIAL = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If


                                ' If the last movement date falls inside the window, counting
                                ' starts on that date. For example, a window from 01/03 to 15/03
                                ' with a movement on 10/03 counts only 10/03 through 15/03. A
                                ' movement outside the window leaves the window unchanged. Both
                                ' bounds are inclusive.
                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                    mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter is a DataTable expression. It compares FECHA with
                                ' dates written as dd/MM/yyyy text and requires tipo 'I' together
                                ' with clasificacion 'T'. The worker key is trimmed so that
                                ' trailing spaces in Clave do not prevent a match.
                                mFILTRO_INC = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') " & _
                                              "and (FECHA>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                  "FECHA<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                              "and (tipo ='I') and (clasificacion = 'T')"
                                ' Each matching row counts as one day, so two rows on the same
                                ' date count as two, and no matching rows gives zero.
                                mCONTADOR_INC = gdtINCAPACIDADES.Select(mFILTRO_INC)

                                mDIAST = mCONTADOR_INC.Length
                                ' For a period category whose first letter is "S", the count is
                                ' capped at 6; for example, 8 matching rows store 6. Other
                                ' categories keep the full count.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAST > 6 Then mDIAST = 6

                                ' Cap1 and Total get the same count, so later sums over either
                                ' field agree for this concept.
                                mCONCEPTOS.Item("DIAST").Cap1 = mDIAST
                                mCONCEPTOS.Item("DIAST").Total = mDIAST

                            End If

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so DIAST may keep values from before the
            ' failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'O' in gdtFALTAS into the DIASO concept. It follows the same captured,
    ''' window and cap rules as the incapacity counter but uses the absence cut-off setting.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASO As Integer = 0
                        ' Manual capture wins: Total takes Cap1 and no rows are read.
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFILTRO_INC As String
                                Dim mCONTADOR_INC As DataRow()
                                Dim mFECHA_INICIAL As Date
                                Dim mFECHA_FINAL As Date

                                ' TipoCorteAusentismo, not TipoCorteIncapacidades, chooses between
                                ' cut-off dates ("A") and the period dates. The same setting
                                ' drives the O, P, R, S, C, D and X counters.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INICIAL = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INICIAL = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                ' Moves the window's start to the last movement date when that
                                ' date lies inside the window, so days before it are not counted.
                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                    mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' gdtFALTAS names its worker-key and date columns cve146 and
                                ' fha194 rather than CLAVE_TRABAJADOR and FECHA, so this filter
                                ' cannot be reused on the incapacity table.
                                mFILTRO_INC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                              "and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                  "fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                                              "and (tipo ='O')"

                                mCONTADOR_INC = gdtFALTAS.Select(mFILTRO_INC)
                                ' One row is one day; an empty result stores 0.
                                mDIASO = mCONTADOR_INC.Length
                                ' Same cap as DIAST: categories starting with "S" never store more
                                ' than 6; for example, 9 rows become 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASO > 6 Then mDIASO = 6
                                ' Cap1 is kept equal to Total so that c_DAUS_DiasDeAusentismos
                                ' gets the same figure from either sum.
                                mCONCEPTOS.Item("DIASO").Cap1 = mDIASO
                                mCONCEPTOS.Item("DIASO").Total = mDIASO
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
    ''' Counts rows of type 'P' in gdtFALTAS into the DIASP concept, using the absence cut-off
    ''' setting and the shared window rules.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASP As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            ' Only the "NO" setting recalculates; otherwise an uncaptured DIASP
                            ' keeps its previous values.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFILTRO_INC As String
                                Dim mCONTADOR_INC As DataRow()
                                Dim mFECHA_INICIAL As Date
                                Dim mFECHA_FINAL As Date

                                ' "A" picks the cut-off dates; any other TipoCorteAusentismo value
                                ' picks the period's start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INICIAL = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INICIAL = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                ' Counting starts at the last movement date only when that date is
                                ' inside the window.
                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                    mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Differs from the DIASO filter only in the type letter 'P'; the
                                ' table and columns are the same.
                                mFILTRO_INC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                              "and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                  "fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                                              "and (tipo ='P')"

                                mCONTADOR_INC = gdtFALTAS.Select(mFILTRO_INC)

                                mDIASP = mCONTADOR_INC.Length
                                ' Caps the count at 6 for categories whose first letter is "S";
                                ' with 4 rows the value stays 4.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASP > 6 Then mDIASP = 6

                                ' Both fields hold the count so later sums over Cap1 and over
                                ' Total match.
                                mCONCEPTOS.Item("DIASP").Cap1 = mDIASP
                                mCONCEPTOS.Item("DIASP").Total = mDIASP
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are only displayed; DIASP may be left with values from before the failure.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'R' in gdtFALTAS into the DIASR concept with the same captured, window
    ''' and cap rules as the other absence counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASR As Integer = 0
                        If mCONCEPTOS.Item("DIASR").Capturado = True Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            ' Recalculation happens only when PagoVigencia is "NO"; any other
                            ' value leaves an uncaptured DIASR as it was.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFILTRO_INC As String
                                Dim mCONTADOR_INC As DataRow()
                                Dim mFECHA_INICIAL As Date
                                Dim mFECHA_FINAL As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INICIAL = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INICIAL = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                ' The last movement date replaces the window's start only if it
                                ' falls between the start and end inclusive.
                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                    mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Type letter 'R' selects these rows; the worker key and date use
                                ' the cve146 and fha194 columns.
                                mFILTRO_INC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                              "and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                  "fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                                              "and (tipo ='R')"
                                mCONTADOR_INC = gdtFALTAS.Select(mFILTRO_INC)

                                ' Each matching row adds one to the count.
                                mDIASR = mCONTADOR_INC.Length
                                ' Categories starting with "S" cap the count at 6; for example, 7
                                ' rows store 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASR > 6 Then mDIASR = 6

                                mCONCEPTOS.Item("DIASR").Cap1 = mDIASR
                                mCONCEPTOS.Item("DIASR").Total = mDIASR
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
    ''' Counts rows of type 'S' in gdtFALTAS into the DIASS concept with the same captured, window
    ''' and cap rules.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASS As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado = True Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            ' When PagoVigencia is not "NO", an uncaptured DIASS keeps whatever it
                            ' held before this call.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFILTRO_INC As String
                                Dim mCONTADOR_INC As DataRow()
                                Dim mFECHA_INICIAL As Date
                                Dim mFECHA_FINAL As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INICIAL = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INICIAL = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                ' A last movement date inside the window moves the start forward;
                                ' for example, a movement on 05/03 in a 01/03–07/03 window counts
                                ' 05/03 through 07/03.
                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                    mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Type letter 'S' selects these rows in gdtFALTAS.
                                mFILTRO_INC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                              "and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                  "fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                                              "and (tipo ='S')"
                                mCONTADOR_INC = gdtFALTAS.Select(mFILTRO_INC)

                                mDIASS = mCONTADOR_INC.Length
                                ' Same cap of 6 for categories starting with "S".
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASS > 6 Then mDIASS = 6

                                ' Cap1 and Total are kept equal, as in the other absence counters.
                                mCONCEPTOS.Item("DIASS").Cap1 = mDIASS
                                mCONCEPTOS.Item("DIASS").Total = mDIASS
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
    ''' Adds seven absence concepts into DAUS, in Cap1 and in Total. It does not check
    ''' DAUS.Capturado, so under "NO" it overwrites DAUS even when DAUS was entered by hand.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDAUS As Integer = 0
                        Dim mFILTRO_INC As String
                        Dim mCONTADOR_INC As DataRow()
                        Dim mFECHA_INICIAL As Date
                        Dim mFECHA_FINAL As Date

                        ' With any other PagoVigencia value, DAUS is not written at all.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_INICIAL = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INICIAL = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Reads DIASF, DIASJ and DIASU, which no method here fills, together
                            ' with the DIASO, DIASP, DIASR and DIASS counters above. Those
                            ' counters must run first, or DAUS picks up their earlier values. For
                            ' example, DIASF 1, DIASO 2 and all others 0 give a Cap1 of 3.
                            mCONCEPTOS.Item("DAUS").Cap1 = _
                                mCONCEPTOS.Item("DIASF").Cap1 + _
                                mCONCEPTOS.Item("DIASO").Cap1 + _
                                mCONCEPTOS.Item("DIASP").Cap1 + _
                                mCONCEPTOS.Item("DIASR").Cap1 + _
                                mCONCEPTOS.Item("DIASS").Cap1 + _
                                mCONCEPTOS.Item("DIASJ").Cap1 + _
                                mCONCEPTOS.Item("DIASU").Cap1

                            ' Total is summed from the Total fields independently of Cap1, so a
                            ' concept whose Cap1 and Total differ makes the two DAUS fields differ
                            ' as well.
                            mCONCEPTOS.Item("DAUS").Total = _
                                mCONCEPTOS.Item("DIASF").Total + _
                                mCONCEPTOS.Item("DIASO").Total + _
                                mCONCEPTOS.Item("DIASP").Total + _
                                mCONCEPTOS.Item("DIASR").Total + _
                                mCONCEPTOS.Item("DIASS").Total + _
                                mCONCEPTOS.Item("DIASJ").Total + _
                                mCONCEPTOS.Item("DIASU").Total

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is displayed and swallowed; DAUS may hold only its new Cap1 if the Total
            ' sum failed.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'C' in gdtAUSENTISMOSc into the DIASC concept. c_DNOM_DiasDeNomina later
    ''' subtracts this Total from the payroll days.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASC As Integer = 0
                        ' A captured DIASC uses Cap1 as its Total and reads no rows.
                        If mCONCEPTOS.Item("DIASC").Capturado = True Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFILTRO_INC As String
                                Dim mCONTADOR_INC As DataRow()
                                Dim mFECHA_INICIAL As Date
                                Dim mFECHA_FINAL As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INICIAL = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INICIAL = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                ' The window starts at the last movement date when that date lies
                                ' inside it.
                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                    mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' gdtAUSENTISMOSc uses the same cve146 and fha194 columns as
                                ' gdtFALTAS, with type letter 'C'.
                                mFILTRO_INC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                              "and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                  "fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                                              "and (tipo ='C')"
                                mCONTADOR_INC = gdtAUSENTISMOSc.Select(mFILTRO_INC)

                                ' Unlike the gdtFALTAS counters, this count has no cap of 6 and
                                ' writes only Total. Cap1 keeps whatever it held before, so Cap1
                                ' and Total can differ.
                                mDIASC = mCONTADOR_INC.Length
                                mCONCEPTOS.Item("DIASC").Total = mDIASC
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
    ''' Counts rows of type 'D' in gdtAUSENTISMOSc into the DDESC concept. It writes only Total and
    ''' applies no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDDESC As Integer = 0
                        ' Manual capture wins: DDESC.Total takes DDESC.Cap1.
                        If mCONCEPTOS.Item("DDESC").Capturado = True Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFILTRO_INC As String
                                Dim mCONTADOR_INC As DataRow()
                                Dim mFECHA_INICIAL As Date
                                Dim mFECHA_FINAL As Date

                                ' The absence cut-off setting chooses the window here as well: "A"
                                ' means the cut-off dates, anything else means the period dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INICIAL = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INICIAL = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                    mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Matches the worker by cve146, dates by fha194 and the type
                                ' letter 'D'.
                                mFILTRO_INC = "(cve146='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                              "and (fha194>='" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                                                  "fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                                              "and (tipo ='D')"
                                mCONTADOR_INC = gdtAUSENTISMOSc.Select(mFILTRO_INC)

                                ' Every matching row counts as one day, and an empty result stores
                                ' 0 in Total only.
                                mDDESC = mCONTADOR_INC.Length
                                mCONCEPTOS.Item("DDESC").Total = mDDESC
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
    ''' Counts rows in gdtDESCANSOSANTI with CLAVE_AUSENTISMO 'X' for the worker and stores the
    ''' count in DIASX.Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASX As Integer = 0
                        ' A captured DIASX takes Cap1 as its Total without reading the table.
                        If mCONCEPTOS.Item("DIASX").Capturado = True Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mFILTRO_INC As String
                                Dim mCONTADOR_INC As DataRow()
                                Dim mFECHA_INICIAL As Date
                                Dim mFECHA_FINAL As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INICIAL = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INICIAL = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                    mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter has no date condition, so every 'X' row for the
                                ' worker in gdtDESCANSOSANTI is counted, whatever the period.
                                mFILTRO_INC = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') " & _
                                                                "and (CLAVE_AUSENTISMO ='X')"
                                mCONTADOR_INC = gdtDESCANSOSANTI.Select(mFILTRO_INC)

                                ' Only Total is written and no cap applies; 9 rows store 9 in any
                                ' category.
                                mDIASX = mCONTADOR_INC.Length
                                mCONCEPTOS.Item("DIASX").Total = mDIASX
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days in two tables: days inside the window go to Cap1 and days with no date
    ''' limit go to Cap2. Unlike the absence counters, it runs whatever PagoVigencia is set to.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIASVAC_ACT As Integer = 0
                        Dim mDIASVAC_ANT As Integer = 0
                        ' A captured DVAC copies Cap1 into Total and leaves Cap2 untouched.
                        If mCONCEPTOS.Item("DVAC").Capturado = True Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                        Else
                            Dim mFILTRO_INC As String
                            Dim mFILTRO_INC2 As String
                            Dim mCONTADOR_INC As DataRow()
                            Dim mCONTADOR_INC2 As DataRow()
                            Dim mFECHA_INICIAL As Date
                            Dim mFECHA_FINAL As Date

                            ' TipoCorteVacaciones "A" uses the cut-off dates; any other value uses
                            ' the period dates.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                mFECHA_INICIAL = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INICIAL = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            ' The last movement date moves the window's start when it lies inside
                            ' the window.
                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then
                                mFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Matches gdtVACACIONES rows for the worker with a fecha inside the
                            ' inclusive window and CLAVE_AUSENTISMO 'V'.
                            mFILTRO_INC = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') " & _
                                                      "and (fecha >= '" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and fecha <='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                                      "and (CLAVE_AUSENTISMO ='V')"
                            mCONTADOR_INC = gdtVACACIONES.Select(mFILTRO_INC)
                            mDIASVAC_ACT = mCONTADOR_INC.Length

                            ' This second filter has no date condition, so every 'V' row for the
                            ' worker in gdtVACACIONESANTI counts.
                            mFILTRO_INC2 = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "') " & _
                                                      "and (CLAVE_AUSENTISMO ='V')"
                            mCONTADOR_INC2 = gdtVACACIONESANTI.Select(mFILTRO_INC2)
                            mDIASVAC_ANT = mCONTADOR_INC2.Length

                            ' For example, 3 rows in the window and 2 rows in gdtVACACIONESANTI
                            ' give Cap1 3, Cap2 2 and Total 5. c_DNOM_DiasDeNomina subtracts only
                            ' Cap1.
                            mCONCEPTOS.Item("DVAC").Cap1 = mDIASVAC_ACT
                            mCONCEPTOS.Item("DVAC").Cap2 = mDIASVAC_ANT
                            mCONCEPTOS.Item("DVAC").Total = mDIASVAC_ACT + mDIASVAC_ANT
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payroll days in DNOM from the worked days, SEPD and the vacation and paid-leave
    ''' concepts, then takes out pending vacation days. Unlike the other methods it is not
    ''' Overridable, and it must run after the counters whose values it reads.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina( _
                                    ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            )
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mPERIODO_ As CLS_PERIODO
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        ' The three sums start at 0; only the paths below that assign them change these values.
        Dim mSUM_VACA As Double = 0.0#
        Dim mSUM_AUS As Double = 0.0#
        Dim mSUM_DEV As Double = 0.0#

        Try
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS

            With mTRABAJADOR_
                With mCONCEPTOS_
                    With mPERIODO_
                        Dim mFECHA_INICIAL As Date
                        Dim mFECHA_FINAL As Date
                        Dim mFILTRO_INC As String
                        Dim mCONTADOR_INC As DataRow()

                        Dim mDIASVAC_PEND As Integer = 0

                        ' The pending-vacation window follows TipoCorteVacaciones, the same
                        ' setting the vacation counter uses.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFECHA_INICIAL = .FechaCorteInicial
                            mFECHA_FINAL = .FechaCorteFinal
                        Else
                            mFECHA_INICIAL = .FechaInicial
                            mFECHA_FINAL = .FechaFinal
                        End If

                        ' A last movement date inside the window moves its start forward, as in
                        ' the other counters.
                        If (mTRABAJADOR_.FechaUltimoMov >= mFECHA_INICIAL And mTRABAJADOR_.FechaUltimoMov <= mFECHA_FINAL) Then
                            mFECHA_INICIAL = mTRABAJADOR_.FechaUltimoMov
                        End If

                        mFILTRO_INC = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim & "') " & _
                                     "and (fecha >= '" & Format(mFECHA_INICIAL, "dd/MM/yyyy") & "' and " & _
                                         "fecha <='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') " & _
                                     "and (CLAVE_AUSENTISMO ='V')"

                        ' Rows of type 'V' in gdtVACACIONESPERANT inside the window are the
                        ' pending vacation days. They are counted before the captured check, but
                        ' only the uncaptured path subtracts them at the end.
                        mCONTADOR_INC = gdtVACACIONESPERANT.Select(mFILTRO_INC)
                        mDIASVAC_PEND = mCONTADOR_INC.Length
                        ' A captured DNOM copies Cap1 into both DNOM.Total and DVIG.Total, and
                        ' nothing is subtracted from it.
                        If mCONCEPTOS_.Item("DNOM").Capturado = True Then
                            mCONCEPTOS_.Item("DNOM").Total = mCONCEPTOS_.Item("DNOM").Cap1
                            mCONCEPTOS_.Item("DVIG").Total = mCONCEPTOS_.Item("DNOM").Cap1
                        Else
                            ' The "SI" setting uses a shorter formula. Any other value, including
                            ' "NO", takes the Else branch.
                            If gPARAMS02.PagoVigencia = "SI" Then
                                'NUEVO CALCULO DE DIAS DE NOMINA 09/ABRIL/2013 
                                mCONCEPTOS_.Item("DNOM").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_.Item("DVAC").Cap1
                                mSUM_DEV = mCONCEPTOS_.Item("DNOM").Total
                                ' At this point mSUM_VACA and mSUM_AUS are still 0, so DNOM
                                ' becomes DiasTrabajados − DVAC.Cap1 + SEPD.Total; for example, 15
                                ' − 3 + 1 = 13.
                                mCONCEPTOS_.Item("DNOM").Total = mSUM_DEV - (mSUM_VACA + mSUM_AUS) + mCONCEPTOS_.Item("SEPD").Total
                            Else
                                ' In a category starting with "S", a DVIG.Total above 6 fixes the
                                ' worked days at 6 plus SEPD.Total. Otherwise DiasTrabajados plus
                                ' SEPD.Total is used. DVIG must therefore already be set when this
                                ' runs.
                                If Mid(mPERIODO_.Categoria, 1, 1) = "S" And mCONCEPTOS_.Item("DVIG").Total > 6 Then
                                    mSUM_DEV = 6 + mCONCEPTOS_.Item("SEPD").Total
                                Else
                                    'NUEVO CALCULO DE DIAS DE NOMINA 09/ABRIL/2013 
                                    mSUM_DEV = mTRABAJADOR_.DiasTrabajados + mCONCEPTOS_.Item("SEPD").Total
                                End If

                                ' Combines the window vacation days (DVAC.Cap1, not the prior days
                                ' in Cap2) with DIASC.Total and DIASZ.Total; these are the days
                                ' deducted below.
                                mSUM_VACA = mCONCEPTOS_.Item("DVAC").Cap1 + mCONCEPTOS_.Item("DIASC").Total + mCONCEPTOS_.Item("DIASZ").Total
                                mSUM_AUS = _
                                         mCONCEPTOS_.Item("DIASF").Total + _
                                         mCONCEPTOS_.Item("DINCAP").Total + _
                                         mCONCEPTOS_.Item("DIASM").Total + _
                                         mCONCEPTOS_.Item("DIAST").Total + _
                                         mCONCEPTOS_.Item("DIASO").Total + _
                                         mCONCEPTOS_.Item("DIASP").Total + _
                                         mCONCEPTOS_.Item("DIASR").Total + _
                                         mCONCEPTOS_.Item("DIASS").Total + _
                                         mCONCEPTOS_.Item("DIASU").Total


                                ' For example, DiasTrabajados 15, SEPD 0, DVAC.Cap1 3, DIASC 1 and
                                ' DIASZ 0 give 15 − 4 = 11.
                                mCONCEPTOS_.Item("DNOM").Total = mSUM_DEV - mSUM_VACA

                                ' A second cap applies after the subtraction: for an "S" category,
                                ' 6 + 2 − 1 = 7 becomes 6.
                                If Mid(mPERIODO_.Categoria, 1, 1) = "S" And mCONCEPTOS_.Item("DNOM").Total > 6 Then mCONCEPTOS_.Item("DNOM").Total = 6


                                ' Deductions larger than the worked days would give a negative
                                ' count, so the result is floored at 0.
                                If mCONCEPTOS_.Item("DNOM").Total < 0 Then mCONCEPTOS_.Item("DNOM").Total = 0
                                ' Copies each absence Total into its Cap1, so Cap1 also reflects
                                ' counts, such as DIASC-style writes, that set only Total, and so
                                ' the DAUS sums below read matching fields.
                                mCONCEPTOS_.Item("DIASF").Cap1 = mCONCEPTOS_.Item("DIASF").Total 'Ausentismo F
                                mCONCEPTOS_.Item("DINCAP").Cap1 = mCONCEPTOS_.Item("DINCAP").Total 'Incapacidades
                                mCONCEPTOS_.Item("DIASM").Cap1 = mCONCEPTOS_.Item("DIASM").Total 'DIASM
                                mCONCEPTOS_.Item("DIAST").Cap1 = mCONCEPTOS_.Item("DIAST").Total 'DiasT
                                mCONCEPTOS_.Item("DIASO").Cap1 = mCONCEPTOS_.Item("DIASO").Total 'DIASO
                                mCONCEPTOS_.Item("DIASP").Cap1 = mCONCEPTOS_.Item("DIASP").Total 'DIASP
                                mCONCEPTOS_.Item("DIASR").Cap1 = mCONCEPTOS_.Item("DIASR").Total 'DIASR
                                mCONCEPTOS_.Item("DIASS").Cap1 = mCONCEPTOS_.Item("DIASS").Total 'DIASS
                                mCONCEPTOS_.Item("DIASU").Cap1 = mCONCEPTOS_.Item("DIASU").Total 'DIASU
                                mCONCEPTOS_.Item("DIASZ").Cap1 = mCONCEPTOS_.Item("DIASZ").Total 'Dias CPNO

                                ' DAUS is rebuilt after the copy with the same seven concepts as
                                ' c_DAUS_DiasDeAusentismos, so its Cap1 and Total come out equal.
                                mCONCEPTOS_.Item("DAUS").Cap1 = mCONCEPTOS_.Item("DIASF").Cap1 + mCONCEPTOS_.Item("DIASO").Cap1 + mCONCEPTOS_.Item("DIASP").Cap1 + mCONCEPTOS_.Item("DIASR").Cap1 + mCONCEPTOS_.Item("DIASS").Cap1 + mCONCEPTOS_.Item("DIASJ").Cap1 + mCONCEPTOS_.Item("DIASU").Cap1
                                mCONCEPTOS_.Item("DAUS").Total = mCONCEPTOS_.Item("DIASF").Total + mCONCEPTOS_.Item("DIASO").Total + mCONCEPTOS_.Item("DIASP").Total + mCONCEPTOS_.Item("DIASR").Total + mCONCEPTOS_.Item("DIASS").Total + mCONCEPTOS_.Item("DIASJ").Total + mCONCEPTOS_.Item("DIASU").Total

                                ' Within this branch the check passes unless PagoVigencia holds a
                                ' value other than "SI" or "NO". A captured DVIG then replaces the
                                ' computed DNOM, bypassing the caps and the floor above.
                                If gPARAMS02.PagoVigencia = "NO" Then

                                    If mCONCEPTOS_.Item("DVIG").Capturado = True Then
                                        mCONCEPTOS_.Item("DNOM").Total = mCONCEPTOS_.Item("DVIG").Total
                                    End If
                                End If
                            End If

                            ' Pending vacation days are subtracted in both the "SI" and the other
                            ' path, and the result is floored at 0 again; for example, 11 − 2 = 9,
                            ' while 1 − 3 ends as 0.
                            mCONCEPTOS_.Item("DNOM").Total = mCONCEPTOS_.Item("DNOM").Total - mDIASVAC_PEND
                            If mCONCEPTOS_.Item("DNOM").Total < 0 Then mCONCEPTOS_.Item("DNOM").Total = 0

                        End If
                    End With
                End With

            End With

        Catch ex As Exception
            ' The message includes the trimmed worker key so the failing worker can be identified.
            ' The error is then swallowed, so DNOM may hold an intermediate value.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

End Class
