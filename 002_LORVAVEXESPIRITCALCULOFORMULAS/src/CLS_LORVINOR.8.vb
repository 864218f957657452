' Computes concept values for one worker and one period by writing into the concept entries of the
' collection it receives, looked up by code. Two routines turn the amount to pay into a whole
' number, keeping the removed fraction in AJUS or REDO and adding it to DEDU. The others count
' rows in global tables from MOD_TABLAS whose type code and date fall in a window chosen from
' gPARAMS02 settings and the worker's last movement date. c_DAUS_DiasDeAusentismos sums five of
' those counts, so DIASF, DIASO, DIASP, DIASR and DIASS must be computed first. Exceptions are
' shown in a message box, not raised, and earlier writes stay.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO
#Region "Method Duplicado"

#Region "Metodo Padre AJUS_AJUSTES_ (Abstract)"
    ''' <summary>
    ''' Truncates the amount to pay plus the worker's AJUSTE_anterior toward zero, keeps the cut-off
    ''' fraction in AJUS, and adds AJUS to DEDU. TipoPago is trimmed and compared
    ''' case-insensitively: EFECTIVO works on TOTA, and any other value, including an empty one,
    ''' works on CHEQ. Example: TOTA 1234.75 and AJUSTE_anterior 0.10 give valor 1234, AJUS 0.85,
    ''' TOTA 1234, and DEDU raised by 0.85. A negative sum such as -10.40 truncates to -10, so AJUS
    ''' is -0.40 and DEDU goes down.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            cCONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Convert.ToInt32 throws OverflowException when the truncated sum lies outside the
                ' Int32 range; the catch then shows the message before anything in the collection
                ' has been changed.
                Dim valor As Integer = Convert.ToInt32(Decimal.Truncate(cCONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                ' AJUS must be derived from TOTA before TOTA is overwritten on the next line; in
                ' the other order AJUS would come out as valor + AJUSTE_anterior - valor, which is
                ' just AJUSTE_anterior.
                cCONCEPTOS.Item("AJUS").Total = cCONCEPTOS.Item("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - valor
                cCONCEPTOS.Item("TOTA").Total = valor
                ' A negative AJUS lowers DEDU. If this line fails after TOTA was already replaced,
                ' the earlier writes are not undone.
                cCONCEPTOS.Item("DEDU").Total += cCONCEPTOS.Item("AJUS").Total
            Else
                ' Same truncation applied to CHEQ, leaving TOTA untouched; e.g. CHEQ 980.40 with
                ' AJUSTE_anterior -0.50 gives 979.90, so valor 979, AJUS 0.90 and CHEQ 979.
                Dim valor As Integer = Convert.ToInt32(Decimal.Truncate(cCONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                cCONCEPTOS.Item("AJUS").Total = cCONCEPTOS.Item("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - valor
                cCONCEPTOS.Item("CHEQ").Total = valor
                cCONCEPTOS.Item("DEDU").Total += cCONCEPTOS.Item("AJUS").Total
            End If
        Catch ex As Exception
            ' A TipoPago of Nothing makes Trim raise NullReferenceException, which lands here with
            ' the collection unchanged; the exception does not reach the caller.
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre REDO_REDONDEO_ (Abstract)"
    ''' <summary>
    ''' For cash payments only, rounds TOTA to the nearest whole unit, stores the signed difference
    ''' in REDO and adds REDO to DEDU; for any other TipoPago nothing is written and CHEQ is never
    ''' touched. Unlike d_AJUS_AJUSTES_, it rounds instead of truncating and ignores
    ''' AJUSTE_anterior. Example: TOTA 1234.63 gives 1235, REDO -0.37 and DEDU lowered by 0.37; TOTA
    ''' 1234.20 gives 1234 and REDO 0.20.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mRedonIniciales As Double
        Dim mRedondeado As Double
        Try
            cCONCEPTOS = mCONCEPTOS
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round without a MidpointRounding argument sends halves to the even integer:
                ' 1234.5 becomes 1234 (REDO 0.50), while 1235.5 becomes 1236 (REDO -0.50).
                mRedondeado = Round(cCONCEPTOS.Item("TOTA").Total, 0)
                mRedonIniciales = cCONCEPTOS.Item("TOTA").Total - mRedondeado
                ' The difference is rounded to two decimals because subtracting Doubles leaves
                ' binary residue, so 1234.63 - 1235 yields a value a tiny distance from -0.37
                ' rather than -0.37 itself.
                mRedonIniciales = Round(mRedonIniciales, 2)
                cCONCEPTOS.Item("REDO").Total = mRedonIniciales
                ' TOTA is overwritten only after REDO has been taken from its old value.
                cCONCEPTOS.Item("TOTA").Total = mRedondeado
                cCONCEPTOS.Item("DEDU").Total += cCONCEPTOS.Item("REDO").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DIASF_DiasFaltaInjustificada (Virtual)"
    ''' <summary>
    ''' Counts rows of type F in gdtFALTAS inside the period window and stores the count in DIASF. A
    ''' value captured by hand wins: Cap1 is copied to Total and no query runs. When the concept is
    ''' not captured and PagoVigencia is anything other than NO, neither Cap1 nor Total is written,
    ''' so both keep what they held before. Being Overridable, a derived class can replace this
    ''' rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                ' A captured Cap1 bypasses the window and the cap below, so a captured 9 stays 9
                ' even for ClaveTipoNomina 1.
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    ' The comparison is exact, so a lowercase or padded NO skips the count.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' TipoCorteAusentismo A selects the period's cut-off dates; any other
                        ' value selects the period's own start and end dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        ' A last movement date inside the window moves the start up to it, so
                        ' earlier records are ignored: window 01/03 to 15/03 with FechaUltimoMov
                        ' 08/03 counts only 08/03 to 15/03. A date outside the window leaves the
                        ' start as it was, and the end never moves.
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = cTRABAJADOR.FechaUltimoMov
                        End If
                        ' DataTable.Select filter: single quotes in Clave are doubled so the key
                        ' cannot end the string literal early, both date bounds are inclusive, and
                        ' Format keeps only day, month and year, dropping any time part.
                        mstrSQL = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        mRows = MOD_TABLAS.gdtFALTAS.Select(mstrSQL)
                        ' Each matching row adds one day, so two rows on the same date count as
                        ' two.
                        mCantOri = mRows.Length

                        'forzar 6 faltas 
                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantOri > 6 Then
                            ' For ClaveTipoNomina 1, 8 matching rows store 6 while 5 rows stay 5;
                            ' other ClaveTipoNomina values keep the raw count.
                            mCantOri = 6
                        End If

                        ' Both Cap1 and Total receive the count because c_DAUS_DiasDeAusentismos
                        ' sums each of them separately.
                        .Item("DIASF").Cap1 = mCantOri
                        .Item("DIASF").Total = mCantOri
                    End If
                End If
            End With
        Catch ex As Exception
            ' Any exception, such as a filter DataTable.Select cannot evaluate, ends up here; Cap1
            ' and Total may then keep values from before this call.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DPXP_DiasPermisoPaternidad (Virtual)"
    ''' <summary>
    ''' Same windowed count as the other day routines with three differences: it runs whatever
    ''' PagoVigencia holds, it reads gdtAUSENTISMOSc with type PP, and it applies no cap for any
    ''' ClaveTipoNomina. DPXP is not one of the terms summed into DAUS.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    ' The window follows TipoCorteAusentismo here, not the incapacity cut-off
                    ' setting.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = cPERIODO.FechaCorteInicial
                        mFechaFinal = cPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = cPERIODO.FechaInicial
                        mFechaFinal = cPERIODO.FechaFinal
                    End If
                    If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = cTRABAJADOR.FechaUltimoMov
                    End If
                    mstrSQL = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    mRows = MOD_TABLAS.gdtAUSENTISMOSc.Select(mstrSQL)
                    ' The raw row count is stored, so 9 matching rows give 9 whatever the
                    ' ClaveTipoNomina.
                    mCantOri = mRows.Length
                    .Item("DPXP").Cap1 = mCantOri
                    .Item("DPXP").Total = mCantOri
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DINCAP_DiasIncapacidadEG (Virtual)"
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = cTRABAJADOR.FechaUltimoMov
                        End If
                        ' Same filter shape as the absence counts with this table's column names;
                        ' dates are still written day first and both bounds are inclusive.
                        mstrSQL = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I')"
                        mRows = MOD_TABLAS.gdtINCAPACIDADES.Select(mstrSQL)
                        mCantOri = mRows.Length
                        ' Unlike the other caps, the test is >= 6 and the stored value is 7: for
                        ' ClaveTipoNomina 1, 6 rows become 7 and 10 rows become 7, while 5 rows
                        ' stay 5.
                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantOri >= 6 Then
                            mCantOri = 7
                        End If

                        ' DINCAP is not among the five concepts that DAUS adds up.
                        .Item("DINCAP").Cap1 = mCantOri
                        .Item("DINCAP").Total = mCantOri
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DIASM_DiasIncapacidadMaternidad (Virtual)"
    ''' <summary>
    ''' Counts type M rows in gdtINCAPACIDADES with the incapacity window setting and the cap of 6
    ''' for ClaveTipoNomina 1; apart from the type code it matches c_DIAST_DiasIncapacidadRT step
    ''' for step.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = cTRABAJADOR.FechaUltimoMov
                        End If
                        mstrSQL = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='M')"
                        mRows = MOD_TABLAS.gdtINCAPACIDADES.Select(mstrSQL)
                        mCantOri = mRows.Length
                        'forzar 6 faltas 
                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantOri > 6 Then
                            mCantOri = 6
                        End If
                        .Item("DIASM").Cap1 = mCantOri
                        .Item("DIASM").Total = mCantOri
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DIAST_DiasIncapacidadRT (Virtual)"
    ''' <summary>
    ''' Counts type T rows in gdtINCAPACIDADES; the window follows TipoCorteIncapacidades, and for
    ''' ClaveTipoNomina 1 more than 6 rows are stored as 6.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = cTRABAJADOR.FechaUltimoMov
                        End If
                        mstrSQL = "(CLAVE_TRABAJADOR='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='T')"
                        mRows = MOD_TABLAS.gdtINCAPACIDADES.Select(mstrSQL)
                        mCantOri = mRows.Length

                        'forzar 6 faltas 
                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantOri > 6 Then
                            mCantOri = 6
                        End If

                        .Item("DIAST").Cap1 = mCantOri
                        .Item("DIAST").Total = mCantOri
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DIASO_DiasPermisoSolidario (Virtual)"
    ''' <summary>
    ''' Counts type O rows in gdtFALTAS with the absence cut-off setting and the cap of 6; its Cap1
    ''' and Total are terms of the DAUS sums.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = cTRABAJADOR.FechaUltimoMov
                        End If
                        mstrSQL = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                        mRows = MOD_TABLAS.gdtFALTAS.Select(mstrSQL)
                        mCantOri = mRows.Length

                        'forzar 6 faltas 
                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantOri > 6 Then
                            mCantOri = 6
                        End If

                        .Item("DIASO").Cap1 = mCantOri
                        .Item("DIASO").Total = mCantOri
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DIASP_DiasPermisoSinSueldo (Virtual)"
    ''' <summary>
    ''' Counts rows whose type is exactly P in gdtFALTAS; the filter is an equality test, so PP rows
    ''' read by c_DPXP_DiasPermisoPaternidad from another table would not match here anyway.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = cTRABAJADOR.FechaUltimoMov
                        End If
                        mstrSQL = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                        mRows = MOD_TABLAS.gdtFALTAS.Select(mstrSQL)
                        mCantOri = mRows.Length

                        'forzar 6 faltas 
                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantOri > 6 Then
                            mCantOri = 6
                        End If

                        .Item("DIASP").Cap1 = mCantOri
                        .Item("DIASP").Total = mCantOri
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DIASR_DiasRetardo (Virtual)"
    ''' <summary>
    ''' Counts type R rows in gdtFALTAS under the same window, PagoVigencia, Capturado and cap rules
    ''' as DIASF; the result feeds DAUS.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = cTRABAJADOR.FechaUltimoMov
                        End If
                        mstrSQL = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                        mRows = MOD_TABLAS.gdtFALTAS.Select(mstrSQL)
                        mCantOri = mRows.Length

                        'forzar 6 faltas 
                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantOri > 6 Then
                            mCantOri = 6
                        End If

                        .Item("DIASR").Cap1 = mCantOri
                        .Item("DIASR").Total = mCantOri
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DIASS_DiasSuspendido (Virtual)"
    ''' <summary>
    ''' Counts type S rows in gdtFALTAS with the same rules as the other gdtFALTAS counts, and is
    ''' the last of the five DAUS terms.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFechaInicial = cPERIODO.FechaCorteInicial
                            mFechaFinal = cPERIODO.FechaCorteFinal
                        Else
                            mFechaInicial = cPERIODO.FechaInicial
                            mFechaFinal = cPERIODO.FechaFinal
                        End If
                        If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                            mFechaInicial = cTRABAJADOR.FechaUltimoMov
                        End If
                        mstrSQL = "(cve146='" & cTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                        mRows = MOD_TABLAS.gdtFALTAS.Select(mstrSQL)
                        mCantOri = mRows.Length

                        'forzar 6 faltas 
                        If cTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantOri > 6 Then
                            mCantOri = 6
                        End If

                        .Item("DIASS").Cap1 = mCantOri
                        .Item("DIASS").Total = mCantOri
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
#End Region
#Region "Metodo Padre DAUS_DiasDeAusentismos (Virtual)"
    ''' <summary>
    ''' Adds the Cap1 values, and separately the Total values, of DIASF, DIASO, DIASP, DIASR and
    ''' DIASS into DAUS, only when PagoVigencia is NO; otherwise DAUS keeps its previous values.
    ''' There is no Capturado branch, so a value captured in DAUS is overwritten. The five routines
    ''' must have run for the same worker first, or stale values are summed. Example: Totals 2, 0,
    ''' 1, 3 and 0 give a DAUS Total of 6.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim mFechaInicial As DateTime
        Dim mFechaFinal As DateTime
        Dim mCantOri As Integer
        Dim cPERIODO As CLS_PERIODO
        Dim mRows() As DataRow
        Dim mstrSQL As String
        Try
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            mCantOri = 0
            With cCONCEPTOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = cPERIODO.FechaCorteInicial
                        mFechaFinal = cPERIODO.FechaCorteFinal
                    Else
                        mFechaInicial = cPERIODO.FechaInicial
                        mFechaFinal = cPERIODO.FechaFinal
                    End If
                    If cTRABAJADOR.FechaUltimoMov >= mFechaInicial And cTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = cTRABAJADOR.FechaUltimoMov
                    End If
                    ' Computed terms are already capped, so for ClaveTipoNomina 1 each counted
                    ' concept adds at most 6, while a captured one adds its Cap1 as entered.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
#End Region

#End Region
End Class
