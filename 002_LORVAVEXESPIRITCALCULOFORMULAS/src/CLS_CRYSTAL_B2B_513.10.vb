' Computes the day-count payroll concepts for one worker and one period, plus a capped benefit
' total, by reading and writing entries keyed by short codes in the concept collection passed in.
' Absence-type counts come from filtering the global tables gdtFALTAS, gdtAUSENTISMOSc and
' gdtVACACIONES by worker key, a date window and a one-letter type. Those totals then feed DAUS,
' DVIG, DNOM, SEPD and EX49. Settings come from the global gPARAMS02. Because each method reads
' Totals that other methods write, the call order decides the result: the counts must run before
' the sums, and DNOM and SEPD read each other's output.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

#Region " CONCEPTOS "

#Region " DIAS "
    ''' <summary>
    ''' Counts permit-without-pay days as gdtFALTAS rows of type P. A captured value wins over the
    ''' table count. The method declares no return type and returns nothing, so callers use it only
    ''' for what it writes into mCONCEPTOS.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIASP
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim dRows As DataRow()
                    Dim vTiempos As Integer = 0
                    Dim vPeriodo As CLS_PERIODO
                vPeriodo = mPERIODO
                    ' When the concept was captured, the captured Cap1 is copied to Total and the
                    ' tables are not read at all.
                    If .Item("DIASP").Capturado = True Then
                        .Item("DIASP").Total = .Item("DIASP").Cap1
                    Else
                        ' When PagoVigencia is not "NO" and the value was not captured, nothing is
                        ' written, so Total keeps whatever it held before the call.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim vSql As String
                            Dim vFechaInicial As Date
                            Dim vFechaFinal As Date
                            ' "A" takes the period's cut-off dates as the window; any other value
                            ' takes the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then

                                vFechaInicial = vPeriodo.FechaCorteInicial
                                vFechaFinal = vPeriodo.FechaCorteFinal
                            Else
                                vFechaInicial = vPeriodo.FechaInicial
                                vFechaFinal = vPeriodo.FechaFinal
                            End If

                            ' A last movement date inside the window moves the window start
                            ' forward. Example: for a window of 01/03 to 15/03 and FechaUltimoMov
                            ' 10/03, only rows dated 10/03 to 15/03 are counted.
                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                                vFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The window bounds are written into a DataTable.Select filter as
                            ' dd/MM/yyyy text. Each matching row adds one day, so two rows on the
                            ' same date count twice.
                            vSql = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                            dRows = gdtFALTAS.Select(vSql)
                            vTiempos = dRows.Length

                            ' For payroll type "1" the count is capped at 6. Example: 8 matching
                            ' rows give 6.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vTiempos > 6 Then vTiempos = 6

                            ' The count goes to both Cap1 and Total, so later sums over either
                            ' field see it.
                            .Item("DIASP").Cap1 = vTiempos
                            .Item("DIASP").Total = vTiempos
                        End If
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            ' On any error the message is shown and the method returns, keeping whatever it had
            ' already written.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the type P count, but counts gdtFALTAS rows of type R into DIASR, with the
    ''' same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIASR
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim dRows As DataRow()
                    Dim vTiempos As Integer = 0
                    Dim vPeriodo As CLS_PERIODO
                vPeriodo = mPERIODO
                    If .Item("DIASR").Capturado = True Then
                        .Item("DIASR").Total = .Item("DIASR").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim vSql As String
                            Dim vFechaInicial As Date
                            Dim vFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then

                                vFechaInicial = vPeriodo.FechaCorteInicial
                                vFechaFinal = vPeriodo.FechaCorteFinal
                            Else
                                vFechaInicial = vPeriodo.FechaInicial
                                vFechaFinal = vPeriodo.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                                vFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            vSql = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            dRows = gdtFALTAS.Select(vSql)
                            vTiempos = dRows.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vTiempos > 6 Then vTiempos = 6
                            .Item("DIASR").Cap1 = vTiempos
                            .Item("DIASR").Total = vTiempos
                        End If
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps again for gdtFALTAS rows of type S, written to DIASS, with the same cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIASS
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim dRows As DataRow()
                    Dim vTiempos As Integer = 0
                    Dim vPeriodo As CLS_PERIODO
                vPeriodo = mPERIODO
                    If .Item("DIASS").Capturado = True Then
                        .Item("DIASS").Total = .Item("DIASS").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim vSql As String
                            Dim vFechaInicial As Date
                            Dim vFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then

                                vFechaInicial = vPeriodo.FechaCorteInicial
                                vFechaFinal = vPeriodo.FechaCorteFinal
                            Else
                                vFechaInicial = vPeriodo.FechaInicial
                                vFechaFinal = vPeriodo.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                                vFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            vSql = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                            dRows = gdtFALTAS.Select(vSql)
                            vTiempos = dRows.Length
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vTiempos > 6 Then vTiempos = 6
                            .Item("DIASS").Cap1 = vTiempos
                            .Item("DIASS").Total = vTiempos
                        End If
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overwrites DAUS with the sum of five absence concepts, ignoring any captured DAUS, but only
    ''' when PagoVigencia is "NO". It reads DIASF and DIASO as already set, so every concept it sums
    ''' must be computed first.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DAUS 
        Try
            With mTRABAJADOR
                Dim vTiempos As Integer = 0
                With mCONCEPTOS
                    Dim vPeriodo As CLS_PERIODO

                    Dim vSql As String
                    Dim dRows As DataRow()
                    vPeriodo = mPERIODO
                    vTiempos = 0
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim vFechaInicial As Date
                        Dim vFechaFinal As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then

                            vFechaInicial = vPeriodo.FechaCorteInicial
                            vFechaFinal = vPeriodo.FechaCorteFinal
                        Else
                            vFechaInicial = vPeriodo.FechaInicial
                            vFechaFinal = vPeriodo.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                            vFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Cap1 and Total are summed separately, so a captured concept adds its
                        ' Cap1 to one sum and its Total to the other. Example: F 1, O 0, P 2, R 1,
                        ' S 0 gives 4.
                        .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total


                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type C rows in gdtAUSENTISMOSc rather than gdtFALTAS. Unlike the gdtFALTAS counts, it
    ''' applies no cap and writes only Total, so Cap1 keeps its prior value.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIASC
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim dRows As DataRow()
                    Dim vTiempos As Integer = 0
                    Dim vPeriodo As CLS_PERIODO
                vPeriodo = mPERIODO
                    If .Item("DIASC").Capturado = True Then
                        .Item("DIASC").Total = .Item("DIASC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim vSql As String
                            Dim vFechaInicial As Date
                            Dim vFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then

                                vFechaInicial = vPeriodo.FechaCorteInicial
                                vFechaFinal = vPeriodo.FechaCorteFinal
                            Else
                                vFechaInicial = vPeriodo.FechaInicial
                                vFechaFinal = vPeriodo.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                                vFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            vSql = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                            dRows = gdtAUSENTISMOSc.Select(vSql)
                            vTiempos = dRows.Length
                            .Item("DIASC").Total = vTiempos
                        End If
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as DIASC for gdtAUSENTISMOSc rows of type D, written only to DDESC Total, with
    ''' no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DDESC
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim dRows As DataRow()
                    Dim vTiempos As Integer = 0
                    Dim vPeriodo As CLS_PERIODO
                vPeriodo = mPERIODO
                    If .Item("DDESC").Capturado = True Then
                        .Item("DDESC").Total = .Item("DDESC").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim vSql As String
                            Dim vFechaInicial As Date
                            Dim vFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then

                                vFechaInicial = vPeriodo.FechaCorteInicial
                                vFechaFinal = vPeriodo.FechaCorteFinal
                            Else
                                vFechaInicial = vPeriodo.FechaInicial
                                vFechaFinal = vPeriodo.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                                vFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            vSql = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                            dRows = gdtAUSENTISMOSc.Select(vSql)
                            vTiempos = dRows.Length
                            .Item("DDESC").Total = vTiempos
                        End If
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for gdtAUSENTISMOSc rows of type X, written only to DIASX Total, with no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DIASX
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim dRows As DataRow()
                    Dim vTiempos As Integer = 0
                    Dim vPeriodo As CLS_PERIODO
                vPeriodo = mPERIODO
                    If .Item("DIASX").Capturado = True Then
                        .Item("DIASX").Total = .Item("DIASX").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim vSql As String
                            Dim vFechaInicial As Date
                            Dim vFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then

                                vFechaInicial = vPeriodo.FechaCorteInicial
                                vFechaFinal = vPeriodo.FechaCorteFinal
                            Else
                                vFechaInicial = vPeriodo.FechaInicial
                                vFechaFinal = vPeriodo.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                                vFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            vSql = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                            dRows = gdtAUSENTISMOSc.Select(vSql)
                            vTiempos = dRows.Length
                            .Item("DIASX").Total = vTiempos
                        End If
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES. Unlike the absence counts, it runs whatever
    ''' PagoVigencia holds. It filters on the columns CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO
    ''' 'V'.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'DVAC
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim dRows As DataRow()
                    Dim vTiempos As Integer = 0
                    Dim vPeriodo As CLS_PERIODO
                vPeriodo = mPERIODO
                    If .Item("DVAC").Capturado = True Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else

                        Dim vSql As String
                        Dim vFechaInicial As Date
                        Dim vFechaFinal As Date
                        ' The window here follows TipoCorteVacaciones, so vacations and absences
                        ' can use different windows for the same period.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then

                            vFechaInicial = vPeriodo.FechaCorteInicial
                            vFechaFinal = vPeriodo.FechaCorteFinal
                        Else
                            vFechaInicial = vPeriodo.FechaInicial
                            vFechaFinal = vPeriodo.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                            vFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        vSql = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and (FECHA>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                        dRows = gdtVACACIONES.Select(vSql)
                            vTiempos = dRows.Length
                            .Item("DVAC").Total = vTiempos
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Payable days. A captured DNOM is copied to both DNOM and DVIG. Failing that, a captured DVIG
    ''' is taken as DNOM. Otherwise the value is derived by one of two rules chosen by PagoVigencia.
    ''' The result is floored at zero at the end.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vPendientes As Double = 0
        Dim vAusentismo As Double = 0
        Dim vDiasTrabajados As Double = 0
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                Dim vPeriodo As CLS_PERIODO
                        vPeriodo = mPERIODO

                        If .Item("DNOM").Capturado = True Then
                            .Item("DNOM").Total = .Item("DNOM").Cap1
                            .Item("DVIG").Total = .Item("DNOM").Cap1
                        Else
                            If .Item("DVIG").Capturado = True Then
                                .Item("DNOM").Total = .Item("DVIG").Total
                            Else
                                If gPARAMS02.PagoVigencia = "SI" Then
                                    ' Under "SI", vAusentismo and vPendientes are still zero here,
                                    ' so the result is DiasTrabajados − DVAC + SEPD. Example: 15 −
                                    ' 2 + 2.5 = 15.5.
                                    .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    vDiasTrabajados = .Item("DNOM").Total
                                    .Item("DNOM").Total = vDiasTrabajados - (vAusentismo + vPendientes) + .Item("SEPD").Total
                                Else
                                    ' Under "NO", the result is DiasTrabajados + SEPD − (DVAC +
                                    ' DIASC), and then DAUS is subtracted at the end of this
                                    ' branch. Example: 15 + 2 − (1 + 1) = 15; with DIASF 1 and
                                    ' DIASP 1, DAUS is 2, so DNOM becomes 13.
                                    vDiasTrabajados = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                                    vAusentismo = .Item("DVAC").Total + .Item("DIASC").Total
                                    vPendientes = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                                    .Item("DNOM").Total = vDiasTrabajados - vAusentismo

                                    ' This floor happens before DAUS is subtracted. The final
                                    ' check after the branches catches a negative value produced
                                    ' by that subtraction.
                                    If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

                                    ' Copying each Total into Cap1 keeps the two fields equal,
                                    ' including for DINCAP, DIASM and DIAST, which are set
                                    ' elsewhere.
                                    .Item("DIASF").Cap1 = .Item("DIASF").Total
                                    .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                                    .Item("DIASM").Cap1 = .Item("DIASM").Total
                                    .Item("DIAST").Cap1 = .Item("DIAST").Total
                                    .Item("DIASO").Cap1 = .Item("DIASO").Total
                                    .Item("DIASP").Cap1 = .Item("DIASP").Total
                                    .Item("DIASR").Cap1 = .Item("DIASR").Total
                                    .Item("DIASS").Cap1 = .Item("DIASS").Total

                                    ' This eight-concept sum also includes DINCAP, DIASM and
                                    ' DIAST, so it replaces the five-concept DAUS written by
                                    ' c_DAUS_DiasDeAusentismos.
                                    .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                                    .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                                .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                                    .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total

                                End If
                            End If
                        End If

                        ' This floor applies to every branch, including a captured DNOM. In that
                        ' case a negative Cap1 becomes 0 in DNOM while DVIG keeps the negative
                        ' copy.
                        If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0

                End With
            Catch ex As Exception
                ' The message names the worker key so the failing record can be found.
                MessageBox.Show("c_DNOM_DiasDeNomina(" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Builds a daily base times the payable days (DNOM + DPEND). It adds the listed perception
    ''' concepts into 49, then stores in EX49 the 49 total limited to that base amount.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            With mPERIODO
                    With mCONCEPTOS
                        Dim vSMDL As Double
                        ' CInt rounds halves to even, so 14.5 days becomes 14 and 15.5 becomes 16.
                        Dim vDias As Integer = CInt(.Item("DNOM").Total + .Item("DPEND").Total)
                        ' The UMA value is used when concept 49 has AplicaUma "SI"; any other
                        ' value selects SalarioMinimoDf.
                        vSMDL = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Example: a base of 100.5 over 15 days gives 1507.5, truncated to 1507. A
                        ' 49 total of 2000 would then leave 1507 in EX49, and a 49 total of 900
                        ' would pass through unchanged.
                        Dim vTotal As Double = vSMDL * vDias

                        vTotal = Decimal.Truncate(vTotal)


                        ' Spaces are removed from the configured list, so "10, 49" is matched as
                        ' ",10,49,". Only concepts whose TipoConcepto is "P" are added.
                        For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                            Dim vConcepto As String
                            vConcepto = concepto.Clave.Trim & ","
                            ' The key and the list are both bounded by commas, so only a whole
                            ' listed key matches, the last one included: 9 does not match 49.
                            If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & vConcepto)) And (concepto.TipoConcepto.Trim = "P") Then
                                ' The sum starts from 49's current Total, which is not reset
                                ' first, so a second call adds the listed totals again.
                                .Item("49").Total += concepto.Total
                            End If

                        Next
                        ' EX49 is the 49 total, capped at the daily base times the payable days.
                        .Item("EX49").Total = IIf(.Item("49").Total > vTotal, vTotal, .Item("49").Total)
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from the worker's vacation days. A captured DVAC with Cap1 0 leaves Total
    ''' unchanged, and an uncaptured one changes Total only when DiasVacaciones is positive.
    ''' Whichever DVAC method runs last determines the value that DNOM and DVIG read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vTiempos As Integer
        Dim vTiempos2 As Integer = 0
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                    Dim vPeriodo As CLS_PERIODO
                    vPeriodo = mPERIODO

                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then .Item("DVAC").Total = .Item("DVAC").Cap1
                    Else
                        vTiempos = mTRABAJADOR.DiasVacaciones
                        If vTiempos > 0 Then .Item("DVAC").Total = vTiempos
                    End If

            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days in force: DiasTrabajados minus vacation, paid-permit and DPXP days, floored at zero,
    ''' unless a captured DVIG is copied instead.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim vAusentismo As Double = 0
                    Dim vPendientes As Double = 0

                    If .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        vAusentismo = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                        vPendientes = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - vAusentismo
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' Under "NO", for a period category starting with "Q", the subtraction
                            ' is discarded when pending absences exceed the worked days. Example:
                            ' 15 worked and 16 pending gives DVIG 15.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And vPendientes > mTRABAJADOR.DiasTrabajados Then
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados
                            End If
                        End If
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day concept. Cap1 is DNOM/6 and Total is DVIG/6, and both are zero for 7-day
    ''' periods. It also rewrites DAUS Total, so it must run after DNOM and DVIG if those values are
    ''' meant to include the current period.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vPeriodos As Integer = 0
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                Dim SD
                If gPARAMS02.PagoVigencia = "NO" Then
                    SD = .Item("DNOM").Total / 6
                Else
                        SD = .Item("DVIG").Total / 6
                    End If

                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6

                    ' Example: DVIG 12 gives a SEPD Total of 2. DNOM later adds this Total, so
                    ' SEPD computed before DNOM uses whatever DNOM held at that moment.
                    .Item("SEPD").Total = .Item("DVIG").Total / 6
                    If mPERIODO.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If
                    ' Under "NO" this is the same eight-concept sum that DNOM uses. Any other
                    ' PagoVigencia value sets DAUS Total to 7.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                    Else
                        .Item("DAUS").Total = 7
                    End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Final DAUS override. A nonzero or captured Cap1 is used; otherwise the worker's
    ''' DiasAusentismo is used. In either case this replaces any DAUS computed by the other methods.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DAUS 
        Try
            With mTRABAJADOR
            With mCONCEPTOS
                If (.Item("DAUS").Cap1 <> 0) Or (.Item("DAUS").Capturado = True) Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                End If
            End With 'Conceptos
            End With 'Trabajdores
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
