' Payroll formula routines that each take a worker, a period and that worker's concept collection,
' and write results into concepts looked up by string code, mostly into Total and sometimes into
' Cap1. Day counts come from counting rows in absence and vacation DataTables that match the
' worker key, a date window and a type code. Later routines read totals set by earlier ones: DVIG
' reads DVAC and DIASC, DNOM reads SEPD and DVAC, SEPD reads DVIG, and the exempt and deductible
' routines read EXEN. So the caller's order decides which values they see. Settings in gPARAMS02
' choose the date window and branches. Each routine catches its own exceptions and shows a message
' box, which can leave the collection partly updated.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When PagoVigencia is "NO", sets both Cap1 and Total of DAUS to the sums of the five absence
    ''' concepts DIASF, DIASO, DIASP, DIASR and DIASS. Otherwise DAUS keeps whatever it already
    ''' held. Example: Totals 1, 0, 2, 0, 0 give DAUS.Total = 3.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR_c As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim PERIODO As CLS_PERIODO
        Dim dias As Integer

        Dim fecha_final As Date
        Dim fecha_inicial As Date

        Try
            TRABAJADOR_c = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            dias = 0

            ' The test is an exact string match on "NO", so any other setting skips the whole
            ' block.
            If (gPARAMS02.PagoVigencia = "NO") Then

                ' "A" selects the period's cut-off dates; any other value uses the period's own
                ' start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fecha_inicial = PERIODO.FechaCorteInicial
                    fecha_final = PERIODO.FechaCorteFinal

                Else
                    fecha_inicial = PERIODO.FechaInicial
                    fecha_final = PERIODO.FechaFinal
                End If

                ' If the worker's last movement date falls inside the window, the window starts
                ' there instead. Example: window from day 1 to day 15 with the last movement on
                ' day 10 becomes day 10 to day 15.
                If TRABAJADOR_c.FechaUltimoMov >= fecha_inicial And TRABAJADOR_c.FechaUltimoMov <= fecha_final Then
                    fecha_inicial = TRABAJADOR_c.FechaUltimoMov
                End If

                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DPE value wins outright. Otherwise the routine counts the worker's own absence
    ''' rows of type 'PE' within the period's own dates. It never uses cut-off dates or the
    ''' last-movement start. Each matching row counts as one day.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim TRABAJADOR_c As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim dias As Integer = 0
        Dim DT_AUSENTISMOS As DataTable

        Dim DR_RENGLONES() As DataRow
        Dim SQL_WHERE As String

        Try
            TRABAJADOR_c = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            If CONCEPTOS("DPE").Capturado Then
                CONCEPTOS("DPE").Total = CONCEPTOS("DPE").Cap1
            Else
                DT_AUSENTISMOS = TRABAJADOR_c.GetAusentismos
                If Not DT_AUSENTISMOS Is Nothing Then
                    ' Dates go into the DataTable.Select filter as #…# literals, which the
                    ' DataColumn expression syntax reads month first, hence the MM/dd/yyyy format.
                    SQL_WHERE = "(fecha_ausentismo>=#" + Format(PERIODO.FechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(PERIODO.FechaFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('PE'))"
                    DR_RENGLONES = DT_AUSENTISMOS.Select(SQL_WHERE)
                    dias = DR_RENGLONES.Length
                End If
                ' When GetAusentismos returns Nothing, dias is still 0, so DPE.Total becomes 0
                ' rather than staying stale.
                CONCEPTOS("DPE").Total = dias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DIASC value is copied from Cap1. Otherwise, only when PagoVigencia is "NO", the
    ''' routine counts rows of type 'C' for this worker in the shared gdtAUSENTISMOSc table within
    ''' the window. With any other setting and no capture, DIASC.Total is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR_c As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim PERIODO As CLS_PERIODO
        Dim dias As Integer

        Dim fecha_final As Date
        Dim fecha_inicial As Date
        Dim dr_renglones() As DataRow
        Dim sql_where As String

        Try
            TRABAJADOR_c = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            dias = 0

            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicial = PERIODO.FechaCorteInicial
                        fecha_final = PERIODO.FechaCorteFinal

                    Else
                        fecha_inicial = PERIODO.FechaInicial
                        fecha_final = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR_c.FechaUltimoMov >= fecha_inicial And TRABAJADOR_c.FechaUltimoMov <= fecha_final Then
                        fecha_inicial = TRABAJADOR_c.FechaUltimoMov
                    End If

                    ' The key is trimmed so that padded keys still match. The date bounds are
                    ' quoted strings in day/month/year order, and both ends of the range are
                    ' inclusive.
                    sql_where = "(cve146='" + TRABAJADOR_c.Clave.Trim + "') and " + _
                    "(fha194>='" + Format(fecha_inicial, "dd/MM/yyyy") + "' and " + _
                    "fha194<='" + Format(fecha_final, "dd/MM/yyyy") + "') and (tipo ='C')"

                    dr_renglones = gdtAUSENTISMOSc.Select(sql_where)
                    ' The result is a row count, not a sum of any column: one row is one day.
                    dias = dr_renglones.Length

                    CONCEPTOS("DIASC").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as c_DIASC_DiasPermisoConSueldo, counting rows of type 'D' in gdtAUSENTISMOSc into
    ''' DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR_c As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim PERIODO As CLS_PERIODO
        Dim dias As Integer

        Dim fecha_final As Date
        Dim fecha_inicial As Date
        Dim dr_renglones() As DataRow
        Dim sql_where As String

        Try
            TRABAJADOR_c = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            dias = 0

            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicial = PERIODO.FechaCorteInicial
                        fecha_final = PERIODO.FechaCorteFinal

                    Else
                        fecha_inicial = PERIODO.FechaInicial
                        fecha_final = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR_c.FechaUltimoMov >= fecha_inicial And TRABAJADOR_c.FechaUltimoMov <= fecha_final Then
                        fecha_inicial = TRABAJADOR_c.FechaUltimoMov
                    End If

                    sql_where = "(cve146='" + TRABAJADOR_c.Clave.Trim + "') and " + _
                    "(fha194>='" + Format(fecha_inicial, "dd/MM/yyyy") + "' and " + _
                    "fha194<='" + Format(fecha_final, "dd/MM/yyyy") + "') and (tipo ='D')"

                    dr_renglones = gdtAUSENTISMOSc.Select(sql_where)
                    dias = dr_renglones.Length

                    CONCEPTOS("DDESC").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as c_DIASC_DiasPermisoConSueldo, counting rows of type 'X' in gdtAUSENTISMOSc into
    ''' DIASX.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR_c As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim PERIODO As CLS_PERIODO
        Dim dias As Integer

        Dim fecha_final As Date
        Dim fecha_inicial As Date
        Dim dr_renglones() As DataRow
        Dim sql_where As String

        Try
            TRABAJADOR_c = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            dias = 0

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fecha_inicial = PERIODO.FechaCorteInicial
                        fecha_final = PERIODO.FechaCorteFinal

                    Else
                        fecha_inicial = PERIODO.FechaInicial
                        fecha_final = PERIODO.FechaFinal
                    End If

                    If TRABAJADOR_c.FechaUltimoMov >= fecha_inicial And TRABAJADOR_c.FechaUltimoMov <= fecha_final Then
                        fecha_inicial = TRABAJADOR_c.FechaUltimoMov
                    End If

                    sql_where = "(cve146='" + TRABAJADOR_c.Clave.Trim + "') and " + _
                    "(fha194>='" + Format(fecha_inicial, "dd/MM/yyyy") + "' and " + _
                    "fha194<='" + Format(fecha_final, "dd/MM/yyyy") + "') and (tipo ='X')"

                    dr_renglones = gdtAUSENTISMOSc.Select(sql_where)
                    dias = dr_renglones.Length

                    CONCEPTOS("DIASX").Total = dias
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the absence counters, this runs whatever PagoVigencia is set to. Its window comes
    ''' from TipoCorteVacaciones, and it counts rows with CLAVE_AUSENTISMO 'V' in gdtVACACIONES for
    ''' this worker.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR_c As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim PERIODO As CLS_PERIODO
        Dim dias As Integer

        Dim fecha_final As Date
        Dim fecha_inicial As Date
        Dim dr_renglones() As DataRow
        Dim sql_where As String

        Try
            TRABAJADOR_c = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            dias = 0

            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
            Else

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fecha_inicial = PERIODO.FechaCorteInicial
                    fecha_final = PERIODO.FechaCorteFinal

                Else
                    fecha_inicial = PERIODO.FechaInicial
                    fecha_final = PERIODO.FechaFinal
                End If

                If TRABAJADOR_c.FechaUltimoMov >= fecha_inicial And TRABAJADOR_c.FechaUltimoMov <= fecha_final Then
                    fecha_inicial = TRABAJADOR_c.FechaUltimoMov
                End If

                sql_where = "(CLAVE_TRABAJADOR='" + TRABAJADOR_c.Clave.Trim + "') and " + _
                "(FECHA>='" + Format(fecha_inicial, "dd/MM/yyyy") + "' and FECHA<='" + Format(fecha_final, "dd/MM/yyyy") + "') and (CLAVE_AUSENTISMO ='V')"

                dr_renglones = gdtVACACIONES.Select(sql_where)
                dias = dr_renglones.Length

                CONCEPTOS("DVAC").Total = dias
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Days worked for the term: DiasTrabajados minus DVAC, DIASC and DPXP, so those concepts must
    ''' already be set. Example: 15 worked, DVAC 3, DIASC 1, DPXP 0 gives DVIG = 11. The absence sum
    ''' diasA is used only by the 15-day rule below. A result below zero is raised to 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim diasT As Double = 0
        Dim diasA As Double = 0

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR_c As CLS_TRABAJADORc

        Try
            TRABAJADOR_c = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                diasT = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                diasA = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DVIG").Total = TRABAJADOR_c.DiasTrabajados - diasT

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Mid takes the first character of Categoria. For a category starting with "Q"
                    ' in "NO" mode, 15 or more absence days set DVIG to exactly 15, replacing the
                    ' subtraction result.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And diasA >= 15 Then
                        CONCEPTOS("DVIG").Total = 15
                    End If
                End If

                ' Example: 15 worked with DVAC at 16 gives -1, which becomes 0.
                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If
            End If

        Catch ex As Exception
            ' The worker key is included in the message so the failing worker can be identified.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + TRABAJADOR_c.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim diasT As Double = 0
        Dim diasA As Double = 0
        Dim DIAS_TRA_VACA As Double = 0

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR_c As CLS_TRABAJADORc

        Try
            TRABAJADOR_c = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG.Total, so c_SEPD_SeptimoDia, which divides
            ' DVIG, works from the same captured figure.
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                ' When DVIG was captured but DNOM was not, DNOM simply mirrors DVIG.Total.
                If CONCEPTOS("DVIG").Capturado Then
                    CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
                Else

                    ' In "SI" mode, DNOM is DiasTrabajados minus DVAC plus the SEPD total.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CONCEPTOS("DNOM").Total = TRABAJADOR_c.DiasTrabajados - CONCEPTOS("DVAC").Total
                        DIAS_TRA_VACA = CONCEPTOS("DNOM").Total
                        CONCEPTOS("DNOM").Total = DIAS_TRA_VACA - (diasT + diasA) + CONCEPTOS("SEPD").Total

                    Else
                        ' In other modes the SEPD total is added to the worked days before
                        ' vacations and paid leave are subtracted. Example: 15 worked, SEPD 2.5,
                        ' DVAC 2, DIASC 0 gives 15.5.
                        DIAS_TRA_VACA = TRABAJADOR_c.DiasTrabajados + CONCEPTOS("SEPD").Total
                        diasT = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                        diasA = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DNOM").Total = DIAS_TRA_VACA - diasT

                        ' This first clamp applies before the absences are subtracted, so a
                        ' negative intermediate cannot carry into that step.
                        If CONCEPTOS("DNOM").Total < 0 Then
                            CONCEPTOS("DNOM").Total = 0
                        End If

                        ' Each absence concept's Cap1 is overwritten with its Total, so after this
                        ' DAUS.Cap1 and DAUS.Total are sums of the same figures.
                        CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                        CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                        CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                        CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                        CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                        CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                        CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                        CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total

                        ' This DAUS sum covers eight concepts, adding DINCAP, DIASM and DIAST to
                        ' the five summed in c_DAUS_DiasDeAusentismos.
                        CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                        ' Continuing the example: DIASF 1 and DINCAP 2 give DAUS 3, so DNOM = 15.5
                        ' - 3 = 12.5.
                        CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
                    End If
                End If
            End If

            ' A final clamp covers every branch, including captured values below zero.
            If CONCEPTOS("DNOM").Total < 0 Then
                CONCEPTOS("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" + TRABAJADOR_c.Clave.Trim() + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unless captured, SEPD's Cap1 and Total both become DVIG.Total / 6 (DVIG 12 gives 2). In "NO"
    ''' mode, each day concept with a Total of at least 1 is then multiplied by 1.1666, and any
    ''' Total below 1 (fractions and negatives included) becomes 0. Example: 3 becomes 3.4998 and
    ''' 0.5 becomes 0. This scaling runs even when SEPD was captured, and each call scales again, so
    ''' calling twice applies the factor twice.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dias As Integer = 0
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR_c As CLS_TRABAJADORc

        Dim dblSEPD As Object
        Dim intSEPD As Integer

        Try
            TRABAJADOR_c = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("SEPD").Capturado Then
                CONCEPTOS("SEPD").Total = CONCEPTOS("SEPD").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The chosen quotient goes into dblSEPD; the values stored on the SEPD concept
                    ' come from DVIG on the next lines.
                    dblSEPD = CONCEPTOS("DNOM").Total / 6
                Else
                    dblSEPD = CONCEPTOS("DVIG").Total / 6
                End If
                CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DVIG").Total / 6
                CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' IIf evaluates both branches before choosing, so the multiplication is computed
                ' even when the result is 0.
                CONCEPTOS("DIASF").Total = IIf(CONCEPTOS("DIASF").Total >= 1, CONCEPTOS("DIASF").Total * 1.1666, 0)
                CONCEPTOS("DIASO").Total = IIf(CONCEPTOS("DIASO").Total >= 1, CONCEPTOS("DIASO").Total * 1.1666, 0)
                CONCEPTOS("DIASP").Total = IIf(CONCEPTOS("DIASP").Total >= 1, CONCEPTOS("DIASP").Total * 1.1666, 0)
                CONCEPTOS("DIASR").Total = IIf(CONCEPTOS("DIASR").Total >= 1, CONCEPTOS("DIASR").Total * 1.1666, 0)
                CONCEPTOS("DIASS").Total = IIf(CONCEPTOS("DIASS").Total >= 1, CONCEPTOS("DIASS").Total * 1.1666, 0)
                CONCEPTOS("DIASC").Total = IIf(CONCEPTOS("DIASC").Total >= 1, CONCEPTOS("DIASC").Total * 1.1666, 0)
                CONCEPTOS("DDESC").Total = IIf(CONCEPTOS("DDESC").Total >= 1, CONCEPTOS("DDESC").Total * 1.1666, 0)
                CONCEPTOS("DIASX").Total = IIf(CONCEPTOS("DIASX").Total >= 1, CONCEPTOS("DIASX").Total * 1.1666, 0)
                CONCEPTOS("DVAC").Total = IIf(CONCEPTOS("DVAC").Total >= 1, CONCEPTOS("DVAC").Total * 1.1666, 0)
                ' DAUS is rebuilt from the scaled totals. DINCAP, DIASM and DIAST are not scaled,
                ' so they enter the sum at face value.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + TRABAJADOR_c.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the Total of every "P" type concept whose key appears in the ConceptosPrevisionSocial
    ''' list to concept 49, then copies the result to EX49. Example: the list "01, 05" becomes
    ''' ",01,05,", so key "05" is searched as ",05," and matches, while key "5" is searched as ",5,"
    ''' and does not.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim clave As String
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DT_CONCEPTOS As CLS_CONCEPTO
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR_c As CLS_TRABAJADORc

        Try
            TRABAJADOR_c = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            For Each DT_CONCEPTOS In mCONCEPTOS
                clave = DT_CONCEPTOS.Clave.Trim + ","

                ' The list is wrapped in commas and the key searched as ",key,", so only a
                ' whole key in ConceptosPrevisionSocial matches, first and last included.
                If InStr("," + Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") + ",", "," + clave) > 0 And _
                DT_CONCEPTOS.TipoConcepto.Trim = "P" Then
                    ' The sum is added onto whatever 49.Total already holds, because nothing here
                    ' resets it first.
                    CONCEPTOS("49").Total += DT_CONCEPTOS.Total
                End If
            Next

            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums Exento over "P" concepts with a nonzero Total, plus concept "49" whatever its type or
    ''' Total, and replaces EXEN.Total with the sum. Example: two qualifying concepts with Exento
    ''' 100 and 50 give EXEN = 150.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim DT_CONCEPTOS As CLS_CONCEPTO
        Dim EXENTO As Double = 0

        Try
            For Each DT_CONCEPTOS In mCONCEPTOS
                If (DT_CONCEPTOS.TipoConcepto.Trim = "P" And DT_CONCEPTOS.Total <> 0) Or DT_CONCEPTOS.Clave.Trim() = "49" Then
                    EXENTO += DT_CONCEPTOS.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = EXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, a percentage: EXEN 1000 with a factor of 30 gives EXDED 300
    ''' and EXNDE 700. It reads EXEN, so c_EXEN_EXENTOS_NOMINA_ must run first. A factor of 0 skips
    ''' the split and leaves EXDED and EXNDE unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PORCENTAJE As Double
        Dim DEDUCIBLE As Double
        Dim NO_DEDUCIBLE As Double

        Try
            CONCEPTOS = mCONCEPTOS

            If gPARAMS02.FactorSubcidio <> 0 Then
                PORCENTAJE = gPARAMS02.FactorSubcidio / 100
                DEDUCIBLE = CONCEPTOS("EXEN").Total * PORCENTAJE
                NO_DEDUCIBLE = CONCEPTOS("EXEN").Total - DEDUCIBLE
                CONCEPTOS("EXDED").Total = DEDUCIBLE
                CONCEPTOS("EXNDE").Total = NO_DEDUCIBLE
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sorts each concept's Gravado into three totals by its Reglamento value: 80 goes to PGR1, 86
    ''' to PGR2 and 79 to PGR3. Concepts with any other value are ignored. All three totals are
    ''' overwritten, so one that matches nothing becomes 0.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DT_CONCEPTOS As CLS_CONCEPTO
        Dim GRAVADO1 As Double = 0
        Dim GRAVADO2 As Double = 0
        Dim GRAVADO3 As Double = 0

        Try
            For Each DT_CONCEPTOS In mCONCEPTOS
                Select Case DT_CONCEPTOS.Reglamento
                    Case 80

                        GRAVADO1 += DT_CONCEPTOS.Gravado
                    Case 86

                        GRAVADO2 += DT_CONCEPTOS.Gravado
                    Case 79

                        GRAVADO3 += DT_CONCEPTOS.Gravado
                End Select
            Next

            mCONCEPTOS("PGR1").Total = GRAVADO1
            mCONCEPTOS("PGR2").Total = GRAVADO2
            mCONCEPTOS("PGR3").Total = GRAVADO3
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function
End Class
