' Computes one worker's day counts for a payroll period and writes them into the Cap1 and Total
' fields of keyed concepts in the concept collection; no method returns a value, and any exception
' is only shown in a message box. Most methods share one path: a captured value (Capturado) wins;
' otherwise, when PagoVigencia is "NO", a date window is taken from the period's cut-off or
' regular dates, moved forward to the worker's last movement date, and used to count matching rows
' in a global DataTable. The payroll-days method then reads the Totals of the vacation, paid-leave
' and absence concepts, so those must be filled first, and it rebuilds the absence sum DAUS. The
' social-welfare method reads DNOM and DPEND, so it depends on DNOM being done, and fills 49 and
' its limited copy EX49. Shared state is the global parameter object gPARAMS02 and the global
' incapacity, absence and vacation tables.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Partial Public Class CLS_CRYSTAL_NAR_033
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'T' for this worker inside
    ''' the window, limits the count by period category, and stores it in both Cap1 and Total of
    ''' DIAST. If nothing was captured and PagoVigencia is not "NO", DIAST keeps whatever values it
    ''' already held.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS
                    Dim lDiasU As Integer = 0
                    If .Item("DIAST").Capturado Then
                        .Item("DIAST").Total = .Item("DIAST").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim str As String
                            Dim dtVal() As DataRow
                            Dim Inicio As Date
                            Dim Fin As Date
                            ' "A" selects the cut-off dates and any other value selects the
                            ' period's own dates. This method reads TipoCorteIncapacidades, while
                            ' the absence methods read TipoCorteAusentismo, so the two groups can
                            ' count over different windows.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            ' The start moves only when the last movement falls inside the window,
                            ' so rows before that movement are not counted. Example: with a window
                            ' from the 1st to the 15th and a movement on the 10th, rows dated the
                            ' 10th to the 15th are counted.
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Apostrophes in the worker key are doubled so that the key stays a
                            ' single string literal in the DataTable filter. Both ends of the
                            ' range are inclusive, and the dates are written as dd/MM/yyyy text.
                            str = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Inicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            dtVal = gdtINCAPACIDADES.Select(str)
                            ' Each matching row counts as one day, so a window with no matching
                            ' rows gives 0.
                            lDiasU = dtVal.Length
                            ' The category is tested only on its first character. Example: for a
                            ' category starting with "S" and 8 matching rows, the count becomes 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And lDiasU > 6 Then
                                lDiasU = 6
                            End If
                            '-- SOLO CON CONFIANZA 15 DIAS
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza And lDiasU > 15 Then
                                ' This limit applies only when PagoConfianza is set. Example: 18
                                ' rows in a "Q" period give 15; without PagoConfianza, all 18 are
                                ' kept.
                                lDiasU = 15
                            End If
                            ' Both fields are written so that the Cap1 sums and the Total sums
                            ' built later for DAUS agree.
                            .Item("DIAST").Cap1 = lDiasU
                            .Item("DIAST").Total = lDiasU
                        End If
                    End If ' CAPTURADO
                End With
            End With
        Catch ex As Exception
            ' The exception is not rethrown, so the caller carries on with whatever values were
            ' written before the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Follows the DIAST path, with three differences: it counts gdtFALTAS rows with tipo 'O', it
    ''' takes the window from TipoCorteAusentismo, and it limits by payroll type instead of period
    ''' category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS
                    Dim lDiasU As Integer = 0
                    If .Item("DIASO").Capturado Then
                        .Item("DIASO").Total = .Item("DIASO").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim str As String
                            Dim dtVal() As DataRow
                            Dim Inicio As Date
                            Dim Fin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The filter uses the cve146 and fha194 columns. Among the DIASO,
                            ' DIASP, DIASR and DIASS methods, only the tipo letter in this filter
                            ' changes.
                            str = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='O')"
                            dtVal = gdtFALTAS.Select(str)
                            lDiasU = dtVal.Length
                            ' The payroll type key is compared after trimming. Example: with type
                            ' "1" and 9 absence rows, the count becomes 6; with any other type,
                            ' all 9 are kept.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDiasU > 6 Then
                                lDiasU = 6
                            End If
                            .Item("DIASO").Cap1 = lDiasU
                            .Item("DIASO").Total = lDiasU
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'P' over the absence window, limits the count to 6 for
    ''' payroll type "1", and stores it in both Cap1 and Total of DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS
                    Dim lDiasU As Integer = 0
                    If .Item("DIASP").Capturado Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim str As String
                            Dim dtVal() As DataRow
                            Dim Inicio As Date
                            Dim Fin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Same filter as the other gdtFALTAS counts, selecting tipo 'P'.
                            str = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='P')"
                            dtVal = gdtFALTAS.Select(str)
                            lDiasU = dtVal.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDiasU > 6 Then
                                lDiasU = 6
                            End If
                            .Item("DIASP").Cap1 = lDiasU
                            .Item("DIASP").Total = lDiasU
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'R' over the absence window, limits the count to 6 for
    ''' payroll type "1", and stores it in both Cap1 and Total of DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS
                    Dim lDiasU As Integer = 0
                    If .Item("DIASR").Capturado Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim str As String
                            Dim dtVal() As DataRow
                            Dim Inicio As Date
                            Dim Fin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Same filter as the other gdtFALTAS counts, selecting tipo 'R'.
                            str = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='R')"
                            dtVal = gdtFALTAS.Select(str)
                            lDiasU = dtVal.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDiasU > 6 Then
                                lDiasU = 6
                            End If
                            .Item("DIASR").Cap1 = lDiasU
                            .Item("DIASR").Total = lDiasU
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'S' over the absence window, limits the count to 6 for
    ''' payroll type "1", and stores it in both Cap1 and Total of DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS
                    Dim lDiasU As Integer = 0
                    If .Item("DIASS").Capturado Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim str As String
                            Dim dtVal() As DataRow
                            Dim Inicio As Date
                            Dim Fin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Same filter as the other gdtFALTAS counts, selecting tipo 'S'.
                            str = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='S')"
                            dtVal = gdtFALTAS.Select(str)
                            lDiasU = dtVal.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lDiasU > 6 Then
                                lDiasU = 6
                            End If
                            .Item("DIASS").Cap1 = lDiasU
                            .Item("DIASS").Total = lDiasU
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    
    ''' <summary>
    ''' Sums five absence concepts into DAUS, separately for Cap1 and for Total, and only when
    ''' PagoVigencia is "NO". It reads the stored values, so the DIASO, DIASP, DIASR and DIASS
    ''' methods must run first. It does not check Capturado, so a captured DAUS is overwritten. DNOM
    ''' later rebuilds DAUS from eight concepts, adding DINCAP, DIASM and DIAST.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim str As String
                    Dim dtVal() As DataRow
                    Dim lDiasU As Integer = 0
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim Inicio As Date
                        Dim Fin As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            Inicio = mPERIODO.FechaCorteInicial
                            Fin = mPERIODO.FechaCorteFinal
                        Else
                            Inicio = mPERIODO.FechaInicial
                            Fin = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                            Inicio = mTRABAJADOR.FechaUltimoMov
                        End If
                        '---------------------------------------------------------------
                        ' ***** DIAS AUSENTISMO (CALCULADO)
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 +
                                             .Item("DIASO").Cap1 +
                                             .Item("DIASP").Cap1 +
                                             .Item("DIASR").Cap1 +
                                             .Item("DIASS").Cap1

                        ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give a DAUS
                        ' Total of 4.
                        .Item("DAUS").Total = .Item("DIASF").Total +
                                              .Item("DIASO").Total +
                                              .Item("DIASP").Total +
                                              .Item("DIASR").Total +
                                              .Item("DIASS").Total
                        '---------------------------------------------------------------

                    End If ' PAGOS VIGENCIA 
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'C' over the absence window and writes only the Total
    ''' of DIASC, with no limit; Cap1 is left unchanged. DNOM subtracts this Total together with the
    ''' vacation days.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS

                    Dim lDiasU As Integer = 0
                    If .Item("DIASC").Capturado Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim str As String
                            Dim dtVal() As DataRow
                            Dim Inicio As Date
                            Dim Fin As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' This filter has the same shape as the gdtFALTAS filters, but it is
                            ' run against gdtAUSENTISMOSc.
                            str = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='C')"
                            dtVal = gdtAUSENTISMOSc.Select(str)
                            lDiasU = dtVal.Length
                            .Item("DIASC").Total = lDiasU

                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'D' over the absence window and writes only the Total
    ''' of DDESC, with no limit. A captured DDESC takes its Cap1 instead.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS
                    Dim lDiasU As Integer = 0
                    If .Item("DDESC").Capturado Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else

                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim str As String
                            Dim dtVal() As DataRow
                            Dim Inicio As Date
                            Dim Fin As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            str = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='D')"
                            dtVal = gdtAUSENTISMOSc.Select(str)
                            lDiasU = dtVal.Length
                            .Item("DDESC").Total = lDiasU
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'X' over the absence window and writes only the Total
    ''' of DIASX, with no limit. A captured DIASX takes its Cap1 instead.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS
                    Dim lDiasU As Integer = 0
                    If .Item("DIASX").Capturado Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim str As String
                            Dim dtVal() As DataRow
                            Dim Inicio As Date
                            Dim Fin As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicio = mPERIODO.FechaCorteInicial
                                Fin = mPERIODO.FechaCorteFinal
                            Else
                                Inicio = mPERIODO.FechaInicial
                                Fin = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                                Inicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            str = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Inicio, "dd/MM/yyyy") & "' and fha194<='" & Format(Fin, "dd/MM/yyyy") & "') and (tipo ='X')"
                            dtVal = gdtAUSENTISMOSc.Select(str)
                            lDiasU = dtVal.Length
                            .Item("DIASX").Total = lDiasU
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    
    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES, matching rows whose CLAVE_AUSENTISMO is 'V'. Unlike
    ''' the other counts, it runs whatever the PagoVigencia setting is, and it takes the window from
    ''' TipoCorteVacaciones. c_DIAS_DiasVacaciones also writes the DVAC Total from a different
    ''' source, so whichever runs later sets the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                ' ***** RESULTADO_CONCEPTOS
                With mCONCEPTOS
                    Dim lDiasU As Integer = 0
                    If .Item("DVAC").Capturado Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else

                        Dim str As String
                        Dim dtVal() As DataRow
                        Dim Inicio As Date
                        Dim Fin As Date

                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            Inicio = mPERIODO.FechaCorteInicial
                            Fin = mPERIODO.FechaCorteFinal
                        Else
                            Inicio = mPERIODO.FechaInicial
                            Fin = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= Inicio And mTRABAJADOR.FechaUltimoMov <= Fin Then
                            Inicio = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' This table uses the CLAVE_TRABAJADOR and FECHA columns, like the
                        ' incapacity filter. The worker key is quoted the same way.
                        str = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Inicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(Fin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        dtVal = gdtVACACIONES.Select(str)
                        lDiasU = dtVal.Length
                        .Item("DVAC").Total = lDiasU

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Works out the payable days in DNOM. The order of precedence is: a captured DNOM, then a
    ''' captured DVIG, then a formula that depends on PagoVigencia. The formula reads the Totals of
    ''' DVAC, DIASC, SEPD and the eight absence concepts, so their methods must run before this one.
    ''' In every branch the result is floored at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim wTra As CLS_TRABAJADORc
            Dim lDiasAcumNomina As Double = 0.0

            Dim lAuxSDI As Double = 0.0
            Dim lAuxAriasAusentismos As Double = 0.0

            wTra = mTRABAJADOR

            With mCONCEPTOS
                ' A captured DNOM is also pushed into the DVIG Total, so the two agree.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    ' When only DVIG is captured, DNOM copies DVIG's Total rather than its Cap1.
                    If .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    Else
                        ' Both auxiliary sums are still 0 in this branch, so the result is
                        ' DiasTrabajados - DVAC + SEPD. Example: 15 - 2 + 1 = 14.
                        If gPARAMS02.PagoVigencia = "SI" Then
                            .Item("DNOM").Total = wTra.DiasTrabajados - .Item("DVAC").Total
                            lDiasAcumNomina = .Item("DNOM").Total
                            .Item("DNOM").Total = lDiasAcumNomina - (lAuxSDI + lAuxAriasAusentismos) + .Item("SEPD").Total
                        Else
                            ' SEPD days are added to the days worked before anything is
                            ' subtracted.
                            lDiasAcumNomina = wTra.DiasTrabajados + .Item("SEPD").Total

                            ' Vacation days and paid-leave (DIASC) days are removed first, as one
                            ' amount.
                            lAuxSDI = .Item("DVAC").Total + .Item("DIASC").Total

                            lAuxAriasAusentismos = (.Item("DIASF").Total +
                                                    .Item("DINCAP").Total +
                                                    .Item("DIASM").Total +
                                                    .Item("DIAST").Total +
                                                    .Item("DIASO").Total +
                                                    .Item("DIASP").Total +
                                                    .Item("DIASR").Total +
                                                    .Item("DIASS").Total)

                            ' Example: 15 days worked, 0 SEPD, 2 DVAC and 1 DIASC give 15 + 0 - 3
                            ' = 12.
                            .Item("DNOM").Total = lDiasAcumNomina - lAuxSDI


                            ' This floor applies before the absences are subtracted. The floor at
                            ' the end of the method catches a negative result after that
                            ' subtraction.
                            If .Item("DNOM").Total < 0.0 Then
                                .Item("DNOM").Total = 0.0
                            End If


                            ' Each absence Cap1 is overwritten with its Total so that the DAUS
                            ' Cap1 sum below matches the Total sum. For a captured concept, the
                            ' Total already equals its Cap1.
                            .Item("DIASF").Cap1 = .Item("DIASF").Total
                            .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                            .Item("DIASM").Cap1 = .Item("DIASM").Total
                            .Item("DIAST").Cap1 = .Item("DIAST").Total
                            .Item("DIASO").Cap1 = .Item("DIASO").Total
                            .Item("DIASP").Cap1 = .Item("DIASP").Total
                            .Item("DIASR").Cap1 = .Item("DIASR").Total
                            .Item("DIASS").Cap1 = .Item("DIASS").Total

                            ' DAUS is rebuilt here from eight concepts, replacing the five-concept
                            ' sum that c_DAUS_DiasDeAusentismos may have stored.
                            .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 +
                                                 .Item("DIASM").Cap1 +
                                                 .Item("DIAST").Cap1 +
                                                 .Item("DIASF").Cap1 +
                                                 .Item("DIASO").Cap1 +
                                                 .Item("DIASP").Cap1 +
                                                 .Item("DIASR").Cap1 +
                                                 .Item("DIASS").Cap1

                            .Item("DAUS").Total = .Item("DINCAP").Total +
                                                  .Item("DIASM").Total +
                                                  .Item("DIAST").Total +
                                                  .Item("DIASF").Total +
                                                  .Item("DIASO").Total +
                                                  .Item("DIASP").Total +
                                                  .Item("DIASR").Total +
                                                  .Item("DIASS").Total


                            ' Recomputes the same eight-term sum in a different order, so DAUS
                            ' Total keeps the same value.
                            .Item("DAUS").Total = .Item("DIASF").Total +
                                                  .Item("DINCAP").Total +
                                                  .Item("DIASM").Total +
                                                  .Item("DIAST").Total +
                                                  .Item("DIASO").Total +
                                                  .Item("DIASP").Total +
                                                  .Item("DIASR").Total +
                                                  .Item("DIASS").Total

                            ' Example: DNOM 12 with DIASF 1 and DIAST 2 gives a DAUS of 3 and a
                            ' DNOM of 9.
                            .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total


                            ' ***** DIAS DE PAGO SUELDO O GARANTIZADO VIGENTE
                            '  =   DIAS_DE_NOMINA
                        End If ' PAGO_VIGENCIA NO

                    End If

                End If

                ' Applies to every branch. Example: 7 days worked, 3 DVAC and 6 absence days give
                ' 4 - 6 = -2, which becomes 0.
                If .Item("DNOM").Total < 0.0 Then
                    .Item("DNOM").Total = 0.0
                End If
            End With

        Catch ex As Exception
            ' The message includes the trimmed worker key so that the failing worker can be
            ' identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the perception concepts listed in ConceptosPrevisionSocial into concept 49 and
    ''' copies the result into EX49, up to the daily UMA or wage times the days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(
       ByVal mTRABAJADOR As CLS_TRABAJADORc,
       ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
       )
        ' The limit is the daily amount times the days in DNOM plus DPEND, which is why DNOM must
        ' already be computed.
        Try
            Dim wTra As CLS_TRABAJADORc
            Dim wPer As CLS_PERIODO
            Dim lDNOM As Integer = 0

            Dim wUmaTrab As Double = 0.0

            Dim wParaPaso As Double = 0.0

            wTra = mTRABAJADOR
            wPer = mPERIODO


            With mCONCEPTOS

                ' Assigning the Double sum to an Integer rounds to the nearest whole number, with
                ' ties going to the even number. Example: 14.5 becomes 14.
                lDNOM = .Item("DNOM").Total + .Item("DPEND").Total

                ' The UMA daily amount is used only when concept 49 has AplicaUma "SI"; any other
                ' value selects SalarioMinimoDf.
                wUmaTrab = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Example: a daily amount of 100.5 times 15 days gives 1507.5.
                wParaPaso = wUmaTrab * lDNOM

                ' Fix drops the fraction toward zero after the Decimal conversion, so 1507.5
                ' becomes a limit of 1507.
                wParaPaso = Fix(CDec(wParaPaso))

                ' Every concept in the collection is checked, whatever order it is in.
                For Each Con As CLS_CONCEPTO In mCONCEPTOS
                    ' The list is wrapped in commas and loses its blanks, and ",key," is
                    ' searched in it, so a key matches only as a whole entry, the last one
                    ' included.
                    Dim WClave As String = "," & Con.Clave.Trim & ","
                    ' InStr returns the match position or 0. Combined with the type test through
                    ' And, the result is nonzero only when the key is listed and the concept is a
                    ' perception ("P").
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", WClave) And Con.TipoConcepto.Trim = "P" Then
                        ' The Total of 49 is not reset here, so the listed amounts are added to
                        ' whatever 49 already holds.
                        .Item("49").Total += Con.Total
                    End If
                Next

                ' EX49 receives the amount of 49, limited to the daily UMA or wage times the days.
                .Item("EX49").Total = Min(.Item("49").Total, wParaPaso)
            End With
        Catch ex As Exception
            ' The exception is only displayed, so 49 may already hold part of its sum when EX49
            ' has not been written.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the DVAC Total from the worker's DiasVacaciones, unless DVAC was captured. Of its
    ''' parameters, it reads only the worker and the concept collection.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(
            ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lDiasU As Integer = 0
            Dim wTra As CLS_TRABAJADORc
            wTra = mTRABAJADOR


            Dim wPer As CLS_PERIODO
            wPer = mPERIODO


            Dim wCon As CLS_COLLECTION_CONCEPTOS
            wCon = mCONCEPTOS


            With mCONCEPTOS
                ' ***** DIAS_PAGADOS_VACACIONES
                If .Item("DVAC").Capturado Then
                    ' A captured Cap1 of zero leaves the DVAC Total as it was instead of setting
                    ' it to zero.
                    If .Item("DVAC").Cap1 <> 0.0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    lDiasU = wTra.DiasVacaciones
                    ' Zero or negative vacation days also leave the DVAC Total unchanged. Example:
                    ' 3 days set the Total to 3; 0 days keep the earlier value.
                    If lDiasU > 0 Then
                        .Item("DVAC").Total = lDiasU
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is only displayed, and the caller continues with DVAC as it stands.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

End Class
