' Computes day counts for a worker's pay-period concepts by counting matching dated rows in the
' global DataTables gdtAUSENTISMOSc, gdtFALTAS and gdtINCAPACIDADES, and writes each count into
' the Cap1 and Total of one entry of the concepts collection. Each counting method follows the
' same path. A captured entry skips the calculation. Otherwise a date window is picked from the
' period, using either its cut dates or its regular dates according to a gPARAMS02 setting, and is
' narrowed to begin at the worker's last movement date when that date falls inside it. The window
' then becomes a DataTable.Select filter whose row count is the result. Results travel only
' through the collection entries, so c_DAUS_DiasDeAusentismos, which adds six of them, needs those
' entries filled beforehand. Exceptions are shown in a message box rather than thrown, so callers
' carry on with whatever the entries hold.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Microsoft.VisualBasic

Partial Public Class CLS_TELVEDEX

    Implements I_FORMULARIO


#Region " Ausentismos "

#Region " Dias "


    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'PP' for the worker inside the window and stores the
    ''' count in the DPXP entry. Unlike the other single-type counters here, it runs whatever the
    ''' value of gPARAMS02.PagoVigencia. Like c_DIASC_DiasPermisoConSueldo, it applies no 6-day cap,
    ''' so any number of matching rows is reported in full. The function sets no return value;
    ''' callers read the DPXP entry afterwards.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            ' Only references are copied to these locals. Assigning Cap1 or Total on an Item
            ' therefore changes the entry that the caller's collection holds.
            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            ' An entry flagged Capturado keeps its own Cap1, and Total is made to mirror it. No
            ' rows are counted and the date settings are never read.
            If mCONCEPTOSLocal.Item("DPXP").Capturado Then
                mCONCEPTOSLocal.Item("DPXP").Total = mCONCEPTOSLocal.Item("DPXP").Cap1
            Else
                ' The value "A" selects the period's cut dates. Any other value, including an
                ' empty one, falls back to the regular FechaInicial/FechaFinal range.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                    mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                Else
                    mtmpFechaInicial = mPERIODOLocal.FechaInicial
                    mtmpFechaFinal = mPERIODOLocal.FechaFinal
                End If

                ' When the last movement date lies inside the window, counting starts on that
                ' date, so earlier rows are skipped. Example: a window from the 1st to the 15th
                ' with FechaUltimoMov on the 10th becomes the 10th to the 15th. A FechaUltimoMov
                ' before the 1st or after the 15th leaves the window unchanged. Both ends are
                ' inclusive because the test uses >= and <=.
                If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                    mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                End If

                ' The filter matches the trimmed worker key in cve146, a date range on fha194 with
                ' both bounds written as dd/MM/yyyy literals, and the record type letter.
                mFILTERW = "(cve146='" & mTRABAJAN.Clave.Trim & "')" &
                                " and (fha194>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                " and fha194<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo ='PP')"

                ' Each matching row counts as one day. Two rows on the same date therefore count
                ' as two, and no match gives 0.
                mRowsFound = gdtAUSENTISMOSc.Select(mFILTERW)

                DiasPeriodo = mRowsFound.Length

                ' Cap1 is written alongside Total so both fields hold the computed count, the same
                ' state that the captured branch produces.
                mCONCEPTOSLocal.Item("DPXP").Cap1 = DiasPeriodo
                mCONCEPTOSLocal.Item("DPXP").Total = DiasPeriodo
            End If

        Catch ex As Exception
            ' Any exception from the lookups or the Select is shown with the method name and then
            ' swallowed. The entry may be left with its values from before the call.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'J' inside the window into DIASJ. Nothing is computed unless
    ''' gPARAMS02.PagoVigencia equals "NO". For any other value a non-captured entry keeps whatever
    ''' Cap1 and Total it already had. DIASJ is one of the six entries that c_DAUS_DiasDeAusentismos
    ''' adds together.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            If mCONCEPTOSLocal.Item("DIASJ").Capturado Then
                mCONCEPTOSLocal.Item("DIASJ").Total = mCONCEPTOSLocal.Item("DIASJ").Cap1
            Else
                ' The whole calculation, including the window choice, runs only under this
                ' setting. The captured branch above is not affected by it.
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If

                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    mFILTERW = "(cve146='" & mTRABAJAN.Clave.Trim & "')" &
                                    " and (fha194>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                    " and fha194<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                    " and (tipo ='J')"

                    ' gdtFALTAS serves the J, O, P, R and S counters. Those methods differ only in
                    ' the tipo letter and the concept key they fill.
                    mRowsFound = gdtFALTAS.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    ' A Categoria beginning with "S" caps the count at 6. For example, 8 matching
                    ' rows become 6 and 4 rows stay 4. With any other first letter the full count
                    ' is kept. Categoria is not trimmed here, so a leading space means no cap is
                    ' applied.
                    If Mid(mPERIODOLocal.Categoria, 1, 1) = "S" And DiasPeriodo > 6 Then DiasPeriodo = 6

                    mCONCEPTOSLocal.Item("DIASJ").Cap1 = DiasPeriodo
                    mCONCEPTOSLocal.Item("DIASJ").Total = DiasPeriodo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtINCAPACIDADES rows with tipo 'I' and clasificacion 'E' into DINCAP, gated on
    ''' PagoVigencia = "NO". The window follows gPARAMS02.TipoCorteIncapacidades instead of the
    ''' absence setting. This table is filtered on the CLAVE_TRABAJADOR and FECHA columns, not on
    ''' cve146 and fha194.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Dim mDIASSDINC As Integer

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0
            mDIASSDINC = 0

            If mCONCEPTOSLocal.Item("DINCAP").Capturado Then
                mCONCEPTOSLocal.Item("DINCAP").Total = mCONCEPTOSLocal.Item("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Incapacity counters read their own cut-type setting, so they can use cut
                    ' dates while the absence counters use regular dates, or the other way round.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If


                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    ' Both tipo and clasificacion must match. A row with tipo 'I' but a different
                    ' clasificacion is counted by one of the sibling methods instead, or by none
                    ' of them.
                    mFILTERW = "(CLAVE_TRABAJADOR='" & mTRABAJAN.Clave.Trim & "')" &
                                    " and (FECHA>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                    " and FECHA<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                    " and (tipo ='I') and (clasificacion = 'E')"

                    mRowsFound = gdtINCAPACIDADES.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    ' Categoria is trimmed before its first letter is tested. Leading spaces
                    ' therefore do not stop the 6-day cap in this method, unlike in the sibling
                    ' counters.
                    If Mid(mPERIODOLocal.Categoria.Trim, 1, 1) = "S" And DiasPeriodo > 6 Then DiasPeriodo = 6

                    mCONCEPTOSLocal.Item("DINCAP").Cap1 = DiasPeriodo
                    mCONCEPTOSLocal.Item("DINCAP").Total = DiasPeriodo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same incapacity count as c_DINCAP_DiasIncapacidadEG, but for clasificacion 'M', and the
    ''' result is stored in DIASM. The same PagoVigencia gate and TipoCorteIncapacidades window
    ''' apply.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            If mCONCEPTOSLocal.Item("DIASM").Capturado Then
                mCONCEPTOSLocal.Item("DIASM").Total = mCONCEPTOSLocal.Item("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If

                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    mFILTERW = "(CLAVE_TRABAJADOR='" & mTRABAJAN.Clave.Trim & "')" &
                                    " and (FECHA>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                    " and FECHA<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                    " and (tipo ='I') and (clasificacion = 'M')"

                    ' Each gdtINCAPACIDADES row in range with classification 'M' adds one day,
                    ' before any cap is applied.
                    mRowsFound = gdtINCAPACIDADES.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    ' Here Categoria is tested without trimming. "S..." caps the count at 6, while
                    ' " S..." does not.
                    If Mid(mPERIODOLocal.Categoria, 1, 1) = "S" And DiasPeriodo > 6 Then DiasPeriodo = 6

                    mCONCEPTOSLocal.Item("DIASM").Cap1 = DiasPeriodo
                    mCONCEPTOSLocal.Item("DIASM").Total = DiasPeriodo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incapacity count for clasificacion 'T', stored in DIAST. It uses the same gate, window rule,
    ''' single-day-per-row counting and 6-day cap as the other incapacity counters.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            If mCONCEPTOSLocal.Item("DIAST").Capturado Then
                mCONCEPTOSLocal.Item("DIAST").Total = mCONCEPTOSLocal.Item("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If

                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    mFILTERW = "(CLAVE_TRABAJADOR='" & mTRABAJAN.Clave.Trim & "')" &
                                    " and (FECHA>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                    " and FECHA<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                    " and (tipo ='I') and (clasificacion = 'T')"

                    ' An empty result gives DiasPeriodo = 0, which is still written to both fields
                    ' below, clearing any earlier count.
                    mRowsFound = gdtINCAPACIDADES.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    If Mid(mPERIODOLocal.Categoria, 1, 1) = "S" And DiasPeriodo > 6 Then DiasPeriodo = 6

                    mCONCEPTOSLocal.Item("DIAST").Cap1 = DiasPeriodo
                    mCONCEPTOSLocal.Item("DIAST").Total = DiasPeriodo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'O' into DIASO. It is gated on PagoVigencia, uses the absence
    ''' cut-type setting and caps at 6 for an "S" category. c_DAUS_DiasDeAusentismos reads both
    ''' DIASO fields.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            If mCONCEPTOSLocal.Item("DIASO").Capturado Then
                mCONCEPTOSLocal.Item("DIASO").Total = mCONCEPTOSLocal.Item("DIASO").Cap1
            Else
                ' When the gate fails, DIASO keeps earlier values. c_DAUS_DiasDeAusentismos is
                ' also gated on the same setting, so it does not sum them in that case.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If

                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    mFILTERW = "(cve146='" & mTRABAJAN.Clave.Trim & "')" &
                                    " and (fha194>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                    " and fha194<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                    " and (tipo ='O')"

                    ' Only rows whose tipo equals 'O' exactly are counted. Other letters in
                    ' gdtFALTAS belong to the sibling counters.
                    mRowsFound = gdtFALTAS.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    If Mid(mPERIODOLocal.Categoria, 1, 1) = "S" And DiasPeriodo > 6 Then DiasPeriodo = 6

                    mCONCEPTOSLocal.Item("DIASO").Cap1 = DiasPeriodo
                    mCONCEPTOSLocal.Item("DIASO").Total = DiasPeriodo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'P' into DIASP, following the same gate, window, narrowing and
    ''' cap as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            If mCONCEPTOSLocal.Item("DIASP").Capturado Then
                mCONCEPTOSLocal.Item("DIASP").Total = mCONCEPTOSLocal.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If

                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    mFILTERW = "(cve146='" & mTRABAJAN.Clave.Trim & "')" &
                                            " and (fha194>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                            " and fha194<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                            " and (tipo ='P')"

                    ' The tipo comparison is an equality test, so only rows whose tipo is exactly
                    ' 'P' are counted here.
                    mRowsFound = gdtFALTAS.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    If Mid(mPERIODOLocal.Categoria, 1, 1) = "S" And DiasPeriodo > 6 Then DiasPeriodo = 6

                    mCONCEPTOSLocal.Item("DIASP").Cap1 = DiasPeriodo
                    mCONCEPTOSLocal.Item("DIASP").Total = DiasPeriodo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'R' into DIASR. Each matching row adds one, up to 6 for an "S"
    ''' category.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            ' A captured DIASR is used unchanged, and its Cap1 also flows into the Cap1 sum of
            ' c_DAUS_DiasDeAusentismos.
            If mCONCEPTOSLocal.Item("DIASR").Capturado Then
                mCONCEPTOSLocal.Item("DIASR").Total = mCONCEPTOSLocal.Item("DIASR").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If

                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    mFILTERW = "(cve146='" & mTRABAJAN.Clave.Trim & "')" &
                                            " and (fha194>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                            " and fha194<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                            " and (tipo ='R')"

                    ' The window may start at FechaUltimoMov, so a row dated before the last
                    ' movement date is ignored even when it lies inside the period.
                    mRowsFound = gdtFALTAS.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    If Mid(mPERIODOLocal.Categoria, 1, 1) = "S" And DiasPeriodo > 6 Then DiasPeriodo = 6

                    mCONCEPTOSLocal.Item("DIASR").Cap1 = DiasPeriodo
                    mCONCEPTOSLocal.Item("DIASR").Total = DiasPeriodo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'S' into DIASS with the same gate, window and cap. The 'S'
    ''' here is a record type, separate from the "S" category test below.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            If mCONCEPTOSLocal.Item("DIASS").Capturado Then
                mCONCEPTOSLocal.Item("DIASS").Total = mCONCEPTOSLocal.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If

                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    mFILTERW = "(cve146='" & mTRABAJAN.Clave.Trim & "')" &
                                            " and (fha194>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                                            " and fha194<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                                            " and (tipo ='S')"

                    ' The filter string is rebuilt from scratch for each call, so nothing carries
                    ' over between workers except the global tables and settings.
                    mRowsFound = gdtFALTAS.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    ' With Categoria "S..." and 7 matching rows, 6 is stored. With 7 rows and a
                    ' category starting with any other letter, 7 is stored.
                    If Mid(mPERIODOLocal.Categoria, 1, 1) = "S" And DiasPeriodo > 6 Then DiasPeriodo = 6

                    mCONCEPTOSLocal.Item("DIASS").Cap1 = DiasPeriodo
                    mCONCEPTOSLocal.Item("DIASS").Total = DiasPeriodo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds DIASF, DIASO, DIASP, DIASR, DIASS and DIASJ into DAUS, summing Cap1 and Total
    ''' separately. All six entries must already hold this period's values when it runs, and DIASF
    ''' is filled outside this file. It ignores the DAUS Capturado flag and does nothing unless
    ''' PagoVigencia is "NO". Example: DIASF 2, DIASO 0, DIASP 1, DIASR 0, DIASS 0 and DIASJ 3 give
    ''' DAUS 6.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                    mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                Else
                    mtmpFechaInicial = mPERIODOLocal.FechaInicial
                    mtmpFechaFinal = mPERIODOLocal.FechaFinal
                End If

                If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                    mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                End If

                ' Summing each field on its own, rather than copying one into the other, keeps
                ' DAUS.Cap1 tied to the sources' Cap1 and DAUS.Total tied to their Total. The two
                ' sums can differ when a source's fields differ.
                mCONCEPTOSLocal.Item("DAUS").Cap1 = mCONCEPTOSLocal.Item("DIASF").Cap1 + mCONCEPTOSLocal.Item("DIASO").Cap1 + mCONCEPTOSLocal.Item("DIASP").Cap1 + mCONCEPTOSLocal.Item("DIASR").Cap1 + mCONCEPTOSLocal.Item("DIASS").Cap1 + mCONCEPTOSLocal.Item("DIASJ").Cap1
                mCONCEPTOSLocal.Item("DAUS").Total = mCONCEPTOSLocal.Item("DIASF").Total + mCONCEPTOSLocal.Item("DIASO").Total + mCONCEPTOSLocal.Item("DIASP").Total + mCONCEPTOSLocal.Item("DIASR").Total + mCONCEPTOSLocal.Item("DIASS").Total + mCONCEPTOSLocal.Item("DIASJ").Total

            End If

        Catch ex As Exception
            ' If one of the six keys cannot be read, the exception lands here. DAUS.Cap1 may
            ' already be updated while DAUS.Total is not.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'C' into DIASC. It is gated on PagoVigencia and has no
    ''' 6-day cap. For a computed count only Total is written, so Cap1 keeps whatever it held
    ''' before. DIASC is not among the entries that c_DAUS_DiasDeAusentismos adds.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mtmpFechaFinal As Date
        Dim mtmpFechaInicial As Date
        Dim TotalPeriodo As Decimal
        Dim mTRABAJAN As CLS_TRABAJADORc
        Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODOLocal As CLS_PERIODO
        Dim mRowsFound() As System.Data.DataRow
        Dim DiasPeriodo As Integer
        Dim mFILTERW As String

        Try

            mTRABAJAN = mTRABAJADOR
            mCONCEPTOSLocal = mCONCEPTOS
            mPERIODOLocal = mPERIODO

            DiasPeriodo = 0

            If mCONCEPTOSLocal.Item("DIASC").Capturado Then
                mCONCEPTOSLocal.Item("DIASC").Total = mCONCEPTOSLocal.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mtmpFechaInicial = mPERIODOLocal.FechaCorteInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaCorteFinal
                    Else
                        mtmpFechaInicial = mPERIODOLocal.FechaInicial
                        mtmpFechaFinal = mPERIODOLocal.FechaFinal
                    End If

                    If mTRABAJAN.FechaUltimoMov >= mtmpFechaInicial And mTRABAJAN.FechaUltimoMov <= mtmpFechaFinal Then
                        mtmpFechaInicial = mTRABAJAN.FechaUltimoMov
                    End If

                    mFILTERW = "(cve146='" & mTRABAJAN.Clave.Trim & "')" &
                             " and (fha194>='" & Format(mtmpFechaInicial, "dd/MM/yyyy") & "'" &
                             " and fha194<='" & Format(mtmpFechaFinal, "dd/MM/yyyy") & "')" &
                             " and (tipo ='C')"

                    ' DIASC reads the same table as c_DPXP_DiasPermisoPaternidad and differs from
                    ' it in its tipo letter, its PagoVigencia gate and the field it writes.
                    mRowsFound = gdtAUSENTISMOSc.Select(mFILTERW)

                    DiasPeriodo = mRowsFound.Length

                    ' Only Total is set here. The captured branch above is the only path in this
                    ' method that ties Total to Cap1.
                    mCONCEPTOSLocal.Item("DIASC").Total = DiasPeriodo

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

#End Region

#End Region
End Class
