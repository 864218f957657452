' Computes day counts and a social-welfare sum for one worker in one pay period, writing every
' result into the shared concept collection passed in instead of returning it. The absence and
' vacation methods either copy a manually captured value (Cap1) into Total or count the worker's
' rows in global DataTables over a date window taken from the period; each concept has a twin
' ending in R that is computed the same way. Payroll days (DNOM/DNOMR) are then derived from the
' worker's days plus concepts that must already be filled, including DVAC and DIASC from this
' file, so those methods have to run first. Settings in gPARAMS02 choose the date window and
' whether counting happens at all. Any exception is shown in a message box and swallowed.
Option Strict Off
Option Explicit On 

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_PERSONAL
Imports LORVAVEX.ESPIRIT.MOD_CALENDARIO
Imports LORVAVEX.ESPIRIT.MOD_INCIDENCIAS

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DIASC.Total to the number of type C rows for this worker in gdtAUSENTISMOSc inside the
    ''' date window. A captured concept wins: Total becomes Cap1 and no table is read. When
    ''' PagoVigencia is anything other than "NO", neither branch runs and Total keeps whatever value
    ''' it already held. The function declares no return type and returns no value, so callers read
    ''' the result from the collection.
    ''' </summary>
    Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mQueryRow As DataRow()
            Dim mFiltro As String
            Dim i As Integer = 0
            Dim mFechaAlta As Date
            Dim mFechaBaja As Date

            If mCol("DIASC").Capturado Then
                mCol("DIASC").Total = mCol("DIASC").Cap1
            Else
                ' Counting happens only under "NO". Under "SI", c_DNOM_DiasDeNomina takes a branch
                ' that does not read DIASC.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the period's cut dates. Any other value selects the period's own
                    ' start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaAlta = mPer.FechaCorteInicial
                        mFechaBaja = mPer.FechaCorteFinal
                    Else
                        mFechaAlta = mPer.FechaInicial
                        mFechaBaja = mPer.FechaFinal
                    End If
                    ' If the worker's last movement date falls inside the window, the window
                    ' starts there instead, so earlier rows are not counted. For example, a window
                    ' of 01/03–15/03 with FechaUltimoMov 10/03 becomes 10/03–15/03, while a
                    ' movement on 20/02 leaves the window unchanged. Both ends are inclusive.
                    If (mObjTR.FechaUltimoMov >= mFechaAlta And mObjTR.FechaUltimoMov <= mFechaBaja) Then
                        mFechaAlta = mObjTR.FechaUltimoMov
                    End If
                    ' Single quotes in the worker key are doubled so the key stays a single
                    ' literal inside the DataTable filter expression. The dates are written into
                    ' the filter as dd/MM/yyyy text, and both bounds are inclusive.
                    mFiltro = "(cve146='" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaAlta, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaBaja, "dd/MM/yyyy") & "') and (tipo ='C')"
                    mQueryRow = gdtAUSENTISMOSc.Select(mFiltro)
                    ' Each matching row adds one, so Total is a plain row count. With no match,
                    ' Select returns an empty array and Total becomes 0.
                    i = mQueryRow.Length
                    mCol("DIASC").Total = i
                End If
            End If
        Catch ex As Exception
            ' The error is only displayed, so DIASC keeps whatever Total it had before the failure
            ' and the caller continues.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same steps and type C filter as c_DIASC_DiasPermisoConSueldo, but reads and
    ''' writes DIASCR, which c_DNOM_R_DiasDeNomina uses.
    ''' </summary>
    Overridable Function c_DIASC_R_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mQueryRow As DataRow()
            Dim mFiltro As String
            Dim i As Integer = 0
            Dim mFechaAlta As Date
            Dim mFechaBaja As Date

            If mCol("DIASCR").Capturado Then
                mCol("DIASCR").Total = mCol("DIASCR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaAlta = mPer.FechaCorteInicial
                        mFechaBaja = mPer.FechaCorteFinal
                    Else
                        mFechaAlta = mPer.FechaInicial
                        mFechaBaja = mPer.FechaFinal
                    End If
                    If (mObjTR.FechaUltimoMov >= mFechaAlta And mObjTR.FechaUltimoMov <= mFechaBaja) Then
                        mFechaAlta = mObjTR.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaAlta, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaBaja, "dd/MM/yyyy") & "') and (tipo ='C')"
                    mQueryRow = gdtAUSENTISMOSc.Select(mFiltro)
                    i = mQueryRow.Length
                    mCol("DIASCR").Total = i
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_R_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type D rows for the worker in gdtAUSENTISMOSc into DDESC.Total. It uses the same
    ''' captured-value override, PagoVigencia gate and movement-adjusted window as the DIASC count.
    ''' </summary>
    Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mQueryRow As DataRow()
            Dim mFiltro As String
            Dim i As Integer = 0
            Dim mFechaAlta As Date
            Dim mFechaBaja As Date

            If mCol("DDESC").Capturado Then
                mCol("DDESC").Total = mCol("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaAlta = mPer.FechaCorteInicial
                        mFechaBaja = mPer.FechaCorteFinal
                    Else
                        mFechaAlta = mPer.FechaInicial
                        mFechaBaja = mPer.FechaFinal
                    End If
                    If (mObjTR.FechaUltimoMov >= mFechaAlta And mObjTR.FechaUltimoMov <= mFechaBaja) Then
                        mFechaAlta = mObjTR.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaAlta, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaBaja, "dd/MM/yyyy") & "') and (tipo ='D')"
                    mQueryRow = gdtAUSENTISMOSc.Select(mFiltro)
                    i = mQueryRow.Length
                    mCol("DDESC").Total = i
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Twin of c_DDESC_DiasDeDescanso that writes DDESCR using the identical type D filter.
    ''' </summary>
    Overridable Function c_DDESC_R_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mQueryRow As DataRow()
            Dim mFiltro As String
            Dim i As Integer = 0
            Dim mFechaAlta As Date
            Dim mFechaBaja As Date

            If mCol("DDESCR").Capturado Then
                mCol("DDESCR").Total = mCol("DDESCR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaAlta = mPer.FechaCorteInicial
                        mFechaBaja = mPer.FechaCorteFinal
                    Else
                        mFechaAlta = mPer.FechaInicial
                        mFechaBaja = mPer.FechaFinal
                    End If
                    If (mObjTR.FechaUltimoMov >= mFechaAlta And mObjTR.FechaUltimoMov <= mFechaBaja) Then
                        mFechaAlta = mObjTR.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaAlta, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaBaja, "dd/MM/yyyy") & "') and (tipo ='D')"
                    mQueryRow = gdtAUSENTISMOSc.Select(mFiltro)
                    i = mQueryRow.Length
                    mCol("DDESCR").Total = i
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_R_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type X rows into DIASX.Total under the same rules as the other absence counts: a
    ''' captured Cap1 wins, counting happens only under PagoVigencia "NO", and the window starts at
    ''' the last movement date when that date falls inside it.
    ''' </summary>
    Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mQueryRow As DataRow()
            Dim mFiltro As String
            Dim i As Integer = 0
            Dim mFechaAlta As Date
            Dim mFechaBaja As Date


            If mCol("DIASX").Capturado Then
                mCol("DIASX").Total = mCol("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaAlta = mPer.FechaCorteInicial
                        mFechaBaja = mPer.FechaCorteFinal
                    Else
                        mFechaAlta = mPer.FechaInicial
                        mFechaBaja = mPer.FechaFinal
                    End If
                    If (mObjTR.FechaUltimoMov >= mFechaAlta And mObjTR.FechaUltimoMov <= mFechaBaja) Then
                        mFechaAlta = mObjTR.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaAlta, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaBaja, "dd/MM/yyyy") & "') and (tipo ='X')"
                    mQueryRow = gdtAUSENTISMOSc.Select(mFiltro)
                    i = mQueryRow.Length
                    mCol("DIASX").Total = i
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Twin of c_DIASX_DiasDescansoXVacaciones that writes DIASXR using the same type X filter.
    ''' </summary>
    Overridable Function c_DIASX_R_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mQueryRow As DataRow()
            Dim mFiltro As String
            Dim i As Integer = 0
            Dim mFechaAlta As Date
            Dim mFechaBaja As Date


            If mCol("DIASXR").Capturado Then
                mCol("DIASXR").Total = mCol("DIASXR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaAlta = mPer.FechaCorteInicial
                        mFechaBaja = mPer.FechaCorteFinal
                    Else
                        mFechaAlta = mPer.FechaInicial
                        mFechaBaja = mPer.FechaFinal
                    End If
                    If (mObjTR.FechaUltimoMov >= mFechaAlta And mObjTR.FechaUltimoMov <= mFechaBaja) Then
                        mFechaAlta = mObjTR.FechaUltimoMov
                    End If
                    mFiltro = "(cve146='" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mFechaAlta, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaBaja, "dd/MM/yyyy") & "') and (tipo ='X')"
                    mQueryRow = gdtAUSENTISMOSc.Select(mFiltro)
                    i = mQueryRow.Length
                    mCol("DIASXR").Total = i
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_R_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation days have no captured-value check and no PagoVigencia gate, so they are recounted
    ''' on every call and Cap1 and Cap2 are overwritten. Cap1 is the number of V rows in
    ''' gdtVACACIONES inside the window. Cap2 is the number of the worker's V rows in
    ''' gdtVACACIONESANTI, whatever their date. Total is their sum: 3 in-window rows and 2 rows in
    ''' the second table give Cap1 3, Cap2 2 and Total 5.
    ''' </summary>
    Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mQueryRow As DataRow()
            Dim mQueryRowAnti As DataRow()
            Dim mFiltro As String
            Dim mFiltroAnti As String
            Dim i As Integer = 0
            Dim k As Integer = 0
            Dim mFechaAlta As Date
            Dim mFechaBaja As Date


            ' The window follows TipoCorteVacaciones, a separate switch from TipoCorteAusentismo,
            ' so vacations and absences can use different date ranges in the same period.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFechaAlta = mPer.FechaCorteInicial
                mFechaBaja = mPer.FechaCorteFinal
            Else
                mFechaAlta = mPer.FechaInicial
                mFechaBaja = mPer.FechaFinal
            End If
            ' The same last-movement rule as the absence counts applies: a movement inside the
            ' window moves its start to that date.
            If (mObjTR.FechaUltimoMov >= mFechaAlta And mObjTR.FechaUltimoMov <= mFechaBaja) Then
                mFechaAlta = mObjTR.FechaUltimoMov
            End If

            mFiltro = "(CLAVE_TRABAJADOR = '" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(mFechaAlta, "dd/MM/yyyy") & "' and fecha <='" & Format(mFechaBaja, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            mQueryRow = gdtVACACIONES.Select(mFiltro)
            i = mQueryRow.Length

            ' This second query has no date condition, so every matching row for the worker is
            ' counted in whatever period the method runs.
            mFiltroAnti = "(CLAVE_TRABAJADOR = '" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (CLAVE_AUSENTISMO ='V')"
            mQueryRowAnti = gdtVACACIONESANTI.Select(mFiltroAnti)
            k = mQueryRowAnti.Length
            mCol("DVAC").Cap1 = i
            mCol("DVAC").Cap2 = k
            mCol("DVAC").Total = i + k
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Twin of c_DVAC_DiasDeVacaciones that fills DVACR from the same two tables and filters.
    ''' c_DNOM_R_DiasDeNomina reads its Total.
    ''' </summary>
    Overridable Function c_DVAC_R_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCol As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mQueryRow As DataRow()
            Dim mQueryRowAnti As DataRow()
            Dim mFiltro As String
            Dim mFiltroAnti As String
            Dim i As Integer = 0
            Dim k As Integer = 0
            Dim mFechaAlta As Date
            Dim mFechaBaja As Date


            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFechaAlta = mPer.FechaCorteInicial
                mFechaBaja = mPer.FechaCorteFinal
            Else
                mFechaAlta = mPer.FechaInicial
                mFechaBaja = mPer.FechaFinal
            End If
            If (mObjTR.FechaUltimoMov >= mFechaAlta And mObjTR.FechaUltimoMov <= mFechaBaja) Then
                mFechaAlta = mObjTR.FechaUltimoMov
            End If

            mFiltro = "(CLAVE_TRABAJADOR = '" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(mFechaAlta, "dd/MM/yyyy") & "' and fecha <='" & Format(mFechaBaja, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            mQueryRow = gdtVACACIONES.Select(mFiltro)
            i = mQueryRow.Length

            mFiltroAnti = "(CLAVE_TRABAJADOR = '" & mObjTR.Clave.Trim.Replace("'", "''") & "') and (CLAVE_AUSENTISMO ='V')"
            mQueryRowAnti = gdtVACACIONESANTI.Select(mFiltroAnti)
            k = mQueryRowAnti.Length
            mCol("DVACR").Cap1 = i
            mCol("DVACR").Cap2 = k
            mCol("DVACR").Total = i + k
        Catch ex As Exception
            MessageBox.Show("c_DVAC_R_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) from the worker's DiasTrabajados and from concepts whose Totals
    ''' must already be set: DVAC and SEPD, and outside the "SI" branch also DIASC and the
    ''' individual absence concepts. A captured DNOM sets both DNOM.Total and DVIG.Total to Cap1 and
    ''' skips everything else. In that case no absence values are mirrored and no DAUS total is
    ''' built.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasSyA As Double = 0
        Dim mDiasAusentismoNoPagados As Double = 0
        Dim mDiasTrabajados As Double = 0
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mObjTR As CLS_TRABAJADORc
        Try
            mObjTR = mTRABAJADOR
            mPER = mPERIODO
            mCol = mCONCEPTOS
            If mCol("DNOM").Capturado Then
                mCol("DNOM").Total = mCol("DNOM").Cap1
                mCol("DVIG").Total = mCol("DNOM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' Under "SI" both local day sums are still 0 at this point, so the result is
                    ' DiasTrabajados minus DVAC plus SEPD. For example, 15 worked days, 2 vacation
                    ' days and 1 SEPD give 14.
                    mCol("DNOM").Total = mObjTR.DiasTrabajados - mCol("DVAC").Total
                    mDiasTrabajados = mCol("DNOM").Total
                    mCol("DNOM").Total = mDiasTrabajados - (mDiasSyA + mDiasAusentismoNoPagados) _
                    + mCol("SEPD").Total

                Else
                    ' Outside "SI", DNOM is DiasTrabajados plus SEPD minus vacation and DIASC
                    ' days. For example, 15 + 1 − (2 + 1) = 13.
                    mDiasTrabajados = mObjTR.DiasTrabajados + mCol("SEPD").Total
                    mDiasSyA = mCol("DVAC").Total + mCol("DIASC").Total
                    mDiasAusentismoNoPagados = mCol("DIASF").Total + _
                    mCol("DINCAP").Total + mCol("DIASM").Total + mCol("DIAST").Total + mCol("DIASO").Total + _
                    mCol("DIASP").Total + mCol("DIASR").Total + _
                    mCol("DIASS").Total

                    'Alerta # 26
                    mCol("DNOM").Total = mDiasTrabajados - mDiasSyA

                    ' The clamp keeps large vacation or paid-leave counts from producing negative
                    ' payroll days. For example, 5 + 0 − (6 + 1) = −2 becomes 0.
                    If mCol("DNOM").Total < 0 Then mCol("DNOM").Total = 0
                    'Alerta#3 DAusentismos Totales y Capturados.
                    mCol("DIASF").Cap1 = mCol("DIASF").Total
                    ' Each absence concept's Cap1 is overwritten with its own Total. After this
                    ' branch runs, Cap1 holds the computed value rather than any earlier captured
                    ' one.
                    mCol("DINCAP").Cap1 = mCol("DINCAP").Total
                    mCol("DIASM").Cap1 = mCol("DIASM").Total
                    mCol("DIAST").Cap1 = mCol("DIAST").Total
                    mCol("DIASO").Cap1 = mCol("DIASO").Total
                    mCol("DIASP").Cap1 = mCol("DIASP").Total
                    mCol("DIASR").Cap1 = mCol("DIASR").Total
                    mCol("DIASS").Cap1 = mCol("DIASS").Total

                    ' DAUS.Cap1 sums only five of the mirrored values (F, O, P, R, S). DINCAP,
                    ' DIASM and DIAST are left out.
                    mCol("DAUS").Cap1 = mCol("DIASF").Cap1 + mCol("DIASO").Cap1 + _
                    mCol("DIASP").Cap1 + mCol("DIASR").Cap1 + _
                    mCol("DIASS").Cap1

                    mCol("DAUS").Total = mCol("DIASF").Total + mCol("DIASO").Total + _
                    mCol("DIASP").Total + mCol("DIASR").Total + _
                    mCol("DIASS").Total

                    If gPARAMS02.PagoVigencia = "NO" Then
                    End If

                    ' DAUS.Total ends as the sum of all eight absence Totals, so it exceeds
                    ' DAUS.Cap1 by DINCAP + DIASM + DIAST. For example, 1 DIASF day and 2 DINCAP
                    ' days, with all others 0, give Cap1 1 and Total 3.
                    mCol("DAUS").Total = mCol("DIASF").Total + mCol("DINCAP").Total + mCol("DIASM").Total + mCol("DIAST").Total + mCol("DIASO").Total + _
                    mCol("DIASP").Total + mCol("DIASR").Total + _
                    mCol("DIASS").Total
                End If
                ' This check covers both branches. Under "SI", it floors DNOM to 0 when vacation
                ' days exceed worked days plus SEPD.
                If (mCol("DNOM").Total < 0) Then
                    mCol("DNOM").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The message includes the worker key so the failing worker can be identified. The
            ' error is swallowed, and DNOM keeps any value written before it.
            System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & mObjTR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Twin of c_DNOM_DiasDeNomina over the R concepts (DNOMR, DVIGR, DVACR, DIASCR, SEPDR and the
    ''' R absence concepts). It uses the same formulas, clamps and Cap1 mirroring, and its final
    ''' values match the non-R version.
    ''' </summary>
    Function c_DNOM_R_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasSyA As Double = 0
        Dim mDiasAusentismoNoPagados As Double = 0
        Dim mDiasTrabajados As Double = 0
        Dim mCol As CLS_COLLECTION_CONCEPTOS
        Dim mPER As CLS_PERIODO
        Dim mObjTR As CLS_TRABAJADORc
        Try
            mObjTR = mTRABAJADOR
            mPER = mPERIODO
            mCol = mCONCEPTOS
            If mCol("DNOMR").Capturado Then
                mCol("DNOMR").Total = mCol("DNOMR").Cap1
                mCol("DVIGR").Total = mCol("DNOMR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' Under "SI" the result is DiasTrabajados minus DVACR plus SEPDR, because both
                    ' local sums are still 0 here.
                    mCol("DNOMR").Total = mObjTR.DiasTrabajados - mCol("DVACR").Total
                    mDiasTrabajados = mCol("DNOMR").Total
                    mCol("DNOMR").Total = mDiasTrabajados - (mDiasSyA + mDiasAusentismoNoPagados) _
                    + mCol("SEPDR").Total

                Else
                    ' The other branch gives DiasTrabajados plus SEPDR minus DVACR and DIASCR, and
                    ' the result is floored at 0 just below.
                    mDiasTrabajados = mObjTR.DiasTrabajados + mCol("SEPDR").Total
                    mDiasSyA = mCol("DVACR").Total + mCol("DIASCR").Total
                    mDiasAusentismoNoPagados = mCol("DIASFR").Total + _
                    mCol("DINCAPR").Total + mCol("DIASMR").Total + mCol("DIASTR").Total + mCol("DIASOR").Total + _
                    mCol("DIASPR").Total + mCol("DIASRR").Total + _
                    mCol("DIASSR").Total

                    'Alerta # 26
                    mCol("DNOMR").Total = mDiasTrabajados - mDiasSyA

                    If mCol("DNOMR").Total < 0 Then mCol("DNOMR").Total = 0
                    'Alerta#3 DAusentismos Totales y Capturados.
                    mCol("DIASFR").Cap1 = mCol("DIASFR").Total
                    ' As in the non-R version, each R absence concept's Cap1 is replaced by its
                    ' computed Total.
                    mCol("DINCAPR").Cap1 = mCol("DINCAPR").Total
                    mCol("DIASMR").Cap1 = mCol("DIASMR").Total
                    mCol("DIASTR").Cap1 = mCol("DIASTR").Total
                    mCol("DIASOR").Cap1 = mCol("DIASOR").Total
                    mCol("DIASPR").Cap1 = mCol("DIASPR").Total
                    mCol("DIASRR").Cap1 = mCol("DIASRR").Total
                    mCol("DIASSR").Cap1 = mCol("DIASSR").Total

                    ' DAUSR.Cap1 covers only the F, O, P, R and S twins.
                    mCol("DAUSR").Cap1 = mCol("DIASFR").Cap1 + mCol("DIASOR").Cap1 + _
                    mCol("DIASPR").Cap1 + mCol("DIASRR").Cap1 + _
                    mCol("DIASSR").Cap1

                    mCol("DAUSR").Total = mCol("DIASFR").Total + mCol("DIASOR").Total + _
                    mCol("DIASPR").Total + mCol("DIASRR").Total + _
                    mCol("DIASSR").Total

                    ' DAUSR.Total finishes as the sum of all eight R absence Totals, so it can
                    ' exceed DAUSR.Cap1.
                    mCol("DAUSR").Total = mCol("DIASFR").Total + mCol("DINCAPR").Total + mCol("DIASMR").Total + mCol("DIASTR").Total + mCol("DIASOR").Total + _
                    mCol("DIASPR").Total + mCol("DIASRR").Total + _
                    mCol("DIASSR").Total
                End If
                If (mCol("DNOMR").Total < 0) Then
                    mCol("DNOMR").Total = 0
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DNOM_R_DiasDeNomina (" & mObjTR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the Totals of the perception concepts listed in gPARAMS02.ConceptosPrevisionSocial into
    ''' concept 49, then copies that sum to EX49. Concept 49 is reset to 0 first, so repeated calls
    ''' do not accumulate.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mObjTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mConcepto As CLS_CONCEPTO
            Dim mClave As String
            Dim mCol As CLS_COLLECTION_CONCEPTOS

            mCol = mCONCEPTOS
            mCol("49").Total = 0
            For Each mConcepto In mCONCEPTOS
                ' The key and the list (spaces removed) are both wrapped in commas, so only
                ' whole keys match, the first and last entries included.
                mClave = "," & mConcepto.Clave.Trim & ","
                ' With Option Strict Off, InStr's position is combined bitwise with the two
                ' Boolean tests (True being −1). The result is nonzero only when the key is found,
                ' TipoConcepto is P and Total is nonzero. And does not short-circuit, so all three
                ' parts are evaluated. For example, the list "10, 12" becomes ",10,12,": key 12
                ' matches, while key 1 does not.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", mClave) And mConcepto.TipoConcepto.Trim = "P" And mConcepto.Total <> 0 Then
                    mCol("49").Total += mConcepto.Total
                End If
            Next
            ' EX49 receives the full sum unchanged.
            mCol("EX49").Total = mCol("49").Total
        Catch ex As Exception
            ' The error is only displayed, so 49 and EX49 keep whatever values were written before
            ' the failure.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
End Class
