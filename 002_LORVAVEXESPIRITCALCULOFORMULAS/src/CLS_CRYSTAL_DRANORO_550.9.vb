' Computes day-count concepts for one worker and period, then concept 49, by reading and writing
' items of the shared concept collection instead of returning values. Most day-count methods first
' honour a captured value. Otherwise they pick a date window from the period, using either the cut
' dates or the period dates as a global setting says. They start that window at the worker's last
' movement date when it falls inside, and count matching rows in a global absence, incapacity or
' vacation DataTable. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina read the totals those
' counters leave behind, so the counters must run first, and c_49_PREVISION_SOCIAL_ reads the DNOM
' total in turn. Each method catches its own exceptions and shows them in a message box instead of
' passing them on.
Imports LORVAVEX.ESPIRIT.CRYSTALREPORT
Imports System.Data
Imports System.DBNull
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DIAST from rows of gdtINCAPACIDADES for this worker with tipo 'I' and clasificacion 'T'
    ''' inside the date window. The result goes into the DIAST item's Cap1 and Total, and the
    ''' function itself returns nothing.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT( _
                                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Incapacidades As Integer = 0

                        ' A captured value wins: Cap1 is copied into Total and the counting below
                        ' is skipped, so Cap1 keeps what was entered.
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then '15.(DIAST) Días de incapacidad por riesgo de trabajo {IF}
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                            Exit Function
                        End If

                        ' With PagoVigencia set to anything other than 'NO', DIAST is left
                        ' untouched and its Total keeps whatever an earlier step stored.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim ArrReg() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            ' Incapacities use their own setting, TipoCorteIncapacidades, not the
                            ' absence one: 'A' selects the period's cut dates, and any other value
                            ' selects the period's own start and end.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial()
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            ' A last movement date inside the window moves the start forward, so
                            ' earlier rows are not counted. For a window of 01/03 to 15/03 and a
                            ' last movement on 08/03, only 08/03 to 15/03 is searched. A date
                            ' outside the window leaves the window as it is.
                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Both bounds are inclusive, the dates are written into the filter
                            ' text as dd/MM/yyyy, and the worker key is trimmed before it is
                            ' compared.
                            Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            ArrReg = gdtINCAPACIDADES.Select(Filtro)
                            ' The day count is the number of matching rows; dates are not merged,
                            ' so two rows on the same date count as two.
                            Incapacidades = ArrReg.Length()

                            ' Only the first character of Categoria is tested: a category starting
                            ' with 'S' caps the count at 6, so 9 matching rows become 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Incapacidades > 6 Then
                                Incapacidades = 6
                            End If


                            ' A category starting with 'Q' caps the count at 15 only when the
                            ' worker's CategoriaFactor is 'C' and PagoConfianza is on; other 'Q'
                            ' workers keep the full count.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                                If Incapacidades > 15 Then
                                    Incapacidades = 15
                                End If
                            End If


                            ' Cap1 and Total both receive the computed count, so after this step
                            ' Cap1 holds the same figure as Total.
                            mCONCEPTOS.Item("DIAST").Cap1 = Incapacidades
                            mCONCEPTOS.Item("DIAST").Total = Incapacidades
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception text, prefixed with the method name, is shown and then swallowed, so
            ' values already written stay and the caller carries on.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of gdtFALTAS with tipo 'O' for the worker inside the absence window and stores
    ''' the count in both Cap1 and Total of DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario( _
                                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim PermisosSind As Integer = 0
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then '08.(DIASO) Días de permiso Solidario {IF}
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                            Exit Function
                        End If

                        ' As with the other absence counters, nothing is computed unless
                        ' PagoVigencia is exactly 'NO'.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim ArrReg() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            ' Every absence concept here chooses its window through
                            ' TipoCorteAusentismo: 'A' selects cut dates, and anything else
                            ' selects the period dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' In gdtFALTAS the worker key is column cve146 and the date is column
                            ' fha194; both date bounds are inclusive.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                            ArrReg = gdtFALTAS.Select(Filtro)
                            PermisosSind = ArrReg.Length()

                            ' This cap depends on the trimmed ClaveTipoNomina being '1', not on
                            ' the period category used for DIAST; with that payroll type, 8 rows
                            ' become 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And PermisosSind > 6 Then
                                PermisosSind = 6
                            End If

                            mCONCEPTOS.Item("DIASO").Cap1 = PermisosSind
                            mCONCEPTOS.Item("DIASO").Total = PermisosSind

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same counting as DIASO, but for rows with tipo 'P'; the count lands in DIASP's Cap1 and
    ''' Total, capped at 6 for payroll type '1'.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo( _
                                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim PermisosSSinS As Integer = 0
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then '09.(DIASP) Días de permiso sin sueldo {IF}
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1

                            Exit Function
                        End If


                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim ArrReg() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' Only the tipo letter differs from the other gdtFALTAS queries, so
                            ' adding a new absence kind means copying this query with a new
                            ' letter.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                            ArrReg = gdtFALTAS.Select(Filtro)
                            PermisosSSinS = ArrReg.Length()

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And PermisosSSinS > 6 Then
                                PermisosSSinS = 6
                            End If


                            mCONCEPTOS.Item("DIASP").Cap1 = PermisosSSinS
                            mCONCEPTOS.Item("DIASP").Total = PermisosSSinS

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'R' into DIASR, with the same captured-value shortcut,
    ''' PagoVigencia gate, window and cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo( _
                                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim RETARDOS As Integer = 0
                        If mCONCEPTOS.Item("DIASR").Capturado = True Then '10.(DIASR) Días de retardo {IF}
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim ArrReg() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' The window and columns are as in the other absence counters; only
                            ' rows with tipo 'R' are counted.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            ArrReg = gdtFALTAS.Select(Filtro)
                            RETARDOS = ArrReg.Length()

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And RETARDOS > 6 Then
                                RETARDOS = 6
                            End If

                            mCONCEPTOS.Item("DIASR").Cap1 = RETARDOS
                            mCONCEPTOS.Item("DIASR").Total = RETARDOS

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'S' into DIASS, under the same rules as the other absence
    ''' counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim SUSPENDIDOS As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado = True Then '11.(DIASS) Días de suspendido {IF}
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim ArrReg() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Rows with tipo 'S' are counted; with payroll type '1' the count is
                            ' then limited to 6.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                            ArrReg = gdtFALTAS.Select(Filtro)
                            SUSPENDIDOS = ArrReg.Length()

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And SUSPENDIDOS > 6 Then
                                SUSPENDIDOS = 6
                            End If

                            mCONCEPTOS.Item("DIASS").Cap1 = SUSPENDIDOS
                            mCONCEPTOS.Item("DIASS").Total = SUSPENDIDOS

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds DAUS as the sum of DIASF, DIASO, DIASP, DIASR and DIASS. There is no captured-value
    ''' check, and the sum is written only when PagoVigencia is 'NO'.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TotalDiasAusentismos As Integer = 0
                        Dim Filtro As String
                        Dim ArrReg() As DataRow
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date

                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Cap1 and Total of the five concepts are read as they stand, so their
                            ' counting methods must run first. For example, DIASF 1, DIASP 2 and
                            ' DIASR 1 with the others at 0 give 4. DIAST, DINCAP and DIASM are not
                            ' part of this sum.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of gdtAUSENTISMOSc with tipo 'C' for the worker into DIASC.Total only. Cap1 is
    ''' not written and no cap applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Permisos_Cs As Integer = 0
                        If mCONCEPTOS.Item("DIASC").Capturado = True Then '14.(DIASC) Días de permiso con sueldo {IF}
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim ArrReg() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' gdtAUSENTISMOSc is filtered with the same cve146 and fha194 columns
                            ' and inclusive bounds as gdtFALTAS.
                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                            ArrReg = gdtAUSENTISMOSc.Select(Filtro)

                            Permisos_Cs = ArrReg.Length()

                            mCONCEPTOS.Item("DIASC").Total = Permisos_Cs
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of gdtAUSENTISMOSc with tipo 'D' into DDESC.Total, leaving Cap1 as it was and
    ''' applying no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasDescanso As Integer = 0
                        If mCONCEPTOS.Item("DDESC").Capturado = True Then '15.(DDESC) Días de descanso {IF}
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim ArrReg() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                            ArrReg = gdtAUSENTISMOSc.Select(Filtro)

                            DiasDescanso = ArrReg.Length

                            mCONCEPTOS.Item("DDESC").Total = DiasDescanso
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of gdtAUSENTISMOSc with tipo 'X' into DIASX.Total, under the same rules as DIASC
    ''' and DDESC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TotalDescanso As Integer = 0
                        If mCONCEPTOS.Item("DIASX").Capturado = True Then '16.(DIASX) Días de descanso por vacaciones {IF}
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim Filtro As String
                            Dim ArrReg() As DataRow
                            Dim FechaInicial As Date
                            Dim FechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaInicial = mPERIODO.FechaCorteInicial
                                FechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                FechaInicial = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal()
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                                FechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Filtro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                            ArrReg = gdtAUSENTISMOSc.Select(Filtro)

                            TotalDescanso = ArrReg.Length

                            mCONCEPTOS.Item("DIASX").Total = TotalDescanso
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other counters, this one runs whatever PagoVigencia is. It counts rows of
    ''' gdtVACACIONES for the worker with CLAVE_AUSENTISMO 'V' into DVAC.Total only.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim TotalVacaciones As Integer = 0
                        If mCONCEPTOS.Item("DVAC").Capturado = True Then '25.(DVAC) Días de vacaciones {IF}
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                            Exit Function
                        End If

                        Dim Filtro As String
                        Dim ArrReg() As DataRow
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date

                        ' Vacations choose their window through their own setting,
                        ' TipoCorteVacaciones: 'A' selects cut dates, and anything else selects
                        ' the period dates.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal()
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                            FechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' gdtVACACIONES uses CLAVE_TRABAJADOR and FECHA columns, like the
                        ' incapacity table, and both bounds are inclusive.
                        Filtro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        ArrReg = gdtVACACIONES.Select(Filtro)

                        TotalVacaciones = ArrReg.Length

                        mCONCEPTOS.Item("DVAC").Total = TotalVacaciones
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM in priority order: a captured DNOM, then a captured DVIG, then a formula chosen
    ''' by PagoVigencia. The formulas read DVAC, DIASC, SEPD and the absence totals, so the counting
    ''' methods must have run already.
    ''' </summary>
    Function c_DNOM_DiasDeNomina( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim TotalAuto As Double = 0
        Dim ausentismos As Double = 0
        Dim TotalFaltas As Double = 0

        Try
            mTrab = mTRABAJADOR 'este esta demasiado transaccionado, viene desde atras del saldo o en el Nomina 76D también
            mPer = mPERIODO
            mCON = mCONCEPTOS

            ' A captured DNOM also sets DVIG.Total to the same Cap1, so the two concepts agree.
            If mCON.Item("DNOM").Capturado = True Then
                mCON.Item("DNOM").Total = mCON.Item("DNOM").Cap1
                mCON.Item("DVIG").Total = mCON.Item("DNOM").Cap1 '26042018
            Else
                ' When only DVIG is captured, DNOM takes DVIG's Total, not its Cap1.
                If mCON.Item("DVIG").Capturado Then
                    mCON.Item("DNOM").Total = mCON.Item("DVIG").Total '21022018
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then

                        mCON.Item("DNOM").Total = mTrab.DiasTrabajados - mCON.Item("DVAC").Total
                        TotalFaltas = mCON.Item("DNOM").Total

                        ' TotalAuto and ausentismos are still 0 on this path, so only vacations
                        ' are taken off: DNOM = DiasTrabajados - DVAC + SEPD. For example, 15 - 3
                        ' + 0 gives 12.
                        mCON.Item("DNOM").Total = TotalFaltas - (TotalAuto + ausentismos) + mCON.Item("SEPD").Total
                    Else
                        ' On the 'NO' path the calculation starts from days worked plus SEPD, then
                        ' removes vacations and paid leave (DIASC). For example, 15 + 0 - (2 + 1)
                        ' gives 12.
                        TotalFaltas = mTrab.DiasTrabajados + mCON.Item("SEPD").Total
                        TotalAuto = mCON.Item("DVAC").Total + mCON.Item("DIASC").Total

                        '24.Días de Ausentismos(DAUS) Suma de todos los ausentismos {FIJO}
                        ausentismos = (mCON.Item("DIASF").Total + _
                                                      mCON.Item("DINCAP").Total + _
                                                   mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + _
                                                   mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + _
                                                   mCON.Item("DIASR").Total + mCON.Item("DIASS").Total)


                        mCON.Item("DNOM").Total = TotalFaltas - (TotalAuto)

                        ' This clamp runs before absences are subtracted. With 3 days worked and 5
                        ' vacation days, -2 is first raised to 0, then lowered to -1 by a DAUS of
                        ' 1, and the final clamp brings it back to 0.
                        If mCON.Item("DNOM").Total < 0 Then
                            mCON.Item("DNOM").Total = 0
                        End If

                        ' Totals are copied into Cap1 for the eight absence concepts, so DAUS.Cap1
                        ' and DAUS.Total below come from the same figures even when a concept's
                        ' Cap1 differed from its Total.
                        mCON.Item("DIASF").Cap1 = mCON.Item("DIASF").Total
                        mCON.Item("DINCAP").Cap1 = mCON.Item("DINCAP").Total
                        mCON.Item("DIASM").Cap1 = mCON.Item("DIASM").Total
                        mCON.Item("DIAST").Cap1 = mCON.Item("DIAST").Total
                        mCON.Item("DIASO").Cap1 = mCON.Item("DIASO").Total
                        mCON.Item("DIASP").Cap1 = mCON.Item("DIASP").Total
                        mCON.Item("DIASR").Cap1 = mCON.Item("DIASR").Total
                        mCON.Item("DIASS").Cap1 = mCON.Item("DIASS").Total

                        'Capturar todos los tipos de faltas injustificadas

                        '24.Días de Ausentismos(DAUS) Suma de todos los ausentismos {FIJO}
                        mCON.Item("DAUS").Cap1 = (mCON.Item("DINCAP").Cap1 + _
                                                   mCON.Item("DIASM").Cap1 + mCON.Item("DIAST").Cap1 + _
                                                   mCON.Item("DIASF").Cap1 + _
                                                   mCON.Item("DIASO").Cap1 + mCON.Item("DIASP").Cap1 + _
                                                   mCON.Item("DIASR").Cap1 + mCON.Item("DIASS").Cap1)

                        ' This replaces the five-concept DAUS written by c_DAUS_DiasDeAusentismos
                        ' with an eight-concept sum that also includes DINCAP, DIASM and DIAST.
                        mCON.Item("DAUS").Total = mCON.Item("DINCAP").Total + _
                                                      mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + _
                                                      mCON.Item("DIASF").Total + _
                                                      mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + _
                                                      mCON.Item("DIASR").Total + mCON.Item("DIASS").Total

                        mCON.Item("DAUS").Total = mCON.Item("DIASF").Total + _
                                                   mCON.Item("DINCAP").Total + _
                                                   mCON.Item("DIASM").Total + mCON.Item("DIAST").Total + _
                                                   mCON.Item("DIASO").Total + mCON.Item("DIASP").Total + _
                                                   mCON.Item("DIASR").Total + mCON.Item("DIASS").Total

                        ' Absences are subtracted last. Continuing the example, 12 minus a DAUS of
                        ' 3 (DIASF 1, DIAST 2) leaves 9.
                        mCON.Item("DNOM").Total = mCON.Item("DNOM").Total - mCON.Item("DAUS").Total

                    End If
                End If
            End If

            ' Every branch that completes reaches this clamp, so a negative result, including a
            ' negative captured value, ends as 0.
            If mCON.Item("DNOM").Total < 0 Then
                mCON.Item("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' The worker key is added to the message so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Total of each 'P'-type concept listed in gPARAMS02.ConceptosPrevisionSocial onto
    ''' concept 49, then copies the result to EX49. Along the way it reads the DNOM and DPEND
    ''' totals.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim SalarioDiario, MontoMaximo As Double
        Dim iVence As Integer

        Try
            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCON = mCONCEPTOS

            Dim SD As Double
            ' CInt rounds halves to the nearest even number, so 14.5 days become 14 and 15.5 days
            ' become 16.
            iVence = CInt(mCON.Item("DNOM").Total + mCON.Item("DPEND").Total)

            ' When concept 49 has AplicaUma 'SI', the daily rate is gPARAMS02.UMA_Diario;
            ' otherwise it is SalarioMinimoDf. IIf evaluates both arguments either way.
            SalarioDiario = IIf(mCON.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SD = SalarioDiario * iVence 'total

            ' Decimal.Truncate drops the fraction toward zero, so 100.5 times 15, which is 1507.5,
            ' becomes 1507.
            SD = Decimal.Truncate(SD)


            'Traer el total obtenido y agregarle todo los conceptos de Deducciones que sean percepciones. Conceptos, listas. Traer a la 99 solo las percepciones 
            'que aplican de pensiones, y sumarlo con lo de arriba
            For Each oConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' The surrounding commas make a key match only as a whole entry, so the configured
                ' list must also end that key with a comma, including the last entry.
                Dim sConcepto As String = "," & oConcepto.Clave.Trim & ","
                ' The list first gets a leading comma and has all spaces removed, so 'K1, K2,'
                ' becomes ',K1,K2,' and the first key can match too. Only concepts whose trimmed
                ' TipoConcepto is 'P' are added.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), sConcepto)) And oConcepto.TipoConcepto.Trim = "P" Then
                    ' Each match is added onto 49's current Total rather than onto a fresh sum, so
                    ' any amount 49 held before the loop stays in the result.
                    mCON.Item("49").Total += oConcepto.Total
                End If
            Next
            ' EX49 receives the complete 49 total once every concept has been checked.
            mCON.Item("EX49").Total = mCON.Item("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1, or otherwise from the worker's DiasVacaciones. It
    ''' writes the same concept as c_DVAC_DiasDeVacaciones, so whichever of the two runs later
    ''' decides the value.
    ''' </summary>
    Function c_DIAS_DiasVacaciones( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim TotalVacaciones As Integer = 0

        Try
            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCON = mCONCEPTOS

            Dim iVac As Integer

            If mCON.Item("DVAC").Capturado Then
                ' Cap1 is tested as a condition: a nonzero value is copied, while zero leaves
                ' DVAC.Total as it was, so a captured zero does not clear it.
                If mCON.Item("DVAC").Cap1 Then
                    mCON.Item("DVAC").Total = mCON.Item("DVAC").Cap1
                End If
            Else
                iVac = mTrab.DiasVacaciones
                ' Zero or negative vacation days leave DVAC.Total unchanged; only a positive count
                ' is written.
                If Not iVac > 0 Then
                Else
                    mCON.Item("DVAC").Total = iVac
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
