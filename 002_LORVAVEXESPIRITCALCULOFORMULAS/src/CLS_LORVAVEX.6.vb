' Computes day counts and amounts for one worker and one period, writing each result into the
' shared concepts collection under its string key. The counters (DIASR, DIASS, DIASC, DDESC,
' DIASX, DVAC, DPE) count matching rows in global or per-worker tables. Each counter except DPE
' first honours a Capturado override that copies Cap1 into Total. The aggregators (DAUS, DVIG,
' DNOM, SEPD) and the summing methods for 49 and EXEN only read Totals the other methods have
' already stored, so the caller must run the counters first. Every method catches its own
' exceptions and shows a message box, so a failure leaves earlier writes in place and returns
' Nothing.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports ESPIRIT.CLS_FUNCIONES
Imports ESPIRIT.CLS_TABLAS_ISR
Imports MINETRA.CLS_PROGRAMAR
Imports ESPIRIT.MOD_TABLAS

Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the DIASR concept from the count of type 'R' rows in gdtFALTAS for this worker inside
    ''' the chosen date window. When PagoVigencia is anything other than "NO" and DIASR is not
    ''' captured, the method writes nothing, so DIASR keeps whatever it held before.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim vFaltas As DataRow()
            Dim vFechaInicial As Date
            Dim vFechaFinal As Date
            Dim vDiasRetardo As Integer
            Dim vClaveSQL As String

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            vDiasRetardo = 0

            ' A captured concept skips all computation; Cap1 is taken as the final value.
            If pCONCEPTOS("DIASR").Capturado = True Then
                pCONCEPTOS("DIASR").Total = pCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the period's cut-off dates; any other value uses the period's
                    ' own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = pPERIODO.FechaCorteInicial
                        vFechaFinal = pPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = pPERIODO.FechaInicial
                        vFechaFinal = pPERIODO.FechaFinal
                    End If

                    ' If the worker's last movement date falls inside the window, counting starts
                    ' from that date. Example: window 01–15, last movement on the 10th, so only
                    ' rows from the 10th to the 15th are counted.
                    If pTRABAJADOR.FechaUltimoMov >= vFechaInicial And pTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = pTRABAJADOR.FechaUltimoMov
                    End If

                    ' Quotes in the worker key are doubled so that the DataTable filter expression
                    ' stays valid. Both dates are written as quoted dd/MM/yyyy text, and both
                    ' bounds are inclusive.
                    vClaveSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    vFaltas = gdtFALTAS.Select(vClaveSQL)
                    vDiasRetardo = vFaltas.Length
                    ' Only payroll type "1" is capped. Example: 8 matching rows with type "1"
                    ' gives 6, while 8 rows with any other type stays 8.
                    If pTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDiasRetardo > 6 Then vDiasRetardo = 6

                    ' Cap1 is written as well as Total, because c_DAUS_DiasDeAusentismos sums the
                    ' Cap1 values separately.
                    pCONCEPTOS("DIASR").Cap1 = vDiasRetardo
                    pCONCEPTOS("DIASR").Total = vDiasRetardo
                End If
            End If

        Catch ex As Exception
            ' The error is only shown to the user, never rethrown, so the caller continues with
            ' the concept's previous values.
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same flow as c_DIASR_DiasRetardo, including the cap of 6 for payroll type "1" and the write
    ''' to both Cap1 and Total, but it counts type 'S' rows in gdtFALTAS into DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim vFaltas As DataRow()
            Dim vFechaInicial As Date
            Dim vFechaFinal As Date
            Dim vDiasSuspendidos As Integer
            Dim vClaveSQL As String

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            vDiasSuspendidos = 0

            If pCONCEPTOS("DIASS").Capturado = True Then
                pCONCEPTOS("DIASS").Total = pCONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = pPERIODO.FechaCorteInicial
                        vFechaFinal = pPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = pPERIODO.FechaInicial
                        vFechaFinal = pPERIODO.FechaFinal
                    End If

                    If pTRABAJADOR.FechaUltimoMov >= vFechaInicial And pTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = pTRABAJADOR.FechaUltimoMov
                    End If

                    vClaveSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    vFaltas = gdtFALTAS.Select(vClaveSQL)
                    vDiasSuspendidos = vFaltas.Length
                    If pTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDiasSuspendidos > 6 Then vDiasSuspendidos = 6

                    pCONCEPTOS("DIASS").Cap1 = vDiasSuspendidos
                    pCONCEPTOS("DIASS").Total = vDiasSuspendidos

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the five concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, keeping the Cap1 and
    ''' Total sums separate. It has no Capturado check, and it does nothing unless PagoVigencia is
    ''' "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim vFechaInicial As Date
            Dim vFechaFinal As Date
            Dim vDias As Integer

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            vDias = 0

            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFechaInicial = pPERIODO.FechaCorteInicial
                    vFechaFinal = pPERIODO.FechaCorteFinal
                Else
                    vFechaInicial = pPERIODO.FechaInicial
                    vFechaFinal = pPERIODO.FechaFinal
                End If

                If pTRABAJADOR.FechaUltimoMov >= vFechaInicial And pTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = pTRABAJADOR.FechaUltimoMov
                End If

                ' These reads depend on the five source concepts having been computed already.
                ' Otherwise DAUS takes their stale or zero values.
                pCONCEPTOS("DAUS").Cap1 = pCONCEPTOS("DIASF").Cap1 + pCONCEPTOS("DIASO").Cap1 + pCONCEPTOS("DIASP").Cap1 + pCONCEPTOS("DIASR").Cap1 + pCONCEPTOS("DIASS").Cap1
                pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Counts 'PE' rows in the worker's own absence table into DPE. Unlike the other counters, it
    ''' ignores Capturado and PagoVigencia, always uses the period's own dates, and never moves the
    ''' start to the last movement date.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pPERIODO As CLS_PERIODO
            Dim vAusentismos As DataTable
            Dim vRows As DataRow()

            Dim vDias As Integer

            Dim vClaveSQL As String

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            ' A Nothing table leaves vDias at its Integer default of 0, so DPE becomes 0.
            vAusentismos = pTRABAJADOR.GetAusentismos()

            If Not vAusentismos Is Nothing Then
                ' This filter uses #MM/dd/yyyy# date literals, unlike the quoted dd/MM/yyyy text
                ' used by the other counters. The two formats must not be swapped.
                vClaveSQL = "(fecha_ausentismo>=#" & Format(pPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(pPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                vRows = vAusentismos.Select(vClaveSQL)
                vDias = vRows.Length
            End If

            pCONCEPTOS("DPE").Total = vDias

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'C' rows in gdtAUSENTISMOSc into DIASC, using the same override, window and
    ''' last-movement rules as c_DIASR_DiasRetardo, but with no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim vAusentismos As DataRow()
            Dim vFechaInicial As Date
            Dim vFechaFinal As Date
            Dim vDiasAuCSueldo As Integer
            Dim vClaveSQL As String

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            vDiasAuCSueldo = 0

            If pCONCEPTOS("DIASC").Capturado = True Then
                pCONCEPTOS("DIASC").Total = pCONCEPTOS("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = pPERIODO.FechaCorteInicial
                        vFechaFinal = pPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = pPERIODO.FechaInicial
                        vFechaFinal = pPERIODO.FechaFinal
                    End If

                    If pTRABAJADOR.FechaUltimoMov >= vFechaInicial And pTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = pTRABAJADOR.FechaUltimoMov
                    End If

                    vClaveSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    vAusentismos = gdtAUSENTISMOSc.Select(vClaveSQL)
                    vDiasAuCSueldo = vAusentismos.Length

                    ' Only Total is written here; DIASC.Cap1 keeps its earlier value.
                    pCONCEPTOS("DIASC").Total = vDiasAuCSueldo

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc into DDESC.Total, following the same rules as
    ''' c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim vAusentismos As DataRow()
            Dim vFechaInicial As Date
            Dim vFechaFinal As Date
            Dim vDiasDescanso As Integer
            Dim vClaveSQL As String

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            vDiasDescanso = 0

            If pCONCEPTOS("DDESC").Capturado = True Then
                pCONCEPTOS("DDESC").Total = pCONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = pPERIODO.FechaCorteInicial
                        vFechaFinal = pPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = pPERIODO.FechaInicial
                        vFechaFinal = pPERIODO.FechaFinal
                    End If

                    If pTRABAJADOR.FechaUltimoMov >= vFechaInicial And pTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = pTRABAJADOR.FechaUltimoMov
                    End If

                    vClaveSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    vAusentismos = gdtAUSENTISMOSc.Select(vClaveSQL)
                    vDiasDescanso = vAusentismos.Length

                    pCONCEPTOS("DDESC").Total = vDiasDescanso
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'X' rows in gdtAUSENTISMOSc into DIASX.Total, following the same rules as
    ''' c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim vAusentismos As DataRow()
            Dim vFechaInicial As Date
            Dim vFechaFinal As Date
            Dim vXVacaciones As Integer
            Dim vClaveSQL As String

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            vXVacaciones = 0

            If pCONCEPTOS("DIASX").Capturado = True Then
                pCONCEPTOS("DIASX").Total = pCONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = pPERIODO.FechaCorteInicial
                        vFechaFinal = pPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = pPERIODO.FechaInicial
                        vFechaFinal = pPERIODO.FechaFinal
                    End If

                    If pTRABAJADOR.FechaUltimoMov >= vFechaInicial And pTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = pTRABAJADOR.FechaUltimoMov
                    End If

                    vClaveSQL = "(cve146='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    vAusentismos = gdtAUSENTISMOSc.Select(vClaveSQL)
                    vXVacaciones = vAusentismos.Length

                    pCONCEPTOS("DIASX").Total = vXVacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts 'V' rows in gdtVACACIONES into DVAC.Total. This table uses the column names
    ''' CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim vVacaciones As DataRow()
            Dim vFechaInicial As Date
            Dim vFechaFinal As Date
            Dim vDiasVacaciones As Integer
            Dim vClaveSQL As String

            pTRABAJADOR = mTRABAJADOR
            pCONCEPTOS = mCONCEPTOS
            pPERIODO = mPERIODO

            vDiasVacaciones = 0

            If pCONCEPTOS("DVAC").Capturado = True Then
                pCONCEPTOS("DVAC").Total = pCONCEPTOS("DVAC").Cap1
            Else
                ' This method is not gated by PagoVigencia. Its window is chosen by
                ' TipoCorteVacaciones rather than TipoCorteAusentismo.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    vFechaInicial = pPERIODO.FechaCorteInicial
                    vFechaFinal = pPERIODO.FechaCorteFinal
                Else
                    vFechaInicial = pPERIODO.FechaInicial
                    vFechaFinal = pPERIODO.FechaFinal
                End If

                If pTRABAJADOR.FechaUltimoMov >= vFechaInicial And pTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = pTRABAJADOR.FechaUltimoMov
                End If

                vClaveSQL = "(CLAVE_TRABAJADOR='" & pTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                vVacaciones = gdtVACACIONES.Select(vClaveSQL)
                vDiasVacaciones = vVacaciones.Length

                pCONCEPTOS("DVAC").Total = vDiasVacaciones
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives DVIG from the worker's DiasTrabajados minus the DVAC, DIASC and DPXP totals. It
    ''' clamps the result at 0 and has a special case for periods whose category starts with "Q".
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vDiasVac As Double = 0.0R
        Dim vDiasFalt As Double = 0.0R
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pTRABAJADOR As CLS_TRABAJADORc

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS


            If pCONCEPTOS("DVIG").Capturado = True Then
                pCONCEPTOS("DVIG").Total = pCONCEPTOS("DVIG").Cap1
            Else

                ' vDiasFalt is used only for the "Q" test below; it is not subtracted from DVIG.
                vDiasVac = pCONCEPTOS("DVAC").Total + pCONCEPTOS("DIASC").Total + pCONCEPTOS("DPXP").Total
                vDiasFalt = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total


                ' Example: DiasTrabajados 15, DVAC 2, DIASC 1 and DPXP 0 give a DVIG of 12.
                pCONCEPTOS("DVIG").Total = pTRABAJADOR.DiasTrabajados - vDiasVac

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Mid(...,1,1) takes the first character of the category. With "NO" and a "Q"
                    ' category, a DIASF+DIASO+DIASP+DIASR+DIASS sum of 15 or more overrides the
                    ' subtraction and sets DVIG to exactly 15.
                    If Mid(pPERIODO.Categoria, 1, 1) = "Q" And vDiasFalt >= 15.0R Then pCONCEPTOS("DVIG").Total = 15
                End If

                If pCONCEPTOS("DVIG").Total < 0 Then pCONCEPTOS("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM through a chain of precedence. A captured DNOM wins and also overwrites
    ''' DVIG.Total. If DNOM is not captured but DVIG is, DNOM copies DVIG. Otherwise DNOM is
    ''' computed from DiasTrabajados according to PagoVigencia.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vDiasVac As Double = 0.0R
        Dim vDiasAus As Double = 0.0R
        Dim vDiasTrab As Double = 0.0R
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pTRABAJADOR As CLS_TRABAJADORc

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS

            If pCONCEPTOS("DNOM").Capturado Then
                pCONCEPTOS("DNOM").Total = pCONCEPTOS("DNOM").Cap1
                pCONCEPTOS("DVIG").Total = pCONCEPTOS("DNOM").Cap1
            Else
                ' This branch copies DVIG.Total, which c_DVIG_DiasTrabajados set from DVIG.Cap1.
                If pCONCEPTOS("DVIG").Capturado = True Then
                    pCONCEPTOS("DNOM").Total = pCONCEPTOS("DVIG").Total
                Else

                    If gPARAMS02.PagoVigencia = "SI" Then
                        pCONCEPTOS("DNOM").Total = pTRABAJADOR.DiasTrabajados - pCONCEPTOS("DVAC").Total
                        vDiasTrab = pCONCEPTOS("DNOM").Total
                        ' In this branch, vDiasVac and vDiasAus are still 0, so the result is
                        ' DiasTrabajados − DVAC + SEPD. Example: 15 − 2 + 2 gives 15. SEPD is read
                        ' as it stands when this method is called.
                        pCONCEPTOS("DNOM").Total = vDiasTrab - (vDiasVac + vDiasAus) + pCONCEPTOS("SEPD").Total

                    Else
                        ' Any value other than "SI" comes here. SEPD is added to DiasTrabajados
                        ' before vacation-type days are subtracted.
                        vDiasTrab = pTRABAJADOR.DiasTrabajados + pCONCEPTOS("SEPD").Total
                        vDiasVac = pCONCEPTOS("DVAC").Total + pCONCEPTOS("DIASC").Total
                        vDiasAus = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DINCAP").Total + pCONCEPTOS("DIASM").Total + pCONCEPTOS("DIAST").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
                        ' Example: DiasTrabajados 15, SEPD 0, DVAC 2 and DIASC 1 give 12. The
                        ' absence days are subtracted later, through DAUS.
                        pCONCEPTOS("DNOM").Total = (vDiasTrab - vDiasVac)

                        ' This intermediate clamp applies before the DAUS subtraction, so a
                        ' negative base never makes absences subtract further.
                        If pCONCEPTOS("DNOM").Total < 0 Then pCONCEPTOS("DNOM").Total = 0

                        ' Copies each absence Total into its Cap1, so the Cap1 fields match the
                        ' values used for DNOM.
                        pCONCEPTOS("DIASF").Cap1 = pCONCEPTOS("DIASF").Total
                        pCONCEPTOS("DINCAP").Cap1 = pCONCEPTOS("DINCAP").Total
                        pCONCEPTOS("DIASM").Cap1 = pCONCEPTOS("DIASM").Total
                        pCONCEPTOS("DIAST").Cap1 = pCONCEPTOS("DIAST").Total
                        pCONCEPTOS("DIASO").Cap1 = pCONCEPTOS("DIASO").Total
                        pCONCEPTOS("DIASP").Cap1 = pCONCEPTOS("DIASP").Total
                        pCONCEPTOS("DIASR").Cap1 = pCONCEPTOS("DIASR").Total
                        pCONCEPTOS("DIASS").Cap1 = pCONCEPTOS("DIASS").Total
                        pCONCEPTOS("DAUS").Cap1 = pCONCEPTOS("DINCAP").Cap1 + pCONCEPTOS("DIASM").Cap1 + pCONCEPTOS("DIAST").Cap1 + pCONCEPTOS("DIASF").Cap1 + pCONCEPTOS("DIASO").Cap1 + pCONCEPTOS("DIASP").Cap1 + pCONCEPTOS("DIASR").Cap1 + pCONCEPTOS("DIASS").Cap1

                        pCONCEPTOS("DAUS").Total = pCONCEPTOS("DINCAP").Total + pCONCEPTOS("DIASM").Total + pCONCEPTOS("DIAST").Total + pCONCEPTOS("DIASF").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total

                        pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DINCAP").Total + pCONCEPTOS("DIASM").Total + pCONCEPTOS("DIAST").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total

                        ' Continuing the example, 12 minus a DAUS total of 3 gives a DNOM of 9.
                        pCONCEPTOS("DNOM").Total = pCONCEPTOS("DNOM").Total - pCONCEPTOS("DAUS").Total
                    End If
                End If
            End If


            ' This final clamp covers all branches, including a captured Cap1 that is negative.
            If pCONCEPTOS("DNOM").Total < 0 Then pCONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets SEPD to one sixth of a day total and recomputes DAUS.Total. It reads DNOM and DVIG,
    ''' while c_DNOM_DiasDeNomina reads SEPD, so each method sees the other's value from whichever
    ''' of them ran earlier.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vSept2 As Integer
        Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim pPERIODO As CLS_PERIODO
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Dim vDiasDevengados As Integer
        Dim vdau As Integer = 0
        Dim vValorSD As Object

        Try
            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                vValorSD = pCONCEPTOS("DNOM").Total / 6
            Else
                vValorSD = pCONCEPTOS("DVIG").Total / 6
            End If

            ' Cap1 always comes from DNOM and Total always comes from DVIG, whatever PagoVigencia
            ' holds. Example: a DVIG of 12 gives an SEPD Total of 12 / 6 = 2.
            pCONCEPTOS("SEPD").Cap1 = pCONCEPTOS("DNOM").Total / 6
            pCONCEPTOS("SEPD").Total = pCONCEPTOS("DVIG").Total / 6

            ' A period of exactly 7 days zeroes both fields.
            If pPERIODO.Dias = 7 Then
                pCONCEPTOS("SEPD").Cap1 = 0
                pCONCEPTOS("SEPD").Total = 0

            End If


            ' With "NO", DAUS.Total is recomputed as the same eight-concept sum used in
            ' c_DNOM_DiasDeNomina. With any other value it is set to a flat 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                pCONCEPTOS("DAUS").Total = pCONCEPTOS("DIASF").Total + pCONCEPTOS("DINCAP").Total + pCONCEPTOS("DIASM").Total + pCONCEPTOS("DIAST").Total + pCONCEPTOS("DIASO").Total + pCONCEPTOS("DIASP").Total + pCONCEPTOS("DIASR").Total + pCONCEPTOS("DIASS").Total
            Else
                pCONCEPTOS("DAUS").Total = 7
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Para el 49
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc
            Dim pPERIODO As CLS_PERIODO
            Dim vClaveConcepto As String
            Dim vDias As Integer
            Dim pCONCEPTO As CLS_CONCEPTO

            Dim vSalarioMin As Double
            Dim vDivSalMin As Double = 0

            pTRABAJADOR = mTRABAJADOR
            pPERIODO = mPERIODO
            pCONCEPTOS = mCONCEPTOS

            ' Under Option Strict Off, the Double sum is implicitly rounded to Integer with CInt
            ' rules. Example: 10.5 becomes 10 and 11.5 becomes 12.
            vDias = pCONCEPTOS("DNOM").Total + pCONCEPTOS("DPEND").Total

            ' The minimum-wage amount is multiplied by the day count and truncated to whole units.
            vSalarioMin = GetSalarioMinimo_(pTRABAJADOR, pPERIODO)

            vDivSalMin = vSalarioMin * vDias
            vDivSalMin = Decimal.Truncate(vDivSalMin)


            ' Adds the Total of every "P"-type concept listed in ConceptosPrevisionSocial onto
            ' 49.Total. It uses +=, so the result includes whatever 49.Total held before the loop.
            For Each pCONCEPTO In mCONCEPTOS
                ' The list is wrapped in commas and the key searched as ",key,", so only a whole
                ' key in ConceptosPrevisionSocial matches, the last one included.
                vClaveConcepto = pCONCEPTO.Clave.Trim & ","
                ' Spaces are stripped from the parameter list. Example: "A1, B2" becomes
                ' ",A1,B2,", so the key "B2" is searched as ",B2," and matches.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & vClaveConcepto) > 0 And pCONCEPTO.TipoConcepto.Trim = "P" Then
                    pCONCEPTOS("49").Total += pCONCEPTO.Total
                End If
            Next pCONCEPTO

            ' EX49 is set equal to the full 49 total.
            pCONCEPTOS("EX49").Total = pCONCEPTOS("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sums the Exento amount of qualifying concepts into EXEN.Total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vExentos As Double
            Dim pCONCEPTO As CLS_CONCEPTO

            vExentos = 0.0R
            For Each pCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (type "P" and Total ≠ 0) or key
                ' "49". This means concept 49's Exento is always added, whatever its type or
                ' Total.
                If pCONCEPTO.TipoConcepto.Trim = "P" And pCONCEPTO.Total <> 0 Or pCONCEPTO.Clave.Trim = "49" Then
                    vExentos += pCONCEPTO.Exento
                End If
            Next pCONCEPTO

            ' EXEN is assigned, not accumulated, so calling this again gives the same result if
            ' the concepts have not changed.
            mCONCEPTOS("EXEN").Total = vExentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try


    End Function


End Class
