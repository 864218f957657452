' Computes day-count payroll concepts for one worker in one period, storing the results in the
' concept collection under codes such as DIAST, DIASO, DVAC, DAUS and DNOM. Most counting
' functions either keep a captured value or count the rows in a global DataTable that match the
' worker, a date window and a type letter, with each matching row adding one day. The date window
' comes from the period's cut-off dates or its plain dates, as chosen by settings in gPARAMS02.
' The window's start moves up to the worker's last movement date when that date falls inside it.
' The aggregating functions DAUS and DNOM read the Total and Cap1 values the counting functions
' wrote, so those must run first. Every function catches its own exceptions and shows them in a
' message box, and any concept values already written stay in place.
Imports System.Math
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.DATASET
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts DIAST days from gdtINCAPACIDADES rows that have tipo 'I' and clasificacion 'T'. The
    ''' date window is chosen by TipoCorteIncapacidades, not by the absence cut-off setting that the
    ''' gdtFALTAS counters use.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                       , ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                ' A captured concept skips the table lookup entirely, and Total simply mirrors the
                ' manually entered Cap1.
                If conceptos("DIAST").Capturado = True Then
                    conceptos("DIAST").Total = conceptos("DIAST").Cap1
                Else
                    ' When PagoVigencia is anything other than "NO", nothing is written, so DIAST
                    ' keeps whatever Total and Cap1 it already had.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' "A" selects the period's cut-off dates. Any other value falls back to
                        ' the period's start and end dates.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            fechaI = PE.FechaCorteInicial
                            fechaF = PE.FechaCorteFinal
                        Else
                            fechaI = PE.FechaInicial
                            fechaF = PE.FechaFinal
                        End If
                        ' If the last movement falls inside the window, earlier days are excluded.
                        ' For example, with a window of 01/03 to 15/03 and a last movement on
                        ' 10/03, only 10/03 to 15/03 is searched.
                        If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The dates are embedded as dd/MM/yyyy string literals in the
                        ' DataTable.Select expression, and the key is trimmed so padded keys still
                        ' match. Both date bounds are inclusive.
                        filtro = "(CLAVE_TRABAJADOR='" + .Clave.Trim + "') and (FECHA>='" + Format(fechaI, "dd/MM/yyyy") + "' and FECHA<='" + Format(fechaF, "dd/MM/yyyy") + "') and (tipo ='I') and (clasificacion = 'T')"
                        rows = gdtINCAPACIDADES.Select(filtro)
                        dias = rows.Length
                        ' For ClaveTipoNomina "1" the count is capped at 6, so 8 matching rows
                        ' yield 6 days.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                            dias = 6
                        End If
                        ' Cap1 is set along with Total so that c_DNOM_DiasDeNomina and
                        ' c_DAUS_DiasDeAusentismos read the computed count.
                        conceptos("DIAST").Cap1 = dias
                        conceptos("DIAST").Total = dias
                    End If
                End If

            End With


        Catch ex As Exception
            ' The exception is not rethrown, so the caller continues even if DIAST was left
            ' unchanged.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as DIAST, but it counts gdtFALTAS rows with tipo 'O', using columns cve146 and
    ''' fha194 and the absence cut-off setting TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                If conceptos("DIASO").Capturado = True Then
                    conceptos("DIASO").Total = conceptos("DIASO").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaI = PE.FechaCorteInicial
                            fechaF = PE.FechaCorteFinal
                        Else
                            fechaI = PE.FechaInicial
                            fechaF = PE.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Each matching absence row counts as one day. The bounds are inclusive on
                        ' both ends.
                        filtro = "(cve146='" + .Clave.Trim + "') and (fha194>='" + Format(fechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaF, "dd/MM/yyyy") + "') and (tipo ='O')"
                        rows = gdtFALTAS.Select(filtro)
                        dias = rows.Length
                        ' Capped at 6 days for ClaveTipoNomina "1", like the other gdtFALTAS
                        ' counters.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                            dias = 6
                        End If
                        conceptos("DIASO").Cap1 = dias
                        conceptos("DIASO").Total = dias

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'P' into DIASP. The capture, window, last-movement and
    ''' six-day-cap rules are the same as for DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                If conceptos("DIASP").Capturado = True Then
                    conceptos("DIASP").Total = conceptos("DIASP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaI = PE.FechaCorteInicial
                            fechaF = PE.FechaCorteFinal
                        Else
                            fechaI = PE.FechaInicial
                            fechaF = PE.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Only the tipo letter distinguishes this filter from the DIASO, DIASR and
                        ' DIASS ones.
                        filtro = "(cve146='" + .Clave.Trim + "') and (fha194>='" + Format(fechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaF, "dd/MM/yyyy") + "') and (tipo ='P')"
                        rows = gdtFALTAS.Select(filtro)
                        dias = rows.Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                            dias = 6
                        End If
                        conceptos("DIASP").Cap1 = dias
                        conceptos("DIASP").Total = dias

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'R' into DIASR, with the same capture, window and cap rules
    ''' as the other absence counters.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                If conceptos("DIASR").Capturado = True Then
                    conceptos("DIASR").Total = conceptos("DIASR").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaI = PE.FechaCorteInicial
                            fechaF = PE.FechaCorteFinal
                        Else
                            fechaI = PE.FechaInicial
                            fechaF = PE.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        filtro = "(cve146='" + .Clave.Trim + "') and (fha194>='" + Format(fechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaF, "dd/MM/yyyy") + "') and (tipo ='R')"
                        rows = gdtFALTAS.Select(filtro)
                        dias = rows.Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                            dias = 6
                        End If
                        ' Cap1 and Total both receive the capped count, and DAUS later sums each
                        ' of them separately.
                        conceptos("DIASR").Cap1 = dias
                        conceptos("DIASR").Total = dias

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'S' into DIASS, with the same capture, window and cap rules
    ''' as the other absence counters.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                If conceptos("DIASS").Capturado = True Then
                    conceptos("DIASS").Total = conceptos("DIASS").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaI = PE.FechaCorteInicial
                            fechaF = PE.FechaCorteFinal
                        Else
                            fechaI = PE.FechaInicial
                            fechaF = PE.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        filtro = "(cve146='" + .Clave.Trim + "') and (fha194>='" + Format(fechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaF, "dd/MM/yyyy") + "') and (tipo ='S')"
                        rows = gdtFALTAS.Select(filtro)
                        dias = rows.Length

                        ' With ClaveTipoNomina "1", 7 suspension rows become 6 days.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                            dias = 6
                        End If
                        conceptos("DIASS").Cap1 = dias
                        conceptos("DIASS").Total = dias

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds DAUS from DIASF, DIASO, DIASP, DIASR and DIASS, which must already be computed.
    ''' Unlike the counters, it has no Capturado check, so a DAUS value is overwritten whenever
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fechaI = PE.FechaCorteInicial
                        fechaF = PE.FechaCorteFinal
                    Else
                        fechaI = PE.FechaInicial
                        fechaF = PE.FechaFinal
                    End If
                    If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                        fechaI = mTRABAJADOR.FechaUltimoMov
                    End If


                    ' Cap1 and Total are summed independently. A captured component therefore
                    ' contributes its Cap1 to both sums, because its counter copied Cap1 into
                    ' Total.
                    conceptos("DAUS").Cap1 = conceptos("DIASF").Cap1 + conceptos("DIASO").Cap1 + conceptos("DIASP").Cap1 + conceptos("DIASR").Cap1 + conceptos("DIASS").Cap1
                    ' For example, DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give a DAUS
                    ' Total of 4.
                    conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'C' into DIASC. Unlike the gdtFALTAS counters, it
    ''' applies no six-day cap and leaves Cap1 untouched.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                If conceptos("DIASC").Capturado = True Then
                    conceptos("DIASC").Total = conceptos("DIASC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaI = PE.FechaCorteInicial
                            fechaF = PE.FechaCorteFinal
                        Else
                            fechaI = PE.FechaInicial
                            fechaF = PE.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Same filter shape as the absence counters, but run against
                        ' gdtAUSENTISMOSc.
                        filtro = "(cve146='" + .Clave.Trim + "') and (fha194>='" + Format(fechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaF, "dd/MM/yyyy") + "') and (tipo ='C')"
                        rows = gdtAUSENTISMOSc.Select(filtro)
                        dias = rows.Length
                        ' Only Total is written. c_DNOM_DiasDeNomina reads DIASC.Total and adds it
                        ' to the vacation days it subtracts.
                        conceptos("DIASC").Total = dias

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'D' into DDESC. It only writes Total and has no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                If conceptos("DDESC").Capturado = True Then
                    conceptos("DDESC").Total = conceptos("DDESC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaI = PE.FechaCorteInicial
                            fechaF = PE.FechaCorteFinal
                        Else
                            fechaI = PE.FechaInicial
                            fechaF = PE.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Each matching row is one day, and the window follows TipoCorteAusentismo
                        ' and the last movement date.
                        filtro = "(cve146='" + .Clave.Trim + "') and (fha194>='" + Format(fechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaF, "dd/MM/yyyy") + "') and (tipo ='D')"
                        rows = gdtAUSENTISMOSc.Select(filtro)
                        dias = rows.Length
                        conceptos("DDESC").Total = dias

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'X' into DIASX, with the same rules as DIASC and
    ''' DDESC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                Dim dias As Integer
                Dim fechaI, fechaF As Date
                Dim rows() As DataRow
                Dim filtro As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0

                If conceptos("DIASX").Capturado = True Then
                    conceptos("DIASX").Total = conceptos("DIASX").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaI = PE.FechaCorteInicial
                            fechaF = PE.FechaCorteFinal
                        Else
                            fechaI = PE.FechaInicial
                            fechaF = PE.FechaFinal
                        End If
                        If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        filtro = "(cve146='" + .Clave.Trim + "') and (fha194>='" + Format(fechaI, "dd/MM/yyyy") + "' and fha194<='" + Format(fechaF, "dd/MM/yyyy") + "') and (tipo ='X')"
                        rows = gdtAUSENTISMOSc.Select(filtro)
                        dias = rows.Length
                        ' No cap applies, so every matching row in the window is counted.
                        conceptos("DIASX").Total = dias

                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes DVAC on every call, without checking Capturado or PagoVigencia. Vacation days dated
    ''' inside the window go to Cap1, and the worker's rows in gdtVACACIONESANTI go to Cap2.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim dias, diasAnti As Integer
                Dim fechaI, fechaF As Date
                Dim rows(), rowsAnti() As DataRow
                Dim filtro, filtroAnti As String
                Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PE As CLS_PERIODO = mPERIODO
                dias = 0
                diasAnti = 0
                ' The vacation window uses its own setting, TipoCorteVacaciones, which is
                ' independent of the absence and incapacity settings.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fechaI = PE.FechaCorteInicial
                    fechaF = PE.FechaCorteFinal
                Else
                    fechaI = PE.FechaInicial
                    fechaF = PE.FechaFinal
                End If
                ' Here too, a last movement inside the window moves the start date forward.
                If .FechaUltimoMov >= fechaI And .FechaUltimoMov <= fechaF Then
                    fechaI = .FechaUltimoMov
                End If
                ' Only rows with CLAVE_AUSENTISMO 'V' dated inside the window are counted.
                filtro = "(CLAVE_TRABAJADOR = '" + .Clave.Trim + "') and (fecha >= '" + Format(fechaI, "dd/MM/yyyy") + "' and fecha <='" + Format(fechaF, "dd/MM/yyyy") + "') and (CLAVE_AUSENTISMO ='V')"
                rows = gdtVACACIONES.Select(filtro)
                dias = rows.Length
                ' This filter has no date condition, so every 'V' row for the worker in
                ' gdtVACACIONESANTI is counted regardless of the period.
                filtroAnti = "(CLAVE_TRABAJADOR = '" + .Clave.Trim + "') and (CLAVE_AUSENTISMO ='V')"
                rowsAnti = gdtVACACIONESANTI.Select(filtroAnti)
                diasAnti = rowsAnti.Length
                conceptos("DVAC").Cap1 = dias
                conceptos("DVAC").Cap2 = diasAnti
                ' For example, 3 vacation days in the window plus 2 rows in gdtVACACIONESANTI give
                ' Cap1 3, Cap2 2 and a Total of 5. DNOM subtracts this Total.
                conceptos("DVAC").Total = dias + diasAnti

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives DNOM, the payable days, from the worker's DiasTrabajados and the concepts computed
    ''' earlier, so DVAC, DIASC, SEPD and the absence and incapacity concepts must already hold
    ''' their Totals.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal mPERIODO As CLS_PERIODO _
                                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Permite la captura
        Dim DVAC, DIASC, DAUS As Double
        DVAC = 0
        DIASC = 0
        DAUS = 0
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim PE As CLS_PERIODO
        Dim TR As CLS_TRABAJADORc
        Try
            TR = mTRABAJADOR
            PE = mPERIODO
            conceptos = mCONCEPTOS
            ' A captured DNOM is used as is, and DVIG.Total is forced to the same value.
            If conceptos("DNOM").Capturado = True Then
                conceptos("DNOM").Total = conceptos("DNOM").Cap1
                conceptos("DVIG").Total = conceptos("DNOM").Cap1
            Else
                ' On this path the locals DVAC and DIASC are still 0, so the result is
                ' DiasTrabajados minus DVAC.Total plus SEPD.Total. For example, 15 worked days, 3
                ' vacation days and 1 SEPD day give 13.
                If gPARAMS02.PagoVigencia = "SI" Then
                    conceptos("DNOM").Total = TR.DiasTrabajados - conceptos("DVAC").Total
                    Dim DNC As Double = conceptos("DNOM").Total
                    conceptos("DNOM").Total = DNC - (DVAC + DIASC) + conceptos("SEPD").Total
                Else
                    Dim DT As Double
                    ' For ClaveTipoNomina "1" outside a year-end period, a DVIG total above 6
                    ' limits the base to 6 plus SEPD. In every other case the base is
                    ' DiasTrabajados plus SEPD.
                    If TR.ClaveTipoNomina.Trim = "1" And conceptos("DVIG").Total > 6 And Not PE.IsAnioFin Then
                        DT = 6 + conceptos("SEPD").Total
                    Else
                        DT = TR.DiasTrabajados + conceptos("SEPD").Total
                    End If

                    ' The local DVAC now holds the vacation days plus the DIASC days, which is the
                    ' amount subtracted from the base.
                    DVAC = conceptos("DVAC").Total + conceptos("DIASC").Total
                    DIASC = conceptos("DIASF").Total + conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
                    ' For example, with ClaveTipoNomina "2", 15 worked days, 0 SEPD, 3 vacation
                    ' days and 1 DIASC day, DNOM is 11.
                    conceptos("DNOM").Total = DT - DVAC
                    ' The six-day cap applies again after the subtraction. For example, a base of
                    ' 6 plus 1 SEPD with no vacation gives 7, which becomes 6 unless IsAnioFin is
                    ' set.
                    If TR.ClaveTipoNomina.Trim = "1" And conceptos("DNOM").Total > 6 And Not PE.IsAnioFin Then
                        conceptos("DNOM").Total = 6
                    End If

                    ' Negative results, such as vacation days exceeding the base, are clamped to
                    ' 0.
                    If conceptos("DNOM").Total < 0 Then conceptos("DNOM").Total = 0

                    ' CAP1 is the same property as Cap1, since Visual Basic names are
                    ' case-insensitive. Copying each Total into Cap1 makes the stored captures
                    ' match the computed values.
                    conceptos("DIASF").CAP1 = conceptos("DIASF").Total
                    conceptos("DINCAP").CAP1 = conceptos("DINCAP").Total
                    conceptos("DIASM").CAP1 = conceptos("DIASM").Total
                    conceptos("DIAST").CAP1 = conceptos("DIAST").Total
                    conceptos("DIASO").CAP1 = conceptos("DIASO").Total
                    conceptos("DIASP").CAP1 = conceptos("DIASP").Total
                    conceptos("DIASR").CAP1 = conceptos("DIASR").Total
                    conceptos("DIASS").CAP1 = conceptos("DIASS").Total
                    ' DAUS.Cap1 sums only the five absence concepts.
                    conceptos("DAUS").CAP1 = conceptos("DIASF").CAP1 + conceptos("DIASO").CAP1 + conceptos("DIASP").CAP1 + conceptos("DIASR").CAP1 + conceptos("DIASS").CAP1
                    conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
                    ' This assignment replaces the previous line's value. DAUS.Total therefore
                    ' also includes DINCAP, DIASM and DIAST, while DAUS.Cap1 does not. For
                    ' example, with 2 absence days and 1 DIAST day, Cap1 is 2 and Total is 3.
                    conceptos("DAUS").Total = conceptos("DIASF").Total + conceptos("DINCAP").Total + conceptos("DIASM").Total + conceptos("DIAST").Total + conceptos("DIASO").Total + conceptos("DIASP").Total + conceptos("DIASR").Total + conceptos("DIASS").Total
                End If
                ' Applies the zero floor to both branches, including the PagoVigencia "SI" path,
                ' which has no clamp of its own.
                If conceptos("DNOM").Total < 0 Then conceptos("DNOM").Total = 0

            End If


        Catch ex As Exception
            ' The message includes the worker key, so a failure can be traced to a specific
            ' worker.
            MessageBox.Show("c_DNOM_DiasDeNomina(" + TR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function


End Class
