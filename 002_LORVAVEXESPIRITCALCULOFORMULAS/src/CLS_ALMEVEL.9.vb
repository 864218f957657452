' Computes day-count payroll concepts for one worker in one period. It counts dated rows in shared
' in-memory tables of disabilities, absences and leave, and writes the counts into the worker's
' concept collection. Every counting method except the vacation one first honors a hand-captured
' value. Otherwise, under global parameter settings, each picks either the cutoff or the regular
' period dates as its window, moves the start to the worker's last movement date when that falls
' inside, and selects rows by worker key, date range and a one-letter type. The absence-totalling
' method only reads values the absence counters already stored, so they must run first. Any error
' is shown in a message box instead of propagating.
Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts disability rows of type 'M' for the worker into DIASM. The result is written into the
    ''' concept collection, not returned, so callers read it from there.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            ' A hand-captured value wins: Total is copied from Cap1 and no table is queried.
            If mCONCEP("DIASM").Capturado = True Then

                mCONCEP("DIASM").Total = mCONCEP("DIASM").Cap1

            Else
                ' When PagoVigencia is anything other than exactly "NO", neither Cap1 nor Total is
                ' touched, so the concept keeps whatever values it already held.
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Disability concepts use their own cutoff switch: "A" selects the period's
                    ' cutoff dates, and any other value selects the regular period dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    ' Starts the window at the last movement date when that date lies inside it,
                    ' with both ends inclusive. For example, a window of 01/03 to 15/03 with a
                    ' last movement on 10/03 counts 10/03 through 15/03, while a movement on 20/02
                    ' leaves the window unchanged.
                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    ' Builds a DataTable.Select expression from the trimmed worker key, both
                    ' bounds inclusive written as dd/MM/yyyy text in quotes, and type 'M'.
                    ' Changing that date format changes how the filter reads the bounds.
                    mFILTRO = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and FECHA<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='M')"
                    drDATOS = gdtINCAPACIDADES.Select(mFILTRO)
                    ' Each matching row counts as one day, so two rows for the same date count
                    ' twice, and no rows gives 0.
                    mDIAS = drDATOS.Length

                    ' Payroll type "1" caps the count at 6: 8 matching rows store 6, while 4 rows
                    ' stay 4. Other payroll types are not capped.
                    If mTRAB.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                    mCONCEP("DIASM").Cap1 = mDIAS
                    mCONCEP("DIASM").Total = mDIAS
                End If
            End If
        Catch ex As Exception
            ' Any exception is shown with the method name and then swallowed, so assignments made
            ' before the failure remain in place.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the DIASM flow but counts disability rows of type 'T' into DIAST, with the same
    ''' 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            If mCONCEP("DIAST").Capturado = True Then

                mCONCEP("DIAST").Total = mCONCEP("DIAST").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    ' Only the type letter differs from the DIASM filter; both read the same
                    ' gdtINCAPACIDADES table and columns.
                    mFILTRO = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and FECHA<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='T')"
                    drDATOS = gdtINCAPACIDADES.Select(mFILTRO)
                    mDIAS = drDATOS.Length

                    If mTRAB.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                    mCONCEP("DIAST").Cap1 = mDIAS
                    mCONCEP("DIAST").Total = mDIAS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'O' rows from gdtFALTAS into DIASO. This method and the next three share one
    ''' pattern and differ only in concept key and type letter.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            If mCONCEP("DIASO").Capturado = True Then

                mCONCEP("DIASO").Total = mCONCEP("DIASO").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Absence concepts take their window from TipoCorteAusentismo rather than the
                    ' disability switch, so the two families can use different date ranges in the
                    ' same period.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    ' gdtFALTAS uses column cve146 for the worker key and fha194 for the date,
                    ' unlike the disability table.
                    mFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and fha194<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='O')"
                    drDATOS = gdtFALTAS.Select(mFILTRO)
                    mDIAS = drDATOS.Length

                    If mTRAB.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                    ' DAUS later adds both Cap1 and Total of this concept, so writing both keeps
                    ' its two sums in step.
                    mCONCEP("DIASO").Cap1 = mDIAS
                    mCONCEP("DIASO").Total = mDIAS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'P' rows from gdtFALTAS into DIASP, capped at 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            If mCONCEP("DIASP").Capturado = True Then

                mCONCEP("DIASP").Total = mCONCEP("DIASP").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    mFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and fha194<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='P')"
                    drDATOS = gdtFALTAS.Select(mFILTRO)
                    mDIAS = drDATOS.Length

                    If mTRAB.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                    mCONCEP("DIASP").Cap1 = mDIAS
                    mCONCEP("DIASP").Total = mDIAS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'R' rows from gdtFALTAS into DIASR. The result is a number of matching rows, not
    ''' of hours or minutes.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            If mCONCEP("DIASR").Capturado = True Then

                mCONCEP("DIASR").Total = mCONCEP("DIASR").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    mFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and fha194<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='R')"
                    drDATOS = gdtFALTAS.Select(mFILTRO)
                    mDIAS = drDATOS.Length

                    If mTRAB.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                    mCONCEP("DIASR").Cap1 = mDIAS
                    mCONCEP("DIASR").Total = mDIAS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'S' rows from gdtFALTAS into DIASS, following the DIASO pattern.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            If mCONCEP("DIASS").Capturado = True Then

                mCONCEP("DIASS").Total = mCONCEP("DIASS").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    mFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and fha194<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='S')"
                    drDATOS = gdtFALTAS.Select(mFILTRO)
                    mDIAS = drDATOS.Length

                    ' The cap applies per concept, so a type "1" worker can still reach more than
                    ' 6 in DAUS; for example, 6 here plus 3 in DIASR gives 9.
                    If mTRAB.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                    mCONCEP("DIASS").Cap1 = mDIAS
                    mCONCEP("DIASS").Total = mDIAS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums five absence concepts into DAUS. It queries no table and has no captured-value branch,
    ''' so whenever PagoVigencia is "NO" any earlier DAUS value is replaced.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            ' When PagoVigencia is not "NO", DAUS is left as it was.
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mINITREN = mPER.FechaCorteInicial
                    mFINTREN = mPER.FechaCorteFinal
                Else
                    mINITREN = mPER.FechaInicial
                    mFINTREN = mPER.FechaFinal
                End If

                If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                    mINITREN = mTRAB.FechaUltimoMov
                End If

                ' Reads DIASF, DIASO, DIASP, DIASR and DIASS as they currently stand, so their
                ' calculations must already have run. For example, Totals of 1, 0, 2, 1 and 0 give
                ' a DAUS Total of 4. Cap1 and Total are summed separately.
                mCONCEP("DAUS").Cap1 = mCONCEP("DIASF").Cap1 + mCONCEP("DIASO").Cap1 + mCONCEP("DIASP").Cap1 + mCONCEP("DIASR").Cap1 + mCONCEP("DIASS").Cap1
                mCONCEP("DAUS").Total = mCONCEP("DIASF").Total + mCONCEP("DIASO").Total + mCONCEP("DIASP").Total + mCONCEP("DIASR").Total + mCONCEP("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'C' rows from gdtAUSENTISMOSc into DIASC. Unlike the gdtFALTAS counters, it
    ''' applies no 6-day cap and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            ' When captured, Total mirrors Cap1; otherwise Cap1 is not updated here, so it can
            ' differ from Total.
            If mCONCEP("DIASC").Capturado = True Then

                mCONCEP("DIASC").Total = mCONCEP("DIASC").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    ' gdtAUSENTISMOSc is filtered on the same cve146 and fha194 columns as
                    ' gdtFALTAS.
                    mFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and fha194<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='C')"
                    drDATOS = gdtAUSENTISMOSc.Select(mFILTRO)
                    mDIAS = drDATOS.Length

                    mCONCEP("DIASC").Total = mDIAS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'D' rows from gdtAUSENTISMOSc into the Total of DDESC, uncapped, under the same
    ''' captured-value and PagoVigencia rules as DIASC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            If mCONCEP("DDESC").Capturado = True Then

                mCONCEP("DDESC").Total = mCONCEP("DDESC").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    mFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and fha194<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='D')"
                    drDATOS = gdtAUSENTISMOSc.Select(mFILTRO)
                    ' No cap applies here: 9 matching rows store 9 whatever the payroll type.
                    mDIAS = drDATOS.Length

                    mCONCEP("DDESC").Total = mDIAS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'X' rows from gdtAUSENTISMOSc into the Total of DIASX, following the DIASC
    ''' pattern.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            If mCONCEP("DIASX").Capturado = True Then

                mCONCEP("DIASX").Total = mCONCEP("DIASX").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINITREN = mPER.FechaCorteInicial
                        mFINTREN = mPER.FechaCorteFinal
                    Else
                        mINITREN = mPER.FechaInicial
                        mFINTREN = mPER.FechaFinal
                    End If

                    If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                        mINITREN = mTRAB.FechaUltimoMov
                    End If

                    mFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and fha194<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='X')"
                    drDATOS = gdtAUSENTISMOSc.Select(mFILTRO)
                    mDIAS = drDATOS.Length

                    mCONCEP("DIASX").Total = mDIAS

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'V' rows from gdtAUSENTISMOSc into the Total of DVAC. It has no captured-value
    ''' branch and no PagoVigencia check, so it recalculates on every call.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mTRAB As CLS_TRABAJADORc
            Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO
            Dim mINITREN As Date
            Dim mFINTREN As Date
            Dim mDIAS As Integer
            Dim drDATOS() As DataRow
            Dim mFILTRO As String

            mTRAB = mTRABAJADOR
            mCONCEP = mCONCEPTOS
            mPER = mPERIODO
            mDIAS = 0

            ' Vacation days use their own cutoff switch, TipoCorteVacaciones, where "A" again
            ' selects the cutoff dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mINITREN = mPER.FechaCorteInicial
                mFINTREN = mPER.FechaCorteFinal
            Else
                mINITREN = mPER.FechaInicial
                mFINTREN = mPER.FechaFinal
            End If

            If mTRAB.FechaUltimoMov >= mINITREN And mTRAB.FechaUltimoMov <= mFINTREN Then
                mINITREN = mTRAB.FechaUltimoMov
            End If

            mFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format$(mINITREN, "dd/MM/yyyy") & "' and fha194<='" & Format$(mFINTREN, "dd/MM/yyyy") & "') and (tipo ='V')"
            drDATOS = gdtAUSENTISMOSc.Select(mFILTRO)
            mDIAS = drDATOS.Length

            ' Only Total is set; with no matching rows it becomes 0, replacing any earlier value.
            mCONCEP("DVAC").Total = mDIAS

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

End Class
