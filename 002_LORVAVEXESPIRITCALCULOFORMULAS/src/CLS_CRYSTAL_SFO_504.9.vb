' Computes a worker's day counts for one payroll period and stores them in the Cap1 and Total
' fields of the matching entries in the concept collection. Each counter takes a date window from
' either the period's cut dates or its own dates, starts it later if the worker's last movement
' falls inside it, and counts the matching rows in a global DataTable as days. A concept marked as
' captured keeps its entered Cap1, which is copied to Total without querying. c_DNOM_DiasDeNomina
' reads the Totals these counters leave, and c_49_PREVISION_SOCIAL_ reads the DNOM Total, so the
' counters should run first for the figures to reflect the current period. Each method catches its
' own errors, shows them in a message box and returns, so later methods see whatever values were
' already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

#Region "ENTRADAS"

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasIncapacidadTrabajo As Integer = 0

            ' A captured value wins: Total takes the entered Cap1 and no rows are counted. Every
            ' counter in this class except c_DAUS_DiasDeAusentismos starts with this same
            ' shortcut.
            If CONCEPTOS("DIAST").Capturado = True Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
                Exit Function
            End If

            ' When PagoVigencia is anything other than NO, nothing is written and DIAST keeps its
            ' earlier Cap1 and Total. The SI branch of c_DNOM_DiasDeNomina never reads DIAST.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                ' A setting of A uses the period's cut dates; any other value uses the period's
                ' own start and end dates. Incapacities have their own setting, separate from the
                ' one the absence counters use.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                ' A worker whose last movement date falls inside the window is counted only from
                ' that date. For example, with a window of 01/03 to 15/03 and a movement on 10/03,
                ' only rows from 10/03 to 15/03 count. A movement date outside the window leaves
                ' the start unchanged.
                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                ' The dates go into the filter as dd/MM/yyyy strings, and both ends are inclusive.
                ' The worker key is trimmed before it is compared.
                mFILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                mROW = gdtINCAPACIDADES.Select(mFILTRO)

                ' Each matching row counts as one day, so no rows gives 0 and the concept is still
                ' written as 0.
                mDiasIncapacidadTrabajo = mROW.Length()

                ' Only the first character of the period category is tested. A category starting
                ' with S is capped at 6 days.
                If Mid(PERIODO.Categoria, 1, 1) = "S" And mDiasIncapacidadTrabajo > 6 Then
                    mDiasIncapacidadTrabajo = 6
                End If

                ' A category starting with Q is capped at 15 days only for a worker whose
                ' CategoriaFactor is C, and only when PagoConfianza is set.
                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    If mDiasIncapacidadTrabajo > 15 Then mDiasIncapacidadTrabajo = 15
                End If

                'Generar detalle.
                CONCEPTOS("DIAST").Cap1 = mDiasIncapacidadTrabajo
                ' Cap1 and Total get the same count, so sums built from either field in
                ' c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina agree.
                CONCEPTOS("DIAST").Total = mDiasIncapacidadTrabajo

            End If
        Catch ex As Exception
            ' The error is only shown, not rethrown, so the calling run goes on with DIAST as far
            ' as it was written.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ' REQ32051.
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of type O in gdtFALTAS whose cve146 matches the trimmed worker key and whose
        ' fha194 lies inside the window. The window comes from TipoCorteAusentismo. Unlike the
        ' other absence counters, no cap is applied.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasPermisoSolidario As Integer = 0

            If CONCEPTOS("DIASO").Capturado = True Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='O')"
                mROW = gdtFALTAS.Select(mFILTRO)

                mDiasPermisoSolidario = mROW.Length()

                'Generar detalle.
                CONCEPTOS("DIASO").Cap1 = mDiasPermisoSolidario
                CONCEPTOS("DIASO").Total = mDiasPermisoSolidario

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type P in gdtFALTAS, using the same window rule and columns as the DIASO
    ''' counter.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasPermisoSinSueldo As Integer = 0

            If CONCEPTOS("DIASP").Capturado = True Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='P')"
                mROW = gdtFALTAS.Select(mFILTRO)

                mDiasPermisoSinSueldo = mROW.Length()

                ' The 6-day cap depends on the worker's pay-type key being 1 after trimming, not
                ' on the period category as in DIAST. For example, 9 rows for a type-1 worker give
                ' 6; for any other type they stay 9.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasPermisoSinSueldo > 6 Then
                    mDiasPermisoSinSueldo = 6
                End If

                'Generar detalle.
                CONCEPTOS("DIASP").Cap1 = mDiasPermisoSinSueldo
                CONCEPTOS("DIASP").Total = mDiasPermisoSinSueldo

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts late-arrival rows of type R in gdtFALTAS. It uses the same window and the same 6-day
    ''' cap for pay type 1 as the DIASP counter.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            If CONCEPTOS("DIASR").Capturado = True Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='R')"
                mROW = gdtFALTAS.Select(mFILTRO)

                mDias = mROW.Length()

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                    mDias = 6
                End If

                'Generar detalle.
                CONCEPTOS("DIASR").Cap1 = mDias
                CONCEPTOS("DIASR").Total = mDias

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type S in gdtFALTAS, with the same window and pay-type-1 cap as DIASP and
    ''' DIASR.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasSuspendido As Integer = 0

            If CONCEPTOS("DIASS").Capturado = True Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='S')"
                mROW = gdtFALTAS.Select(mFILTRO)

                mDiasSuspendido = mROW.Length()

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasSuspendido > 6 Then
                    mDiasSuspendido = 6
                End If

                'Generar detalle.
                CONCEPTOS("DIASS").Cap1 = mDiasSuspendido
                CONCEPTOS("DIASS").Total = mDiasSuspendido

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, keeping the Cap1 and Total sums
    ''' separate. It has no captured shortcut and only runs when PagoVigencia is NO. DIASF is read
    ''' as it stands in the collection, so it must already be set. c_DNOM_DiasDeNomina later
    ''' replaces this DAUS with a sum of eight concepts that also includes DINCAP, DIASM and DIAST.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                ' Cap1 and Total are summed separately because DIASC-style counters set only
                ' Total. Both sums match only when each part has Cap1 equal to Total.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-permission rows of type C in gdtAUSENTISMOSc, using the absence window. Only
    ''' Total is written, and Cap1 is left untouched. c_DNOM_DiasDeNomina subtracts this Total
    ''' together with DVAC before it subtracts the absences.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasPermisoConSueldo As Integer = 0

            If CONCEPTOS("DIASC").Capturado = True Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='C')"
                mROW = gdtAUSENTISMOSc.Select(mFILTRO)

                mDiasPermisoConSueldo = mROW.Length()

                'Generar detalle.
                CONCEPTOS("DIASC").Total = mDiasPermisoConSueldo

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ' Cálculo de incidencias de día de descanso.
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rest-day rows of type D in gdtAUSENTISMOSc and writes only Total. None of the day
        ' calculations in this class read DDESC.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasDeDescanso As Integer = 0

            If CONCEPTOS("DDESC").Capturado = True Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='D')"
                mROW = gdtAUSENTISMOSc.Select(mFILTRO)

                mDiasDeDescanso = mROW.Length()

                'Generar detalle.
                CONCEPTOS("DDESC").Total = mDiasDeDescanso

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type X in gdtAUSENTISMOSc, with the same window rule as the other absence
    ''' counters, and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim mDiasDescansoXVacaciones As Integer = 0

            If CONCEPTOS("DIASX").Capturado = True Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFILTRO As String
                Dim mROW() As DataRow
                Dim mFECHAINICIO As Date
                Dim mFECHAFIN As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFECHAINICIO = PERIODO.FechaCorteInicial
                    mFECHAFIN = PERIODO.FechaCorteFinal
                Else
                    mFECHAINICIO = PERIODO.FechaInicial
                    mFECHAFIN = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

                mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (tipo ='X')"
                mROW = gdtAUSENTISMOSc.Select(mFILTRO)

                mDiasDescansoXVacaciones = mROW.Length()

                'Generar detalle.
                CONCEPTOS("DIASX").Total = mDiasDescansoXVacaciones

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows whose CLAVE_AUSENTISMO is V in gdtVACACIONES, using a window chosen by
    ''' TipoCorteVacaciones. It runs whatever the PagoVigencia setting is, since both branches of
    ''' c_DNOM_DiasDeNomina subtract DVAC. c_DIAS_DiasVacaciones also writes DVAC Total, so the
    ''' method that runs later decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim mDiasVacaciones As Integer = 0

            If CONCEPTOS("DVAC").Capturado = True Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Exit Function
            End If

            Dim mFILTRO As String
            Dim mROW() As DataRow
            Dim mFECHAINICIO As Date
            Dim mFECHAFIN As Date

            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFECHAINICIO = PERIODO.FechaCorteInicial
                mFECHAFIN = PERIODO.FechaCorteFinal
            Else
                mFECHAINICIO = PERIODO.FechaInicial
                mFECHAFIN = PERIODO.FechaFinal
            End If

            If TRABAJADOR.FechaUltimoMov >= mFECHAINICIO And TRABAJADOR.FechaUltimoMov <= mFECHAFIN Then mFECHAINICIO = TRABAJADOR.FechaUltimoMov

            mFILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFECHAINICIO, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHAFIN, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            mROW = gdtVACACIONES.Select(mFILTRO)

            mDiasVacaciones = mROW.Length()

            ' Only Total is set, so a DVAC Cap1 from an earlier capture stays as it was.
            CONCEPTOS("DVAC").Total = mDiasVacaciones

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works out the payroll days in DNOM. An entered DNOM wins and is also copied to DVIG. Failing
    ''' that, an entered DVIG is used. Otherwise the value is computed from the worker's worked
    ''' days, SEPD, vacations, paid permissions and absence Totals. A negative result always ends as
    ''' 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim t_dias_in As Double = 0
        Dim t_dias_diftes As Double = 0
        Dim t_dias_acumular As Double = 0


        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' When DNOM is captured, DVIG receives the same Cap1, so the two stay equal.
            If CONCEPTOS("DNOM").Capturado = True Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                If CONCEPTOS("DVIG").Capturado = True Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else


                    ' In the SI branch, t_dias_in and t_dias_diftes are still 0, so the result is
                    ' DiasTrabajados minus DVAC plus SEPD. For example, 15 worked days, 3 vacation
                    ' days and 0 SEPD give 12.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                        t_dias_acumular = CONCEPTOS("DNOM").Total
                        'cambios en dias
                        CONCEPTOS("DNOM").Total = t_dias_acumular - (t_dias_in + t_dias_diftes) + CONCEPTOS("SEPD").Total
                    Else

                        ' In the NO branch, SEPD is added before anything is subtracted.
                        t_dias_acumular = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total

                        t_dias_in = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        t_dias_diftes = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total


                        ' Vacation and paid-permission days come off first. For example, 15 worked
                        ' days, 0 SEPD, 2 DVAC and 1 DIASC give 12.
                        CONCEPTOS("DNOM").Total = t_dias_acumular - t_dias_in

                        ' This intermediate value is clamped at 0 before the absences come off.
                        If CONCEPTOS("DNOM").Total < 0 Then
                            CONCEPTOS("DNOM").Total = 0
                        End If

                        'Generar detalle.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                        ' DAUS is rebuilt here from eight concepts, replacing whatever
                        ' c_DAUS_DiasDeAusentismos left in it.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                        ' Absences come off last. Continuing the example above, DIASF 1 and DIAST
                        ' 2 make DAUS 3, so DNOM becomes 9.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total

                    End If

                End If

            End If

            ' Applies to every path, captured ones included. For example, 12 days less 14 absence
            ' days gives -2, which becomes 0.
            If CONCEPTOS("DNOM").Total < 0 Then
                CONCEPTOS("DNOM").Total = 0
            End If
        Catch ex As Exception
            ' The worker key is added to the message so the failing worker can be found in a
            ' payroll run.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ' REQ25240.
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the Totals of the listed perception concepts into concept 49, then sets EX49 to the
        ' smaller of that sum and a limit. The limit is a daily rate times the calculation days,
        ' truncated to a whole amount. The sum is added onto whatever 49 Total already holds,
        ' because nothing resets it here.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTOTAL As Double
            Dim mUMA As Double
            Dim mSALARIO As Double
            Dim mDIASCALCULO As Integer
            Dim mDIASAPLICAR As Integer

            ' The days are DNOM Total plus DPEND Total, which is why this must run after
            ' c_DNOM_DiasDeNomina. Storing the sum in an Integer rounds a fractional value to the
            ' nearest whole number, with halves going to the even number.
            mDIASCALCULO = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total


            ' The UMA daily value is the rate when concept 49 has AplicaUma set to SI. For any
            ' other value, the SalarioMinimoDf setting is used.
            mUMA = IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSALARIO = mUMA * mDIASCALCULO

            ' Truncation drops the cents. For example, a rate of 108.57 over 15 days gives
            ' 1628.55, which becomes 1628.
            mSALARIO = Decimal.Truncate(mSALARIO)

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                Dim mCLAVECONCEPTO As String
                ' The trailing comma is added so a key must match a comma-terminated entry in
                ' ConceptosPrevisionSocial. Every entry in that list, the last included, needs
                ' a comma after it. A leading comma is also placed on both sides, so a key
                ' such as 9 does not match an entry 49,.
                mCLAVECONCEPTO = mCONCEPTO.Clave.Trim & ","

                ' Spaces are removed from the list before it is searched. InStr returns a position
                ' or 0, and combining it with the type test is nonzero only when the key is listed
                ' and the concept is a perception of type P. For example, with the list 10, 12,
                ' the key 12 is found, but the key 2 is not.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mCLAVECONCEPTO) And mCONCEPTO.TipoConcepto.Trim() = "P" Then
                    CONCEPTOS("49").Total += mCONCEPTO.Total
                End If
            Next

            ' EX49 takes the final 49 Total, limited to the rate-times-days amount.
            CONCEPTOS("EX49").Total = IIf(CONCEPTOS("49").Total > mSALARIO, mSALARIO, CONCEPTOS("49").Total)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ' REQ33859 Cálculo días de vacaciones.
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets DVAC Total from an entered nonzero Cap1 or, when DVAC is not captured, from the
        ' worker's planned vacation days. A captured Cap1 of 0, or planned days of 0 or fewer,
        ' leaves DVAC Total as it was. This includes a value set by c_DVAC_DiasDeVacaciones.
        Dim mDIAS_PLAN As Integer
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim cantidad_actual As Integer = 0
            If CONCEPTOS("DVAC").Capturado = True Then
                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else
                mDIAS_PLAN = TRABAJADOR.DiasVacaciones
                If mDIAS_PLAN > 0 Then
                    CONCEPTOS("DVAC").Total = mDIAS_PLAN
                End If
            End If

        Catch ex As Exception
            ' As in the other methods, the error is shown and not rethrown, so DVAC keeps whatever
            ' it held before the failure.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region
End Class
