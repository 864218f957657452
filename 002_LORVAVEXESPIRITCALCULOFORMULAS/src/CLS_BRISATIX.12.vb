' Counts absence, leave and vacation days for one worker in one payroll period and derives the
' payable days from them, storing every result in the worker's concept collection rather than
' returning it. Each counting method first honours a manually captured value, then picks a date
' window from the period (cut dates or plain period dates, per a global setting), starts that
' window at the worker's last movement date when it falls inside, and counts matching rows in a
' global DataTable, one row per day. The totals and payable-days methods read concepts filled by
' the others, so the counting methods must run before c_DAUS_DiasDeAusentismos and
' c_DNOM_DiasDeNomina. Errors are shown in a message box and swallowed, leaving the concepts as
' they stood.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_BRISATIX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "FORMULAS"

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            ' A captured concept keeps the user's figure: Total is copied from Cap1 and no table
            ' is queried.
            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            Else
                ' Days are counted only when PagoVigencia is exactly "NO"; with any other value
                ' the concept is left untouched and keeps whatever Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaCorteIni As DateTime
                    Dim FechaCorteFin As DateTime
                    ' Setting "A" uses the period's cut dates; any other value falls back to the
                    ' period's own start and end dates, so the two can give different windows for
                    ' the same period.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaCorteIni = PERIODO.FechaCorteInicial
                        FechaCorteFin = PERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = PERIODO.FechaInicial
                        FechaCorteFin = PERIODO.FechaFinal
                    End If
                    ' Both bounds are inclusive. A window of 01/03 to 15/03 with a last movement
                    ' on 10/03 becomes 10/03 to 15/03, so days before that movement are not
                    ' counted; a movement outside the window leaves it unchanged.
                    If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                        FechaCorteIni = TRABAJADOR.FechaUltimoMov
                    End If
                    ' The key is trimmed before being embedded, and the dates are written as
                    ' dd/MM/yyyy text. This table is filtered on CLAVE_TRABAJADOR and FECHA,
                    ' unlike the absence methods below, which use cve146 and fha194.
                    Dim Expresion As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    Dim Filtro_De_Incapacidades() As DataRow = gdtINCAPACIDADES.Select(Expresion)
                    ' Each matching row counts as one day, so duplicate rows for the same date are
                    ' counted twice.
                    Dias = Filtro_De_Incapacidades.Length
                    ' Periods whose category starts with "S" allow at most 6 days; for example, 8
                    ' matching rows store 6, while other categories keep all 8.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then
                        Dias = 6
                    End If
                    ' Writing Cap1 as well as Total lets c_DAUS_DiasDeAusentismos, which sums Cap1
                    ' values, see the computed figure.
                    CONCEPTOS("DIAST").Cap1 = Dias
                    CONCEPTOS("DIAST").Total = Dias
                End If
            End If
        Catch ex As Exception
            ' On any failure the message names the method. Concepts already written before the
            ' failure keep their new values, and the rest keep their old ones.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as c_DIAST_DiasIncapacidadRT, but the window follows TipoCorteAusentismo and rows
    ''' of type O are counted in gdtFALTAS, whose key and date columns are cve146 and fha194.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaCorteIni As DateTime
                    Dim FechaCorteFin As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteIni = PERIODO.FechaCorteInicial
                        FechaCorteFin = PERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = PERIODO.FechaInicial
                        FechaCorteFin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                        FechaCorteIni = TRABAJADOR.FechaUltimoMov
                    End If
                    ' Only the tipo code separates this query from those of the permiso sin
                    ' sueldo, retardo and suspension methods, which share the same table and
                    ' window rules.
                    Dim Expresion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Dim Filtro_De_Faltas() As DataRow = gdtFALTAS.Select(Expresion)
                    Dias = Filtro_De_Faltas.Length
                    ' Same 6-day limit for "S" categories as the incapacity count.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then
                        Dias = 6
                    End If
                    CONCEPTOS("DIASO").Cap1 = Dias
                    CONCEPTOS("DIASO").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of type P into DIASP, with the same capture override, window, 6-day
    ''' limit and Cap1/Total writes as c_DIASO_DiasPermisoSolidario.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaCorteIni As DateTime
                    Dim FechaCorteFin As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteIni = PERIODO.FechaCorteInicial
                        FechaCorteFin = PERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = PERIODO.FechaInicial
                        FechaCorteFin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                        FechaCorteIni = TRABAJADOR.FechaUltimoMov
                    End If
                    ' Changing the tipo letter here changes which absence kind feeds DIASP and,
                    ' through it, DAUS and DNOM.
                    Dim Expresion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='P')"
                    Dim Filtro_De_Faltas() As DataRow = gdtFALTAS.Select(Expresion)
                    Dias = Filtro_De_Faltas.Length
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then
                        Dias = 6
                    End If
                    CONCEPTOS("DIASP").Cap1 = Dias
                    CONCEPTOS("DIASP").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of type R into DIASR, following the same steps as the other absence
    ''' counts.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaCorteIni As DateTime
                    Dim FechaCorteFin As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteIni = PERIODO.FechaCorteInicial
                        FechaCorteFin = PERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = PERIODO.FechaInicial
                        FechaCorteFin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                        FechaCorteIni = TRABAJADOR.FechaUltimoMov
                    End If
                    Dim Expresion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Dim Filtro_De_Faltas() As DataRow = gdtFALTAS.Select(Expresion)
                    Dias = Filtro_De_Faltas.Length
                    ' With the 6-day limit, a seven-day "S" period that has a retardo row on every
                    ' day stores 6.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then
                        Dias = 6
                    End If
                    CONCEPTOS("DIASR").Cap1 = Dias
                    CONCEPTOS("DIASR").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtFALTAS rows of type S into DIASS, following the same steps as the other absence
    ''' counts.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0
            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaCorteIni As DateTime
                    Dim FechaCorteFin As DateTime
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteIni = PERIODO.FechaCorteInicial
                        FechaCorteFin = PERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = PERIODO.FechaInicial
                        FechaCorteFin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                        FechaCorteIni = TRABAJADOR.FechaUltimoMov
                    End If
                    Dim Expresion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='S')"
                    Dim Filtro_De_Faltas() As DataRow = gdtFALTAS.Select(Expresion)
                    Dias = Filtro_De_Faltas.Length
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then
                        Dias = 6
                    End If
                    CONCEPTOS("DIASS").Cap1 = Dias
                    CONCEPTOS("DIASS").Total = Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the absence totals in DAUS from seven concepts that other formulas fill. This method
    ''' does not check whether DAUS was captured, so it overwrites any captured value whenever
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0


            ' With any setting other than "NO", DAUS is left as it was; c_DNOM_DiasDeNomina
            ' recomputes it in its own dispersal branch.
            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaCorteIni As DateTime
                Dim FechaCorteFin As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaCorteIni = PERIODO.FechaCorteInicial
                    FechaCorteFin = PERIODO.FechaCorteFinal
                Else
                    FechaCorteIni = PERIODO.FechaInicial
                    FechaCorteFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                    FechaCorteIni = TRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately, so they differ when a captured source
                ' concept has a Total that differs from its Cap1. For example, DIASF 1, DIASO 0,
                ' DIASP 2, DIASR 1, DIASS 0, DIASJ 0 and DIASU 1 give 5.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1 + CONCEPTOS("DIASJ").Cap1 + CONCEPTOS("DIASU").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total + CONCEPTOS("DIASJ").Total + CONCEPTOS("DIASU").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type C rows of gdtAUSENTISMOSc into DIASC, using the absence window setting and the
    ''' last-movement adjustment.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0

            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaCorteIni As DateTime
                    Dim FechaCorteFin As DateTime


                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteIni = PERIODO.FechaCorteInicial
                        FechaCorteFin = PERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = PERIODO.FechaInicial
                        FechaCorteFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                        FechaCorteIni = TRABAJADOR.FechaUltimoMov
                    End If


                    ' This query uses the same cve146/fha194 column names as gdtFALTAS, but
                    ' against the gdtAUSENTISMOSc table.
                    Dim Expresion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='C')"
                    Dim Filtro_de_Ausentismos() As DataRow = gdtAUSENTISMOSc.Select(Expresion)
                    Dias = Filtro_de_Ausentismos.Length
                    ' Only Total is written, with no 6-day limit. Cap1 keeps its previous value
                    ' until c_DNOM_DiasDeNomina copies Total into the other concepts; DIASC itself
                    ' is not in that copy.
                    CONCEPTOS("DIASC").Total = Dias


                End If


            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type D rows of gdtAUSENTISMOSc into DDESC with the same window rules. As with DIASC,
    ''' only Total is set and no 6-day limit applies.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0

            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaCorteIni As DateTime
                    Dim FechaCorteFin As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteIni = PERIODO.FechaCorteInicial
                        FechaCorteFin = PERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = PERIODO.FechaInicial
                        FechaCorteFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                        FechaCorteIni = TRABAJADOR.FechaUltimoMov
                    End If

                    Dim Expresion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Dim Filtro_de_Ausentismos() As DataRow = gdtAUSENTISMOSc.Select(Expresion)
                    Dias = Filtro_de_Ausentismos.Length
                    ' DDESC is not read by the payable-days or absence-total formulas in this
                    ' class.
                    CONCEPTOS("DDESC").Total = Dias


                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts X rows of gdtDESCANSOSANTI for the worker into DIASX, writing only Total, and only
    ''' when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim Dias As Integer = 0

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaCorteIni As DateTime
                    Dim FechaCorteFin As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaCorteIni = PERIODO.FechaCorteInicial
                        FechaCorteFin = PERIODO.FechaCorteFinal
                    Else
                        FechaCorteIni = PERIODO.FechaInicial
                        FechaCorteFin = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                        FechaCorteIni = TRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter has no date condition, so every X row for the worker in
                    ' gdtDESCANSOSANTI is counted, whatever the period.
                    Dim Expresion As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"

                    Dim Filtro_De_Descanseos() As DataRow = gdtDESCANSOSANTI.Select(Expresion)
                    Dias = Filtro_De_Descanseos.Length
                    CONCEPTOS("DIASX").Total = Dias

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC from two sources: Cap1 holds vacation days inside the period window, Cap2 holds
    ''' all V rows for the worker in gdtVACACIONESANTI, and Total is their sum.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO = mPERIODO
            Dim DiasPeriodo As Integer = 0
            Dim DiasAntiguedad As Integer = 0
            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else
                Dim FechaCorteIni As DateTime
                Dim FechaCorteFin As DateTime

                ' Unlike the absence counts, this runs whatever PagoVigencia is, and the window
                ' follows TipoCorteVacaciones.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaCorteIni = PERIODO.FechaCorteInicial
                    FechaCorteFin = PERIODO.FechaCorteFinal
                Else
                    FechaCorteIni = PERIODO.FechaInicial
                    FechaCorteFin = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                    FechaCorteIni = TRABAJADOR.FechaUltimoMov
                End If
                Dim Expresion As String = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Dim Filtro_De_Vacaciones() As DataRow = gdtVACACIONES.Select(Expresion)
                DiasPeriodo = Filtro_De_Vacaciones.Length
                ' This second query has no date filter, so every V row held for the worker in
                ' gdtVACACIONESANTI is counted.
                Dim Filtro_De_Vacaciones_Antiguedad() As DataRow = gdtVACACIONESANTI.Select("(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')")
                DiasAntiguedad = Filtro_De_Vacaciones_Antiguedad.Length
                CONCEPTOS("DVAC").Cap1 = DiasPeriodo
                CONCEPTOS("DVAC").Cap2 = DiasAntiguedad
                ' For example, 3 vacation rows in the window and 2 rows in gdtVACACIONESANTI give
                ' Cap1 3, Cap2 2 and Total 5. c_DNOM_DiasDeNomina subtracts only Cap1.
                CONCEPTOS("DVAC").Total = DiasPeriodo + DiasAntiguedad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives payable days into DNOM from worked days, vacation and absence concepts, then
    ''' subtracts vacation days found in gdtVACACIONESPERANT. It must run after the counting methods
    ''' because it reads their Totals and copies them into Cap1.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO, ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As LORVAVEX.ESPIRIT.CLS_PERIODO
        Dim CONCEPTOS As LORVAVEX.ESPIRIT.CLS_COLLECTION_CONCEPTOS
        Dim DiasAusentismo As Double = 0R
        Dim DiasOtros As Double = 0R
        Dim DiasTrab As Double = 0R

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            Dim FechaCorteIni As DateTime
            Dim FechaCorteFin As DateTime


            ' The window follows the vacation cut setting, as in c_DVAC_DiasDeVacaciones, and is
            ' used only for the DVPER count.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaCorteIni = PERIODO.FechaCorteInicial
                FechaCorteFin = PERIODO.FechaCorteFinal
            Else
                FechaCorteIni = PERIODO.FechaInicial
                FechaCorteFin = PERIODO.FechaFinal
            End If

            If TRABAJADOR.FechaUltimoMov >= FechaCorteIni And TRABAJADOR.FechaUltimoMov <= FechaCorteFin Then
                FechaCorteIni = TRABAJADOR.FechaUltimoMov
            End If

            Dim Expresion As String = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(FechaCorteIni, "dd/MM/yyyy") & "' and fecha <='" & Format(FechaCorteFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            ' DVPER is counted before the capture check but is used only in the non-captured
            ' paths.
            Dim Filtro_De_Vacaciones() As DataRow = gdtVACACIONESPERANT.Select(Expresion)

            Dim DVPER As Integer = 0
            DVPER = Filtro_De_Vacaciones.Length

            ' A captured DNOM also sets DVIG's Total, so the two agree. No limit, floor or DVPER
            ' subtraction is applied to a captured value.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                ' When PagoVigencia is "SI", payable days come from the worker's validity days
                ' minus in-period vacation days.
                If gPARAMS02.PagoVigencia = "SI" Then
                    'DIAS POR VIGENCIA
                    CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Cap1
                    DiasTrab = CONCEPTOS("DNOM").Total
                    ' Both accumulators are still zero here, so this step only adds SEPD. For
                    ' example, 15 worked days, DVAC.Cap1 2, SEPD 1 and DVPER 0 give 14.
                    CONCEPTOS("DNOM").Total = DiasTrab - (DiasAusentismo + DiasOtros) + CONCEPTOS("SEPD").Total
                    CONCEPTOS("DNOM").Total -= DVPER
                Else
                    'DIAS POR DISPERSIÓN 
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And CONCEPTOS("DVIG").Total > 6 Then
                        DiasTrab = 6 + CONCEPTOS("SEPD").Total
                    Else
                        DiasTrab = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                    End If
                    ' Only in-period vacation (DVAC.Cap1), DIASC and DIASZ reduce the payable days
                    ' here.
                    DiasAusentismo = CONCEPTOS("DVAC").Cap1 + CONCEPTOS("DIASC").Total + CONCEPTOS("DIASZ").Total
                    DiasOtros = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total + CONCEPTOS("DIASU").Total
                    ' For example, in an "S" period with DVIG 7, SEPD 0, DVAC.Cap1 1 and DIASC and
                    ' DIASZ both 0, this gives 6 - 1 = 5.
                    CONCEPTOS("DNOM").Total = DiasTrab - DiasAusentismo
                    ' The 6-day limit and the zero floor apply before the DVIG override and the
                    ' DVPER subtraction below, so the final figure can still drop under them.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And CONCEPTOS("DNOM").Total > 6 Then
                        CONCEPTOS("DNOM").Total = 6
                    End If
                    If CONCEPTOS("DNOM").Total < 0 Then
                        CONCEPTOS("DNOM").Total = 0
                    End If


                    ' Copying each Total into Cap1 makes the stored captured fields match the
                    ' computed values, including those set only in Total by their own formulas.
                    CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                    CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                    CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                    CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                    CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                    CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                    CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                    CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                    CONCEPTOS("DIASU").Cap1 = CONCEPTOS("DIASU").Total
                    CONCEPTOS("DIASZ").Cap1 = CONCEPTOS("DIASZ").Total
                    ' Recomputes DAUS with the same sums as c_DAUS_DiasDeAusentismos, now over the
                    ' refreshed Cap1 values.
                    CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1 + CONCEPTOS("DIASJ").Cap1 + CONCEPTOS("DIASU").Cap1
                    CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total + CONCEPTOS("DIASJ").Total + CONCEPTOS("DIASU").Total

                    ' A captured DVIG replaces the computed DNOM outright, discarding the limit
                    ' and floor just applied; PagoVigencia must be exactly "NO" for this to
                    ' happen.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If CONCEPTOS("DVIG").Capturado Then
                            CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                        End If
                    End If

                    ' Continuing the example above with DVPER 1, DNOM ends at 5 - 1 = 4.
                    CONCEPTOS("DNOM").Total -= DVPER

                End If
                ' This final floor covers both branches, so a DVPER larger than the remaining days
                ' leaves DNOM at 0 rather than a negative figure.
                If CONCEPTOS("DNOM").Total < 0 Then
                    CONCEPTOS("DNOM").Total = 0
                End If
            End If

        Catch exp As Exception
            ' The message includes the worker's trimmed key, so a failure can be traced to the
            ' worker being processed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & exp.Message)
        End Try

    End Function
#End Region

End Class
