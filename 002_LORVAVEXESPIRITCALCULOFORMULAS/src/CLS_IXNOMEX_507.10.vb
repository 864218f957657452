' Computes the day-count concepts of a payroll calculation for one worker and one period, reading
' and writing entries of the concept collection keyed by code (DIAST, DIASO, DIASP, DIASR, DIASS,
' DIASC, DDESC, DIASX, DVAC, DAUS, DNOM, 49). Most counting methods follow one path: a captured
' concept keeps its Cap1 as Total. Otherwise they pick a date window from the period, move its
' start to the worker's last movement date if that date falls inside, and count the worker's
' matching rows in a shared global DataTable, one row per day. The aggregating methods only read
' totals left by the others, so the per-type counts must run before c_DAUS and c_DNOM, and the
' concepts that c_49 sums must be final before it runs. Every method catches its own exceptions
' and shows them in a MessageBox, keeping whatever it had already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS
Imports System.Windows.Forms

Partial Public Class CLS_IXNOMEX_507
    Implements I_FORMULARIO
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024
            With mTr		'45085-21022024

                ' Capture takes precedence: a hand-entered Cap1 becomes Total and no table lookup
                ' is made.
                If mC("DIAST").Capturado = True Then		'45085-21022024
                    mC("DIAST").Total = mC("DIAST").Cap1		'45085-21022024
                Else		'45085-21022024
                    ' Counting happens only when PagoVigencia is "NO"; in any other mode an
                    ' uncaptured DIAST keeps its prior Cap1 and Total.
                    If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                        Dim mf As String		'45085-21022024
                        Dim mAus() As DataRow		'45085-21022024
                        Dim mFIni As Date		'45085-21022024
                        Dim mFFin As Date		'45085-21022024

                        ' Incapacities have their own window switch: "A" uses the period's cut-off
                        ' dates, and any other value uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then		'45085-21022024
                            mFIni = mPe.FechaCorteInicial		'45085-21022024
                            mFFin = mPe.FechaCorteFinal		'45085-21022024
                        Else		'45085-21022024
                            mFIni = mPe.FechaInicial		'45085-21022024
                            mFFin = mPe.FechaFinal		'45085-21022024
                        End If		'45085-21022024

                        ' A worker whose last movement falls inside the window is counted only
                        ' from that date. Example: window 01/03 to 15/03 and FechaUltimoMov 10/03
                        ' give 10/03 to 15/03, so a row dated 08/03 is not counted. A movement
                        ' date outside the window leaves the window as it is.
                        If .FechaUltimoMov >= mFIni And .FechaUltimoMov <= mFFin Then mFIni = .FechaUltimoMov		'45085-21022024
                        ' Both date bounds are inclusive, and the worker key is trimmed before it
                        ' is quoted into the filter, so it must equal the table's CLAVE_TRABAJADOR
                        ' text exactly.
                        mf = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') " & "and (FECHA>='" & Format(mFIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"		'45085-21022024
                        mAus = gdtINCAPACIDADES.Select(mf)		'45085-21022024
                        ' Each matching row counts as one day, so two rows on the same date count
                        ' twice, and no rows give 0.
                        mDias = mAus.Length		'45085-21022024

                        ' For ClaveTipoNomina "1" the count is capped at 6: 8 matching rows give 6
                        ' and 4 give 4. Other payroll types are not capped.
                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then		'45085-21022024
                            mDias = 6		'45085-21022024
                        End If		'45085-21022024

                        ' Writing Cap1 as well as Total keeps the two in step for c_DAUS, which
                        ' sums Cap1 values and Total values separately.
                        mC("DIAST").Cap1 = mDias		'45085-21022024
                        mC("DIAST").Total = mDias		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End With		'45085-21022024

        Catch ex As Exception
            ' The message names the method. DIAST keeps whatever was written before the failure,
            ' and the caller receives no error.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo O in gdtFALTAS for the worker into DIASO. It uses the same capture
    ''' precedence, PagoVigencia gate, window narrowing and cap of 6 as c_DIAST.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024

            With mTr		'45085-21022024

                ' A captured DIASO skips the lookup, so its Cap1 stands even when gdtFALTAS holds
                ' rows for the period.
                If mC("DIASO").Capturado = True Then		'45085-21022024
                    mC("DIASO").Total = mC("DIASO").Cap1		'45085-21022024
                Else		'45085-21022024
                    If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                        Dim mf As String		'45085-21022024
                        Dim mAus() As DataRow		'45085-21022024
                        Dim mFIni As Date		'45085-21022024
                        Dim mFFin As Date		'45085-21022024

                        ' This counter and the other gdtFALTAS and gdtAUSENTISMOSc counters share
                        ' TipoCorteAusentismo. Incapacities use TipoCorteIncapacidades and
                        ' vacations use TipoCorteVacaciones.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then		'45085-21022024
                            mFIni = mPe.FechaCorteInicial		'45085-21022024
                            mFFin = mPe.FechaCorteFinal		'45085-21022024
                        Else		'45085-21022024
                            mFIni = mPe.FechaInicial		'45085-21022024
                            mFFin = mPe.FechaFinal		'45085-21022024
                        End If		'45085-21022024

                        If .FechaUltimoMov >= mFIni And .FechaUltimoMov <= mFFin Then mFIni = .FechaUltimoMov		'45085-21022024
                        ' gdtFALTAS is filtered on cve146 for the worker key and fha194 for the
                        ' date. Only the tipo letter differs between this method and its siblings
                        ' for P, R and S.
                        mf = "(cve146='" & .Clave.Trim & "') " & "and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='O')"		'45085-21022024
                        mAus = gdtFALTAS.Select(mf)		'45085-21022024
                        mDias = mAus.Length		'45085-21022024

                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then		'45085-21022024
                            mDias = 6		'45085-21022024
                        End If		'45085-21022024

                        mC("DIASO").Cap1 = mDias		'45085-21022024
                        mC("DIASO").Total = mDias		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End With		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting as c_DIASO over gdtFALTAS, for rows of tipo P, with the capped count stored in
    ''' both Cap1 and Total of DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024
            With mTr		'45085-21022024

                If mC("DIASP").Capturado = True Then		'45085-21022024
                    mC("DIASP").Total = mC("DIASP").Cap1		'45085-21022024
                Else		'45085-21022024
                    If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                        Dim mf As String		'45085-21022024
                        Dim mAus() As DataRow		'45085-21022024
                        Dim mFIni As Date		'45085-21022024
                        Dim mFFin As Date		'45085-21022024

                        If gPARAMS02.TipoCorteAusentismo = "A" Then		'45085-21022024
                            mFIni = mPe.FechaCorteInicial		'45085-21022024
                            mFFin = mPe.FechaCorteFinal		'45085-21022024
                        Else		'45085-21022024
                            mFIni = mPe.FechaInicial		'45085-21022024
                            mFFin = mPe.FechaFinal		'45085-21022024
                        End If		'45085-21022024

                        If .FechaUltimoMov >= mFIni And .FechaUltimoMov <= mFFin Then mFIni = .FechaUltimoMov		'45085-21022024
                        ' A row has a single tipo value, so it is counted by at most one of the O,
                        ' P, R and S methods.
                        mf = "(cve146='" & .Clave.Trim & "') " & "and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='P')"		'45085-21022024
                        mAus = gdtFALTAS.Select(mf)		'45085-21022024
                        mDias = mAus.Length		'45085-21022024

                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then		'45085-21022024
                            mDias = 6		'45085-21022024
                        End If		'45085-21022024

                        mC("DIASP").Cap1 = mDias		'45085-21022024
                        mC("DIASP").Total = mDias		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End With		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting over gdtFALTAS for rows of tipo R, stored in DIASR. Each row counts as one
    ''' unit, whatever else the row holds.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024
            With mTr		'45085-21022024

                If mC("DIASR").Capturado = True Then		'45085-21022024
                    mC("DIASR").Total = mC("DIASR").Cap1		'45085-21022024
                Else		'45085-21022024
                    If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                        Dim mf As String		'45085-21022024
                        Dim mAus() As DataRow		'45085-21022024
                        Dim mFIni As Date		'45085-21022024
                        Dim mFFin As Date		'45085-21022024

                        If gPARAMS02.TipoCorteAusentismo = "A" Then		'45085-21022024
                            mFIni = mPe.FechaCorteInicial		'45085-21022024
                            mFFin = mPe.FechaCorteFinal		'45085-21022024
                        Else		'45085-21022024
                            mFIni = mPe.FechaInicial		'45085-21022024
                            mFFin = mPe.FechaFinal		'45085-21022024
                        End If		'45085-21022024

                        If .FechaUltimoMov >= mFIni And .FechaUltimoMov <= mFFin Then mFIni = .FechaUltimoMov		'45085-21022024
                        mf = "(cve146='" & .Clave.Trim & "') " & "and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='R')"		'45085-21022024
                        mAus = gdtFALTAS.Select(mf)		'45085-21022024
                        mDias = mAus.Length		'45085-21022024

                        ' As in the sibling methods, the cap applies after counting, so for
                        ' payroll type "1" a period with 7 R rows yields 6.
                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then		'45085-21022024
                            mDias = 6		'45085-21022024
                        End If		'45085-21022024

                        mC("DIASR").Cap1 = mDias		'45085-21022024
                        mC("DIASR").Total = mDias		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End With		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same counting over gdtFALTAS for rows of tipo S, stored in both Cap1 and Total of DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024
            With mTr		'45085-21022024

                If mC("DIASS").Capturado = True Then		'45085-21022024
                    mC("DIASS").Total = mC("DIASS").Cap1		'45085-21022024
                Else		'45085-21022024
                    If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                        Dim mf As String		'45085-21022024
                        Dim mAus() As DataRow		'45085-21022024
                        Dim mFIni As Date		'45085-21022024
                        Dim mFFin As Date		'45085-21022024

                        If gPARAMS02.TipoCorteAusentismo = "A" Then		'45085-21022024
                            mFIni = mPe.FechaCorteInicial		'45085-21022024
                            mFFin = mPe.FechaCorteFinal		'45085-21022024
                        Else		'45085-21022024
                            mFIni = mPe.FechaInicial		'45085-21022024
                            mFFin = mPe.FechaFinal		'45085-21022024
                        End If		'45085-21022024

                        If .FechaUltimoMov >= mFIni And .FechaUltimoMov <= mFFin Then mFIni = .FechaUltimoMov		'45085-21022024
                        mf = "(cve146='" & .Clave.Trim & "') " & "and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='S')"		'45085-21022024
                        mAus = gdtFALTAS.Select(mf)		'45085-21022024
                        mDias = mAus.Length		'45085-21022024

                        If .ClaveTipoNomina.Trim = "1" And mDias > 6 Then		'45085-21022024
                            mDias = 6		'45085-21022024
                        End If		'45085-21022024

                        mC("DIASS").Cap1 = mDias		'45085-21022024
                        mC("DIASS").Total = mDias		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End With		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, Cap1 from their Cap1 values and Total
    ''' from their Totals, so all five must already hold their final values. Nothing is summed when
    ''' PagoVigencia is not "NO", and DAUS has no capture check here. c_DNOM later rebuilds DAUS
    ''' with DINCAP, DIASM and DIAST added.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024

            If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                Dim mf As String		'45085-21022024
                Dim mAux() As DataRow		'45085-21022024
                Dim mFIni As Date		'45085-21022024
                Dim mFFin As Date		'45085-21022024

                If gPARAMS02.TipoCorteAusentismo = "A" Then		'45085-21022024
                    mFIni = mPe.FechaCorteInicial		'45085-21022024
                    mFFin = mPe.FechaCorteFinal		'45085-21022024
                Else		'45085-21022024
                    mFIni = mPe.FechaInicial		'45085-21022024
                    mFFin = mPe.FechaFinal		'45085-21022024
                End If		'45085-21022024

                If mTr.FechaUltimoMov >= mFIni And mTr.FechaUltimoMov <= mFFin Then mFIni = mTr.FechaUltimoMov		'45085-21022024
                ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give a DAUS of 6.
                mC("DAUS").Cap1 = mC("DIASF").Cap1 + mC("DIASO").Cap1 + mC("DIASP").Cap1 + mC("DIASR").Cap1 + mC("DIASS").Cap1		'45085-21022024
                mC("DAUS").Total = mC("DIASF").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total		'45085-21022024
            End If		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo C in gdtAUSENTISMOSc for the worker into DIASC. Unlike the gdtFALTAS
    ''' counters it writes only Total and applies no cap of 6, so 8 rows give 8 for every payroll
    ''' type.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024
            With mTr		'45085-21022024

                If mC("DIASC").Capturado = True Then		'45085-21022024
                    mC("DIASC").Total = mC("DIASC").Cap1		'45085-21022024
                Else		'45085-21022024
                    If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                        Dim mf As String		'45085-21022024
                        Dim mAus() As DataRow		'45085-21022024
                        Dim mFIni As Date		'45085-21022024
                        Dim mFFin As Date		'45085-21022024

                        If gPARAMS02.TipoCorteAusentismo = "A" Then		'45085-21022024
                            mFIni = mPe.FechaCorteInicial		'45085-21022024
                            mFFin = mPe.FechaCorteFinal		'45085-21022024
                        Else		'45085-21022024
                            mFIni = mPe.FechaInicial		'45085-21022024
                            mFFin = mPe.FechaFinal		'45085-21022024
                        End If		'45085-21022024

                        If .FechaUltimoMov >= mFIni And .FechaUltimoMov <= mFFin Then mFIni = .FechaUltimoMov		'45085-21022024
                        mf = "(cve146='" & .Clave.Trim & "') " & "and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='C')"		'45085-21022024
                        mAus = gdtAUSENTISMOSc.Select(mf)		'45085-21022024
                        mDias = mAus.Length		'45085-21022024
                        ' Cap1 is left unchanged. c_DNOM reads DIASC.Total and subtracts it
                        ' together with DVAC.
                        mC("DIASC").Total = mDias		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End With		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo D in gdtAUSENTISMOSc into DDESC.Total. It follows the same capture,
    ''' window and PagoVigencia rules as c_DIASC, with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024
            With mTr		'45085-21022024

                If mC("DDESC").Capturado = True Then		'45085-21022024
                    mC("DDESC").Total = mC("DDESC").Cap1		'45085-21022024
                Else		'45085-21022024
                    If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                        Dim mf As String		'45085-21022024
                        Dim mAus() As DataRow		'45085-21022024
                        Dim mFIni As Date		'45085-21022024
                        Dim mFFin As Date		'45085-21022024

                        If gPARAMS02.TipoCorteAusentismo = "A" Then		'45085-21022024
                            mFIni = mPe.FechaCorteInicial		'45085-21022024
                            mFFin = mPe.FechaCorteFinal		'45085-21022024
                        Else		'45085-21022024
                            mFIni = mPe.FechaInicial		'45085-21022024
                            mFFin = mPe.FechaFinal		'45085-21022024
                        End If		'45085-21022024

                        If .FechaUltimoMov >= mFIni And .FechaUltimoMov <= mFFin Then mFIni = .FechaUltimoMov		'45085-21022024
                        mf = "(cve146='" & .Clave.Trim & "') " & "and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='D')"		'45085-21022024
                        mAus = gdtAUSENTISMOSc.Select(mf)		'45085-21022024
                        mDias = mAus.Length		'45085-21022024
                        mC("DDESC").Total = mDias		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End With		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of tipo X in gdtAUSENTISMOSc into DIASX.Total, under the same rules as c_DIASC
    ''' and with no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024
            With mTr		'45085-21022024

                If mC("DIASX").Capturado = True Then		'45085-21022024
                    mC("DIASX").Total = mC("DIASX").Cap1		'45085-21022024
                Else		'45085-21022024
                    If gPARAMS02.PagoVigencia = "NO" Then		'45085-21022024

                        Dim mf As String		'45085-21022024
                        Dim mAus() As DataRow		'45085-21022024
                        Dim mFIni As Date		'45085-21022024
                        Dim mFFin As Date		'45085-21022024

                        If gPARAMS02.TipoCorteAusentismo = "A" Then		'45085-21022024
                            mFIni = mPe.FechaCorteInicial		'45085-21022024
                            mFFin = mPe.FechaCorteFinal		'45085-21022024
                        Else		'45085-21022024
                            mFIni = mPe.FechaInicial		'45085-21022024
                            mFFin = mPe.FechaFinal		'45085-21022024
                        End If		'45085-21022024

                        If .FechaUltimoMov >= mFIni And .FechaUltimoMov <= mFFin Then mFIni = .FechaUltimoMov		'45085-21022024
                        mf = "(cve146='" & .Clave.Trim & "') " & "and (fha194>='" & Format(mFIni, "dd/MM/yyyy") & "' and fha194<='" & Format(mFFin, "dd/MM/yyyy") & "') and (tipo ='X')"		'45085-21022024
                        mAus = gdtAUSENTISMOSc.Select(mf)		'45085-21022024
                        mDias = mAus.Length		'45085-21022024
                        mC("DIASX").Total = mDias		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End With		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's rows of gdtVACACIONES with CLAVE_AUSENTISMO V inside the window chosen
    ''' by TipoCorteVacaciones. Unlike the absence counters it runs whatever PagoVigencia holds, so
    ''' both branches of c_DNOM receive a DVAC total. c_DIAS_DiasVacaciones also writes DVAC.Total,
    ''' so whichever of the two runs later decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mDias As Integer = 0		'45085-21022024

            If mC("DVAC").Capturado = True Then		'45085-21022024
                mC("DVAC").Total = mC("DVAC").Cap1		'45085-21022024
            Else		'45085-21022024
                Dim mf As String		'45085-21022024
                Dim mAux() As DataRow		'45085-21022024
                Dim mFIni As Date		'45085-21022024
                Dim mFFin As Date		'45085-21022024

                If gPARAMS02.TipoCorteVacaciones = "A" Then		'45085-21022024
                    mFIni = mPe.FechaCorteInicial		'45085-21022024
                    mFFin = mPe.FechaCorteFinal		'45085-21022024
                Else		'45085-21022024
                    mFIni = mPe.FechaInicial		'45085-21022024
                    mFFin = mPe.FechaFinal		'45085-21022024
                End If		'45085-21022024

                ' The window start moves to the last movement date as in the other counters, so
                ' vacation rows dated before a movement inside the window are not counted.
                If mTr.FechaUltimoMov >= mFIni And mTr.FechaUltimoMov <= mFFin Then mFIni = mTr.FechaUltimoMov		'45085-21022024
                mf = "(CLAVE_TRABAJADOR='" & mTr.Clave.Trim & "') " & "and (FECHA>='" & Format(mFIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"		'45085-21022024
                mAux = gdtVACACIONES.Select(mf)		'45085-21022024
                mDias = mAux.Length		'45085-21022024
                ' Only Total is set; an uncaptured DVAC keeps its Cap1.
                mC("DVAC").Total = mDias		'45085-21022024
            End If		'45085-21022024

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the payable days DNOM from the worker's DiasTrabajados minus vacation and absence
    ''' totals, so it must run after DVAC, DIASC, SEPD and every absence concept. A captured DNOM
    ''' wins and is mirrored into DVIG. Otherwise a captured DVIG is copied into DNOM, and otherwise
    ''' the PagoVigencia mode picks the formula. The final result is never below 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasNomina As Double = 0
        Dim mDiasAusentismo As Double = 0
        Dim mDiasVacaciones As Double = 0
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024

            If mC("DNOM").Capturado = True Then		'45085-21022024
                mC("DNOM").Total = mC("DNOM").Cap1		'45085-21022024
                ' DVIG receives the captured DNOM so that both concepts report the same days.
                mC("DVIG").Total = mC("DNOM").Cap1		'45085-21022024
            Else		'45085-21022024
                If mC("DVIG").Capturado = True Then		'45085-21022024
                    ' DVIG's Total is copied here, not its Cap1.
                    mC("DNOM").Total = mC("DVIG").Total		'45085-21022024
                Else		'45085-21022024

                    ' In the "SI" mode only DVAC is subtracted and SEPD is added. The two
                    ' accumulators are still 0 at this point, so DiasTrabajados 15, DVAC 2 and
                    ' SEPD 1 give 14.
                    If gPARAMS02.PagoVigencia = "SI" Then		'45085-21022024
                        mC("DNOM").Total = mTr.DiasTrabajados - mC("DVAC").Total		'45085-21022024
                        mDiasNomina = mC("DNOM").Total		'45085-21022024
                        mC("DNOM").Total = mDiasNomina - (mDiasVacaciones + mDiasAusentismo) + mC("SEPD").Total		'45085-21022024
                    Else		'45085-21022024
                        ' In the "NO" mode SEPD is added first, and DVAC plus DIASC are subtracted
                        ' afterwards.
                        mDiasNomina = mTr.DiasTrabajados + mC("SEPD").Total		'45085-21022024
                        mDiasVacaciones = mC("DVAC").Total + mC("DIASC").Total		'45085-21022024
                        '21/04/2022		'45085-21022024
                        mDiasAusentismo = mC("DIASF").Total + mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total		'45085-21022024
                        mC("DNOM").Total = mDiasNomina - mDiasVacaciones		'45085-21022024
                        ' Clamped to 0 before absences are taken off, and clamped again at the
                        ' end.
                        If mC("DNOM").Total < 0 Then mC("DNOM").Total = 0		'45085-21022024

                        ' Absence Totals are copied back into Cap1, so each Cap1 ends equal to the
                        ' count used here, including captured values that the counters had already
                        ' moved into Total.
                        mC("DIASF").Cap1 = mC("DIASF").Total		'45085-21022024
                        mC("DINCAP").Cap1 = mC("DINCAP").Total		'45085-21022024
                        mC("DIASM").Cap1 = mC("DIASM").Total		'45085-21022024
                        mC("DIAST").Cap1 = mC("DIAST").Total		'45085-21022024
                        mC("DIASO").Cap1 = mC("DIASO").Total		'45085-21022024
                        mC("DIASP").Cap1 = mC("DIASP").Total		'45085-21022024
                        mC("DIASR").Cap1 = mC("DIASR").Total		'45085-21022024
                        mC("DIASS").Cap1 = mC("DIASS").Total		'45085-21022024
                        ' DAUS is rebuilt here with DINCAP, DIASM and DIAST included, replacing
                        ' the narrower sum from c_DAUS.
                        mC("DAUS").Cap1 = mC("DINCAP").Cap1 + mC("DIASM").Cap1 + mC("DIAST").Cap1 + mC("DIASF").Cap1 + mC("DIASO").Cap1 + mC("DIASP").Cap1 + mC("DIASR").Cap1 + mC("DIASS").Cap1		'45085-21022024
                        mC("DAUS").Total = mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + mC("DIASF").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total		'45085-21022024

                        mC("DAUS").Total = mC("DIASF").Total + mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total + mC("DIASO").Total + mC("DIASP").Total + mC("DIASR").Total + mC("DIASS").Total		'45085-21022024
                        ' Example: DiasTrabajados 15, SEPD 0, DVAC 3 and DIASC 1 give 11. DIASF 2
                        ' and DIAST 1 make DAUS 3, which leaves DNOM at 8. If absences exceed the
                        ' remaining days, the result goes negative and is clamped to 0 below.
                        mC("DNOM").Total = mC("DNOM").Total - mC("DAUS").Total		'45085-21022024
                    End If		'45085-21022024
                End If		'45085-21022024
            End If		'45085-21022024

            ' This floor applies to every branch, including a captured negative Cap1.
            If mC("DNOM").Total < 0 Then mC("DNOM").Total = 0		'45085-21022024

        Catch ex As Exception
            ' Unlike the other methods' messages, this one includes the trimmed worker key.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds to concept 49 the Total of each concept of type P whose key appears in
    ''' gPARAMS02.ConceptosPrevisionSocial, then copies the result to EX49. The listed concepts must
    ''' be final before this runs. Because it adds with +=, the result also includes whatever
    ''' 49.Total held on entry.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'45085-21022024
            Dim mPe As CLS_PERIODO = mPERIODO		'45085-21022024
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'45085-21022024

            Dim mCap As Double		'45085-21022024
            Dim mTot As Double		'45085-21022024
            Dim mDias As Integer		'45085-21022024

            mDias = mC("DNOM").Total + mC("DPEND").Total		'45085-21022024
            mCap = IIf(mC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)		'45085-21022024
            mTot = mCap * mDias		'45085-21022024
            mTot = Decimal.Truncate(mTot)		'45085-21022024
            Dim oConcepto As CLS_CONCEPTO		'45085-21022024
            Dim mClave As String		'45085-21022024

            For Each oConcepto In mCONCEPTOS		'45085-21022024
                ' The key, with commas on both sides, is looked up in ConceptosPrevisionSocial
                ' with commas added at both ends, so only whole entries match.
                mClave = oConcepto.Clave.Trim & ","		'45085-21022024
                ' Spaces are removed from the list first, so "10, 20" still matches key 20. A
                ' concept is added only when its key is found and its trimmed TipoConcepto is P.
                ' Example: with list "10,20" and key 1, the code searches for ",1," in ",10,20,"
                ' and finds nothing.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & mClave) And (oConcepto.TipoConcepto.Trim = "P")) <> 0 Then		'45085-21022024
                    mC("49").Total += oConcepto.Total		'45085-21022024
                End If		'45085-21022024
            Next oConcepto		'45085-21022024
            ' EX49 receives the whole accumulated amount of 49.
            mC("EX49").Total = mC("49").Total		'45085-21022024
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC.Total from the vacation days held on the worker record instead of from a table. A
    ''' captured DVAC overwrites Total with Cap1 only when Cap1 is nonzero, and an uncaptured one is
    ''' overwritten only when DiasVacaciones is positive. In every other case DVAC.Total keeps its
    ''' prior value, such as one set by c_DVAC_DiasDeVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDiasVac As Integer
        Dim mDias As Integer = 0
        Try

            Dim mTr As CLS_TRABAJADORc = mTRABAJADOR		'17/01/2022
            Dim mPe As CLS_PERIODO = mPERIODO		'17/01/2022
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS		'17/01/2022

            If mC("DVAC").Capturado = True Then		'17/01/2022
                ' A captured Cap1 of 0 counts as no entry, not as an override to zero.
                If mC("DVAC").Cap1 <> 0 Then		'17/01/2022
                    mC("DVAC").Total = mC("DVAC").Cap1		'17/01/2022
                End If		'17/01/2022
            Else		'17/01/2022
                mDiasVac = mTr.DiasVacaciones		'17/01/2022
                If mDiasVac > 0 Then		'17/01/2022
                    mC("DVAC").Total = mDiasVac		'17/01/2022
                End If		'17/01/2022
            End If		'17/01/2022
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
End Class
