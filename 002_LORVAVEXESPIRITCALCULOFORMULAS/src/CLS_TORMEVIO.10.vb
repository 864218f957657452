' Fills one worker's day-count concepts for one payroll period into the shared concept collection,
' writing results there and returning nothing. Several methods count matching rows of global
' absence and vacation tables between a start and an end date, and others combine those counts
' into payroll days, worked days, a seventh-day share and an absence total. A concept flagged as
' captured usually keeps its typed Cap1 value. Settings in gPARAMS02 choose cut-off or period
' dates and the PagoVigencia "SI" or "NO" path. Later methods read Totals written by earlier ones,
' so the caller's order of calls decides what they see.
Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts the worker's rows of type R in gdtFALTAS inside the chosen date window and stores the
    ''' count in both Cap1 and Total of DIASR. When the PagoVigencia setting is not "NO" and nothing
    ''' was captured, DIASR is left exactly as it arrived.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDm As Integer
            With mTRABAJADOR : With mCONCEPTOS
                mDm = 0
                ' A captured value wins. Total takes Cap1, and the table is never queried.
                If .Item("DIASR").Capturado = True Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mFilter As String
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date
                        Dim mRogMes As System.Data.DataRow()
                        ' The cut-off dates of the period are used only when TipoCorteAusentismo
                        ' is "A". Any other value falls back to the period's own start and end.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        ' A last movement that falls inside the window moves the start forward.
                        ' For example, with a window of 01/03 to 15/03 and a last movement on
                        ' 05/03, only rows from 05/03 to 15/03 are counted. A movement outside the
                        ' window leaves the start unchanged.
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Keeps rows whose worker key matches the trimmed Clave, whose date column
                        ' lies between the two formatted dates, and whose type is R. Both dates
                        ' are written as dd/MM/yyyy text inside quotes.
                        mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                        mRogMes = gdtFALTAS.Select(mFilter)
                        mDm = mRogMes.Length
                        ' For payroll type "1" the count is capped at 6. For example, 8 matching
                        ' rows give 6, while 4 rows stay 4.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDm > 6 Then
                            mDm = 6
                        End If
                        ' Cap1 is overwritten as well as Total, so later code that reads
                        ' DIASR.Cap1, such as the DAUS sums, sees the computed count.
                        .Item("DIASR").Cap1 = mDm
                        .Item("DIASR").Total = mDm
                    End If
                End If
            End With : End With
        Catch ex As Exception
            ' On any error the message names this method. Whatever was already written to DIASR
            ' stays.
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the DIASR method, but it counts type S rows of gdtFALTAS into DIASS, including
    ''' the cap of 6 for payroll type "1" and writing both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDm As Integer
            With mTRABAJADOR : With mCONCEPTOS
                mDm = 0
                If .Item("DIASS").Capturado = True Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim mFilter As String
                        Dim mFechaInicial As Date
                        Dim mFechaFinal As Date
                        Dim mRogMes As System.Data.DataRow()
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                        mRogMes = gdtFALTAS.Select(mFilter)
                        mDm = mRogMes.Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDm > 6 Then
                            mDm = 6
                        End If
                        .Item("DIASS").Cap1 = mDm
                        .Item("DIASS").Total = mDm
                    End If
                End If
            End With : End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the five counts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, once for Cap1 and once
    ''' for Total. It only does so when PagoVigencia is "NO", and it ignores DAUS's captured flag.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDmV As Integer
        Dim mFilter As String
        Dim mRows As System.Data.DataRow()
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date
        Try
            With mTRABAJADOR : With mCONCEPTOS
                mDmV = 0

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' The sums use whatever those five concepts hold when this runs, so the
                    ' methods that fill them must be called first to get current counts.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If

            End With : End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's type C rows in gdtAUSENTISMOSc over the same kind of window as DIASR.
    ''' Unlike DIASR and DIASS, it writes only Total, so DIASC.Cap1 keeps its incoming value. No cap
    ''' is applied.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDmC As Integer
            Dim mFilter As String
            Dim mRowsC As System.Data.DataRow()
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            With mTRABAJADOR : With mCONCEPTOS
                mDmC = 0
                If .Item("DIASC").Capturado = True Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                        mRowsC = gdtAUSENTISMOSc.Select(mFilter)
                        mDmC = mRowsC.Length
                        ' With no matching rows the Total becomes 0, replacing any earlier Total.
                        .Item("DIASC").Total = mDmC
                    End If
                End If
            End With : End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type D rows of gdtAUSENTISMOSc into DDESC.Total only. c_DDESC_DiasDescanso further
    ''' down also writes DDESC.Total, so whichever of the two runs last decides the value.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDmD As Integer
            Dim mFilter As String
            Dim mRowsD As System.Data.DataRow()
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            With mTRABAJADOR : With mCONCEPTOS
                mDmD = 0
                If .Item("DDESC").Capturado = True Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                        mRowsD = gdtAUSENTISMOSc.Select(mFilter)
                        mDmD = mRowsD.Length
                        .Item("DDESC").Total = mDmD
                    End If
                End If
            End With : End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type X rows of gdtAUSENTISMOSc into DIASX.Total, with the same captured, PagoVigencia
    ''' and window rules as DIASC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDmX As Integer
            Dim mFilter As String
            Dim mRowsX As System.Data.DataRow()
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            With mTRABAJADOR : With mCONCEPTOS
                mDmX = 0
                If .Item("DIASX").Capturado = True Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                        mRowsX = gdtAUSENTISMOSc.Select(mFilter)
                        mDmX = mRowsX.Length
                        .Item("DIASX").Total = mDmX
                    End If
                End If
            End With : End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows of type V in gdtVACACIONES into DVAC.Total. This count is not gated on
    ''' PagoVigencia, so it runs under both settings whenever DVAC was not captured.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDmV As Integer
            Dim mFilter As String
            Dim mRows As System.Data.DataRow()
            Dim mFechaInicial As Date
            Dim mFechaFinal As Date
            With mTRABAJADOR : With mCONCEPTOS
                mDmV = 0
                If .Item("DVAC").Capturado = True Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                Else
                    ' The window choice follows TipoCorteVacaciones rather than
                    ' TipoCorteAusentismo, so vacations and absences can use different date
                    ' ranges.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        mFechaInicial = mPERIODO.FechaCorteInicial
                        mFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO.FechaInicial
                        mFechaFinal = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If
                    ' This table uses the column names CLAVE_TRABAJADOR, FECHA and
                    ' CLAVE_AUSENTISMO instead of the ones used by the absence tables.
                    mFilter = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                    mRows = gdtVACACIONES.Select(mFilter)
                    mDmV = mRows.Length
                    .Item("DVAC").Total = mDmV
                End If

            End With : End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM, the payroll days, along one of four paths: a captured DNOM, a captured DVIG,
    ''' the PagoVigencia "SI" path, or the default path that subtracts vacations, paid permits and
    ''' every absence count. It reads Totals of DVAC, DIASC, SEPD and the absence concepts, so those
    ''' must already be filled.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCNCPTS As CLS_COLLECTION_CONCEPTOS
        Dim mDiferencia As Double = 0
        Dim mTotal As Double = 0
        Dim mBase As Double = 0
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCNCPTS = mCONCEPTOS
            ' A captured DNOM also overwrites DVIG.Total with the same Cap1, keeping both concepts
            ' equal.
            If mCNCPTS.Item("DNOM").Capturado = True Then
                mCNCPTS.Item("DNOM").Total = mCNCPTS.Item("DNOM").Cap1
                mCNCPTS.Item("DVIG").Total = mCNCPTS.Item("DNOM").Cap1
            Else
                ' A captured DVIG is copied as is, with no subtraction of vacations or absences.
                If mCNCPTS.Item("DVIG").Capturado = True Then
                    mCNCPTS.Item("DNOM").Total = mCNCPTS.Item("DVIG").Total
                ElseIf gPARAMS02.PagoVigencia = "SI" Then
                    mCNCPTS.Item("DNOM").Total = mTRAB.DiasTrabajados - mCNCPTS.Item("DVAC").Total
                    'ACTUALIZACION A FINIQUITOS
                    mBase = mCNCPTS.Item("DNOM").Total
                    mCNCPTS.Item("DNOM").Total = mBase - (mDiferencia + mTotal) + mCNCPTS.Item("SEPD").Total
                Else
                    ' SEPD is whatever Total that concept holds at this moment. c_SEPD_SeptimoDia
                    ' computes SEPD from DNOM, so the order of the two calls matters.
                    mBase = mTRAB.DiasTrabajados + mCNCPTS.Item("SEPD").Total
                    mDiferencia = mCNCPTS.Item("DVAC").Total + mCNCPTS.Item("DIASC").Total
                    mTotal = mCNCPTS.Item("DIASF").Total + mCNCPTS.Item("DINCAP").Total + mCNCPTS.Item("DIASM").Total + mCNCPTS.Item("DIAST").Total + mCNCPTS.Item("DIASO").Total + mCNCPTS.Item("DIASP").Total + mCNCPTS.Item("DIASR").Total + mCNCPTS.Item("DIASS").Total
                    ' Worked example: worked days 15, SEPD 2.5, DVAC 2 and DIASC 1 give 17.5 − 3 =
                    ' 14.5.
                    mCNCPTS.Item("DNOM").Total = mBase - mDiferencia
                    If mCNCPTS.Item("DNOM").Total < 0 Then
                        mCNCPTS.Item("DNOM").Total = 0
                    End If
                    ' The absence Totals are copied into their Cap1 values so that both fields
                    ' agree before DAUS is summed.
                    mCNCPTS.Item("DIASF").Cap1 = mCNCPTS.Item("DIASF").Total
                    mCNCPTS.Item("DINCAP").Cap1 = mCNCPTS.Item("DINCAP").Total
                    mCNCPTS.Item("DIASM").Cap1 = mCNCPTS.Item("DIASM").Total
                    mCNCPTS.Item("DIAST").Cap1 = mCNCPTS.Item("DIAST").Total
                    mCNCPTS.Item("DIASO").Cap1 = mCNCPTS.Item("DIASO").Total
                    mCNCPTS.Item("DIASP").Cap1 = mCNCPTS.Item("DIASP").Total
                    mCNCPTS.Item("DIASR").Cap1 = mCNCPTS.Item("DIASR").Total
                    mCNCPTS.Item("DIASS").Cap1 = mCNCPTS.Item("DIASS").Total
                    ' DAUS here adds eight concepts, including DINCAP, DIASM and DIAST. The DAUS
                    ' method above adds only five, so the two results differ when any of those
                    ' three is non-zero.
                    mCNCPTS.Item("DAUS").Cap1 = mCNCPTS.Item("DINCAP").Cap1 + mCNCPTS.Item("DIASM").Cap1 + mCNCPTS.Item("DIAST").Cap1 + mCNCPTS.Item("DIASF").Cap1 + mCNCPTS.Item("DIASO").Cap1 + mCNCPTS.Item("DIASP").Cap1 + mCNCPTS.Item("DIASR").Cap1 + mCNCPTS.Item("DIASS").Cap1
                    mCNCPTS.Item("DAUS").Total = mCNCPTS.Item("DINCAP").Total + mCNCPTS.Item("DIASM").Total + mCNCPTS.Item("DIAST").Total + mCNCPTS.Item("DIASF").Total + mCNCPTS.Item("DIASO").Total + mCNCPTS.Item("DIASP").Total + mCNCPTS.Item("DIASR").Total + mCNCPTS.Item("DIASS").Total
                    mCNCPTS.Item("DAUS").Total = mCNCPTS.Item("DIASF").Total + mCNCPTS.Item("DINCAP").Total + mCNCPTS.Item("DIASM").Total + mCNCPTS.Item("DIAST").Total + mCNCPTS.Item("DIASO").Total + mCNCPTS.Item("DIASP").Total + mCNCPTS.Item("DIASR").Total + mCNCPTS.Item("DIASS").Total
                    ' Continuing the example with absences summing to 3, DNOM becomes 14.5 − 3 =
                    ' 11.5. If the earlier clamp had already set it to 0, this subtraction can
                    ' make it negative again.
                    mCNCPTS.Item("DNOM").Total = mCNCPTS.Item("DNOM").Total - mCNCPTS.Item("DAUS").Total
                End If
            End If
            ' The final clamp holds for every path, so DNOM never leaves this method below 0.
            If mCNCPTS.Item("DNOM").Total < 0 Then
                mCNCPTS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            ' The message includes the worker's key to show which worker failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds concept 49 by adding the Totals of every perception concept listed in the
    ''' ConceptosPrevisionSocial setting, then copies the result to EX49.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCNCPTS As CLS_COLLECTION_CONCEPTOS
        Dim mTotalAyuda As Double
        Dim mDias As Integer
        Dim mDiarioBase As Double
        Dim mTotalBase As Double
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCNCPTS = mCONCEPTOS
            ' Payroll days plus DPEND days are rounded to an integer by CInt. For example, 14 + 1
            ' gives 15.
            mDias = CInt(mCNCPTS.Item("DNOM").Total + mCNCPTS.Item("DPEND").Total)
            ' The daily base is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise.
            mDiarioBase = IIf(mCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mTotalBase = mDiarioBase * mDias
            mTotalBase = Decimal.Truncate(mTotalBase)

            For Each mCpto As CLS_CONCEPTO In mCONCEPTOS
                ' The key is matched between commas, so only a whole entry of the parameter
                ' list matches, the last one included.
                Dim mCapCpto As String = "," & mCpto.Clave.Trim & ","
                ' InStr returns the position of the match, or 0 when there is none. The Boolean
                ' type test becomes −1 or 0, so the bitwise And is non-zero only when the key is
                ' listed and the concept type is "P". Spaces are stripped from the setting first,
                ' so "10, 12" matches key 12.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", mCapCpto) And mCpto.TipoConcepto.Trim = "P") Then
                    ' The Totals are added onto the value 49 already holds, so 49 is not reset to
                    ' zero before the loop.
                    mCNCPTS.Item("49").Total += mCpto.Total
                End If
            Next
            ' EX49 receives exactly the sum just accumulated into 49.
            mCNCPTS.Item("EX49").Total = mCNCPTS.Item("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DVAC from a captured value or from the worker's DiasVacaciones. The extra collections
    ''' it receives are never read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDV As Integer
        Dim mDias As Integer = 0
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCNCPTS As CLS_COLLECTION_CONCEPTOS
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCNCPTS = mCONCEPTOS
            If mCNCPTS.Item("DVAC").Capturado = True Then
                ' A captured zero leaves DVAC.Total as it was, for example a count written by
                ' c_DVAC_DiasDeVacaciones.
                If mCNCPTS.Item("DVAC").Cap1 = 0 Then
                    'No hace Nada
                Else
                    mCNCPTS.Item("DVAC").Total = mCNCPTS.Item("DVAC").Cap1
                End If
            Else
                ' A worker value of 0 or less also leaves DVAC.Total untouched.
                mDV = mTRAB.DiasVacaciones
                If mDV > 0 Then
                    mCNCPTS.Item("DVAC").Total = mDV
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG, the worked days: the worker's DiasTrabajados minus vacations, paid permits and
    ''' DPXP, with an optional cap of 15 and a floor of 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCNCPTS As CLS_COLLECTION_CONCEPTOS
        Dim mDiferencia As Double = 0
        Dim mTotal As Double = 0
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCNCPTS = mCONCEPTOS
            If mCNCPTS.Item("DVIG").Capturado = True Then
                mCNCPTS.Item("DVIG").Total = mCNCPTS.Item("DVIG").Cap1
            Else
                ' mTotal gathers five absence counts but is not part of the DVIG result.
                mDiferencia = mCNCPTS.Item("DVAC").Total + mCNCPTS.Item("DIASC").Total + mCNCPTS.Item("DPXP").Total
                mTotal = mCNCPTS.Item("DIASF").Total + mCNCPTS.Item("DIASO").Total + mCNCPTS.Item("DIASP").Total + mCNCPTS.Item("DIASR").Total + mCNCPTS.Item("DIASS").Total
                ' Example: 16 worked days with DVAC 1, DIASC 0 and DPXP 0 give 15.
                mCNCPTS.Item("DVIG").Total = mTRAB.DiasTrabajados - mDiferencia
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Under "NO", the cap of 15 applies only when all of these hold: the period
                    ' category starts with Q, the worker's factor is C, PagoConfianza is on, the
                    ' period is flagged IsMesFin, and the value exceeds 15. For example, 16
                    ' becomes 15.
                    If (Mid(mPER.Categoria, 1, 1) = "Q") And (mTRAB.CategoriaFactor.Trim = "C") And gPARAMS02.PagoConfianza = True And mPER.IsMesFin = True And mCNCPTS.Item("DVIG").Total > 15 Then
                        mCNCPTS.Item("DVIG").Total = 15
                    End If
                End If
                ' Large subtractions, such as 10 vacation days against 8 worked days, would give
                ' −2. That result is raised to 0.
                If mCNCPTS.Item("DVIG").Total < 0 Then
                    mCNCPTS.Item("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD as one sixth of the day counts and rebuilds DAUS.Total. It reads DNOM and DVIG, so
    ''' both should already be computed.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCNCPTS As CLS_COLLECTION_CONCEPTOS
        Dim mS As Integer = 0
        Dim mSEPD As Object
        Try
            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCNCPTS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                mSEPD = mCNCPTS.Item("DNOM").Total / 6
            Else
                mSEPD = mCNCPTS.Item("DVIG").Total / 6
            End If
            ' Cap1 comes from DNOM and Total from DVIG, whatever the PagoVigencia setting. For
            ' example, DNOM 12 and DVIG 15 give Cap1 2 and Total 2.5.
            mCNCPTS.Item("SEPD").Cap1 = mCNCPTS.Item("DNOM").Total / 6
            mCNCPTS.Item("SEPD").Total = mCNCPTS.Item("DVIG").Total / 6
            ' A 7-day period gets no seventh-day share at all: both fields are set to 0.
            If mPER.Dias = 7 Then
                mCNCPTS.Item("SEPD").Cap1 = 0
                mCNCPTS.Item("SEPD").Total = 0
            End If
            ' Under "NO", DAUS.Total is replaced by the eight-concept absence sum, the same one
            ' DNOM uses.
            If gPARAMS02.PagoVigencia = "NO" Then
                mCNCPTS.Item("DAUS").Total = mCNCPTS.Item("DIASF").Total + mCNCPTS.Item("DINCAP").Total + mCNCPTS.Item("DIASM").Total + mCNCPTS.Item("DIAST").Total + mCNCPTS.Item("DIASO").Total + mCNCPTS.Item("DIASP").Total + mCNCPTS.Item("DIASR").Total + mCNCPTS.Item("DIASS").Total
            Else
                ' Under any other setting, DAUS.Total is replaced by the fixed value 7, discarding
                ' any computed or captured DAUS.
                mCNCPTS.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS.Total from Cap1 when Cap1 is non-zero or DAUS was captured, and from the worker's
    ''' DiasAusentismo otherwise. It overwrites any sum the other DAUS methods produced.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCNCPTS As CLS_COLLECTION_CONCEPTOS
        Try
            mTRAB = mTRABAJADOR
            mCNCPTS = mCONCEPTOS
            If mCNCPTS.Item("DAUS").Cap1 <> 0 Or mCNCPTS.Item("DAUS").Capturado = True Then
                mCNCPTS.Item("DAUS").Total = mCNCPTS.Item("DAUS").Cap1
            Else
                mCNCPTS.Item("DAUS").Total = mTRAB.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's own absence rows of type PE between the period's start and end dates and
    ''' stores the count in DPE.Total.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mCNCPTS As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mDM As System.Data.DataTable
        Dim mROWS As System.Data.DataRow()
        Dim mFilter As String
        Dim mDE As Integer
        Try
            mTRAB = mTRABAJADOR
            mCNCPTS = mCONCEPTOS
            mPER = mPERIODO
            ' The worker supplies its own absence table here instead of the global tables used
            ' above. When that table is Nothing, mDE keeps its default of 0 and DPE becomes 0.
            mDM = mTRAB.GetAusentismos
            If Not mDM Is Nothing Then
                ' This filter uses #MM/dd/yyyy# date literals, so the dates are compared as dates.
                ' The window is the plain period range, with no cut-off option and no
                ' last-movement adjustment.
                mFilter = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                mROWS = mDM.Select(mFilter)
                mDE = mROWS.Length
            End If
            mCNCPTS.Item("DPE").Total = mDE

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC.Total, ignoring DDESC's captured flag and any
    ''' count made by c_DDESC_DiasDeDescanso.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

End Class
