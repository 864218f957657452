' Turns a worker's net pay into a whole amount and counts absence and leave days for one payroll
' period, writing each result into the concept collection under its code. The day-count methods
' either keep a captured Cap1 or count rows in the global tables gdtFALTAS, gdtINCAPACIDADES or
' gdtAUSENTISMOSc for one worker key, date window and type code. c_DAUS_DiasDeAusentismos sums
' five of those counts, so it must run after them. d_AJUS_AJUSTES_ and d_REDO_REDONDEO_ need TOTA
' or CHEQ already computed. Errors go to a message box and are not rethrown, so writes made before
' a failure stay.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.math
Imports Minetra_Logic.ControlFechas
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' CLS_WELMEDEX holds payroll formulas that read and write concepts in the collection passed
    ''' in, keyed by concept code. Each method returns no value, so callers must read the
    ''' results from the collection.
    ''' </summary>
    Public Function d_AJUS_AJUSTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Both payment paths share this reference and write straight into the caller's concepts,
        ' so every change below is seen by later formulas.
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim total As Integer
        Try
            coleccion_conceptos = mCONCEPTOS
            ' The comparison ignores case and surrounding spaces; any other value, including an
            ' empty one, takes the CHEQ path. A Nothing TipoPago throws on Trim, which the Catch
            ' turns into a message with no concept changed.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' The carried-over adjustment from the worker is added before truncating toward
                ' zero. Example: TOTA 1234.56 and AJUSTE_anterior 0.30 give 1234.86, so total
                ' becomes 1234. A negative sum such as -10.4 truncates to -10. A sum beyond the
                ' Int32 range makes Convert.ToInt32 throw before anything is written.
                total = Convert.ToInt32(Decimal.Truncate(coleccion_conceptos("TOTA").Total + mTRABAJADOR.AJUSTE_anterior))
                coleccion_conceptos("AJUS").Total = coleccion_conceptos("TOTA").Total + mTRABAJADOR.AJUSTE_anterior - total
                coleccion_conceptos("TOTA").Total = total
                ' DEDU is added to, not assigned, so each call adds the fraction again; with the
                ' example DEDU grows by 0.86 while TOTA drops to 1234.
                coleccion_conceptos("DEDU").Total += coleccion_conceptos("AJUS").Total
            Else
                ' Same truncation as the cash path, applied to CHEQ instead of TOTA, so for
                ' non-cash workers TOTA is left as it was.
                total = Convert.ToInt32(Decimal.Truncate(coleccion_conceptos("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior))
                coleccion_conceptos("AJUS").Total = coleccion_conceptos("CHEQ").Total + mTRABAJADOR.AJUSTE_anterior - total
                coleccion_conceptos("CHEQ").Total = total
                ' Here too DEDU gains the AJUS fraction, keeping deductions plus the whole CHEQ
                ' equal to the untruncated amount.
                coleccion_conceptos("DEDU").Total += coleccion_conceptos("AJUS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_AJUS_AJUSTES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only cash payments are rounded; for any other TipoPago no concept is written. If
    ''' d_AJUS_AJUSTES_ has already run on a cash worker, TOTA is a whole number and REDO comes out
    ''' as 0.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim decimales As Double
        Dim enteros As Double
        Try
            coleccion_conceptos = mCONCEPTOS

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with no mode rounds halves to the even neighbour, so 1234.5 gives
                ' 1234 while 1235.5 gives 1236, and 1234.56 gives 1235.
                enteros = Math.Round(coleccion_conceptos("TOTA").Total, 0)
                ' The leftover can be negative. Example: 1234.56 - 1235 = -0.44, so REDO holds
                ' -0.44 and adding it to DEDU lowers the deductions.
                decimales = coleccion_conceptos("TOTA").Total - enteros
                ' Rounding to cents removes floating-point residue from the subtraction, so REDO
                ' holds a clean amount such as -0.44 and not a long binary tail.
                decimales = Math.Round(decimales, 2)
                coleccion_conceptos("REDO").Total = decimales
                coleccion_conceptos("TOTA").Total = enteros
                ' Like AJUS, REDO is added to DEDU rather than assigned, so a repeated call in one
                ' calculation adds the fraction twice.
                coleccion_conceptos("DEDU").Total += coleccion_conceptos("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DIASF to the count of unjustified-absence rows, which c_DAUS_DiasDeAusentismos later
    ''' adds into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' A captured value wins: Total copies Cap1 and no table is read. Otherwise nothing is
            ' written at all unless PagoVigencia is exactly "NO", so Total keeps whatever it held
            ' before.
            If coleccion_conceptos("DIASF").Capturado Then
                coleccion_conceptos("DIASF").Total = coleccion_conceptos("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Absence cut type "A" counts over the period's cut dates; any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = periodo.FechaCorteInicial
                        fecha2 = periodo.FechaCorteFinal
                    Else
                        fecha1 = periodo.FechaInicial
                        fecha2 = periodo.FechaFinal
                    End If

                    ' When the worker's last movement falls inside the window, both ends included,
                    ' counting starts on that date, so earlier rows in the period are ignored.
                    If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                        fecha1 = trabajador.FechaUltimoMov
                    End If

                    ' The worker key is trimmed and the dates are written as day/month/year text
                    ' for the DataTable.Select expression; both date bounds are inclusive.
                    filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='F')"
                    fila = gdtFALTAS.Select(filtro)
                    ' Each matching row adds one to the result, so the count is rows, not a sum of
                    ' any amount column.
                    _RETORNO = fila.Length

                    ' For payroll type "1" the count is capped at 6: 8 matching rows give 6, while
                    ' 5 stay 5. Other payroll types are not capped.
                    If trabajador.ClaveTipoNomina.Trim = "1" And _RETORNO > 6 Then
                        _RETORNO = 6
                    End If

                    ' Cap1 and Total both receive the count, so DAUS sums the same value whichever
                    ' of the two it reads.
                    coleccion_conceptos("DIASF").Cap1 = _RETORNO
                    coleccion_conceptos("DIASF").Total = _RETORNO

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paternity-leave rows of type "PP" in gdtAUSENTISMOSc. Unlike the other counts, it
    ''' does not depend on PagoVigencia and has no cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' A captured value is copied to Total and the table is not read.
            If coleccion_conceptos("DPXP").Capturado Then
                coleccion_conceptos("DPXP").Total = coleccion_conceptos("DPXP").Cap1
            Else
                ' The window uses the absence cut setting, with the same fallback to the period
                ' dates as the absence counts.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha1 = periodo.FechaCorteInicial
                    fecha2 = periodo.FechaCorteFinal
                Else
                    fecha1 = periodo.FechaInicial
                    fecha2 = periodo.FechaFinal
                End If

                ' Starts counting from the last movement when that date lies inside the window.
                If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                    fecha1 = trabajador.FechaUltimoMov
                End If

                filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='PP')"
                fila = gdtAUSENTISMOSc.Select(filtro)
                _RETORNO = fila.Length

                ' Both Cap1 and Total get the row count; DPXP is not one of the five counts summed
                ' into DAUS.
                coleccion_conceptos("DPXP").Cap1 = _RETORNO
                coleccion_conceptos("DPXP").Total = _RETORNO

            End If


        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts incapacity rows of type "I" in gdtINCAPACIDADES, whose key and date columns are
    ''' CLAVE_TRABAJADOR and FECHA rather than the absence-table columns.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            If coleccion_conceptos("DINCAP").Capturado Then
                coleccion_conceptos("DINCAP").Total = coleccion_conceptos("DINCAP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    ' The window is chosen by the incapacity cut setting, not the absence one, so
                    ' the two kinds can use different date ranges.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha1 = periodo.FechaCorteInicial
                        fecha2 = periodo.FechaCorteFinal
                    Else
                        fecha1 = periodo.FechaInicial
                        fecha2 = periodo.FechaFinal
                    End If

                    ' The last movement date moves the start of the window when it falls inside
                    ' it.
                    If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                        fecha1 = trabajador.FechaUltimoMov
                    End If

                    filtro = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and (FECHA>='" & Format(fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='I')"
                    fila = gdtINCAPACIDADES.Select(filtro)
                    _RETORNO = fila.Length

                    ' This cap differs from the others: for payroll type "1" any count of 6 or
                    ' more becomes 7. Example: 6 rows give 7, 9 rows give 7, 5 rows stay 5.
                    If trabajador.ClaveTipoNomina.Trim = "1" And _RETORNO >= 6 Then
                        _RETORNO = 7
                    End If

                    ' Written to Cap1 and Total; DINCAP is not part of the DAUS sum.
                    coleccion_conceptos("DINCAP").Cap1 = _RETORNO
                    coleccion_conceptos("DINCAP").Total = _RETORNO
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts maternity incapacity rows of type "M" in gdtINCAPACIDADES, with the incapacity cut
    ''' setting choosing the window.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' A captured value replaces the count; with PagoVigencia other than "NO" nothing is
            ' written.
            If coleccion_conceptos("DIASM").Capturado Then
                coleccion_conceptos("DIASM").Total = coleccion_conceptos("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha1 = periodo.FechaCorteInicial
                        fecha2 = periodo.FechaCorteFinal
                    Else
                        fecha1 = periodo.FechaInicial
                        fecha2 = periodo.FechaFinal
                    End If

                    ' Counting begins at the last movement date when it lies inside the window.
                    If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                        fecha1 = trabajador.FechaUltimoMov
                    End If

                    filtro = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and (FECHA>='" & Format(fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='M')"
                    fila = gdtINCAPACIDADES.Select(filtro)
                    _RETORNO = fila.Length

                    ' For payroll type "1" counts above 6 become 6.
                    If trabajador.ClaveTipoNomina.Trim = "1" And _RETORNO > 6 Then
                        _RETORNO = 6
                    End If

                    coleccion_conceptos("DIASM").Cap1 = _RETORNO
                    coleccion_conceptos("DIASM").Total = _RETORNO

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts work-risk incapacity rows of type "T" in gdtINCAPACIDADES, following the same steps
    ''' as the other incapacity counts.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' A captured value replaces the count; with PagoVigencia other than "NO" nothing is
            ' written.
            If coleccion_conceptos("DIAST").Capturado Then
                coleccion_conceptos("DIAST").Total = coleccion_conceptos("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fecha1 = periodo.FechaCorteInicial
                        fecha2 = periodo.FechaCorteFinal
                    Else
                        fecha1 = periodo.FechaInicial
                        fecha2 = periodo.FechaFinal
                    End If

                    ' Counting begins at the last movement date when it lies inside the window.
                    If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                        fecha1 = trabajador.FechaUltimoMov
                    End If

                    filtro = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and (FECHA>='" & Format(fecha1, "dd/MM/yyyy") & "' and FECHA<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='T')"
                    fila = gdtINCAPACIDADES.Select(filtro)
                    _RETORNO = fila.Length

                    ' For payroll type "1" counts above 6 become 6; DIAST is not part of the DAUS
                    ' sum.
                    If trabajador.ClaveTipoNomina.Trim = "1" And _RETORNO > 6 Then
                        _RETORNO = 6
                    End If

                    coleccion_conceptos("DIAST").Cap1 = _RETORNO
                    coleccion_conceptos("DIAST").Total = _RETORNO

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type "O" rows in gdtFALTAS; the result is one of the five counts summed into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' A captured value replaces the count; with PagoVigencia other than "NO" nothing is
            ' written.
            If coleccion_conceptos("DIASO").Capturado Then
                coleccion_conceptos("DIASO").Total = coleccion_conceptos("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = periodo.FechaCorteInicial
                        fecha2 = periodo.FechaCorteFinal
                    Else
                        fecha1 = periodo.FechaInicial
                        fecha2 = periodo.FechaFinal
                    End If

                    ' Counting begins at the last movement date when it lies inside the window.
                    If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                        fecha1 = trabajador.FechaUltimoMov
                    End If

                    filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='O')"
                    fila = gdtFALTAS.Select(filtro)
                    _RETORNO = fila.Length

                    ' For payroll type "1" counts above 6 become 6.
                    If trabajador.ClaveTipoNomina.Trim = "1" And _RETORNO > 6 Then
                        _RETORNO = 6
                    End If

                    coleccion_conceptos("DIASO").Cap1 = _RETORNO
                    coleccion_conceptos("DIASO").Total = _RETORNO

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unpaid-permission rows of type "P" in gdtFALTAS; the result is one of the five counts
    ''' summed into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            'Valor inicial
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' A captured value replaces the count; with PagoVigencia other than "NO" nothing is
            ' written.
            If coleccion_conceptos("DIASP").Capturado Then
                coleccion_conceptos("DIASP").Total = coleccion_conceptos("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = periodo.FechaCorteInicial
                        fecha2 = periodo.FechaCorteFinal
                    Else
                        fecha1 = periodo.FechaInicial
                        fecha2 = periodo.FechaFinal
                    End If

                    ' Counting begins at the last movement date when it lies inside the window.
                    If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                        fecha1 = trabajador.FechaUltimoMov
                    End If

                    filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='P')"
                    fila = gdtFALTAS.Select(filtro)
                    _RETORNO = fila.Length

                    ' For payroll type "1" counts above 6 become 6.
                    If trabajador.ClaveTipoNomina.Trim = "1" And _RETORNO > 6 Then
                        _RETORNO = 6
                    End If

                    coleccion_conceptos("DIASP").Cap1 = _RETORNO
                    coleccion_conceptos("DIASP").Total = _RETORNO

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts lateness rows of type "R" in gdtFALTAS; the result is one of the five counts summed
    ''' into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' A captured value replaces the count; with PagoVigencia other than "NO" nothing is
            ' written.
            If coleccion_conceptos("DIASR").Capturado Then
                coleccion_conceptos("DIASR").Total = coleccion_conceptos("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = periodo.FechaCorteInicial
                        fecha2 = periodo.FechaCorteFinal
                    Else
                        fecha1 = periodo.FechaInicial
                        fecha2 = periodo.FechaFinal
                    End If

                    ' Counting begins at the last movement date when it lies inside the window.
                    If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                        fecha1 = trabajador.FechaUltimoMov
                    End If

                    filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='R')"
                    fila = gdtFALTAS.Select(filtro)
                    _RETORNO = fila.Length

                    ' For payroll type "1" counts above 6 become 6.
                    If trabajador.ClaveTipoNomina.Trim = "1" And _RETORNO > 6 Then
                        _RETORNO = 6
                    End If

                    coleccion_conceptos("DIASR").Cap1 = _RETORNO
                    coleccion_conceptos("DIASR").Total = _RETORNO

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts suspension rows of type "S" in gdtFALTAS; the result is one of the five counts summed
    ''' into DAUS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' A captured value replaces the count; with PagoVigencia other than "NO" nothing is
            ' written.
            If coleccion_conceptos("DIASS").Capturado Then
                coleccion_conceptos("DIASS").Total = coleccion_conceptos("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha1 = periodo.FechaCorteInicial
                        fecha2 = periodo.FechaCorteFinal
                    Else
                        fecha1 = periodo.FechaInicial
                        fecha2 = periodo.FechaFinal
                    End If

                    ' Counting begins at the last movement date when it lies inside the window.
                    If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                        fecha1 = trabajador.FechaUltimoMov
                    End If

                    filtro = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(fecha1, "dd/MM/yyyy") & "' and fha194<='" & Format(fecha2, "dd/MM/yyyy") & "') and (tipo ='S')"
                    fila = gdtFALTAS.Select(filtro)
                    _RETORNO = fila.Length

                    ' For payroll type "1" counts above 6 become 6.
                    If trabajador.ClaveTipoNomina.Trim = "1" And _RETORNO > 6 Then
                        _RETORNO = 6
                    End If

                    coleccion_conceptos("DIASS").Cap1 = _RETORNO
                    coleccion_conceptos("DIASS").Total = _RETORNO

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the five gdtFALTAS-based counts and never reads a table itself, so the DIASF, DIASO,
    ''' DIASP, DIASR and DIASS methods must run first. There is no Capturado check here: DAUS is
    ''' always recomputed whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim coleccion_conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO
        Dim fecha1, fecha2 As Date
        Dim fila() As DataRow
        Dim filtro As String
        Dim _RETORNO As Integer
        Try
            trabajador = mTRABAJADOR
            coleccion_conceptos = mCONCEPTOS
            periodo = mPERIODO

            _RETORNO = 0

            ' With PagoVigencia other than "NO" DAUS is left untouched, matching the five counts,
            ' which are also not computed in that case.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha1 = periodo.FechaCorteInicial
                    fecha2 = periodo.FechaCorteFinal
                Else
                    fecha1 = periodo.FechaInicial
                    fecha2 = periodo.FechaFinal
                End If

                If trabajador.FechaUltimoMov >= fecha1 And trabajador.FechaUltimoMov <= fecha2 Then
                    fecha1 = trabajador.FechaUltimoMov
                End If
                ' Cap1 values are summed into DAUS.Cap1. Example: DIASF 2, DIASO 0, DIASP 1, DIASR
                ' 3, DIASS 0 give 6. The sum is not capped, so payroll type "1" can reach 30 even
                ' though each part stops at 6. Incapacity, maternity, work-risk and paternity days
                ' are not included.
                coleccion_conceptos("DAUS").Cap1 = (coleccion_conceptos("DIASF").Cap1 + coleccion_conceptos("DIASO").Cap1 + coleccion_conceptos("DIASP").Cap1 + coleccion_conceptos("DIASR").Cap1 + coleccion_conceptos("DIASS").Cap1)
                ' Totals are summed separately; because each count sets Total equal to Cap1, or
                ' copies Cap1 when captured, the two sums normally match.
                coleccion_conceptos("DAUS").Total = (coleccion_conceptos("DIASF").Total + coleccion_conceptos("DIASO").Total + coleccion_conceptos("DIASP").Total + coleccion_conceptos("DIASR").Total + coleccion_conceptos("DIASS").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
End Class
