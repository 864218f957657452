' Fills day-count payroll concepts for one worker and one period in a concepts collection, then
' derives payroll days (DNOM) and the capped social-welfare amount (EX49) from them. Each counting
' method first honours a manually captured value by copying Cap1 into Total. Otherwise, when
' gPARAMS02.PagoVigencia is "NO", it counts the worker's rows inside a date window in one of the
' global tables gdtINCAPACIDADES, gdtFALTAS, gdtAUSENTISMOSc or gdtVACACIONES, one row per day.
' Results pass only through the concept items; no function sets a return value, and errors are
' shown in a message box rather than rethrown. The counters must run before
' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina, which read their totals, and
' c_49_PREVISION_SOCIAL_ reads DNOM, so it comes after those.
Imports MinetraLogic
Imports Procnasa
Imports Procnasa.FONACOT
Imports Procnasa.IMSS
Imports Procnasa.CONTPAQ
Imports System.Windows.Forms
Imports Espirit.RE
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region "DIAS_DE_INCAPACIDAD"

    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        ' A captured value wins: Total takes Cap1 and the method leaves before any
                        ' table is read, so the count below never overwrites a manual entry.
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                            Exit Function
                        End If

                        ' When PagoVigencia is anything other than "NO", DIAST keeps whatever it
                        ' held before; nothing is reset to zero.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            ' TipoCorteIncapacidades "A" selects the period's cut-off dates; any
                            ' other value uses its regular start and end dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If
                            ' If the worker's last movement falls inside the window, counting
                            ' starts from that date and earlier days are skipped. Example: a
                            ' window of 01/03 to 15/03 with a last movement on 08/03 counts only
                            ' 08/03 to 15/03, while a movement outside the window leaves the start
                            ' unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Both window ends are inclusive, so a window whose start equals its
                            ' end still counts a row on that one date.
                            Dim mFiltro As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            Dim mRowss() As DataRow
                            mRowss = gdtINCAPACIDADES.Select(mFiltro)
                            ' Each matching row counts as one day, so two rows with the same date
                            ' count as two days, and no rows give zero.
                            mDIAS = mRowss.Length

                            ' Example: 8 matching rows in a period whose Categoria starts with S
                            ' yield 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            ' The 15-day cap applies only when the Q category and PagoConfianza
                            ' both hold; a Q period without PagoConfianza keeps the raw count.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza And mDIAS > 15 Then
                                mDIAS = 15
                            End If


                            ' Cap1 is written as well as Total so that sums over Cap1, such as the
                            ' one in c_DAUS_DiasDeAusentismos, see the computed count.
                            mCONCEPTOS.Item("DIAST").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIAST").Total = mDIAS
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' On any error the message names the method, and the concept keeps whatever values
            ' were already written; the caller is not told.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region

#Region "OTROS_PERMISOS"

    ''' <summary>
    ''' Follows the incapacity count's flow but reads gdtFALTAS rows of tipo O into DIASO. It takes
    ''' its window from TipoCorteAusentismo and caps by payroll type instead of period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='O')"
                            Dim mRowss() As DataRow
                            mRowss = gdtFALTAS.Select(mFiltro)
                            mDIAS = mRowss.Length

                            ' Workers whose ClaveTipoNomina is "1" get at most 6 days; other
                            ' payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASO").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASO").Total = mDIAS

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo P into DIASP. It uses the same captured-value check, window,
    ''' last-movement start and cap of 6 for payroll type 1 as the DIASO count.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='P')"
                            Dim mRowss() As DataRow
                            mRowss = gdtFALTAS.Select(mFiltro)
                            mDIAS = mRowss.Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASP").Total = mDIAS

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function
#End Region

#Region "FALTAS_RETARDOS_SUSPENSIONES"

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo R into DIASR; it matches the DIASP count except for the tipo
    ''' letter and the concept key.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='R')"
                            Dim mRowss() As DataRow
                            mRowss = gdtFALTAS.Select(mFiltro)
                            mDIAS = mRowss.Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASR").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASR").Total = mDIAS

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo S into DIASS, with the same captured-value shortcut, window
    ''' rules and cap of 6 for payroll type 1.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='S')"
                            Dim mRowss() As DataRow
                            mRowss = gdtFALTAS.Select(mFiltro)
                            mDIAS = mRowss.Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASS").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASS").Total = mDIAS

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds the Cap1 and Total values of DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, so it must
    ''' run after those concepts are filled. It has no captured-value check, so a manual DAUS value
    ''' is replaced whenever PagoVigencia is "NO". Incapacity concepts such as DIAST are not part of
    ''' this sum.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        ' DAUS is recalculated only when PagoVigencia is "NO"; otherwise its
                        ' earlier values stay.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 1 and DIASS 0 give a DAUS
                            ' of 4.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 +
                                mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' Total is summed on its own rather than copied from Cap1, so DAUS
                            ' Cap1 and Total agree only when each source concept's Cap1 and Total
                            ' agree.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total +
                                mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo C into DIASC. Unlike the gdtFALTAS counts, it applies no
    ''' cap and writes only Total, leaving Cap1 untouched.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='C')"
                            Dim mRowss() As DataRow
                            ' gdtAUSENTISMOSc is filtered on the same cve146 and fha194 columns as
                            ' gdtFALTAS.
                            mRowss = gdtAUSENTISMOSc.Select(mFiltro)
                            mDIAS = mRowss.Length

                            mCONCEPTOS.Item("DIASC").Total = mDIAS

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo D into the DDESC Total, with no cap and no Cap1 update.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='D')"
                            Dim mRowss() As DataRow
                            mRowss = gdtAUSENTISMOSc.Select(mFiltro)
                            mDIAS = mRowss.Length

                            mCONCEPTOS.Item("DDESC").Total = mDIAS

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo X into the DIASX Total, following the same rules as the
    ''' DIASC and DDESC counts.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASX").Capturado Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFECHA1 As Date
                            Dim mFECHA2 As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA1 = mPERIODO.FechaCorteInicial
                                mFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                mFECHA1 = mPERIODO.FechaInicial
                                mFECHA2 = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                                mFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            Dim mFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (tipo ='X')"
                            Dim mRowss() As DataRow
                            mRowss = gdtAUSENTISMOSc.Select(mFiltro)
                            mDIAS = mRowss.Length

                            mCONCEPTOS.Item("DIASX").Total = mDIAS

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

#End Region

#Region "DIAS_NOMINA"

    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO V into the DVAC Total. Unlike the other
    ''' counters it does not test PagoVigencia, so it runs under both settings.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(
                                                    mTRABAJADOR As CLS_TRABAJADORc,
                                                    mPERIODO As CLS_PERIODO,
                                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DVAC").Capturado Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                            Exit Function
                        End If

                        Dim mFECHA1 As Date
                        Dim mFECHA2 As Date
                        ' TipoCorteVacaciones "A" picks the cut-off dates, independent of the
                        ' incapacity and absence settings.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFECHA1 = mPERIODO.FechaCorteInicial
                            mFECHA2 = mPERIODO.FechaCorteFinal
                        Else
                            mFECHA1 = mPERIODO.FechaInicial
                            mFECHA2 = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= mFECHA1 And mTRABAJADOR.FechaUltimoMov <= mFECHA2 Then
                            mFECHA1 = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Vacation rows are matched on the CLAVE_TRABAJADOR and FECHA columns,
                        ' like the incapacity table, not on the cve146 and fha194 columns of the
                        ' absence tables.
                        Dim mFiltro As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFECHA1, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHA2, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        Dim mRowsx() As DataRow
                        mRowsx = gdtVACACIONES.Select(mFiltro)
                        mDIAS = mRowsx.Length

                        ' Only Total is set, and c_DNOM_DiasDeNomina subtracts it from the days
                        ' worked. c_DIAS_DiasVacaciones also writes the DVAC Total, so whichever
                        ' is called last decides the value.
                        mCONCEPTOS.Item("DVAC").Total = mDIAS

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) from days worked, SEPD, vacation and paid-permit days and the
    ''' absence concepts, and rebuilds DAUS along the way. All of its inputs must already be filled,
    ''' since it only reads their totals.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mDiasNoTrab As Double = 0
        Dim mDiasAus As Double = 0
        Dim mDiasTrab As Double = 0

        Try

            mTrab = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            With mCONCEPTOS

                ' A captured DNOM sets both the DNOM and DVIG totals to Cap1, so the two agree in
                ' this case.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else

                    ' Without a DNOM capture, a captured DVIG supplies DNOM through its Total, not
                    ' its Cap1.
                    If .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else

                        ' Under PagoVigencia "SI", mDiasNoTrab and mDiasAus are still 0 here, so
                        ' the result is days worked minus vacation plus SEPD. Example: 15 days
                        ' worked, DVAC 2 and SEPD 1 give 13, then 14.
                        If gPARAMS02.PagoVigencia = "SI" Then
                            .Item("DNOM").Total = mTrab.DiasTrabajados - .Item("DVAC").Total
                            mDiasTrab = .Item("DNOM").Total
                            .Item("DNOM").Total = mDiasTrab - (mDiasNoTrab + mDiasAus) + .Item("SEPD").Total
                        Else

                            ' Example for this branch: DiasTrabajados 15 and SEPD 0 give 15; DVAC
                            ' 2 and DIASC 1 make mDiasNoTrab 3, so DNOM becomes 12 before absences
                            ' are taken off.
                            mDiasTrab = mTrab.DiasTrabajados + .Item("SEPD").Total

                            mDiasNoTrab = .Item("DVAC").Total + .Item("DIASC").Total
                            mDiasAus = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total +
                                .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DNOM").Total = mDiasTrab - mDiasNoTrab

                            ' DNOM is clamped here and again at the end, so it never ends below
                            ' zero on this path.
                            If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

                            ' Copies each absence Total into its Cap1 so that both fields hold the
                            ' value used in this calculation.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total
                            ' DAUS is rebuilt here from eight concepts: DIASF, DINCAP, DIASM,
                            ' DIAST, DIASO, DIASP, DIASR and DIASS. When this runs after
                            ' c_DAUS_DiasDeAusentismos, it replaces that method's five-concept
                            ' sum.
                            .Item("DAUS").Cap1 =
                    .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 +
                    .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1

                            .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total +
                    .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total +
                                                .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                            ' Continuing the example, DIASF 2 and DIAST 1 make DAUS 3, and DNOM
                            ' becomes 12 - 3 = 9. Absences of 14 would give -2, which the check
                            ' below turns into 0.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total

                        End If
                    End If
                End If

                ' This check applies to every branch, so even a negative captured Cap1 or DVIG
                ' total leaves DNOM at zero.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

            End With

        Catch ex As Exception
            ' The message includes the worker's Clave to show which worker's calculation failed.
            MessageBox.Show("c_DNOM_DiasDeNomina" & "(" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' This adds every perception listed in ConceptosPrevisionSocial into concept "49" and copies
    ''' the result into EX49, up to the computed limit.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' The days used for the limit are DNOM plus DPEND, converted with CInt.
                        ' CInt rounds to the nearest whole number and sends halves to the even
                        ' one, so 14.5 becomes 14 and 15.5 becomes 16.
                        Dim mPSADM As Integer = CInt(.Item("DNOM").Total + .Item("DPEND").Total)
                        ' AplicaUma "SI" on concept 49 selects the daily UMA value; any other
                        ' value uses SalarioMinimoDf.
                        Dim mMonto As Double = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mMonto2 As Double = mMonto * CInt(mPSADM)
                        ' The limit is cut to whole units without rounding: a daily amount of
                        ' 100.50 times 15 days is 1507.5, which gives 1507.
                        mMonto2 = Decimal.Truncate(mMonto2)

                        For Each mCpto As CLS_CONCEPTO In mCONCEPTOS

                            Dim mPS As String = mCpto.Clave.Trim & ","
                            ' A concept matches when ",clave," appears in the list after a comma
                            ' is put in front and spaces are removed, so "01" does not match
                            ' "101". A key counts only if a comma follows it in the list: with
                            ' "1,2,3" the search text is ",1,2,3", and ",3," is not found. The
                            ' InStr position and the Boolean type test combine bitwise, with True
                            ' acting as -1, so the result is nonzero only when both hold.
                            If CBool(InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mPS) And (mCpto.TipoConcepto.Trim = "P")) Then
                                ' Totals are added onto whatever 49 already holds, since it is not
                                ' cleared first. Calling this twice adds the perceptions again,
                                ' and if "49" is itself listed as a P concept, its own total is
                                ' added too.
                                .Item("49").Total += mCpto.Total
                            End If
                        Next

                        ' EX49 takes the accumulated "49" total, limited to the daily amount
                        ' times the days.
                        .Item("EX49").Total = .Item("49").Total
                        ' Example: a 49 total of 2000 with a limit of 1507 gives EX49 1507, while
                        ' 49 keeps 2000; a smaller total passes through unchanged.
                        If .Item("EX49").Total > mMonto2 Then .Item("EX49").Total = mMonto2

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the DVAC Total from the worker's DiasVacaciones instead of counting table rows; only
    ''' the worker and the concepts are read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    mSALDOS As CLS_SALDOS_COLLECTION,
                                                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mDIAS As Integer = 0
        Try
            With mTRABAJADOR
                Dim mDIASVACACIONES As Integer
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured DVAC whose Cap1 is zero leaves Total as it was, yet still
                        ' exits, so the worker's own vacation days are not applied either.
                        If .Item("DVAC").Capturado Then
                            If .Item("DVAC").Cap1 <> 0 Then
                                .Item("DVAC").Total = .Item("DVAC").Cap1
                            End If
                            Exit Function
                        End If
                    End With
                    ' Zero or negative DiasVacaciones leave DVAC unchanged, so an earlier count
                    ' from c_DVAC_DiasDeVacaciones survives.
                    mDIASVACACIONES = mTRABAJADOR.DiasVacaciones
                    If mDIASVACACIONES > 0 Then
                        mCONCEPTOS.Item("DVAC").Total = mDIASVACACIONES

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try


    End Function

End Class
