' Computes the day-count payroll concepts for one worker and one period: incapacity days, the
' absence kinds (O, P, R, S, C, D, X), vacation days, the absence total and the payroll days. Each
' routine reads the global parameters in gPARAMS02, picks a date window from the period, trims its
' start to the worker's last movement date, and counts matching rows in a global DataTable. The
' counts are written into the concept collection as Cap1 and/or Total rather than returned.
' c_DNOM_DiasDeNomina reads those Totals, so the individual day concepts must be computed before
' it. Any exception is shown in a message box and swallowed, so the run continues with whatever
' values were already set.
Imports LORVAVEX.ESPIRIT.ADO.CLIENTE
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts the worker's incapacity days in gdtINCAPACIDADES (tipo I, clasificacion T) for the
    ''' period and stores them in concept DIAST, capped at 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDIAS_RT As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date

        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDIAS_RT = 0

            With mc
                ' A manually captured DIAST wins: Total is copied from Cap1 and no lookup is done.
                If .Item("DIAST").Capturado = True Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    ' Days are only counted when payment is not by vigencia; when PagoVigencia is
                    ' anything but "NO", DIAST's Total is left as it was.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Incapacities have their own cut setting: "A" uses the period's cut
                        ' dates, any other value uses its regular start and end dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFECHA_INI = mp.FechaCorteInicial
                            mFECHA_FIN = mp.FechaCorteFinal
                        Else
                            mFECHA_INI = mp.FechaInicial
                            mFECHA_FIN = mp.FechaFinal
                        End If

                        ' If the last movement date falls inside the window, counting starts
                        ' there, e.g. window 01/03 to 15/03 with a movement on 10/03 queries 10/03
                        ' to 15/03; a movement outside the window leaves the start unchanged.
                        If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                            mFECHA_INI = mt.FechaUltimoMov
                        End If
                        ' The filter text embeds the worker key and both dates as dd/MM/yyyy
                        ' strings; the range is inclusive at both ends.
                        mSENTENCIA = "(CLAVE_TRABAJADOR='" & mt.Clave.Trim _
                                        & "') and (FECHA>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                        & "' and FECHA<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                        & "') and (tipo ='I') and (clasificacion = 'T')"

                        ' Each matching row counts as one day, so the row count is the number of
                        ' days.
                        mREGISTROS_RDB = gdtINCAPACIDADES.Select(mSENTENCIA)


                        mDIAS_RT = mREGISTROS_RDB.Length
                        ' For payroll type "1" the count is limited to 6, e.g. 8 matching rows
                        ' give 6; other payroll types keep the full count.
                        If mt.ClaveTipoNomina.Trim = "1" And mDIAS_RT > 6 Then mDIAS_RT = 6

                        ' Both Cap1 and Total are set, so later code that reads either field, such
                        ' as the DAUS sums, sees the counted value.
                        .Item("DIAST").Cap1 = mDIAS_RT
                        .Item("DIAST").Total = mDIAS_RT

                    End If
                End If
            End With

        Catch ex As Exception
            ' The error is only displayed; the function then ends normally and DIAST keeps
            ' whatever it held before the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts rows of tipo O in gdtFALTAS for the worker and window and stores them in DIASO, with
    ''' the same capture rule, vigencia gate, last-movement trim and 6-day cap as DIAST.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDIASO As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date

        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDIASO = 0

            With mc
                If .Item("DIASO").Capturado = True Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Absence-type concepts use TipoCorteAusentismo rather than the incapacity
                        ' cut setting, so both settings must be kept consistent if the windows
                        ' should match.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_INI = mp.FechaCorteInicial
                            mFECHA_FIN = mp.FechaCorteFinal
                        Else
                            mFECHA_INI = mp.FechaInicial
                            mFECHA_FIN = mp.FechaFinal
                        End If

                        If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                            mFECHA_INI = mt.FechaUltimoMov
                        End If

                        ' gdtFALTAS identifies the worker in column cve146 and the date in fha194,
                        ' not CLAVE_TRABAJADOR and FECHA as in the incapacity table.
                        mSENTENCIA = "(cve146='" & mt.Clave.Trim _
                                        & "') and (fha194>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                        & "') and (tipo ='O')"

                        ' The same table holds the O, P, R and S records; only the tipo condition
                        ' distinguishes the four concepts.
                        mREGISTROS_RDB = gdtFALTAS.Select(mSENTENCIA)

                        mDIASO = mREGISTROS_RDB.Length
                        ' Same cap as the other absence counts: payroll type "1" never records
                        ' more than 6 days.
                        If mt.ClaveTipoNomina.Trim = "1" And mDIASO > 6 Then mDIASO = 6

                        .Item("DIASO").Cap1 = mDIASO
                        .Item("DIASO").Total = mDIASO

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same procedure as DIASO but for tipo P records, stored in concept DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDIASP As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date
        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDIASP = 0

            With mc
                If .Item("DIASP").Capturado = True Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                Else

                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_INI = mp.FechaCorteInicial
                            mFECHA_FIN = mp.FechaCorteFinal
                        Else
                            mFECHA_INI = mp.FechaInicial
                            mFECHA_FIN = mp.FechaFinal
                        End If

                        If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                            mFECHA_INI = mt.FechaUltimoMov
                        End If

                        ' Only the tipo letter differs from the DIASO filter.
                        mSENTENCIA = "(cve146='" & mt.Clave.Trim _
                                        & "') and (fha194>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                        & "') and (tipo ='P')"

                        mREGISTROS_RDB = gdtFALTAS.Select(mSENTENCIA)

                        mDIASP = mREGISTROS_RDB.Length
                        If mt.ClaveTipoNomina.Trim = "1" And mDIASP > 6 Then mDIASP = 6

                        .Item("DIASP").Cap1 = mDIASP
                        .Item("DIASP").Total = mDIASP

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same procedure as DIASO but for tipo R records, stored in concept DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDIASR As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date
        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDIASR = 0

            With mc
                If .Item("DIASR").Capturado = True Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_INI = mp.FechaCorteInicial
                            mFECHA_FIN = mp.FechaCorteFinal
                        Else
                            mFECHA_INI = mp.FechaInicial
                            mFECHA_FIN = mp.FechaFinal
                        End If

                        If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                            mFECHA_INI = mt.FechaUltimoMov
                        End If

                        mSENTENCIA = "(cve146='" & mt.Clave.Trim _
                                        & "') and (fha194>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                        & "') and (tipo ='R')"

                        mREGISTROS_RDB = gdtFALTAS.Select(mSENTENCIA)

                        mDIASR = mREGISTROS_RDB.Length
                        If mt.ClaveTipoNomina.Trim = "1" And mDIASR > 6 Then mDIASR = 6

                        .Item("DIASR").Cap1 = mDIASR
                        .Item("DIASR").Total = mDIASR

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same procedure as DIASO but for tipo S records, stored in concept DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDIASS As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date
        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDIASS = 0

            With mc
                If .Item("DIASS").Capturado = True Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_INI = mp.FechaCorteInicial
                            mFECHA_FIN = mp.FechaCorteFinal
                        Else
                            mFECHA_INI = mp.FechaInicial
                            mFECHA_FIN = mp.FechaFinal
                        End If

                        If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                            mFECHA_INI = mt.FechaUltimoMov
                        End If

                        mSENTENCIA = "(cve146='" & mt.Clave.Trim _
                                        & "') and (fha194>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                        & "') and (tipo ='S')"

                        mREGISTROS_RDB = gdtFALTAS.Select(mSENTENCIA)

                        mDIASS = mREGISTROS_RDB.Length
                        If mt.ClaveTipoNomina.Trim = "1" And mDIASS > 6 Then mDIASS = 6

                        .Item("DIASS").Cap1 = mDIASS
                        .Item("DIASS").Total = mDIASS

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Builds the absence total DAUS from the five counts DIASF, DIASO, DIASP, DIASR and DIASS, so
    ''' those must already be computed.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDAUS As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date
        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDAUS = 0

            ' Unlike the single-kind counts there is no captured check: when PagoVigencia is "NO",
            ' DAUS is always recomputed and any captured value is overwritten.
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHA_INI = mp.FechaCorteInicial
                    mFECHA_FIN = mp.FechaCorteFinal
                Else
                    mFECHA_INI = mp.FechaInicial
                    mFECHA_FIN = mp.FechaFinal
                End If

                If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                    mFECHA_INI = mt.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately, so a captured kind contributes its Cap1 to
                ' both, e.g. DIASF 1, DIASO 2 and the rest 0 give DAUS 3; c_DNOM_DiasDeNomina
                ' later recomputes DAUS with eight kinds.
                mc("DAUS").Cap1 = mc("DIASF").Cap1 + mc("DIASO").Cap1 + mc("DIASP").Cap1 +
                                    mc("DIASR").Cap1 + mc("DIASS").Cap1
                mc("DAUS").Total = mc("DIASF").Total + mc("DIASO").Total + mc("DIASP").Total +
                                    mc("DIASR").Total + mc("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts rows of tipo C in gdtAUSENTISMOSc and stores the result only in the DIASC Total;
    ''' there is no 6-day cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDIASC As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date
        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDIASC = 0

            With mc
                If .Item("DIASC").Capturado = True Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_INI = mp.FechaCorteInicial
                            mFECHA_FIN = mp.FechaCorteFinal
                        Else
                            mFECHA_INI = mp.FechaInicial
                            mFECHA_FIN = mp.FechaFinal
                        End If

                        If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                            mFECHA_INI = mt.FechaUltimoMov
                        End If

                        mSENTENCIA = "(cve146='" & mt.Clave.Trim _
                                        & "') and (fha194>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                        & "') and (tipo ='C')"

                        ' gdtAUSENTISMOSc uses the same cve146 and fha194 columns as gdtFALTAS and
                        ' holds the C, D and X records.
                        mREGISTROS_RDB = gdtAUSENTISMOSc.Select(mSENTENCIA)

                        mDIASC = mREGISTROS_RDB.Length

                        ' Cap1 is not touched here, so it keeps its earlier value;
                        ' c_DNOM_DiasDeNomina subtracts this Total from the payroll days.
                        .Item("DIASC").Total = mDIASC

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same procedure as DIASC but for tipo D records, stored only in the DDESC Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDDESC As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date
        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDDESC = 0

            With mc
                If .Item("DDESC").Capturado = True Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_INI = mp.FechaCorteInicial
                            mFECHA_FIN = mp.FechaCorteFinal
                        Else
                            mFECHA_INI = mp.FechaInicial
                            mFECHA_FIN = mp.FechaFinal
                        End If

                        If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                            mFECHA_INI = mt.FechaUltimoMov
                        End If

                        mSENTENCIA = "(cve146='" & mt.Clave.Trim _
                                        & "') and (fha194>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                        & "') and (tipo ='D')"

                        mREGISTROS_RDB = gdtAUSENTISMOSc.Select(mSENTENCIA)

                        mDDESC = mREGISTROS_RDB.Length

                        .Item("DDESC").Total = mDDESC

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same procedure as DIASC but for tipo X records, stored only in the DIASX Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDIASX As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date
        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDIASX = 0

            With mc
                If .Item("DIASX").Capturado = True Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_INI = mp.FechaCorteInicial
                            mFECHA_FIN = mp.FechaCorteFinal
                        Else
                            mFECHA_INI = mp.FechaInicial
                            mFECHA_FIN = mp.FechaFinal
                        End If

                        If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                            mFECHA_INI = mt.FechaUltimoMov
                        End If

                        mSENTENCIA = "(cve146='" & mt.Clave.Trim _
                                        & "') and (fha194>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                        & "') and (tipo ='X')"

                        mREGISTROS_RDB = gdtAUSENTISMOSc.Select(mSENTENCIA)

                        mDIASX = mREGISTROS_RDB.Length

                        .Item("DIASX").Total = mDIASX

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts the worker's vacation days in gdtVACACIONES (CLAVE_AUSENTISMO V) and stores them in
    ''' the DVAC Total.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mREGISTROS_RDB() As DataRow
        Dim mSENTENCIA As String

        Dim mDVAC As Int32

        Dim mFECHA_INI As Date
        Dim mFECHA_FIN As Date
        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            mDVAC = 0

            With mc
                If .Item("DVAC").Capturado = True Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                Else
                    ' There is no PagoVigencia check, so DVAC is computed in both payment modes;
                    ' this matters because c_DNOM_DiasDeNomina subtracts DVAC in both. Its window
                    ' follows TipoCorteVacaciones.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        mFECHA_INI = mp.FechaCorteInicial
                        mFECHA_FIN = mp.FechaCorteFinal
                    Else
                        mFECHA_INI = mp.FechaInicial
                        mFECHA_FIN = mp.FechaFinal
                    End If

                    If mt.FechaUltimoMov >= mFECHA_INI And mt.FechaUltimoMov <= mFECHA_FIN Then
                        mFECHA_INI = mt.FechaUltimoMov
                    End If

                    ' The vacation table uses CLAVE_TRABAJADOR and FECHA like the incapacity
                    ' table, and filters on CLAVE_AUSENTISMO instead of tipo.
                    mSENTENCIA = "(CLAVE_TRABAJADOR='" & mt.Clave.Trim _
                                    & "') and (FECHA>='" & Format(mFECHA_INI, "dd/MM/yyyy") _
                                    & "' and FECHA<='" & Format(mFECHA_FIN, "dd/MM/yyyy") _
                                    & "') and (CLAVE_AUSENTISMO ='V')"


                    mREGISTROS_RDB = gdtVACACIONES.Select(mSENTENCIA)

                    ' There is no cap for vacation days, whatever the payroll type.
                    mDVAC = mREGISTROS_RDB.Length

                    .Item("DVAC").Total = mDVAC

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes the payroll days DNOM from the worker's days worked, the separation days SEPD and
    ''' the absence concepts, choosing one of four cases, and never leaves DNOM negative.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dDIAS As Double = 0
        Dim dAUSE As Double = 0
        Dim dOTRAS As Double = 0

        Try

            Dim mt As CLS_TRABAJADORc : mt = mTRABAJADOR
            Dim mc As CLS_COLLECTION_CONCEPTOS : mc = mCONCEPTOS
            Dim mp As CLS_PERIODO : mp = mPERIODO

            With mc
                ' A captured DNOM sets both DNOM and DVIG to the captured Cap1, and none of the
                ' other concepts are read.
                If .Item("DNOM").Capturado = True Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else

                    'Si 'DVIGENCIA' = 'NO' entonces; 'DNOMINA' = 'DIAS TRABAJADOS' - 'DIAS DE AUSENTISMO' 
                    ',,es decir, 'DNOMINA' = 'DIASLAB' - 'DAUS'
                    'Si 'DVIGENCIA' = 'SI' entonces; 'DNOMINA' = 'DVIGENCIA' - 'DIAS CONCEPTOS DE AUSENTISMO' + 'SEPD'
                    ',,es decir, 'DNOMINA' = 'DIASTRAB' - ('DAUS' + 'DVAC') + 'SEPD'
                    If .Item("DVIG").Capturado = True Then
                        ' When DVIG was captured but DNOM was not, DNOM takes DVIG's Total
                        ' directly.
                        .Item("DNOM").Total = .Item("DVIG").Total
                    ElseIf gPARAMS02.PagoVigencia = "SI" Then

                        ' Vigencia payment: DNOM starts as days worked minus vacation days.
                        .Item("DNOM").Total = mt.DiasTrabajados - .Item("DVAC").Total

                        ' dAUSE and dOTRAS are still 0 on this branch, so the next step only adds
                        ' SEPD: e.g. 15 days worked, DVAC 2 and SEPD 1 give 15 - 2 + 1 = 14.
                        dDIAS = .Item("DNOM").Total

                        '20110126 - Habia programado que los conpceptos de ausentismo para el CONTPAQi 
                        '           puediesen ser calculados aún con el pago por vigencia
                        '           sin embargo, debe reunir mas datos (estos conceptos se restaban, entonces para 
                        '           SFO se suman para despejar la operacion.
                        .Item("DNOM").Total = dDIAS - (dAUSE + dOTRAS) + .Item("SEPD").Total

                    Else

                        ' Non-vigencia payment: SEPD is added to the days worked before anything
                        ' is subtracted.
                        dDIAS = mt.DiasTrabajados + .Item("SEPD").Total
                        ' Vacation and paid-leave days are subtracted first, e.g. 15 worked, SEPD
                        ' 0, DVAC 2 and DIASC 1 give 12.
                        dAUSE = .Item("DVAC").Total + .Item("DIASC").Total
                        dOTRAS = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + _
                                 .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + _
                                 .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DNOM").Total = dDIAS - dAUSE

                        ' The intermediate result is clamped before the absences are subtracted,
                        ' so large vacation counts cannot push it below zero.
                        If .Item("DNOM").Total < 0 Then
                            .Item("DNOM").Total = 0
                        End If

                        ' Each absence kind's Total is copied into its Cap1, so the Cap1 sum for
                        ' DAUS below equals the Total sum.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total

                        ' DAUS is rebuilt here from eight kinds, adding DINCAP and DIASM to the
                        ' five that c_DAUS_DiasDeAusentismos sums, so this overrides that method's
                        ' result.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + _
                                            .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + _
                                            .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + _
                                            .Item("DIASR").Cap1 + .Item("DIASS").Cap1

                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + _
                                              .Item("DIAST").Total + .Item("DIASF").Total + _
                                              .Item("DIASO").Total + .Item("DIASP").Total + _
                                              .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + _
                                              .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + _
                                              .Item("DIASR").Total + .Item("DIASS").Total

                        ' Absences are then subtracted, e.g. 12 days after vacations with DIASF 1
                        ' and DIAST 2 gives DAUS 3 and DNOM 9.
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total

                    End If
                End If

                ' This final clamp applies to every branch, including captured and DVIG-derived
                ' values, so DNOM is never below zero.
                If .Item("DNOM").Total < 0 Then
                    .Item("DNOM").Total = 0
                End If

            End With


        Catch ex As Exception
            ' The message includes the worker key to show whose calculation failed; the error is
            ' not rethrown, so DNOM keeps any value already assigned.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try


    End Function

End Class
