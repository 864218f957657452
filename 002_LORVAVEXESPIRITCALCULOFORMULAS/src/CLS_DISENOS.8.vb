' Computes one worker's payroll day counts (absences, leave, rest, vacations, days worked, payroll
' days, seventh day) and the exempt and taxed bases, all by reading and writing entries of the
' shared concept collection keyed by short codes. Each function keeps its result only in the
' collection, never in its own return value, and many read Totals other functions wrote, so the
' calling order decides the results. Any exception is shown in a message box and swallowed,
' keeping whatever writes came before it. Several counts come from global DataTables filtered by
' worker key and a date window chosen by the global parameters.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Only acts when PagoVigencia is "NO". DAUS receives the sum of five absence concepts (DIASF,
    ''' DIASO, DIASP, DIASR, DIASS) in both Cap1 and Total, so those must already be filled for the
    ''' period.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_coll_COLL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vFechaIni As Date
        Dim vFechaFinal As Date
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim cTotalRegs As Integer
        Dim oPERIODO As CLS_PERIODO
        Dim vAUSENTISMOS() As DataRow
        Dim vSQL As String
        Try
            oTRABAJADOR = mTRABAJADOR
            c_coll_COLL_CONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            cTotalRegs = 0
            If gPARAMS02.PagoVigencia = "NO" Then
                ' Type "A" takes the period's cut-off dates as the window; any other value takes
                ' the period's start and end.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFechaIni = oPERIODO.FechaCorteInicial
                    vFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    vFechaIni = oPERIODO.FechaInicial
                    vFechaFinal = oPERIODO.FechaFinal
                End If
                ' When the worker's last movement falls inside the window, the window starts
                ' there. For example, a window of the 1st to the 15th with a movement on the 8th
                ' becomes the 8th to the 15th.
                If oTRABAJADOR.FechaUltimoMov >= vFechaIni And oTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                    vFechaIni = oTRABAJADOR.FechaUltimoMov
                End If
                ' Cap1 and Total are summed separately, so a captured Cap1 and a calculated Total
                ' can differ.
                c_coll_COLL_CONCEPTOS("DAUS").Cap1 = c_coll_COLL_CONCEPTOS("DIASF").Cap1 + c_coll_COLL_CONCEPTOS("DIASO").Cap1 + c_coll_COLL_CONCEPTOS("DIASP").Cap1 + c_coll_COLL_CONCEPTOS("DIASR").Cap1 + c_coll_COLL_CONCEPTOS("DIASS").Cap1
                c_coll_COLL_CONCEPTOS("DAUS").Total = c_coll_COLL_CONCEPTOS("DIASF").Total + c_coll_COLL_CONCEPTOS("DIASO").Total + c_coll_COLL_CONCEPTOS("DIASP").Total + c_coll_COLL_CONCEPTOS("DIASR").Total + c_coll_COLL_CONCEPTOS("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts special-permit absences ('PE') in the period's own dates, not the cut-off dates, from
    ''' the table the worker object returns. Unlike the other counters it does not check
    ''' PagoVigencia. The saldos, annual and overtime collections it receives are not read.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim c_coll_COLL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim cTotalRegs As Integer = 0
        Dim oPERIODO As CLS_PERIODO
        Dim TablaAuxiliarDBO As System.Data.DataTable

        Dim vFILTRO As String

        Try
            oTRABAJADOR = mTRABAJADOR
            c_coll_COLL_CONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            ' A captured concept keeps the typed value: Cap1 becomes Total and nothing is counted.
            If c_coll_COLL_CONCEPTOS.Item("DPE").Capturado Then
                c_coll_COLL_CONCEPTOS.Item("DPE").Total = c_coll_COLL_CONCEPTOS.Item("DPE").Cap1
            Else
                ' If the worker has no absence table, cTotalRegs stays 0, so DPE becomes 0 instead
                ' of keeping an older value.
                TablaAuxiliarDBO = oTRABAJADOR.GetAusentismos()
                If Not TablaAuxiliarDBO Is Nothing Then
                    ' DataTable.Select expects dates between # signs in month/day/year order, so
                    ' both bounds use that format. The filter holds no worker key, so it counts
                    ' every 'PE' row in the table the worker returned.
                    vFILTRO = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    Dim ArrSS() As DataRow = TablaAuxiliarDBO.Select(vFILTRO)
                    cTotalRegs = ArrSS.Length
                End If
                c_coll_COLL_CONCEPTOS.Item("DPE").Total = cTotalRegs
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts paid-permit days (tipo 'C') for this worker in gdtAUSENTISMOSc. When the concept is
    ''' not captured and PagoVigencia is not "NO", DIASC.Total is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_coll_COLL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vFechaIni As Date
        Dim vFechaFinal As Date
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim cTotalRegs As Integer
        Dim oPERIODO As CLS_PERIODO
        Dim vAUSENTISMOS() As DataRow
        Dim vSQL As String
        Try
            oTRABAJADOR = mTRABAJADOR
            c_coll_COLL_CONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            cTotalRegs = 0

            If c_coll_COLL_CONCEPTOS("DIASC").Capturado Then
                c_coll_COLL_CONCEPTOS("DIASC").Total = c_coll_COLL_CONCEPTOS("DIASC").Cap1
            Else
                ' Only the "NO" payment mode recounts. In any other mode a non-captured DIASC
                ' keeps its current Total.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaIni = oPERIODO.FechaCorteInicial
                        vFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        vFechaIni = oPERIODO.FechaInicial
                        vFechaFinal = oPERIODO.FechaFinal
                    End If
                    If oTRABAJADOR.FechaUltimoMov >= vFechaIni And oTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaIni = oTRABAJADOR.FechaUltimoMov
                    End If
                    ' Doubling each single quote in the worker key keeps it a valid string literal
                    ' inside the filter expression. The date bounds are inclusive at both ends.
                    vSQL = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>=#" & Format(vFechaIni, "MM/dd/yyyy") & "# and fha194<=#" & Format(vFechaFinal, "MM/dd/yyyy") & "#) and (tipo ='C')"

                    ' Each matching row counts as one day, so duplicate rows for one date are
                    ' counted twice.
                    vAUSENTISMOS = gdtAUSENTISMOSc.Select(vSQL)
                    cTotalRegs = vAUSENTISMOS.Length
                    c_coll_COLL_CONCEPTOS("DIASC").Total = cTotalRegs
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same windowing and counting as the paid-permit count, but for rest-day rows (tipo 'D')
    ''' stored in DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_coll_COLL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vFechaIni As Date
        Dim vFechaFinal As Date
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim cTotalRegs As Integer
        Dim oPERIODO As CLS_PERIODO
        Dim vAUSENTISMOS() As DataRow
        Dim vSQL As String
        Try
            oTRABAJADOR = mTRABAJADOR
            c_coll_COLL_CONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            cTotalRegs = 0
            If c_coll_COLL_CONCEPTOS("DDESC").Capturado Then
                c_coll_COLL_CONCEPTOS("DDESC").Total = c_coll_COLL_CONCEPTOS("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaIni = oPERIODO.FechaCorteInicial
                        vFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        vFechaIni = oPERIODO.FechaInicial
                        vFechaFinal = oPERIODO.FechaFinal
                    End If
                    If oTRABAJADOR.FechaUltimoMov >= vFechaIni And oTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaIni = oTRABAJADOR.FechaUltimoMov
                    End If
                    ' Rows of tipo 'D' for this worker between the window's bounds, inclusive.
                    vSQL = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>=#" & Format(vFechaIni, "MM/dd/yyyy") & "# and fha194<=#" & Format(vFechaFinal, "MM/dd/yyyy") & "#) and (tipo ='D')"

                    vAUSENTISMOS = gdtAUSENTISMOSc.Select(vSQL)
                    cTotalRegs = vAUSENTISMOS.Length
                    c_coll_COLL_CONCEPTOS("DDESC").Total = cTotalRegs
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same windowing and counting again, for rows of tipo 'X', stored in DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_coll_COLL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vFechaIni As Date
        Dim vFechaFinal As Date
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim cTotalRegs As Integer
        Dim oPERIODO As CLS_PERIODO
        Dim vAUSENTISMOS() As DataRow
        Dim vSQL As String

        Try
            oTRABAJADOR = mTRABAJADOR
            c_coll_COLL_CONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            cTotalRegs = 0
            If c_coll_COLL_CONCEPTOS("DIASX").Capturado Then
                c_coll_COLL_CONCEPTOS("DIASX").Total = c_coll_COLL_CONCEPTOS("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaIni = oPERIODO.FechaCorteInicial
                        vFechaFinal = oPERIODO.FechaCorteFinal
                    Else
                        vFechaIni = oPERIODO.FechaInicial
                        vFechaFinal = oPERIODO.FechaFinal
                    End If
                    If oTRABAJADOR.FechaUltimoMov >= vFechaIni And oTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaIni = oTRABAJADOR.FechaUltimoMov
                    End If
                    ' Filter matches rows of tipo 'X' in the window.
                    vSQL = "(cve146='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>=#" & Format(vFechaIni, "MM/dd/yyyy") & "# and fha194<=#" & Format(vFechaFinal, "MM/dd/yyyy") & "#) and (tipo ='X')"

                    vAUSENTISMOS = gdtAUSENTISMOSc.Select(vSQL)
                    cTotalRegs = vAUSENTISMOS.Length
                    c_coll_COLL_CONCEPTOS("DIASX").Total = cTotalRegs
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES, which has its own column names. This count runs in
    ''' either payment mode, and its window is chosen by TipoCorteVacaciones rather than the absence
    ''' setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim c_coll_COLL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vFechaIni As Date
        Dim vFechaFinal As Date
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim cTotalRegs As Integer
        Dim oPERIODO As CLS_PERIODO
        Dim vAUSENTISMOS() As DataRow
        Dim vSQL As String
        Try
            oTRABAJADOR = mTRABAJADOR
            c_coll_COLL_CONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            cTotalRegs = 0

            If c_coll_COLL_CONCEPTOS("DVAC").Capturado Then
                c_coll_COLL_CONCEPTOS("DVAC").Total = c_coll_COLL_CONCEPTOS("DVAC").Cap1
            Else
                ' The cut-off for vacations is set apart from absences, so the two counts can use
                ' different windows in the same period.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    vFechaIni = oPERIODO.FechaCorteInicial
                    vFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    vFechaIni = oPERIODO.FechaInicial
                    vFechaFinal = oPERIODO.FechaFinal
                End If
                ' A movement inside the window moves its start here too.
                If oTRABAJADOR.FechaUltimoMov >= vFechaIni And oTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                    vFechaIni = oTRABAJADOR.FechaUltimoMov
                End If
                ' Only rows with absence key 'V' count. Each row counts as one vacation day.
                vSQL = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>=#" & Format(vFechaIni, "MM/dd/yyyy") & "# and FECHA<=#" & Format(vFechaFinal, "MM/dd/yyyy") & "#) and (CLAVE_AUSENTISMO ='V')"

                vAUSENTISMOS = gdtVACACIONES.Select(vSQL)
                cTotalRegs = vAUSENTISMOS.Length
                c_coll_COLL_CONCEPTOS("DVAC").Total = cTotalRegs

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DVIG is the worker's DiasTrabajados minus vacation, paid-permit and DPXP days. Those counts
    ''' must already be in the collection when this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vDIAS_NO_TRABAJADOS As Double = 0
        Dim vAUSENTISMOS_EN_QUINCENA As Double = 0
        Dim c_coll_COLL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim oPERIODO As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            c_coll_COLL_CONCEPTOS = mCONCEPTOS

            If c_coll_COLL_CONCEPTOS("DVIG").Capturado Then
                c_coll_COLL_CONCEPTOS("DVIG").Total = c_coll_COLL_CONCEPTOS("DVIG").Cap1

            Else
                ' Example: DiasTrabajados 15, DVAC 3, DIASC 1, DPXP 0 gives DVIG 11.
                vDIAS_NO_TRABAJADOS = c_coll_COLL_CONCEPTOS("DVAC").Total + c_coll_COLL_CONCEPTOS("DIASC").Total + c_coll_COLL_CONCEPTOS("DPXP").Total
                ' The absence sum does not reduce DVIG. It only feeds the fortnight cap below.
                vAUSENTISMOS_EN_QUINCENA = c_coll_COLL_CONCEPTOS("DIASF").Total + c_coll_COLL_CONCEPTOS("DIASO").Total + c_coll_COLL_CONCEPTOS("DIASP").Total + c_coll_COLL_CONCEPTOS("DIASR").Total + c_coll_COLL_CONCEPTOS("DIASS").Total

                c_coll_COLL_CONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados - vDIAS_NO_TRABAJADOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a period whose category starts with "Q", five absence concepts summing
                    ' to 15 or more force DVIG to exactly 15, replacing the subtraction above.
                    If (Mid(oPERIODO.Categoria, 1, 1) = "Q") And (vAUSENTISMOS_EN_QUINCENA >= 15) Then
                        c_coll_COLL_CONCEPTOS("DVIG").Total = 15
                    End If
                End If

                ' Keeps DVIG from going negative when deductions exceed DiasTrabajados.
                If c_coll_COLL_CONCEPTOS("DVIG").Total < 0 Then
                    c_coll_COLL_CONCEPTOS("DVIG").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Decides DNOM by precedence: a captured DNOM wins and also overwrites DVIG.Total, then a
    ''' captured DVIG is copied. Otherwise the value is calculated by payment mode, and the result
    ''' is floored at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vDIAS_NO_TRABAJADOS As Double = 0
        Dim vAUSENTISMOS_EN_QUINCENA As Double = 0
        Dim vTOTAL_DIAS As Double = 0
        Dim c_coll_COLL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim oPERIODO As CLS_PERIODO
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            c_coll_COLL_CONCEPTOS = mCONCEPTOS

            If c_coll_COLL_CONCEPTOS("DNOM").Capturado Then
                c_coll_COLL_CONCEPTOS("DNOM").Total = c_coll_COLL_CONCEPTOS("DNOM").Cap1
                c_coll_COLL_CONCEPTOS("DVIG").Total = c_coll_COLL_CONCEPTOS("DNOM").Cap1
            Else
                ' A captured DVIG passes its Total (already set from Cap1 by the DVIG function)
                ' straight to DNOM.
                If c_coll_COLL_CONCEPTOS("DVIG").Capturado Then
                    c_coll_COLL_CONCEPTOS("DNOM").Total = c_coll_COLL_CONCEPTOS("DVIG").Total
                Else
                    ' In "SI" mode both local accumulators are still 0 at this point. The result
                    ' is DiasTrabajados minus DVAC plus SEPD, for example 15 − 2 + 2.5 = 15.5.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        c_coll_COLL_CONCEPTOS("DNOM").Total = oTRABAJADOR.DiasTrabajados - c_coll_COLL_CONCEPTOS("DVAC").Total
                        vTOTAL_DIAS = c_coll_COLL_CONCEPTOS("DNOM").Total
                        c_coll_COLL_CONCEPTOS("DNOM").Total = vTOTAL_DIAS - (vDIAS_NO_TRABAJADOS + vAUSENTISMOS_EN_QUINCENA) + c_coll_COLL_CONCEPTOS("SEPD").Total
                    Else
                        ' In "NO" mode: DiasTrabajados plus SEPD, minus vacation and paid-permit
                        ' days. The eight-concept absence sum here is only gathered. DAUS below
                        ' does the actual subtraction.
                        vTOTAL_DIAS = oTRABAJADOR.DiasTrabajados + c_coll_COLL_CONCEPTOS("SEPD").Total
                        vDIAS_NO_TRABAJADOS = c_coll_COLL_CONCEPTOS("DVAC").Total + c_coll_COLL_CONCEPTOS("DIASC").Total
                        vAUSENTISMOS_EN_QUINCENA = c_coll_COLL_CONCEPTOS("DIASF").Total + c_coll_COLL_CONCEPTOS("DINCAP").Total + c_coll_COLL_CONCEPTOS("DIASM").Total + c_coll_COLL_CONCEPTOS("DIAST").Total + c_coll_COLL_CONCEPTOS("DIASO").Total + c_coll_COLL_CONCEPTOS("DIASP").Total + c_coll_COLL_CONCEPTOS("DIASR").Total + c_coll_COLL_CONCEPTOS("DIASS").Total
                        c_coll_COLL_CONCEPTOS("DNOM").Total = vTOTAL_DIAS - vDIAS_NO_TRABAJADOS

                        ' This intermediate floor is applied before DAUS is subtracted, so the
                        ' final floor further down can still be needed.
                        If c_coll_COLL_CONCEPTOS("DNOM").Total < 0 Then
                            c_coll_COLL_CONCEPTOS("DNOM").Total = 0
                        End If

                        ' Copying each Total into Cap1 keeps eight absence concepts' Cap1 and
                        ' Total equal before DAUS is summed from both.
                        c_coll_COLL_CONCEPTOS("DIASF").Cap1 = c_coll_COLL_CONCEPTOS("DIASF").Total
                        c_coll_COLL_CONCEPTOS("DINCAP").Cap1 = c_coll_COLL_CONCEPTOS("DINCAP").Total
                        c_coll_COLL_CONCEPTOS("DIASM").Cap1 = c_coll_COLL_CONCEPTOS("DIASM").Total
                        c_coll_COLL_CONCEPTOS("DIAST").Cap1 = c_coll_COLL_CONCEPTOS("DIAST").Total
                        c_coll_COLL_CONCEPTOS("DIASO").Cap1 = c_coll_COLL_CONCEPTOS("DIASO").Total
                        c_coll_COLL_CONCEPTOS("DIASP").Cap1 = c_coll_COLL_CONCEPTOS("DIASP").Total
                        c_coll_COLL_CONCEPTOS("DIASR").Cap1 = c_coll_COLL_CONCEPTOS("DIASR").Total
                        c_coll_COLL_CONCEPTOS("DIASS").Cap1 = c_coll_COLL_CONCEPTOS("DIASS").Total


                        ' DAUS here sums eight concepts, three more than the absence function's
                        ' five, and overwrites whatever that function stored.
                        c_coll_COLL_CONCEPTOS("DAUS").Cap1 = c_coll_COLL_CONCEPTOS("DINCAP").Cap1 + c_coll_COLL_CONCEPTOS("DIASM").Cap1 + c_coll_COLL_CONCEPTOS("DIAST").Cap1 + c_coll_COLL_CONCEPTOS("DIASF").Cap1 + c_coll_COLL_CONCEPTOS("DIASO").Cap1 + c_coll_COLL_CONCEPTOS("DIASP").Cap1 + c_coll_COLL_CONCEPTOS("DIASR").Cap1 + c_coll_COLL_CONCEPTOS("DIASS").Cap1
                        c_coll_COLL_CONCEPTOS("DAUS").Total = c_coll_COLL_CONCEPTOS("DINCAP").Total + c_coll_COLL_CONCEPTOS("DIASM").Total + c_coll_COLL_CONCEPTOS("DIAST").Total + c_coll_COLL_CONCEPTOS("DIASF").Total + c_coll_COLL_CONCEPTOS("DIASO").Total + c_coll_COLL_CONCEPTOS("DIASP").Total + c_coll_COLL_CONCEPTOS("DIASR").Total + c_coll_COLL_CONCEPTOS("DIASS").Total

                        ' Example: DiasTrabajados 15 + SEPD 2.5 − DVAC 2 − DIASC 1 = 14.5, then
                        ' DAUS 3 leaves DNOM 11.5.
                        c_coll_COLL_CONCEPTOS("DNOM").Total = c_coll_COLL_CONCEPTOS("DNOM").Total - c_coll_COLL_CONCEPTOS("DAUS").Total

                    End If
                End If

            End If
            ' Final floor covers every branch, including captured values.
            If c_coll_COLL_CONCEPTOS("DNOM").Total < 0 Then
                c_coll_COLL_CONCEPTOS("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' SEPD (seventh day) is DVIG divided by six, unless it is captured. In "NO" mode it then
    ''' scales the absence and leave Totals by the worker's FACTOR_SD and rebuilds DAUS. Because it
    ''' changes Totals that DNOM and DAUS read, the results depend on whether this runs before or
    ''' after them.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim cTotalRegs As Integer = 0

        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim vTOTAL_DIAS As Object

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("SEPD").Capturado Then
                oCONCEPTOS("SEPD").Total = oCONCEPTOS("SEPD").Cap1
            Else
                ' The mode-dependent quotient lands in vTOTAL_DIAS, while the two assignments
                ' below use DVIG in both modes.
                If gPARAMS02.PagoVigencia = "NO" Then
                    vTOTAL_DIAS = oCONCEPTOS("DNOM").Total / 6
                Else
                    vTOTAL_DIAS = oCONCEPTOS("DVIG").Total / 6
                End If
                ' Example: DVIG 12 makes SEPD Cap1 and Total 2. Fractional results are kept, as 11
                ' gives about 1.8333.
                oCONCEPTOS("SEPD").Cap1 = oCONCEPTOS("DVIG").Total / 6
                oCONCEPTOS("SEPD").Total = oCONCEPTOS("DVIG").Total / 6
            End If

            ' Scaling runs even when SEPD was captured, and again on every call, since each call
            ' multiplies the current Totals.
            If gPARAMS02.PagoVigencia = "NO" Then
                ' IIf evaluates both of its value arguments. A Total under 1 becomes 0, and a
                ' Total of 1 or more is multiplied, so DIASF 2 with FACTOR_SD 1.5 becomes 3.
                oCONCEPTOS("DIASF").Total = IIf(oCONCEPTOS("DIASF").Total >= 1, oCONCEPTOS("DIASF").Total * oTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASO").Total = IIf(oCONCEPTOS("DIASO").Total >= 1, oCONCEPTOS("DIASO").Total * oTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASP").Total = IIf(oCONCEPTOS("DIASP").Total >= 1, oCONCEPTOS("DIASP").Total * oTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASR").Total = IIf(oCONCEPTOS("DIASR").Total >= 1, oCONCEPTOS("DIASR").Total * oTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASS").Total = IIf(oCONCEPTOS("DIASS").Total >= 1, oCONCEPTOS("DIASS").Total * oTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASC").Total = IIf(oCONCEPTOS("DIASC").Total >= 1, oCONCEPTOS("DIASC").Total * oTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DDESC").Total = IIf(oCONCEPTOS("DDESC").Total >= 1, oCONCEPTOS("DDESC").Total * oTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASX").Total = IIf(oCONCEPTOS("DIASX").Total >= 1, oCONCEPTOS("DIASX").Total * oTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DVAC").Total = IIf(oCONCEPTOS("DVAC").Total >= 1, oCONCEPTOS("DVAC").Total * oTRABAJADOR.FACTOR_SD, 0)
                ' DINCAP, DIASM and DIAST are summed without scaling. The other five summed
                ' concepts were scaled just above.
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Adds the Total of every perception whose key appears in ConceptosPrevisionSocial onto
    ''' concept "49", then copies the result into EX49. The amount is added to what "49" already
    ''' holds, so that Total is not reset here.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vFIND As String
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTO_49 As CLS_CONCEPTO

        Try

            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            ' Example: the setting "1, 5,7" becomes ",1,5,7,". Key "5" searches ",5," and matches,
            ' while "57" searches ",57," and does not.
            For Each oCONCEPTO In mCONCEPTOS
                vFIND = oCONCEPTO.Clave.Trim & ","
                ' The key and ConceptosPrevisionSocial, its blanks dropped, are wrapped in
                ' commas, so only a whole entry matches. Only perceptions (type P) are added.
                If CBool(InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & vFIND)) And ((oCONCEPTO.TipoConcepto.Trim = "P")) Then
                    ' Looked up inside the loop, so a missing "49" only fails when a matching
                    ' perception exists. EX49 below is read in any case.
                    oCONCEPTO_49 = oCONCEPTOS.Item("49")
                    oCONCEPTO_49.Total = oCONCEPTO_49.Total + oCONCEPTO.Total
                End If
            Next
            oCONCEPTOS.Item("EX49").Total = oCONCEPTOS.Item("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' EXEN is the sum of Exento over perceptions with a nonzero Total, plus concept "49" whatever
    ''' its type or Total. It is rebuilt from zero on every call.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vCONCEPTO As CLS_CONCEPTO
        Dim vEXENTOS_NOMINA As Double

        Try

            vEXENTOS_NOMINA = 0
            For Each vCONCEPTO In mCONCEPTOS
                ' A perception with Total 0 adds nothing, even if its Exento is not zero.
                If (vCONCEPTO.TipoConcepto.Trim = "P" And Not (vCONCEPTO.Total = 0)) Or (vCONCEPTO.Clave.Trim = "49") Then
                    vEXENTOS_NOMINA = vEXENTOS_NOMINA + vCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = vEXENTOS_NOMINA
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN into a deductible part and the rest, using FactorSubcidio as a percentage. It
    ''' must run after EXEN is set.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vFActor As Double

        Dim vDEDUCIBLE As Double
        Dim vNO_DEDUCIBLE As Double

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS

            ' With a factor of 0, EXDED and EXNDE keep their previous Totals.
            If gPARAMS02.FactorSubcidio <> 0 Then
                vFActor = gPARAMS02.FactorSubcidio / 100
                ' Example: EXEN 1000 and factor 47 give EXDED 470 and EXNDE 530, so the two parts
                ' always add back to EXEN.
                vDEDUCIBLE = oCONCEPTOS("EXEN").Total * vFActor
                vNO_DEDUCIBLE = oCONCEPTOS("EXEN").Total - vDEDUCIBLE
                oCONCEPTOS("EXDED").Total = vDEDUCIBLE
                oCONCEPTOS("EXNDE").Total = vNO_DEDUCIBLE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Buckets each concept's Gravado by its Reglamento code into three totals, PGR1, PGR2 and
    ''' PGR3. Concepts with any other code are left out of all three.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vVALOR_GRAVADO_NORMAL As Double
        Dim vVALOR_GRAVADO_UTIL As Double
        Dim vVALOR_GRAVADO_RENTA As Double

        Dim oCONCEPTO As CLS_CONCEPTO
        Try

            vVALOR_GRAVADO_NORMAL = 0
            vVALOR_GRAVADO_UTIL = 0
            vVALOR_GRAVADO_RENTA = 0
            ' The accumulators start at zero, and the three totals below are overwritten rather
            ' than added to, so calling again gives the same result.
            For Each oCONCEPTO In mCONCEPTOS

                Select Case oCONCEPTO.Reglamento
                    Case 80 'CONCEPTOS NORMALES
                        vVALOR_GRAVADO_NORMAL = vVALOR_GRAVADO_NORMAL + oCONCEPTO.Gravado
                    Case 86 'CONCEPTOS APLICA EN RENTA GRAVADA
                        vVALOR_GRAVADO_UTIL = vVALOR_GRAVADO_UTIL + oCONCEPTO.Gravado
                    Case 79 'CONCEPTOS APLICA EN RENTA EXENTO
                        vVALOR_GRAVADO_RENTA = vVALOR_GRAVADO_RENTA + oCONCEPTO.Gravado
                End Select
            Next
            ' Code 80 feeds PGR1, 86 feeds PGR2 and 79 feeds PGR3.
            mCONCEPTOS.Item("PGR1").Total = vVALOR_GRAVADO_NORMAL
            mCONCEPTOS.Item("PGR2").Total = vVALOR_GRAVADO_UTIL
            mCONCEPTOS.Item("PGR3").Total = vVALOR_GRAVADO_RENTA
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

End Class
