' Computes one worker's payroll day-count concepts for one period, plus a social-welfare total
' with its capped portion, and writes every result into the Cap1 and Total of entries in the
' concept collection. The counting methods follow one path. A manually captured value wins.
' Otherwise a date window is picked from the period, clipped to the worker's last movement date,
' and the matching rows of a global DataTable are counted and sometimes capped.
' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina then combine those counts, and
' c_49_PREVISION_SOCIAL_ reads DNOM, so the counters must run first. Each method returns Nothing
' and shows any exception in a message box instead of raising it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports ConsoftCore.FuncionesMB
Imports ConsoftCore.FuncionesX
Imports CLS_CANTIDAD = LORVAVEX.ESPIRIT.CALCULO.CLS_DESCRIPTOR
Imports ConsoftCore
Imports System.Data.SqlClient


Partial Public Class CLS_CRYSTAL_SFN
    Implements I_FORMULARIO

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASCT As Integer = 0


            ' A captured concept skips all counting: Total is copied from the keyed-in Cap1 and
            ' the method returns, so counts from the table cannot overwrite a manual entry.
            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                ' A cut type of "A" takes the period's cut dates instead of its payroll dates. Any
                ' other value, empty included, falls to the payroll dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                ' A movement date inside the window moves the window start forward, so days before
                ' it are not counted. Example: window 01/03 to 15/03 with last movement 10/03
                ' counts only 10/03 to 15/03. A movement date outside the window leaves the window
                ' unchanged.
                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                ' The filter is DataTable.Select expression text. The worker key is trimmed and
                ' quoted, and both dates are written as day/month/year strings, so the FECHA
                ' comparison depends on how the table parses that text.
                mFILTRO = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim + "') and " & _
                         "(FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                         "(tipo ='I') and (clasificacion = 'T')"
                Dim INCAPACIDADES As System.Data.DataRow() = gdtINCAPACIDADES.Select(mFILTRO)
                ' Each matching row counts as one day. Two rows for the same worker and date
                ' therefore add two.
                DIASCT = INCAPACIDADES.Length

                ' Periods whose category starts with "S" allow at most 6 days. Example: 8 matching
                ' rows give 6, and 4 rows stay 4.
                If Mid(PERIODO.Categoria, 1, 1) = "S" And DIASCT > 6 Then
                    DIASCT = 6
                End If

                ' The 15-day cap needs all three conditions at once: a category starting with "Q",
                ' worker factor category "C", and PagoConfianza set. A "Q" period that fails the
                ' other two checks keeps the raw count.
                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    If DIASCT > 15 Then
                        DIASCT = 15
                    End If
                End If

                ' Both Cap1 and Total get the count, because later aggregations read Cap1 for some
                ' sums and Total for others.
                CONCEPTOS("DIAST").Cap1 = DIASCT
                CONCEPTOS("DIAST").Total = DIASCT
            End If

        Catch ex As Exception
            ' The error is only displayed. Any concept values already written before the failure
            ' stay as they are, and the caller continues.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same path as the DIAST counter, but it counts type-O rows in gdtFALTAS and uses the absence
    ''' cut type for the window. The cap here depends on the worker's payroll type, not on the
    ''' period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASCT As Integer = 0


            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                ' This table is matched by the columns cve146 and fha194 rather than by the names
                ' used in the incapacity table.
                mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " & _
                         "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                         "(tipo ='O')"
                Dim FALTAS As System.Data.DataRow() = gdtFALTAS.Select(mFILTRO)
                DIASCT = FALTAS.Length

                ' Payroll type "1", after trimming, caps the count at 6. Example: 7 rows become 6.
                ' Other payroll types are never capped here.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASCT > 6 Then
                    DIASCT = 6
                End If

                CONCEPTOS("DIASO").Cap1 = DIASCT
                CONCEPTOS("DIASO").Total = DIASCT
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type-P rows in gdtFALTAS into DIASP. Window, clipping, the 6-day cap for payroll type
    ''' "1" and the captured override all work as in the DIASO counter.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASCT As Integer = 0


            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " & _
                     "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                     "(tipo ='P')"
                Dim FALTAS As System.Data.DataRow() = gdtFALTAS.Select(mFILTRO)
                DIASCT = FALTAS.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASCT > 6 Then
                    DIASCT = 6
                End If

                CONCEPTOS("DIASP").Cap1 = DIASCT
                CONCEPTOS("DIASP").Total = DIASCT
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type-R rows in gdtFALTAS into DIASR. It uses the same absence window, last-movement
    ''' clipping and 6-day cap for payroll type "1" as the other gdtFALTAS counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASCT As Integer = 0


            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia = "NO" Then


                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " & _
                       "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='R')"
                Dim FALTAS As System.Data.DataRow() = gdtFALTAS.Select(mFILTRO)
                DIASCT = FALTAS.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASCT > 6 Then
                    DIASCT = 6
                End If

                CONCEPTOS("DIASR").Cap1 = DIASCT
                CONCEPTOS("DIASR").Total = DIASCT

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type-S rows in gdtFALTAS into DIASS. The window, clipping and payroll-type-"1" cap
    ''' are the same as in the DIASO, DIASP and DIASR counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASCT As Integer = 0


            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " & _
                     "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                     "(tipo ='S')"
                Dim FALTAS As System.Data.DataRow() = gdtFALTAS.Select(mFILTRO)
                DIASCT = FALTAS.Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DIASCT > 6 Then
                    DIASCT = 6
                End If

                CONCEPTOS("DIASS").Cap1 = DIASCT
                CONCEPTOS("DIASS").Total = DIASCT

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums five absence concepts into DAUS. It does not check whether DAUS was captured, and it
    ''' runs only when PagoVigencia is "NO". The sum comes from values already stored, so DIASF,
    ''' which is filled outside this file, and the DIASO, DIASP, DIASR and DIASS counters must run
    ''' first.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASAU As Integer = 0

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 1 and DIASS 0 give DAUS 4. Cap1 and
                ' Total are summed separately, so a captured member's keyed-in value feeds both
                ' sums.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type-C rows in gdtAUSENTISMOSc into DIASC with no cap. Unlike the gdtFALTAS counters,
    ''' it writes only Total and leaves Cap1 untouched when the value is computed.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASCT As Integer = 0


            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " & _
                      "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                      "(tipo ='C')"
                Dim AUSENTISMO As System.Data.DataRow() = gdtAUSENTISMOSc.Select(mFILTRO)
                DIASCT = AUSENTISMO.Length

                ' c_DNOM_DiasDeNomina adds this Total to the vacation days, so it is deducted from
                ' the payable base together with DVAC.
                CONCEPTOS("DIASC").Total = DIASCT

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type-D rows in gdtAUSENTISMOSc into DDESC. It uses the absence window and
    ''' last-movement clipping, has no cap, and writes Total only.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASCT As Integer = 0


            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " & _
                     "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                     "(tipo ='D')"
                Dim AUSENTISMO As System.Data.DataRow() = gdtAUSENTISMOSc.Select(mFILTRO)
                DIASCT = AUSENTISMO.Length

                CONCEPTOS("DDESC").Total = DIASCT

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type-X rows in gdtAUSENTISMOSc into DIASX. It uses the same window rules as DDESC and
    ''' DIASC, has no cap, and writes Total only.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASCT As Integer = 0

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
                Return Nothing
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String

                Dim FECHA_INICIAL As Date
                Dim FECHA_FINAL As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FECHA_INICIAL = PERIODO.FechaCorteInicial
                    FECHA_FINAL = PERIODO.FechaCorteFinal
                Else
                    FECHA_INICIAL = PERIODO.FechaInicial
                    FECHA_FINAL = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                    FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
                End If

                mFILTRO = "(cve146='" + TRABAJADOR.Clave.Trim + "') and " & _
                       "(fha194>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                       "(tipo ='X')"
                Dim AUSENTISMO As System.Data.DataRow() = gdtAUSENTISMOSc.Select(mFILTRO)
                DIASCT = AUSENTISMO.Length

                CONCEPTOS("DIASX").Total = DIASCT

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows for the period into DVAC. Unlike the absence counters, it runs whatever
    ''' PagoVigencia is set to, and it picks the window from the vacation cut type.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim DIASVAC As Integer = 0


            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Return Nothing
            End If

            Dim mFILTRO As String

            Dim FECHA_INICIAL As Date
            Dim FECHA_FINAL As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FECHA_INICIAL = PERIODO.FechaCorteInicial
                FECHA_FINAL = PERIODO.FechaCorteFinal
            Else
                FECHA_INICIAL = PERIODO.FechaInicial
                FECHA_FINAL = PERIODO.FechaFinal
            End If

            If TRABAJADOR.FechaUltimoMov >= FECHA_INICIAL And TRABAJADOR.FechaUltimoMov <= FECHA_FINAL Then
                FECHA_INICIAL = TRABAJADOR.FechaUltimoMov
            End If

            ' Vacation rows are matched on CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO "V", with
            ' the same day/month/year date text as the incapacity filter.
            mFILTRO = "(CLAVE_TRABAJADOR='" + TRABAJADOR.Clave.Trim + "') and " & _
                    "(FECHA>='" & Format(FECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(FECHA_FINAL, "dd/MM/yyyy") & "') and " & _
                    "(CLAVE_AUSENTISMO ='V')"
            Dim VACACIONES As System.Data.DataRow() = gdtVACACIONES.Select(mFILTRO)
            DIASVAC = VACACIONES.Length
            ' Only Total is set, and it is set even when the count is 0, which replaces any
            ' earlier value.
            CONCEPTOS("DVAC").Total = DIASVAC

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payable days DNOM from worked days minus vacations and absences, unless DNOM or
    ''' DVIG was captured. It reads Totals written by the counting methods and by other formulas
    ''' (DIASF, DINCAP, DIASM, SEPD), so it must run after them. It also rewrites DAUS and the
    ''' absence Cap1 values.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DIASAU As Double = 0
            Dim DIASVAC As Double = 0
            Dim DIASDESC As Double = 0


            ' A captured DNOM also sets DVIG's Total, so both concepts report the keyed-in days.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            ElseIf CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                DIASDESC = CONCEPTOS("DNOM").Total
                CONCEPTOS("DNOM").Total = DIASDESC - (DIASAU + DIASVAC) + CONCEPTOS("SEPD").Total
            Else
                ' The base adds SEPD to the worked days. Permission days with pay (DIASC) are
                ' grouped with vacations as days to deduct.
                DIASDESC = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                DIASVAC = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                DIASAU = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + _
                         CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + _
                         CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DNOM").Total = DIASDESC - DIASVAC
                ' This clamp happens before absences are subtracted. The final clamp below still
                ' catches a negative result after DAUS is taken off.
                If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

                ' Cap1 of each absence concept is overwritten with its Total, so computed and
                ' captured values end up identical in both fields.
                CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                ' DAUS is rebuilt here from eight concepts (adding DINCAP, DIASM and DIAST to the
                ' five used by c_DAUS_DiasDeAusentismos), which replaces whatever that method
                ' stored.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + _
                                        CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + _
                                        CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1

                CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + _
                                        CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + _
                                        CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + _
                                         CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + _
                                         CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                ' Example: 15 worked days, SEPD 0, DVAC 3 and DIASC 1 give 11, and DAUS 2 then
                ' leaves 9. With DAUS 12 the result would be -1, which the next line turns into 0.
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
            End If

            ' Every branch passes through this clamp, so DNOM never ends negative, captured values
            ' included.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            ' The worker key is added to the message so that the failing record can be found in a
            ' batch run.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds up the perception-type concepts listed in ConceptosPrevisionSocial into concept 49. It
    ''' then limits EX49 to a daily base (UMA or minimum wage) times the payable days, which makes
    ''' it depend on DNOM and DPEND being computed first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DNS_MOM As Double
            Dim VALOR_MI_SUELDO As Double
            Dim MI_SUELDO As Double
            Dim FACTOR As Integer

            Dim CONCEPTO As CLS_CONCEPTO
            Dim CLAVE_CONCEPTO As String

            ' CInt rounds half to even, so 14.5 days become 14 and 15.5 become 16 before being
            ' multiplied.
            FACTOR = CInt(CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total)

            ' IIf evaluates both branches, so both parameter values are read whichever one is
            ' chosen. Any AplicaUma value other than "SI" selects the minimum wage.
            MI_SUELDO = CDbl(IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            VALOR_MI_SUELDO = MI_SUELDO * FACTOR

            DNS_MOM = VALOR_MI_SUELDO
            ' The limit is cut to whole units toward zero through Decimal.Truncate. Example: a
            ' base of 100.5 times 15 days gives 1507.5, which becomes 1507.
            DNS_MOM = Convert.ToDouble(Decimal.Truncate(New Decimal(DNS_MOM)))

            ' Matching totals are added onto whatever 49's Total already holds on entry, because
            ' nothing here sets it back to zero before the loop.
            For Each CONCEPTO In mCONCEPTOS
                CLAVE_CONCEPTO = "," + CONCEPTO.Clave.Trim + ","
                ' The commas around the key mean every key in ConceptosPrevisionSocial must
                ' be followed by a comma, the last one included. InStr returns a position and 0
                ' means not found, so any match makes the And non-zero.
                If (InStr("," + Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), CLAVE_CONCEPTO) And
                    CONCEPTO.TipoConcepto.Trim() = "P") Then
                    CONCEPTOS("49").Total += CONCEPTO.Total
                End If
            Next

            ' EX49 takes the 49 total after the loop, limited to DNS_MOM (daily base times days).
            CONCEPTOS("EX49").Total = Math.Min(CONCEPTOS("49").Total, DNS_MOM)

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fills DVAC from the worker's stored vacation days unless DVAC was captured. The annual,
    ''' balance and overtime collections are accepted but not read here.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim DIASVAC As Integer
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DIAS = 0


            If CONCEPTOS("DVAC").Capturado Then
                ' A captured DVAC with Cap1 equal to 0 leaves Total as it was, so a keyed-in zero
                ' does not clear a count already stored by another method.
                If Not CONCEPTOS("DVAC").Cap1 = 0 Then CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Return Nothing
            End If

            DIASVAC = TRABAJADOR.DiasVacaciones
            ' Only a positive value is written. With 0 or less, DVAC keeps its earlier Total, such
            ' as the count from c_DVAC_DiasDeVacaciones if that ran first.
            If DIASVAC > 0 Then CONCEPTOS("DVAC").Total = DIASVAC

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " + ex.Message)
        End Try


    End Function

End Class
