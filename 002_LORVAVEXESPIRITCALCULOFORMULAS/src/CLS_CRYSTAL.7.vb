' Computes day-count payroll concepts for one worker and period by counting dated rows in global
' incapacity, absence and vacation tables, then combines them into the days-to-pay figure. Most
' counting methods either honour a captured value in Cap1 or, when gPARAMS02.PagoVigencia is "NO",
' pick a date window from the period and narrow its start to the worker's last movement date. They
' then store the number of matching rows in the concept. Cut-off or regular period dates are
' chosen by a gPARAMS02 switch. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina only read totals
' already stored, so they must run after the counting methods. No method returns a value: results
' go into the shared CLS_COLLECTION_CONCEPTOS, and exceptions are shown in a message box instead
' of being rethrown.
#Region " IMPORTS "

Imports System
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.Procnasa
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.Consoft.Logic

#End Region

Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills DIAST from gdtINCAPACIDADES, counting one day per matching row of type T. The absence
    ''' methods below repeat this pattern and differ only in table, column names, type letter and
    ''' cut-off switch.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            ' A captured concept wins: its manually entered Cap1 becomes the Total and no table is
            ' read.
            If Conceptos("DIAST").Capturado Then
                Conceptos("DIAST").Total = Conceptos("DIAST").Cap1
            Else
                ' Days are counted only when pay is not by validity; otherwise the concept keeps
                ' whatever Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim dtmIniPeriodo, dtmFinPeriodo As Date

                    ' TipoCorteIncapacidades "A" selects the period's cut-off dates as the window;
                    ' any other value uses the regular period dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        dtmIniPeriodo = Periodo.FechaCorteInicial
                        dtmFinPeriodo = Periodo.FechaCorteFinal
                    Else
                        dtmIniPeriodo = Periodo.FechaInicial
                        dtmFinPeriodo = Periodo.FechaFinal
                    End If

                    ' If the worker's last movement falls inside the window, counting starts
                    ' there. A window of the 1st to the 15th with a movement on the 10th counts
                    ' only rows dated the 10th through the 15th, while a movement outside the
                    ' window leaves it whole.
                    If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                    ' Both bounds are inclusive and dates are written as dd/MM/yyyy text; the
                    ' worker key is trimmed before it is placed between the quotes.
                    Dim Condicion As String = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & _
                    "') and (FECHA>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                    "' and FECHA<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                    "') and (tipo ='T')"
                    Dim dtRow() As System.Data.DataRow = gdtINCAPACIDADES.Select(Condicion)
                    ' Each matching row is one day, so two rows on the same date count as two.
                    sngDias = dtRow.Length()

                    ' Workers whose payroll type key is "1" are capped at six days, so 8 matching
                    ' rows give 6; other payroll types keep the full count.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And sngDias > 6 Then
                        sngDias = 6
                    End If

                    ' Cap1 and Total both receive the count, so later sums over either field agree
                    ' for this concept.
                    Conceptos("DIAST").Cap1 = sngDias
                    Conceptos("DIAST").Total = sngDias

                End If
            End If
        Catch ex As Exception
            ' Errors are reported to the user and swallowed; any concept fields written before the
            ' failure stay as they are.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Counts type O rows from gdtFALTAS for DIASO, using the absence switch TipoCorteAusentismo
    ''' instead of the incapacity one, with the same six-day cap for payroll type "1".
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If Conceptos("DIASO").Capturado Then
                Conceptos("DIASO").Total = Conceptos("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim dtmIniPeriodo, dtmFinPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtmIniPeriodo = Periodo.FechaCorteInicial
                        dtmFinPeriodo = Periodo.FechaCorteFinal
                    Else
                        dtmIniPeriodo = Periodo.FechaInicial
                        dtmFinPeriodo = Periodo.FechaFinal
                    End If

                    ' Same narrowing to the last movement date as the incapacity count, applied to
                    ' the absence window.
                    If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                    ' Same inclusive window filter, but on the faltas columns cve146 and fha194
                    ' with type letter O.
                    Dim Condicion As String = "(cve146='" & Trabajador.Clave.Trim & _
                    "') and (fha194>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                    "') and (tipo ='O')"
                    Dim dtRow() As System.Data.DataRow = gdtFALTAS.Select(Condicion)
                    sngDias = dtRow.Length()

                    If Trabajador.ClaveTipoNomina.Trim = "1" And sngDias > 6 Then
                        sngDias = 6
                    End If

                    Conceptos("DIASO").Cap1 = sngDias
                    Conceptos("DIASO").Total = sngDias

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Same count as c_DIASO_DiasPermisoSinSueldo's sibling for DIASO, but selecting type P rows
    ''' from gdtFALTAS for DIASP.
    ''' </summary>
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If Conceptos("DIASP").Capturado Then
                Conceptos("DIASP").Total = Conceptos("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim dtmIniPeriodo, dtmFinPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtmIniPeriodo = Periodo.FechaCorteInicial
                        dtmFinPeriodo = Periodo.FechaCorteFinal
                    Else
                        dtmIniPeriodo = Periodo.FechaInicial
                        dtmFinPeriodo = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                    Dim Condicion As String = "(cve146='" & Trabajador.Clave.Trim & _
                    "') and (fha194>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                    "') and (tipo ='P')"
                    Dim dtRow() As System.Data.DataRow = gdtFALTAS.Select(Condicion)
                    sngDias = dtRow.Length()

                    If Trabajador.ClaveTipoNomina.Trim = "1" And sngDias > 6 Then
                        sngDias = 6
                    End If

                    Conceptos("DIASP").Cap1 = sngDias
                    Conceptos("DIASP").Total = sngDias

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Counts type R rows from gdtFALTAS for DIASR; each matching row adds a whole day to the
    ''' integer count.
    ''' </summary>
    Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If Conceptos("DIASR").Capturado Then
                Conceptos("DIASR").Total = Conceptos("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim dtmIniPeriodo, dtmFinPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtmIniPeriodo = Periodo.FechaCorteInicial
                        dtmFinPeriodo = Periodo.FechaCorteFinal
                    Else
                        dtmIniPeriodo = Periodo.FechaInicial
                        dtmFinPeriodo = Periodo.FechaFinal
                    End If

                    ' A movement date equal to either bound still counts as inside the window,
                    ' because both comparisons are inclusive.
                    If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                    Dim Condicion As String = "(cve146='" & Trabajador.Clave.Trim & _
                    "') and (fha194>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                    "') and (tipo ='R')"
                    Dim dtRow() As System.Data.DataRow = gdtFALTAS.Select(Condicion)
                    sngDias = dtRow.Length()

                    If Trabajador.ClaveTipoNomina.Trim = "1" And sngDias > 6 Then
                        sngDias = 6
                    End If

                    Conceptos("DIASR").Cap1 = sngDias
                    Conceptos("DIASR").Total = sngDias

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Counts type S rows from gdtFALTAS for DIASS, the last of the five concepts that
    ''' c_DAUS_DiasDeAusentismos adds up.
    ''' </summary>
    Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If Conceptos("DIASS").Capturado Then
                Conceptos("DIASS").Total = Conceptos("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim dtmIniPeriodo, dtmFinPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtmIniPeriodo = Periodo.FechaCorteInicial
                        dtmFinPeriodo = Periodo.FechaCorteFinal
                    Else
                        dtmIniPeriodo = Periodo.FechaInicial
                        dtmFinPeriodo = Periodo.FechaFinal
                    End If

                    ' Narrowing only moves the start date forward; the end of the window is never
                    ' changed.
                    If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                    Dim Condicion As String = "(cve146='" & Trabajador.Clave.Trim & _
                    "') and (fha194>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                    "') and (tipo ='S')"
                    Dim dtRow() As System.Data.DataRow = gdtFALTAS.Select(Condicion)
                    sngDias = dtRow.Length()

                    If Trabajador.ClaveTipoNomina.Trim = "1" And sngDias > 6 Then
                        sngDias = 6
                    End If

                    Conceptos("DIASS").Cap1 = sngDias
                    Conceptos("DIASS").Total = sngDias

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Sums the five faltas-based concepts into DAUS, reading DIASF, DIASO, DIASP, DIASR and DIASS
    ''' as they stand, so those must already be computed. It has no captured-value branch and does
    ''' nothing unless PagoVigencia is "NO".
    ''' </summary>
    Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim dtmIniPeriodo, dtmFinPeriodo As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtmIniPeriodo = Periodo.FechaCorteInicial
                    dtmFinPeriodo = Periodo.FechaCorteFinal
                Else
                    dtmIniPeriodo = Periodo.FechaInicial
                    dtmFinPeriodo = Periodo.FechaFinal
                End If

                If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                ' Cap1 and Total are summed separately. A captured concept has Total equal to Cap1
                ' and so contributes the same to both sums; totals of 1, 0, 2, 0 and 1 give a DAUS
                ' of 4.
                Conceptos("DAUS").Cap1 = Conceptos("DIASF").Cap1 + _
                                          Conceptos("DIASO").Cap1 + _
                                          Conceptos("DIASP").Cap1 + _
                                          Conceptos("DIASR").Cap1 + _
                                          Conceptos("DIASS").Cap1

                Conceptos("DAUS").Total = Conceptos("DIASF").Total + _
                                            Conceptos("DIASO").Total + _
                                            Conceptos("DIASP").Total + _
                                            Conceptos("DIASR").Total + _
                                            Conceptos("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Counts type C rows from gdtAUSENTISMOSc for DIASC. Unlike the faltas counts, it sets only
    ''' Total, leaves Cap1 untouched and applies no six-day cap.
    ''' </summary>
    Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If Conceptos("DIASC").Capturado Then
                Conceptos("DIASC").Total = Conceptos("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim dtmIniPeriodo, dtmFinPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtmIniPeriodo = Periodo.FechaCorteInicial
                        dtmFinPeriodo = Periodo.FechaCorteFinal
                    Else
                        dtmIniPeriodo = Periodo.FechaInicial
                        dtmFinPeriodo = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                    Dim Condicion As String = "(cve146='" & Trabajador.Clave.Trim & _
                    "') and (fha194>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                    "') and (tipo ='C')"
                    ' Reads gdtAUSENTISMOSc instead of gdtFALTAS, although the filter uses the
                    ' same cve146 and fha194 columns.
                    Dim dtRow() As System.Data.DataRow = gdtAUSENTISMOSc.Select(Condicion)
                    sngDias = dtRow.Length()

                    Conceptos("DIASC").Total = sngDias

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Counts type D rows in gdtAUSENTISMOSc into DDESC's Total, with no cap and Cap1 left as it
    ''' was.
    ''' </summary>
    Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If Conceptos("DDESC").Capturado Then
                Conceptos("DDESC").Total = Conceptos("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim dtmIniPeriodo, dtmFinPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtmIniPeriodo = Periodo.FechaCorteInicial
                        dtmFinPeriodo = Periodo.FechaCorteFinal
                    Else
                        dtmIniPeriodo = Periodo.FechaInicial
                        dtmFinPeriodo = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                    Dim Condicion As String = "(cve146='" & Trabajador.Clave.Trim & _
                    "') and (fha194>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                    "') and (tipo ='D')"
                    Dim dtRow() As System.Data.DataRow = gdtAUSENTISMOSc.Select(Condicion)
                    sngDias = dtRow.Length()

                    Conceptos("DDESC").Total = sngDias

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Counts type X rows in gdtAUSENTISMOSc into DIASX's Total under the same rules as the other
    ''' gdtAUSENTISMOSc counts.
    ''' </summary>
    Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If Conceptos("DIASX").Capturado Then
                Conceptos("DIASX").Total = Conceptos("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim dtmIniPeriodo, dtmFinPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dtmIniPeriodo = Periodo.FechaCorteInicial
                        dtmFinPeriodo = Periodo.FechaCorteFinal
                    Else
                        dtmIniPeriodo = Periodo.FechaInicial
                        dtmFinPeriodo = Periodo.FechaFinal
                    End If

                    If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                    Dim Condicion As String = "(cve146='" & Trabajador.Clave.Trim & _
                    "') and (fha194>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                    "' and fha194<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                    "') and (tipo ='X')"
                    Dim dtRow() As System.Data.DataRow = gdtAUSENTISMOSc.Select(Condicion)
                    sngDias = dtRow.Length()

                    Conceptos("DIASX").Total = sngDias

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Counts vacation days for DVAC from gdtVACACIONES, keyed by CLAVE_TRABAJADOR, FECHA and
    ''' CLAVE_AUSENTISMO 'V'. Unlike the other counts it runs whatever PagoVigencia is, and it picks
    ''' its window with its own switch, TipoCorteVacaciones.
    ''' </summary>
    Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim sngDias As Integer = 0

            If Conceptos("DVAC").Capturado Then
                Conceptos("DVAC").Total = Conceptos("DVAC").Cap1
            Else
                Dim dtmIniPeriodo, dtmFinPeriodo As Date

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    dtmIniPeriodo = Periodo.FechaCorteInicial
                    dtmFinPeriodo = Periodo.FechaCorteFinal
                Else
                    dtmIniPeriodo = Periodo.FechaInicial
                    dtmFinPeriodo = Periodo.FechaFinal
                End If

                If Trabajador.FechaUltimoMov >= dtmIniPeriodo And Trabajador.FechaUltimoMov <= dtmFinPeriodo Then dtmIniPeriodo = Trabajador.FechaUltimoMov

                Dim Condicion As String = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & _
                "') and (FECHA>='" & Format(dtmIniPeriodo, "dd/MM/yyyy") & _
                "' and FECHA<='" & Format(dtmFinPeriodo, "dd/MM/yyyy") & _
                "') and (CLAVE_AUSENTISMO ='V')"
                Dim dtRow() As System.Data.DataRow = gdtVACACIONES.Select(Condicion)
                sngDias = dtRow.Length()

                ' Only Total is set and no payroll-type cap applies; c_DNOM_DiasDeNomina subtracts
                ' this Total in both pay modes.
                Conceptos("DVAC").Total = sngDias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Derives DNOM, the days to pay, from worked days, vacation, paid permits and absences already
    ''' stored in the collection, so every concept it reads must be computed first. A captured DNOM
    ''' also overrides DVIG.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The accumulators start at zero and are only filled in the "NO" branch.
        Dim ausentismos, noauscap, noausent As Double

        ausentismos = 0
        noauscap = 0
        noausent = 0

        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos("DNOM").Capturado Then

                Conceptos("DNOM").Total = Conceptos("DNOM").Cap1

                ' A captured DNOM is also copied into DVIG's Total, keeping the two day counts
                ' equal.
                Conceptos("DVIG").Total = Conceptos("DNOM").Cap1

            Else
                ' When DNOM is not captured but DVIG is, DNOM takes DVIG's Total as it is.
                If Conceptos("DVIG").Capturado Then
                    Conceptos("DNOM").Total = Conceptos("DVIG").Total
                Else
                    ' Pay by validity makes DNOM worked days minus vacation plus SEPD, since
                    ' ausentismos and noauscap are still zero here; 15 worked days, 3 vacation and
                    ' 1 SEPD give 13.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        Conceptos("DNOM").Total = Trabajador.DiasTrabajados - Conceptos("DVAC").Total
                        noausent = Conceptos("DNOM").Total
                        Conceptos("DNOM").Total = noausent - (ausentismos + noauscap) + Conceptos("SEPD").Total
                    Else
                        ' Otherwise DNOM starts as worked days plus SEPD minus vacation and
                        ' paid-permit days, floored at zero; 15 + 0 - (2 + 1) gives 12.
                        noausent = Trabajador.DiasTrabajados + Conceptos("SEPD").Total
                        ausentismos = Conceptos("DVAC").Total + Conceptos("DIASC").Total
                        noauscap = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                        Conceptos("DNOM").Total = noausent - ausentismos
                        If Conceptos("DNOM").Total < 0.0 Then
                            Conceptos("DNOM").Total = 0.0
                        End If


                        ' Each of the eight absence concepts gets its Total copied into Cap1, so
                        ' the Cap1 and Total sums for DAUS below come out equal.
                        Conceptos("DIASF").Cap1 = Conceptos("DIASF").Total
                        Conceptos("DINCAP").Cap1 = Conceptos("DINCAP").Total
                        Conceptos("DIASM").Cap1 = Conceptos("DIASM").Total
                        Conceptos("DIAST").Cap1 = Conceptos("DIAST").Total
                        Conceptos("DIASO").Cap1 = Conceptos("DIASO").Total
                        Conceptos("DIASP").Cap1 = Conceptos("DIASP").Total
                        Conceptos("DIASR").Cap1 = Conceptos("DIASR").Total
                        Conceptos("DIASS").Cap1 = Conceptos("DIASS").Total

                        ' DAUS here adds eight concepts, including DINCAP and DIASM, which
                        ' c_DAUS_DiasDeAusentismos leaves out. Running this method after that one
                        ' replaces its five-concept sum.
                        Conceptos("DAUS").Cap1 = Conceptos("DINCAP").Cap1 + Conceptos("DIASM").Cap1 + Conceptos("DIAST").Cap1 + Conceptos("DIASF").Cap1 + Conceptos("DIASO").Cap1 + Conceptos("DIASP").Cap1 + Conceptos("DIASR").Cap1 + Conceptos("DIASS").Cap1

                        Conceptos("DAUS").Total = Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASF").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                        Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

                        ' Absences are subtracted from the already floored figure. Continuing the
                        ' example, 12 minus a DAUS of 4 leaves 8, while a DAUS of 14 would give
                        ' -2, which the final clamp turns into 0.
                        Conceptos("DNOM").Total = Conceptos("DNOM").Total - Conceptos("DAUS").Total

                    End If
                End If
            End If
            ' The final floor covers every branch, including captured values and DVIG copies. A
            ' negative captured Cap1 therefore ends as 0 in DNOM's Total, while DVIG keeps the
            ' negative figure.
            If Conceptos("DNOM").Total < 0.0 Then
                Conceptos("DNOM").Total = 0.0
            End If
        Catch ex As Exception
            ' The message includes the worker's key so the failing employee can be identified;
            ' values set before the error are kept.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
